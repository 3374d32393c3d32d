' Exposes the COM-visible entry points of the automation API. Library.Initialize creates the
' single AtRisk root and stores it, the host application and its context in module-level globals
' that every other member reads, and Free clears them again. AtRisk hands out sub-objects it
' creates once per instance, and forwards settings either to those globals or to the context. Most
' public members call CheckXDKLicense first. Sample and SampleArray evaluate an expression under
' random-sampling recalc settings and restore the earlier settings afterwards.
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Manager
Imports Galvator.Risk.Main

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class Library

    ''' <summary>
    ''' Creating a Library checks the license, but CheckXDKLicense does nothing while g_Context is
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        CheckXDKLicense()
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
        'Not called directly, but is part of AtRiskLib.tlb
    End Sub

    ''' <summary>
    ''' Hidden from COM so the dual interface does not show these overrides; behaviour is the base
    ''' Object's.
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
    ''' Runs once per Free, and a second call while g_XDKRoot is set throws. It resets BaseIndex to
    ''' 1 and IEEE doubles to off, so earlier settings do not survive a re-initialize, while
    ''' g_ApplyUserPreferencesToXDK keeps its value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function Initialize(ByVal p_Application As RiskApplication) As AtRisk
        If g_XDKRoot IsNot Nothing Then Throw New InvalidOperationException("XDK object already initialized.")
        g_XDKRoot = New AtRisk()
        g_Application = p_Application
        g_Context = p_Application.Context
        g_BaseIndex = 1
        g_UseIEEEDoubles = False
        Return g_XDKRoot
    End Function

    ''' <summary>
    ''' After this, AtRisk members that read g_Context or g_Application fail with a null reference
    ''' until Initialize runs again, because the license check is skipped when g_Context is Nothing.
    ''' </summary>
    Public Sub Free()
        'free all references we made to the original XDK objects
        g_XDKRoot = Nothing
        g_Application = Nothing
        g_Context = Nothing

        Galvator.DT.Core.GCUtil.CollectAndRunFinalizers()
    End Sub

End Class

