''' <summary>
''' Owns a native progress monitor created on construction. Its Handle is passed into native fits
''' such as CopulaFitInput.PerformFit, and other code can poll FractionCompleted or call
''' RequestCancel on the same handle. PerformFit raises OperationCanceledException when the fit
''' returns a user-cancel status.
''' </summary>
Public Class FitLibProgressMonitor
    ''' <summary>
    ''' Filled by the native constructor call through a ByRef argument and not reassigned
    ''' afterwards.
    ''' </summary>
    Private m_Handle As IntPtr

#Region "Declares"
    ''' <summary>
    ''' Both bitness variants bind the same exports, and each method picks one from Is64BitProcess
    ''' at call time, so both declarations must stay in step.
    ''' </summary>
    Declare Function ProgressMonitorFree86 Lib "FitLib7_x86.dll" Alias "ProgressMonitorFree" (p_Handle As IntPtr) As Integer
    Declare Function ProgressMonitorNew86 Lib "FitLib7_x86.dll" Alias "ProgressMonitorNew" (ByRef p_Handle As IntPtr) As Integer
    Declare Function ProgressMonitorRequestCancel86 Lib "FitLib7_x86.dll" Alias "ProgressMonitorRequestCancel" (p_Handle As IntPtr) As Integer
    Declare Function ProgressMonitorFractionCompleted86 Lib "FitLib7_x86.dll" Alias "ProgressMonitorFractionCompleted" (p_Handle As IntPtr, ByRef p_Fraction As Double) As Integer

    Declare Function ProgressMonitorFree64 Lib "FitLib7_x64.dll" Alias "ProgressMonitorFree" (p_Handle As IntPtr) As Integer
    Declare Function ProgressMonitorNew64 Lib "FitLib7_x64.dll" Alias "ProgressMonitorNew" (ByRef p_Handle As IntPtr) As Integer
    Declare Function ProgressMonitorRequestCancel64 Lib "FitLib7_x64.dll" Alias "ProgressMonitorRequestCancel" (p_Handle As IntPtr) As Integer
    Declare Function ProgressMonitorFractionCompleted64 Lib "FitLib7_x64.dll" Alias "ProgressMonitorFractionCompleted" (p_Handle As IntPtr, ByRef p_Fraction As Double) As Integer
#End Region

    Public Sub New()
        Dim l_Result As Integer
        If System.Environment.Is64BitProcess Then
            l_Result = ProgressMonitorNew64(m_Handle)
        Else
            l_Result = ProgressMonitorNew86(m_Handle)
        End If
        FitLib.HandleException(l_Result, PalLanguageID.English, "")
    End Sub

    Public ReadOnly Property Handle() As IntPtr
        Get
            Return m_Handle
        End Get
    End Property

    ''' <summary>
    ''' Signals cancellation to the native monitor; a failing status from the request goes to
    ''' HandleException.
    ''' </summary>
    Public Sub RequestCancel()
        Dim l_Result As Integer
        If System.Environment.Is64BitProcess Then
            l_Result = ProgressMonitorRequestCancel64(m_Handle)
        Else
            l_Result = ProgressMonitorRequestCancel86(m_Handle)
        End If
        FitLib.HandleException(l_Result, PalLanguageID.English, "")
    End Sub

    ''' <summary>
    ''' Reads the value the native monitor currently reports through a ByRef Double; each call
    ''' queries it again rather than caching.
    ''' </summary>
    Public Function FractionCompleted() As Double
        Dim l_Fraction As Double
        Dim l_Result As Integer
        If System.Environment.Is64BitProcess Then
            l_Result = ProgressMonitorFractionCompleted64(m_Handle, l_Fraction)
        Else
            l_Result = ProgressMonitorFractionCompleted86(m_Handle, l_Fraction)
        End If
        FitLib.HandleException(l_Result, PalLanguageID.English, "")
        Return l_Fraction
    End Function

End Class
