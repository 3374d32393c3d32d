Imports Galvator.DT.CoreUI

''' <summary>
''' Base of the Risk modeless window controllers: the windows open over Excel and are listed in the
''' ExcelInterface's window manager.
''' </summary>
Partial Class WindowController

    ''' <param name="p_Form">The modeless window.</param>
    ''' <param name="p_UsesPositionMemory">Does the window reopen where it was closed?</param>
    ''' <param name="p_RespectWindowDefaultSizeApplicationSetting">Is the window scaled by the user's window size preference?</param>
    Public Sub New(ByVal p_Form As GalvatorForm, ByVal p_UsesPositionMemory As Boolean, Optional ByVal p_RespectWindowDefaultSizeApplicationSetting As Boolean = False)
        MyBase.New(g_Context, p_Form, g_ExcelInterface.WindowControllers, p_UsesPositionMemory)
        m_RespectWindowDefaultSizeApplicationSetting = p_RespectWindowDefaultSizeApplicationSetting
    End Sub

End Class
