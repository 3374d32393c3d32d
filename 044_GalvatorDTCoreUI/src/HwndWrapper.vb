''' <summary>
''' Adapts a raw window handle, or a form's handle read once at construction, to the IWin32Window
''' interface so it can act as an owner window.
''' </summary>
Public Class HwndWrapper : Implements System.Windows.Forms.IWin32Window
    Private m_Handle As IntPtr
    Public Sub New(p_Handle As IntPtr)
        m_Handle = p_Handle
    End Sub
    Public Sub New(p_Form As System.Windows.Forms.Form)
        m_Handle = p_Form.Handle
    End Sub
    Public ReadOnly Property Handle As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return m_Handle
        End Get
    End Property
End Class
