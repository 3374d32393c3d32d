' Carries the progress window's startup options as read-only values fixed at construction. Being
' serializable, it is what Library.CreateProgressWindowController reads back from a temp file, so
' every field must survive that round trip.
Imports System.Runtime.InteropServices

<Serializable, ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDispatch)> _
Public Class ProgressWindowStartupConfiguration

#Region " Construction "

    Public Sub New( _
        ByVal p_AutoNumIterations As Boolean, _
        ByVal p_ExcelHwnd As IntPtr, _
        ByVal p_DebugLocalizaton As Boolean, _
        ByVal p_NeverDisplayMultiCPURecommendation As Boolean, _
        ByVal p_IsWhatIfAnalysis As Boolean)

        _AutoNumIterations = p_AutoNumIterations
        _ExcelHwnd = p_ExcelHwnd
        _DebugLocalization = p_DebugLocalizaton
        _NeverDisplayMultiCPURecommendation = p_NeverDisplayMultiCPURecommendation
        _IsWhatIfAnalysis = p_IsWhatIfAnalysis
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property AutoNumIterations As Boolean
    Public ReadOnly Property ExcelHwnd As IntPtr
    Public ReadOnly Property DebugLocalization As Boolean
    Public ReadOnly Property NeverDisplayMultiCPURecommendation As Boolean
    ''' <summary>
    ''' No constructor parameter sets ProcessID, so objects built here keep its default of 0.
    ''' </summary>
    Public ReadOnly Property ProcessID As Integer
    Public ReadOnly Property IsWhatIfAnalysis As Boolean

#End Region

End Class
