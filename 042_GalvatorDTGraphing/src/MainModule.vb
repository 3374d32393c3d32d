Imports Galvator.DT.XLUtil

''' <summary>
''' State shared by the Chart-in-Excel code (PXGCreator and the Risk_5/Risk_6 chart builders) for
''' the length of one chart operation: set by InitializeGlobalState, cleared by DisposeGlobalState.
''' </summary>
Friend Module MainModule

    Friend g_Context As AddinContext
    Friend g_ExcelApplication As Microsoft.Office.Interop.Excel.Application
    Friend g_ExcelMajorVersion As Integer

    Private m_RestoreScreenUpdating As Boolean

    ''' <summary>
    ''' Takes the context for the operation. With p_FreezeScreen, Excel's screen updating is turned
    ''' off while a native chart is built, and turned back on by DisposeGlobalState.
    ''' </summary>
    Friend Sub InitializeGlobalState(ByVal p_Context As AddinContext, ByVal p_FreezeScreen As Boolean, ByVal p_NativeChart As Boolean)
        If p_Context Is Nothing Then Throw New ArgumentNullException("p_Context")
        g_Context = p_Context
        g_ExcelApplication = p_Context.ExcelApplication
        g_ExcelMajorVersion = CInt(p_Context.ExcelMajorVersion)
        m_RestoreScreenUpdating = False
        If p_FreezeScreen AndAlso p_NativeChart AndAlso g_ExcelApplication IsNot Nothing AndAlso g_ExcelApplication.ScreenUpdating Then
            g_ExcelApplication.ScreenUpdating = False
            m_RestoreScreenUpdating = True
        End If
    End Sub

    Friend Sub DisposeGlobalState()
        If m_RestoreScreenUpdating AndAlso g_ExcelApplication IsNot Nothing Then g_ExcelApplication.ScreenUpdating = True
        m_RestoreScreenUpdating = False
        g_ExcelApplication = Nothing
        g_Context = Nothing
        g_ExcelMajorVersion = 0
    End Sub

End Module
