Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.Evolver.Manager

''' <summary>
''' The COM entry of the XDK. The add-in's VBA creates it and hands it the running application; the
''' root object it returns reaches everything else.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class Library

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ''' <summary>
    ''' Marked ComVisible(False) so the AutoDual class interface leaves Equals and GetHashCode out
    ''' for COM clients, while .NET callers keep the base reference-identity behaviour.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' EditorBrowsable hides this from IntelliSense. The g_XDKRoot check makes a second call throw
    ''' until Free has cleared it, so only one root exists at a time.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function Initialize(ByVal p_Application As EvolverApplication) As EvolverRoot
        If g_XDKRoot IsNot Nothing Then Throw New InvalidOperationException("XDK object already initialized.")
        ' Evolver.Root treats a non-Nothing g_XDKRoot as the sign that the XDK is ready, and it
        ' returns this same object.
        g_XDKRoot = New EvolverRoot()
        g_Application = p_Application
        g_Context = p_Application.Context
        ' Collections subtract g_BaseIndex from the indexes they are given, so with 1 here Item(1)
        ' reads position 0 and Item(Count) the last entry.
        g_BaseIndex = 1
        Return g_XDKRoot
    End Function

    ''' <summary>
    ''' After Free, Initialize can run again.
    ''' </summary>
    Public Sub Free()
        ' Clearing g_XDKRoot lets Initialize pass its check again, and it makes Evolver.Root throw
        ' InvalidOperationException until then. Roots already handed out stay alive, but their
        ' members that read g_Context or g_Application fail with NullReferenceException once these
        ' are Nothing.
        g_XDKRoot = Nothing
        g_Application = Nothing
        g_Context = Nothing
        ' The shared g_OptModelWorkbooks list is emptied, so no model wrapper from this session is
        ' carried into the next Initialize.
        g_OptModelWorkbooks.Clear()
        ' Runs last, after every global reference above has been dropped, so this class no longer
        ' holds the objects those globals pointed to.
        Galvator.DT.Core.GCUtil.CollectAndRunFinalizers()
    End Sub

End Class

''' <summary>
''' The one root object of the XDK, created only by Library.Initialize.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Class EvolverRoot

    ''' <summary>
    ''' Each root gets its own OptManager, made with the root. A Free followed by Initialize builds
    ''' a new root and, with it, a new manager.
    ''' </summary>
    Private m_OptimizationManager As New OptManager

    ''' <summary>
    ''' Friend, so code outside this assembly, COM clients included, can get a root only from
    ''' Library.Initialize.
    ''' </summary>
    Friend Sub New()
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Read from g_Context on every call and never cached on the root.
    ''' </summary>
    Public ReadOnly Property Addin() As Excel.Workbook
        Get
            Return g_Context.AddinWorkbook
        End Get
    End Property

    ''' <summary>
    ''' Passes straight through to the context's DisplayAlerts; the root stores nothing itself.
    ''' </summary>
    Public Property DisplayAlerts() As Boolean
        Get
            Return g_Context.DisplayAlerts
        End Get
        Set(ByVal value As Boolean)
            g_Context.DisplayAlerts = value
        End Set
    End Property

    Public ReadOnly Property OptimizationManager() As OptManager
        Get
            Return m_OptimizationManager
        End Get
    End Property

    ''' <summary>
    ''' With no workbook given, the active workbook's model.
    ''' </summary>
    Public Function ModelWorkbook(Optional ByVal Wb As Excel.Workbook = Nothing, Optional ByVal ApplyUserDefaults As Boolean = False) As OptModelWorkbook
        Return GetModelWorkbook(Wb, ApplyUserDefaults)
    End Function

    Public Function WorkbookHasModel(ByVal Wb As Excel.Workbook) As Boolean
        ' Uses the same GetModelWorkbook lookup as ModelWorkbook, with ApplyUserDefaults off, and
        ' answers from HiddenSheetExists. A workbook therefore counts as having a model only while
        ' its hidden model sheet is there.
        Return GetModelWorkbook(Wb, False).InnerObject.HiddenSheetExists
    End Function

    Public Sub Optimize(Optional ByVal AtEndShowOptionsToUser As Boolean = False, Optional ByVal StopRoutine As String = "", Optional ByVal AtEndGenerateOptimizationSummary As Boolean = False, Optional ByVal AtEndWriteLogOfAllTrials As Boolean = False, Optional ByVal AtEndWriteLogOfProgressSteps As Boolean = False, Optional ByVal SolutionToKeep As OptWhichSolution = OptWhichSolution.BestSolution)
        ' Optimize and SolveConstraints make one and the same runner call. The final argument,
        ' False here and True in SolveConstraints, is the only difference, and every other option,
        ' SolutionToKeep included, is forwarded as given.
        g_Application.OptimizationRunner.Optimize(AtEndShowOptionsToUser, StopRoutine, AtEndGenerateOptimizationSummary, AtEndWriteLogOfAllTrials, AtEndWriteLogOfProgressSteps, SolutionToKeep, False)
    End Sub

    ''' <summary>
    ''' As Optimize, run in constraint-solver mode.
    ''' </summary>
    Public Sub SolveConstraints(Optional ByVal AtEndShowOptionsToUser As Boolean = False, Optional ByVal StopRoutine As String = "", Optional ByVal AtEndGenerateOptimizationSummary As Boolean = False, Optional ByVal AtEndWriteLogOfAllTrials As Boolean = False, Optional ByVal AtEndWriteLogOfProgressSteps As Boolean = False, Optional ByVal SolutionToKeep As OptWhichSolution = OptWhichSolution.BestSolution)
        g_Application.OptimizationRunner.Optimize(AtEndShowOptionsToUser, StopRoutine, AtEndGenerateOptimizationSummary, AtEndWriteLogOfAllTrials, AtEndWriteLogOfProgressSteps, SolutionToKeep, True)
    End Sub

    Public Sub ResetWorkbook()
        ' Handed to g_Application as the command name ResetWorkbook; nothing in this class resets
        ' any state itself.
        g_Application.ExecuteCommand("ResetWorkbook")
    End Sub

    ''' <summary>
    ''' Stored on g_Application, not on the root, so anything else that reads the application's
    ''' value sees the same setting.
    ''' </summary>
    Public Property SuppressProgressWindowDuringAutomatedOptimizations() As Boolean
        Get
            Return g_Application.SuppressProgressWindowDuringAutomatedOptimizations
        End Get
        Set(ByVal value As Boolean)
            g_Application.SuppressProgressWindowDuringAutomatedOptimizations = value
        End Set
    End Property