''' <summary>
''' Root of the object model, reachable only through Library.Initialize because its constructor is
''' Friend.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
<EditorBrowsable(EditorBrowsableState.Never)> _
Public Class AtRisk

    Public Sub Reserved(ByVal param8 As Integer)
        'Not called directly, but is part of AtRiskLib.tlb
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Private m_Constants As New RiskConstants
    Private m_Fits As New RiskFitDefinitions
    Private m_Model As New RiskModel
    Private m_Preferences As New RiskPreferences
    Private m_ProductInformation As New RiskProductInformation
    Private m_Simulation As New RiskSimulation
    Private m_Optimization As New RiskOptimization

    Friend Sub New()
        'No outsider is allowed to create a new AtRisk object instance.
        'The one and only root AtRisk object is exposed through the Library object
    End Sub

    ''' <summary>
    ''' Each getter checks the license and returns the field created with this object, so repeated
    ''' calls give the same instance.
    ''' </summary>
    Public ReadOnly Property Constants() As RiskConstants
        Get
            CheckXDKLicense()
            Return m_Constants
        End Get
    End Property

    Public ReadOnly Property Model() As RiskModel
        Get
            CheckXDKLicense()
            Return m_Model
        End Get
    End Property

    Public ReadOnly Property Simulation() As RiskSimulation
        Get
            CheckXDKLicense()
            Return m_Simulation
        End Get
    End Property

    Public ReadOnly Property Optimization() As RiskOptimization
        Get
            CheckXDKLicense()
            Return m_Optimization
        End Get
    End Property

    Public ReadOnly Property Fits() As RiskFitDefinitions
        Get
            CheckXDKLicense()
            Return m_Fits
        End Get
    End Property

    Public ReadOnly Property Preferences() As RiskPreferences
        Get
            CheckXDKLicense()
            Return m_Preferences
        End Get
    End Property

    Public ReadOnly Property ProductInformation() As RiskProductInformation
        Get
            CheckXDKLicense()
            Return m_ProductInformation
        End Get
    End Property

    Public ReadOnly Property ExcelApplication() As Microsoft.Office.Interop.Excel.Application
        Get
            CheckXDKLicense()
            Return g_Context.ExcelApplication
        End Get
    End Property

    Public ReadOnly Property Addin() As Microsoft.Office.Interop.Excel.Workbook
        Get
            CheckXDKLicense()
            Return g_Context.AddinWorkbook
        End Get
    End Property

    ''' <summary>
    ''' Stored on the shared context rather than in this module, so other code reading
    ''' g_Context.DisplayAlerts sees the change.
    ''' </summary>
    Public Property DisplayAlerts() As Boolean
        Get
            CheckXDKLicense()
            Return g_Context.DisplayAlerts
        End Get
        Set(ByVal value As Boolean)
            CheckXDKLicense()
            g_Context.DisplayAlerts = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the lower bound of arrays that SampleArray returns. For example, with 1, three samples
    ''' come back indexed 1 to 3.
    ''' </summary>
    Public Property BaseIndex() As Integer
        Get
            CheckXDKLicense()
            Return g_BaseIndex
        End Get
        Set(ByVal value As Integer)
            CheckXDKLicense()
            ' True only when value is neither 0 nor 1: 2 or -1 throws, while 0 and 1 are stored.
            If value <> 0 And Not value = 1 Then
                Throw New ArgumentOutOfRangeException("The BaseIndex must be zero or one.")
            Else
                g_BaseIndex = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read by ProcessOutgoingDoubleValue: when False, every sample passes through
    ''' FitLib.TranslateToFitLibDouble before it is returned.
    ''' </summary>
    Public Property UseIEEEDoubles() As Boolean
        Get
            CheckXDKLicense()
            Return g_UseIEEEDoubles
        End Get
        Set(ByVal value As Boolean)
            CheckXDKLicense()
            g_UseIEEEDoubles = value
        End Set
    End Property

    Public Property ApplyUserPreferencesToXDK() As Boolean
        Get
            CheckXDKLicense()
            Return g_ApplyUserPreferencesToXDK
        End Get
        Set(ByVal value As Boolean)
            CheckXDKLicense()
            g_ApplyUserPreferencesToXDK = value
        End Set
    End Property

    ''' <summary>
    ''' Read live from the application's Excel interface, not cached here.
    ''' </summary>
    Public ReadOnly Property InterfaceMode() As RiskInterfaceMode
        Get
            CheckXDKLicense()
            Return g_Application.ExcelInterface.UIMode
        End Get
    End Property

    Public Property InterfaceHidden() As Boolean
        Get
            CheckXDKLicense()
            Return g_Application.ExcelInterface.Hidden
        End Get
        Set(ByVal value As Boolean)
            CheckXDKLicense()
            g_Application.ExcelInterface.Hidden = value
        End Set
    End Property

    ''' <summary>
    ''' An omitted argument arrives as 0 and is passed on as HelpContext 0.
    ''' </summary>
    Public Sub Help(Optional ByVal p_Context As Integer = Nothing)
        CheckXDKLicense()
        g_Context.DisplayHelp(CType(p_Context, HelpContext))
    End Sub

    'Miscellaneous functions
    Public Sub WriteWorkbookInformation(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, _
                                        ByVal p_SimDataLocation As RiskResultsStorage, _
                                        Optional ByVal p_ExternalFilePath As String = Nothing)
        CheckXDKLicense()
        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")
        CheckEnumeration.ResultsStorage(p_SimDataLocation, "SimDataLocation")
        ' The enumeration check alone would let PromptOnSave through, so it is rejected
        ' separately.
        If p_SimDataLocation = RiskResultsStorage.PromptOnSave Then Throw New ArgumentOutOfRangeException("PromptOnSave is not allowed for this method.")

        Dim l_SimDataSettings As New SimulationDataStorageSettings(p_Workbook, _
                                                                   p_SimDataLocation, _
                                                                   p_ExternalFilePath, _
                                                                   0)
        g_Application.WriteWorkbookInformation(p_Workbook, l_SimDataSettings)
    End Sub

    Public Sub UnloadAddin()
        CheckXDKLicense()
        RiskMenuCommands.UnloadAddin(False)
    End Sub

    'Allows use of special functions, probability functions, and some Excel functions
    Public Function Sample(ByVal p_Expression As String, _
                           Optional ByVal p_ExpressionIsLocalFormat As Boolean = Nothing, _
                           Optional ByVal p_ContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing) As Double

        CheckXDKLicense()
        ' Takes element 0 of the zero-based internal array, so BaseIndex never affects Sample.
        Return SampleArray_Internal(p_Expression, 1, p_ExpressionIsLocalFormat, p_ContextWorksheet)(0)
    End Function

    Friend Function SampleArray_Internal(ByVal p_Expression As String, _
                                          ByVal p_NumSamples As Integer, _
                                          Optional ByVal p_ExpressionIsLocalFormat As Boolean = Nothing, _
                                          Optional ByVal p_ContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing) As Double()

        ' Rejects zero or negative counts before any global evaluation or recalc state is changed.
        If p_NumSamples <= 0 Then Throw New ArgumentOutOfRangeException("NumSamples")

        ' Upper bound is NumSamples - 1, giving exactly NumSamples zero-based slots.
        Dim l_ReturnValue(p_NumSamples - 1) As Double

        ' Local-format formulas are converted to US form before evaluation. With the default of
        ' False, the expression is evaluated as given.
        If p_ExpressionIsLocalFormat Then p_Expression = g_Context.ExcelLocalization.TranslateFormula(p_Expression, TranslateFormulaMode.LocalToUS)

        ' Returns the previous flag, which is put back after the loop.
        Dim l_OldEvaulate As Boolean = Dtools.RiskDoingEvaluate(True)

        'we need to set the recalc settings to be sampling mode
        'But we dont want the users call to Sample() to affect their worksheet. Therefore:

        'Tell RISK we are evaluating 
        RskLib.RSK4_StartMacro(g_Context.HVars)

        'Save the old sampling recalc setting off
        Dim l_OldSampleOrRedistributeSettings As RskLib.RSK5_NORMAL_EXCEL_RECALC_SETTINGS = _
            RskLib.RSK5_GetNormalExcelRecalcSettings(g_Context.HVars)

        'Set the recalc settings to be sampling
        RskLib.RSK5_SetNormalExcelRecalcSettings(g_Context.HVars, RskLib.RSK5_NORMAL_EXCEL_RECALC_SETTINGS.RandomSampling())

        ' Each pass evaluates the expression again, so under random-sampling recalc each element
        ' can hold a different draw.
        For l_SampleIndex As Integer = 0 To p_NumSamples - 1

            Dim l_SampleValue As Double
            Try
                ' With a worksheet, Worksheet.Evaluate resolves references relative to that sheet;
                ' otherwise Application.Evaluate is used.
                Dim l_Result As Object = If(p_ContextWorksheet Is Nothing, _
                                            g_Context.ExcelApplication.Evaluate(p_Expression), _
                                            p_ContextWorksheet.Evaluate(p_Expression))

                ' Excel error values, and any exception such as CDbl failing on a text result,
                ' become NaN. Because of this, one bad sample neither aborts the loop nor skips
                ' the restoring steps below.
                If XLApplication.IsExcelErrorValue(l_Result) Then
                    l_SampleValue = Double.NaN
                Else
                    l_SampleValue = CDbl(l_Result)
                End If
            Catch ex As Exception
                l_SampleValue = Double.NaN
            End Try

            ' The UseIEEEDoubles setting is applied to each sample separately, NaN results
            ' included.
            l_ReturnValue(l_SampleIndex) = ProcessOutgoingDoubleValue(l_SampleValue)
        Next

        ' Restoration runs in this order: the evaluate flag, then EndMacro to match StartMacro,
        ' then the recalc settings saved before switching to sampling.
        Dtools.RiskDoingEvaluate(l_OldEvaulate)

        'Tell RISK we are done evaluating
        RskLib.RSK4_EndMacro(g_Context.HVars)

        'Restore the excel recalc settings
        RskLib.RSK5_SetNormalExcelRecalcSettings(g_Context.HVars, l_OldSampleOrRedistributeSettings)

        Return l_ReturnValue
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Function SampleArray(ByVal p_Expression As String, _
                                ByVal p_NumSamples As Integer, _
                                Optional ByVal p_ExpressionIsLocalFormat As Boolean = Nothing, _
                                Optional ByVal p_ContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing) _
                                As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> Array

        CheckXDKLicense()
        ' Converts the zero-based result to g_BaseIndex bounds and marshals it as a SAFEARRAY of
        ' doubles. For example, 4 samples with BaseIndex 1 give an array indexed 1 to 4.
        Return ArrayUtil.ArrayChangeBaseIndex(SampleArray_Internal(p_Expression, p_NumSamples, p_ExpressionIsLocalFormat, p_ContextWorksheet), _
                                              GetType(Double), g_BaseIndex)
    End Function

    Public Sub RefreshUI()
        CheckXDKLicense()
        g_Application.ExcelInterface.Update(True, True, False)
    End Sub

End Class
