' Gives COM clients control over a running optimization and its end-of-run options through the
' shared g_Context rather than any workbook, so every instance acts on the same state.
' StopOptimization only raises a flag for the run to notice, while the properties read and write
' the stopping options directly.
Imports System.Runtime.InteropServices

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class OptManager

    Friend Sub New()

    End Sub

    Public Sub Reserved(ByVal param8 As Integer)

    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Any exception, such as a NullReferenceException when g_Context or its run info is Nothing,
    ''' is swallowed, so the call never reports failure; the properties below have no such guard and
    ''' let errors reach the caller.
    ''' </summary>
    Public Sub StopOptimization()
        Try
            g_Context.OptRunInfo.StoppedThroughAutomation = True
        Catch ex As Exception

        End Try
    End Sub

    Public Property AtEndGenerateOptimizationSummary() As Boolean
        Get
            Return g_Context.OptStoppingOptions.AtEndGenerateOptimizationSummary
        End Get
        Set(ByVal Value As Boolean)
            g_Context.OptStoppingOptions.AtEndGenerateOptimizationSummary = Value
        End Set
    End Property

    Public Property AtEndWriteLogOfAllTrials() As Boolean
        Get
            Return g_Context.OptStoppingOptions.AtEndWriteLogOfAllTrials
        End Get
        Set(ByVal Value As Boolean)
            g_Context.OptStoppingOptions.AtEndWriteLogOfAllTrials = Value
        End Set
    End Property

    Public Property AtEndWriteLogOfProgressSteps() As Boolean
        Get
            Return g_Context.OptStoppingOptions.AtEndWriteLogOfProgressSteps
        End Get
        Set(ByVal Value As Boolean)
            g_Context.OptStoppingOptions.AtEndWriteLogOfProgressSteps = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes the enum value straight through, so no range check is done here.
    ''' </summary>
    Public Property SolutionToKeep() As OptWhichSolution
        Get
            Return g_Context.OptStoppingOptions.SolutionToKeep
        End Get
        Set(ByVal Value As OptWhichSolution)
            g_Context.OptStoppingOptions.SolutionToKeep = Value
        End Set
    End Property

End Class