End Class

''' <summary>
''' The root's members for .NET clients, as Shared members over the root Library.Initialize made.
''' </summary>
Public NotInheritable Class Evolver

    ''' <summary>
    ''' Private, so the class is never instantiated and every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Every Shared member goes through here, so each call checks that Library.Initialize has run
    ''' and that Free has not run since. Because it returns the root Initialize made, the COM and
    ''' .NET entry points act on one state.
    ''' </summary>
    Private Shared ReadOnly Property Root() As EvolverRoot
        Get
            If g_XDKRoot Is Nothing Then Throw New InvalidOperationException("The Evolver XDK has not been initialized.")
            Return g_XDKRoot
        End Get
    End Property

    Public Shared ReadOnly Property Addin() As Excel.Workbook
        Get
            Return Root.Addin
        End Get
    End Property

    Public Shared Property DisplayAlerts() As Boolean
        Get
            Return Root.DisplayAlerts
        End Get
        Set(ByVal value As Boolean)
            Root.DisplayAlerts = value
        End Set
    End Property

    Public Shared Function ModelWorkbook(Optional ByVal Wb As Excel.Workbook = Nothing, Optional ByVal ApplyUserDefaults As Boolean = False) As OptModelWorkbook
        Return Root.ModelWorkbook(Wb, ApplyUserDefaults)
    End Function

    Public Shared Function WorkbookHasModel(ByVal Wb As Excel.Workbook) As Boolean
        Return Root.WorkbookHasModel(Wb)
    End Function

    Public Shared Sub Optimize(Optional ByVal AtEndShowOptionsToUser As Boolean = False, Optional ByVal StopRoutine As String = "", Optional ByVal AtEndGenerateOptimizationSummary As Boolean = False, Optional ByVal AtEndWriteLogOfAllTrials As Boolean = False, Optional ByVal AtEndWriteLogOfProgressSteps As Boolean = False, Optional ByVal SolutionToKeep As OptWhichSolution = OptWhichSolution.BestSolution)
        ' Forwarded unchanged; the root chooses between plain optimization and constraint solving.
        Root.Optimize(AtEndShowOptionsToUser, StopRoutine, AtEndGenerateOptimizationSummary, AtEndWriteLogOfAllTrials, AtEndWriteLogOfProgressSteps, SolutionToKeep)
    End Sub

    Public Shared Sub SolveConstraints(Optional ByVal AtEndShowOptionsToUser As Boolean = False, Optional ByVal StopRoutine As String = "", Optional ByVal AtEndGenerateOptimizationSummary As Boolean = False, Optional ByVal AtEndWriteLogOfAllTrials As Boolean = False, Optional ByVal AtEndWriteLogOfProgressSteps As Boolean = False, Optional ByVal SolutionToKeep As OptWhichSolution = OptWhichSolution.BestSolution)
        Root.SolveConstraints(AtEndShowOptionsToUser, StopRoutine, AtEndGenerateOptimizationSummary, AtEndWriteLogOfAllTrials, AtEndWriteLogOfProgressSteps, SolutionToKeep)
    End Sub

    Public Shared Sub ResetWorkbook()
        Root.ResetWorkbook()
    End Sub

    Public Shared Property SuppressProgressWindowDuringAutomatedOptimizations() As Boolean
        Get
            Return Root.SuppressProgressWindowDuringAutomatedOptimizations
        End Get
        Set(ByVal value As Boolean)
            Root.SuppressProgressWindowDuringAutomatedOptimizations = value
        End Set
    End Property

End Class
