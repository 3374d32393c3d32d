Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.Core

#Region "Advanced Sensitivity Analysis"

''' <summary>
''' Holds the settings for one advanced sensitivity analysis. Each setter checks its own value,
''' but the checks that need the whole set-up run only when the settings are written to a
''' workbook or run, so properties can be set in any order.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), _
        System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskAdvSensAnalysis
    ''' <summary>
    ''' The only setting without a default. It stays Nothing until set or imported, and
    ''' ValidateSettings rejects Nothing.
    ''' </summary>
    Private m_OutputCell As Microsoft.Office.Interop.Excel.Range
    Private m_OutputStatistic As RiskStatisticType
    Private m_OutputPercentile As Double
    Private m_IncludeSummaryReport As Boolean
    Private m_IncludeBoxWhiskerPlot As Boolean
    Private m_IncludeInputGraphs As Boolean
    Private m_IncludeQuickReport As Boolean
    Private m_IncludePercentilesGraph As Boolean
    Private m_IncludePercentChangeGraph As Boolean
    Private m_IncludeTornadoDiagram As Boolean
    Private m_ReportPlacement As RiskExcelReportPlacement
    Private m_AnalyzeSimtableFunctions As Boolean
    ''' <summary>
    ''' Created here so Inputs is never Nothing on the default path. ImportSettings replaces it
    ''' during construction with a collection built from the stored inputs.
    ''' </summary>
    Private m_Inputs As New RiskAdvSensInputs()

    ''' <summary>
    ''' Friend, so instances come only from this assembly. A workbook without a usable stored
    ''' set-up yields the same defaults as passing Nothing.
    ''' </summary>
    Friend Sub New(ByVal p_SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook)
        If p_SourceWorkbook Is Nothing Then
            'No such workbook. Just set the default settings and return an object ready to be populated with settings
            SetSettingsToDefaults()
        Else
            'Attempt to import settings from a workbook that has previously been used for an analysis set-up
            Dim l_DoneOK As Boolean
            Dim innerObject As New AdvSensitivityAnalysisSetup(Globals.g_Context, p_SourceWorkbook, l_DoneOK, False)
            ' l_DoneOK is the only signal that the workbook held a set-up. When it is False,
            ' innerObject is not read.
            If l_DoneOK Then
                ImportSettings(innerObject)
            Else
                'It wasn't set-up. Just set the default settings and return an object ready to be populated with settings
                SetSettingsToDefaults()
            End If
        End If
    End Sub

    'This sub is necessary for COM automation to work properly
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ' This attribute causes these procs to be available to managed clients only
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    ' This attribute causes these procs to be available to managed clients only
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' The 0.95 default for OutputPercentile lies inside the open range (0, 1) that its setter
    ''' enforces.
    ''' </summary>
    Private Sub SetSettingsToDefaults()
        'Set all settings to defaults. All but CellToMonitor has a default value.
        'Do not change this default set-up, unless the change is consistent with the defaults defined in topic 133 (Chapter 16 - XDK Reference) in the HTML help
        m_OutputCell = Nothing
        m_OutputStatistic = RiskStatisticType.Mean
        m_OutputPercentile = 0.95
        m_IncludeSummaryReport = True
        m_IncludeBoxWhiskerPlot = False
        m_IncludeInputGraphs = False
        m_IncludeQuickReport = False
        m_IncludePercentilesGraph = True
        m_IncludePercentChangeGraph = True
        m_IncludeTornadoDiagram = True
        m_ReportPlacement = RiskExcelReportPlacement.NewWorkbook
        m_AnalyzeSimtableFunctions = True
    End Sub

    Public Sub WriteSettingsToWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        ' Own settings are checked before export, and the exported setup is checked again
        ' afterwards, so Setup.Validate sees the full exported state. SaveSettings is reached
        ' only when both checks pass.
        ValidateSettings()
        Dim Setup As New AdvSensitivityAnalysisSetup(Globals.g_Context)
        ExportSettings(Setup)
        Setup.Validate()
        Setup.SaveSettings(p_Workbook)
    End Sub

    ''' <summary>
    ''' These checks need the whole set-up, which no single setter can enforce. A missing cell
    ''' raises NullReferenceException, not ArgumentException, and the first invalid input stops
    ''' the loop with its own exception.
    ''' </summary>
    Private Sub ValidateSettings()
        If m_OutputCell Is Nothing Then
            Throw New NullReferenceException("OutputCell")
        End If
        If m_Inputs.Count = 0 Then
            Throw New InvalidOperationException("There are no inputs defined.")
        End If

        Dim Input As RiskAdvSensInput
        For Each Input In m_Inputs
            Input.Validate()
        Next
    End Sub

    Public Property OutputCell() As Microsoft.Office.Interop.Excel.Range
        Get
            Return m_OutputCell
        End Get
        Set(ByVal Value As Microsoft.Office.Interop.Excel.Range)
            ' A multi-cell range throws, and the previous OutputCell is kept.
            If Galvator.DT.XLUtil.XLRange.ContainsMultipleCells(Value) Then
                Throw New ArgumentException("OutputCell must be a single cell.")
            Else
                m_OutputCell = Value
            End If
        End Set
    End Property

    Public Property OutputStatistic() As RiskStatisticType
        Get
            Return m_OutputStatistic
        End Get
        Set(ByVal Value As RiskStatisticType)
            ' The value is stored only after CheckEnumeration accepts it.
            CheckEnumeration.StatisticType(Value, 0L, "OutputStatistic")
            m_OutputStatistic = Value
        End Set
    End Property

    Public Property OutputPercentile() As Double
        Get
            Return ProcessOutgoingDoubleValue(m_OutputPercentile)
        End Get
        Set(ByVal Value As Double)
            ' Both ends are excluded: 0 and 1 throw, while 0.95 is accepted. On failure the
            ' old value is kept.
            If Value <= 0 Or Value >= 1 Then Throw New ArgumentOutOfRangeException("OutputPercentile")
            m_OutputPercentile = ProcessIncomingDoubleValue(Value)
        End Set
    End Property

    Public Property IncludeSummaryReport() As Boolean
        Get
            Return m_IncludeSummaryReport
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeSummaryReport = Value
        End Set
    End Property

    Public Property IncludeBoxWhiskerPlot() As Boolean
        Get
            Return m_IncludeBoxWhiskerPlot
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeBoxWhiskerPlot = Value
        End Set
    End Property

    Public Property IncludeInputGraphs() As Boolean
        Get
            Return m_IncludeInputGraphs
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeInputGraphs = Value
        End Set
    End Property

    Public Property IncludeQuickReport() As Boolean
        Get
            Return m_IncludeQuickReport
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeQuickReport = Value
        End Set
    End Property

    Public Property IncludePercentilesGraph() As Boolean
        Get
            Return m_IncludePercentilesGraph
        End Get
        Set(ByVal Value As Boolean)
            m_IncludePercentilesGraph = Value
        End Set
    End Property

    Public Property IncludePercentChangeGraph() As Boolean
        Get
            Return m_IncludePercentChangeGraph
        End Get
        Set(ByVal Value As Boolean)
            m_IncludePercentChangeGraph = Value
        End Set
    End Property

    Public Property IncludeTornadoDiagram() As Boolean
        Get
            Return m_IncludeTornadoDiagram
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeTornadoDiagram = Value
        End Set
    End Property

    Public Property ReportPlacement() As RiskExcelReportPlacement
        Get
            Return m_ReportPlacement
        End Get
        Set(ByVal Value As RiskExcelReportPlacement)
            ' Stores the value returned by CheckEnumeration, not the raw argument.
            m_ReportPlacement = CheckEnumeration.ExcelReportPlacement(Value, "ReportPlacement")
        End Set
    End Property

    Public Property AnalyzeSimtableFunctions() As Boolean
        Get
            Return m_AnalyzeSimtableFunctions
        End Get
        Set(ByVal Value As Boolean)
            m_AnalyzeSimtableFunctions = Value
        End Set
    End Property

    Public ReadOnly Property Inputs() As RiskAdvSensInputs
        Get
            Return m_Inputs
        End Get
    End Property

    ''' <summary>
    ''' Validates first, so a missing output cell or an empty input list fails before any
    ''' analysis starts.
    ''' </summary>
    Public Sub RunAnalysis()
        'Check settings
        ValidateSettings()

        'Run the analysis
        Dim l_Setup As New AdvSensitivityAnalysisSetup(Globals.g_Context)
        ExportSettings(l_Setup)
        Galvator.Risk.Manager.AdvancedToolsCommands.RunAdvSensitivityAnalysis(l_Setup, True, False)
    End Sub

    Private Sub ExportSettings(ByVal p_Settings As AdvSensitivityAnalysisSetup)
        With p_Settings
            .CellToMonitor = m_OutputCell
            .TrackingStatistic = CType(m_OutputStatistic, DistributionStatistic)
            .TrackingStatisticPercentile = m_OutputPercentile
            .IncludeSimtables = m_AnalyzeSimtableFunctions
            .Inputs = m_Inputs.ToInternalObjects
            ' Start from no reports so that each Include setting controls exactly one bit and
            ' a cleared setting leaves its bit off.
            .IncludedReports = 0
            ' This flag is assigned rather than Or-ed in, which only works while it is the
            ' first report after the reset above. Moved further down, it would wipe the flags
            ' set before it.
            If m_IncludeSummaryReport Then .IncludedReports = AdvSensitivityAnalysisSetup.ReportType.SummaryReport
            If m_IncludeBoxWhiskerPlot Then .IncludedReports = .IncludedReports Or AdvSensitivityAnalysisSetup.ReportType.BoxWhiskerPlot
            If m_IncludeInputGraphs Then .IncludedReports = .IncludedReports Or AdvSensitivityAnalysisSetup.ReportType.InputGraphs
            If m_IncludeQuickReport Then .IncludedReports = .IncludedReports Or AdvSensitivityAnalysisSetup.ReportType.QuickReport
            If m_IncludePercentilesGraph Then .IncludedReports = .IncludedReports Or AdvSensitivityAnalysisSetup.ReportType.PercentilesGraph
            If m_IncludePercentChangeGraph Then .IncludedReports = .IncludedReports Or AdvSensitivityAnalysisSetup.ReportType.PercentChangeGraph
            If m_IncludeTornadoDiagram Then .IncludedReports = .IncludedReports Or AdvSensitivityAnalysisSetup.ReportType.Tornado
            ' Only NewWorkbook is passed through and every other placement becomes
            ' NewWorksheet. ImportSettings maps back the same way, so a round trip keeps only
            ' these two choices.
            .ReportDestination = If(m_ReportPlacement = RiskExcelReportPlacement.NewWorkbook, Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook, Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook)
        End With
    End Sub

    ''' <summary>
    ''' Called only from the constructor. It overwrites every setting, so no default from
    ''' SetSettingsToDefaults is needed on this path.
    ''' </summary>
    Private Sub ImportSettings(ByVal p_Settings As AdvSensitivityAnalysisSetup)
        With p_Settings
            m_OutputCell = .CellToMonitor
            m_OutputStatistic = CType(.TrackingStatistic, RiskStatisticType)
            m_OutputPercentile = .TrackingStatisticPercentile
            m_AnalyzeSimtableFunctions = .IncludeSimtables
            m_Inputs = New RiskAdvSensInputs(.Inputs)
            ' The masked value is nonzero exactly when that report's bit is set, and CBool
            ' turns any nonzero value into True. Bits for report types not listed here are
            ' dropped on import.
            m_IncludeSummaryReport = CBool(.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.SummaryReport)
            m_IncludeBoxWhiskerPlot = CBool(.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.BoxWhiskerPlot)
            m_IncludeInputGraphs = CBool(.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.InputGraphs)
            m_IncludeQuickReport = CBool(.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.QuickReport)
            m_IncludePercentilesGraph = CBool(.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.PercentilesGraph)
            m_IncludePercentChangeGraph = CBool(.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.PercentChangeGraph)
            m_IncludeTornadoDiagram = CBool(.IncludedReports And AdvSensitivityAnalysisSetup.ReportType.Tornado)
            m_ReportPlacement = If(.ReportDestination = Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook, RiskExcelReportPlacement.NewWorkbook, RiskExcelReportPlacement.ActiveWorkbook)
        End With
    End Sub
End Class

#End Region

#Region "Risk"

''' <summary>
''' Access the properties and methods of @RISK.
''' </summary>
Public Class Risk

    ''' <summary>
    ''' Several automatic constants share -1, so a -1 only has its automatic meaning for the
    ''' parameter that receives it.
    ''' </summary>
    Public Const RiskAllSimulations As Integer = -1
    Public Const RiskAutoNumIterations As Integer = -1
    Public Const RiskAutoNumCPUs As Integer = -1
    Public Const RiskOptimizerAutoNumCPUs As Integer = -1
    Public Const RiskAutomaticSeed As Integer = -1
    ''' <summary>
    ''' RiskAutoBaseValue and RiskNaN are both 1.01E+300, so the value alone cannot tell them
    ''' apart.
    ''' </summary>
    Public Const RiskAutoBaseValue As Double = 1.01E+300
    Public Const RiskAutoNumChiSqBins As Integer = -1
    Public Const RiskAutoNumHistogramBins As Integer = -1
    Public Const RiskAutomaticText As String = "{DEFAULT}"
    Public Const RiskNaN As Double = 1.01E+300
    ''' <summary>
    ''' The infinities are finite sentinels of magnitude 1.0E+300, not Double.NegativeInfinity
    ''' or Double.PositiveInfinity, so Double.IsInfinity returns False for them.
    ''' </summary>
    Public Const RiskNegativeInfinity As Double = -1.0E+300
    Public Const RiskPositiveInfinity As Double = 1.0E+300

    'This sub is necessary for COM automation to work properly
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ' This attribute causes these procs to be available to managed clients only
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    ' This attribute causes these procs to be available to managed clients only
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public Shared Sub Initialize()
        ' The default-domain rule is enforced only while g_XDKRoot is Nothing. Once the root
        ' exists, Initialize succeeds from any domain.
        If g_XDKRoot Is Nothing AndAlso Not System.AppDomain.CurrentDomain.IsDefaultAppDomain() Then
            Throw New PalException("The XDK must be called from the default application domain. In particular, it couldn't be called from any add-in written in VSTO.")
        End If

        ' .NET callers start with zero-based indexes and IEEE doubles, and calling Initialize
        ' again restores both.
        g_BaseIndex = 0
        g_UseIEEEDoubles = True
        g_InitializedForDotNet = True
    End Sub

    ''' <summary>
    ''' Every Shared member below calls this first, so none of them runs until Initialize has
    ''' set g_InitializedForDotNet.
    ''' </summary>
    Private Shared Sub CheckDotNetInitialization()
        If Not g_InitializedForDotNet Then
            Throw New PalException("The Risk.Initialize method must be called before calling other @RISK XDK methods.")
        End If
    End Sub

    ''' <summary>
    ''' Use this object to control every aspect of the @RISK model.
    ''' </summary>
    ''' <value>A RiskModel object</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Model() As RiskModel
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.Model
        End Get
    End Property

    ''' <summary>
    ''' Use this object to read from and write to the preferences.
    ''' </summary>
    ''' <value>A RiskPreferences object</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Preferences() As RiskPreferences
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.Preferences
        End Get
    End Property


    ''' <summary>
    ''' Use this object to control the simulation.
    ''' </summary>
    ''' <value>A RiskSimulation object</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Simulation() As RiskSimulation
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.Simulation
        End Get
    End Property

    ''' <summary>
    ''' Use this object to control the optimization.
    ''' </summary>
    ''' <value>A RiskOptimzation object</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Optimization() As RiskOptimization
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.Optimization
        End Get
    End Property

    ''' <summary>
    ''' Use this object to access the distribution fitting definitions.
    ''' </summary>
    ''' <value>A RiskFitDefinitions object</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Fits() As RiskFitDefinitions
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.Fits
        End Get
    End Property

    ''' <summary>
    ''' Use this object to access the product information.
    ''' </summary>
    ''' <value>A RiskProductInformation object</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ProductInformation() As RiskProductInformation
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.ProductInformation
        End Get
    End Property

    ''' <summary>
    ''' The application object for Excel.
    ''' </summary>
    ''' <value>An application object</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ExcelApplication() As Microsoft.Office.Interop.Excel.Application
        Get
            CheckDotNetInitialization()
            Return g_Context.ExcelApplication
        End Get
    End Property

    ''' <summary>
    ''' The workbook that contains the @RISK add-in.
    ''' </summary>
    ''' <value>A workbook object</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Addin() As Microsoft.Office.Interop.Excel.Workbook
        Get
            CheckDotNetInitialization()
            Return g_Context.AddinWorkbook
        End Get
    End Property

    ''' <summary>
    ''' If DisplayAlerts is True, display one or more alerts during the XDK operation.
    ''' </summary>
    ''' <value>A Boolean</value>
    ''' <remarks></remarks>
    Public Shared Property DisplayAlerts() As Boolean
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.DisplayAlerts
        End Get
        Set(ByVal p_DisplayAlerts As Boolean)
            CheckDotNetInitialization()
            g_XDKRoot.DisplayAlerts = p_DisplayAlerts
        End Set
    End Property


    ''' <summary>
    ''' Specifies whether collections are 0 based (BaseIndex = 0) or 1 based (BaseIndex = 1).
    ''' </summary>
    ''' <value>0 to use 0 based indexes; 1 to use 1 based indexes</value>
    ''' <remarks></remarks>
    Public Shared Property BaseIndex() As Integer
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.BaseIndex
        End Get
        Set(ByVal p_Value As Integer)
            CheckDotNetInitialization()
            g_XDKRoot.BaseIndex = p_Value
        End Set
    End Property

    Public Shared Property UseIEEEDoubles() As Boolean
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.UseIEEEDoubles
        End Get
        Set(ByVal p_Value As Boolean)
            CheckDotNetInitialization()
            g_XDKRoot.UseIEEEDoubles = p_Value
        End Set
    End Property

    ''' <summary>
    ''' Use user preferences functionality in the XDK.
    ''' </summary>
    ''' <value>True to use user preferences files in the XDK. XDK programs then use the same followers as the user has.</value>
    ''' <remarks></remarks>
    Public Shared Property ApplyUserPreferencesToXDK() As Boolean
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.ApplyUserPreferencesToXDK
        End Get
        Set(ByVal p_Value As Boolean)
            CheckDotNetInitialization()
            g_XDKRoot.ApplyUserPreferencesToXDK = p_Value
        End Set
    End Property

    ''' <summary>
    ''' Hides or the displays the @RISK user interface.
    ''' </summary>
    ''' <value>True to hide the interface; False to make it visible</value>
    ''' <remarks></remarks>
    Public Shared Property InterfaceHidden() As Boolean
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.InterfaceHidden
        End Get
        Set(ByVal p_Hide As Boolean)
            CheckDotNetInitialization()
            g_XDKRoot.InterfaceHidden = p_Hide
        End Set
    End Property

    ''' <summary>
    ''' How the @RISK user interface is currently being displayed.
    ''' </summary>
    ''' <value>A RiskInterfaceMode constant</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property InterfaceMode() As RiskInterfaceMode
        Get
            CheckDotNetInitialization()
            Return g_XDKRoot.InterfaceMode
        End Get
    End Property

    ''' <summary>
    ''' Writes @RISK information to the workbook to prepare it for simulation.
    '''  You must use this method when you have built a model programmatically 
    ''' and appended it to the workbook. It does not need to be called when 
    '''  the workbook has already been prepared for simulation.
    ''' </summary>
    ''' <param name="p_Workbook">The workbook to write the information to</param>
    ''' <param name="p_SimDataLocation">Where to save the results when a simulation is run</param>
    ''' <param name="p_ExternalFilePath">If SimDataLocation is RiskResultsStorage.External, specify the file 
    ''' path here (this does not set the file path in the RISK Simulation Settings dialog).</param>
    ''' <remarks>This method does not make the workbook visible.</remarks>
    Public Overloads Shared Sub WriteWorkbookInformation(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, _
                                    ByVal p_SimDataLocation As RiskResultsStorage, _
                                    Optional ByVal p_ExternalFilePath As String = Nothing)
        CheckDotNetInitialization()
        ' The storage choice is checked by CheckEnumeration before reaching the root. The path
        ' is passed on as given and may be Nothing.
        g_XDKRoot.WriteWorkbookInformation(p_Workbook, _
                CheckEnumeration.ResultsStorage(p_SimDataLocation, "SimDataLocation"), _
                p_ExternalFilePath)
    End Sub

    ''' <summary>
    ''' Unloads the @RISK add-in.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub UnloadAddin()
        CheckDotNetInitialization()
        g_XDKRoot.UnloadAddin()
    End Sub

    ''' <summary>
    ''' Samples any valid calculated Excel expression. For example, Sample("=RAND()")
    ''' </summary>
    ''' <param name="p_Expression">A string specifying the expression to sample</param>
    ''' <param name="p_ExpressionIsLocalFormat">Determines what language the expression is in. Set to True for local language; False for American English (the default)</param>
    ''' <param name="p_ContextWorksheet">The worksheet in which to resolve the expression</param>
    ''' <returns>The sample</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function Sample(ByVal p_Expression As String, _
                Optional ByVal p_ExpressionIsLocalFormat As Boolean = False, _
                Optional ByVal p_ContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing) As Double
        CheckDotNetInitialization()
        Return g_XDKRoot.Sample(p_Expression, p_ExpressionIsLocalFormat, p_ContextWorksheet)
    End Function


    ''' <summary>
    ''' Samples a calculated Excel expression multiple times and returns an array. 
    ''' For example, SampleArray("=RAND()", 100).
    ''' </summary>
    ''' <param name="p_Expression">A string specifying the expression to sample</param>
    ''' <param name="p_NumSamples">The number of samples to take</param>
    ''' <param name="p_ExpressionIsLocalFormat">Determines what language the expression is in. Set to True for local language; False for American English (the default)</param>
    ''' <param name="p_ContextWorksheet">The worksheet in which to resolve the expression</param>
    ''' <returns>The array of samples</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function SampleArray(ByVal p_Expression As String, _
                        ByVal p_NumSamples As Integer, _
                        Optional ByVal p_ExpressionIsLocalFormat As Boolean = False, _
                        Optional ByVal p_ContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing) As Double()
        CheckDotNetInitialization()
        Return g_XDKRoot.SampleArray_Internal(p_Expression, p_NumSamples, p_ExpressionIsLocalFormat, p_ContextWorksheet)
    End Function


    ''' <summary>
    ''' Refresh the interface so that it shows the current state of the analysis. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub RefreshUI()
        CheckDotNetInitialization()
        g_XDKRoot.RefreshUI()
    End Sub

End Class

#End Region

#Region "RiskConstants"

''' <summary>
''' This class is used to get values of constants defined by the XDK.
''' </summary>
''' <remarks>
''' From VBA, you should be able to access these constants just by name. If you try to use
''' them from C# or other .NET programming languages, this class seems to be necessary.
''' </remarks>
<System.Runtime.InteropServices.ComVisible(True), _
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
Public Class RiskConstants
    ''' <summary>
    ''' Friend, so instances can only be created inside this assembly.
    ''' </summary>
    Friend Sub New()
    End Sub

    'This sub is necessary for COM automation to work properly
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ' This attribute causes these procs to be available to managed clients only
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    ' This attribute causes these procs to be available to managed clients only
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    ''' Each property returns the matching Risk constant, so the two can never disagree. A
    ''' constant added to Risk is not reachable through this class until a property is added
    ''' here.
    ''' </summary>
    Public ReadOnly Property RiskAllSimulations() As Integer
        Get
            Return Risk.RiskAllSimulations
        End Get
    End Property

    Public ReadOnly Property RiskAutoNumIterations() As Integer
        Get
            Return Risk.RiskAutoNumIterations
        End Get
    End Property

    Public ReadOnly Property RiskAutoNumCPUs() As Integer
        Get
            Return Risk.RiskAutoNumCPUs
        End Get
    End Property

    Public ReadOnly Property RiskAutomaticSeed() As Integer
        Get
            Return Risk.RiskAutomaticSeed
        End Get
    End Property

    Public ReadOnly Property RiskAutoBaseValue() As Double
        Get
            Return Risk.RiskAutoBaseValue
        End Get
    End Property

    Public ReadOnly Property RiskAutoNumChiSqBins() As Integer
        Get
            Return Risk.RiskAutoNumChiSqBins
        End Get
    End Property

    Public ReadOnly Property RiskAutoNumHistogramBins() As Integer
        Get
            Return Risk.RiskAutoNumHistogramBins
        End Get
    End Property

    Public ReadOnly Property RiskAutomaticText() As String
        Get
            Return Risk.RiskAutomaticText
        End Get
    End Property

    Public ReadOnly Property RiskNaN() As Double
        Get
            Return Risk.RiskNaN
        End Get
    End Property

    Public ReadOnly Property RiskNegativeInfinity() As Double
        Get
            Return Risk.RiskNegativeInfinity
        End Get
    End Property

    Public ReadOnly Property RiskOptimizerAutoNumCPUs() As Integer
        Get
            Return Risk.RiskOptimizerAutoNumCPUs
        End Get
    End Property

    Public ReadOnly Property RiskPositiveInfinity() As Double
        Get
            Return Risk.RiskPositiveInfinity
        End Get
    End Property
End Class

#End Region

#Region "Fit Defintions"

''' <summary>
''' A collection of fit definitions.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True), _
        System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskFitDefinitions
    Implements System.Collections.Generic.IEnumerable(Of RiskFitDefinition)

    ''' <summary>
    ''' Wrappers for the known fit definitions. Only UpdateCollection replaces this, and it
    ''' disposes wrappers dropped from it.
    ''' </summary>
    Private m_Fits As New System.Collections.ObjectModel.Collection(Of RiskFitDefinition)

    ''' <summary>
    ''' Rebuilds m_Fits on every Count, Item, enumeration and Add, so the wrappers follow
    ''' definitions added or deleted elsewhere. An existing wrapper is reused while it still
    ''' points at a live definition, so callers keep the same object across calls. Cost grows
    ''' with the square of the count: with 200 definitions, the linear searches take on the
    ''' order of 20,000 comparisons per refresh.
    ''' </summary>
    Private Sub UpdateCollection()
        'Ensure no dead fit definitions lingering in the collection
        g_Context.KnownWorkbooks.RemoveDeadFitDefinitions()

        'This routine builds our local collection by getting references to the fit definitions knownWorkbooks.FitDefinitions
        'This implies that deleted fit definitions will automatically get removed because they will no longer be in the knownWorkbooks.FitDefinitions collection.
        Dim NewCollection As New System.Collections.ObjectModel.Collection(Of RiskFitDefinition)
        ' The removals below work on a copy: a For Each over the list handed out earlier may still be running.
        m_Fits = New System.Collections.ObjectModel.Collection(Of RiskFitDefinition)(m_Fits.ToList())

        'Add any new items to NewCollection and set NewCollection(x).InnerFitDefinition to point to the appropriate one
        Dim InnerItem As FitDefinition
        ' The order returned here becomes the index order used by Item. An index can therefore
        ' point at a different definition after any definition is added or removed.
        For Each InnerItem In g_Context.KnownWorkbooks.GetAllFitDefinitions()
            'We have a fit definition in knownWorkbooks.FitDefinisions Is NewCollection already contain this fit definition
            Dim OuterItem As RiskFitDefinition = FindWrapperForItem(InnerItem)
            If OuterItem IsNot Nothing Then
                'We found a RiskFitDefinition in m_Fits that refers to InnerItem. Remove it from m_Fits and add it to NewCollection
                NewCollection.Add(OuterItem)
                ' Removing the match leaves in m_Fits only wrappers whose definition is gone,
                ' and it shortens later searches.
                m_Fits.Remove(OuterItem)
            Else
                'We didn't find a RiskFitDefinition in m_Fits that refers to InnerItem. Add it to NewCollection.
                NewCollection.Add(New RiskFitDefinition(InnerItem))
            End If
        Next

        'Dispose any remaining RiskFitDefinitions in m_Fits. We should not call Dispose on any of the items in NewCollection.
        Dim Item As RiskFitDefinition
        ' Only the leftover wrappers are disposed. Those moved into NewCollection are still
        ' handed out to callers.
        For Each Item In m_Fits
            Item.Dispose()
        Next

        ' The swap comes after disposal, so once this returns m_Fits never holds a disposed
        ' wrapper.
        m_Fits = NewCollection
    End Sub

    Private Function FindWrapperForItem(ByVal InnerItem As FitDefinition) As RiskFitDefinition
        Dim MyItem As RiskFitDefinition
        For Each MyItem In m_Fits
            ' Matches by reference with Is, so two distinct FitDefinition objects never share
            ' a wrapper even if they compare equal.
            If MyItem.InnerObject Is InnerItem Then Return MyItem
        Next
        Return Nothing
    End Function

    Friend Sub New()
    End Sub

    'This sub is necessary for COM automation to work properly
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ' This attribute causes these procs to be available to managed clients only
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    ' This attribute causes these procs to be available to managed clients only
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function


    ''' <summary>
    ''' Returns the number of fit definitions.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            UpdateCollection()
            Return m_Fits.Count
        End Get
    End Property

    Private Function GetEnumerator1() As System.Collections.Generic.IEnumerator(Of RiskFitDefinition) Implements System.Collections.Generic.IEnumerable(Of RiskFitDefinition).GetEnumerator
        UpdateCollection()
        ' Reading Count or Item, or calling Add, inside a For Each over this collection runs
        ' UpdateCollection, which swaps in a new list and leaves the one being enumerated as it was.
        Return m_Fits.GetEnumerator
    End Function

    Private Function GetEnumerator3() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        UpdateCollection()
        Return m_Fits.GetEnumerator
    End Function

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        UpdateCollection()
        Return m_Fits.GetEnumerator
    End Function

    ''' <summary>
    ''' Returns a RiskFitDefinition object.
    ''' </summary>
    ''' <param name="p_Index">The index of the fit definition to return (according to the setting of BaseIndex)
    ''' <para>For non-COM objects, you can specify the name of the fit definition (the active workbook is searched first).</para></param>
    ''' <value>A RiskFitDefinition object</value>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal p_Index As Object) As RiskFitDefinition
        Get
            UpdateCollection()

            ' A String argument is a name; anything else is treated as a number. Names are
            ' trimmed and compared case-insensitively. A match in the active workbook wins;
            ' otherwise the first match in collection order is returned, so the same name in
            ' two other workbooks resolves by that order.
            If TypeOf p_Index Is String Then
                'Ensure the name is not empty
                Dim Name As String = CStr(p_Index).Trim()
                ' A name made only of spaces trims to empty and is rejected here too.
                If String.IsNullOrEmpty(Name) Then Throw New ArgumentException("Name")

                'Look for a fit definition in the active workbook
                Dim ActiveWorkbook As Microsoft.Office.Interop.Excel.Workbook = g_Context.ExcelApplication.ActiveWorkbook
                Dim ItemToReturn As RiskFitDefinition
                For Each ItemToReturn In m_Fits
                    If ItemToReturn.ExcelWorkbook Is ActiveWorkbook AndAlso _
                      (StrComp(Name, ItemToReturn.Name, CompareMethod.Text) = 0) Then
                        Return ItemToReturn
                    End If
                Next

                'Now look for a fit definition in all workbooks
                For Each ItemToReturn In m_Fits
                    If StrComp(Name, ItemToReturn.Name, CompareMethod.Text) = 0 Then Return ItemToReturn
                Next

                'Didn't find it
                Throw New ArgumentException("Specified fit definition object does not exist.")
            Else
                ' The index is shifted by g_BaseIndex: with a base of 1, Item(1) returns
                ' m_Fits(0). CInt throws on a non-numeric value and rounds a fractional one,
                ' with halves going to the even integer. An index outside the range throws
                ' from the collection.
                Return m_Fits(CInt(p_Index) - g_BaseIndex)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Adds a fit definition to the collection.
    ''' </summary>
    ''' <param name="p_DataRange">The worksheet range containing the data to be fitted</param>
    ''' <param name="p_DataType">What type of data to fit</param>
    ''' <param name="p_Name">The name of the fit. This name is used when referring to this fit programatically. The default is "", which causes a default name to be generated of the form "Fit1"</param>
    ''' <value>A RiskFitDefinition object</value>
    ''' <remarks></remarks>
    Public Function Add(ByVal p_DataRange As Microsoft.Office.Interop.Excel.Range, _
                        ByVal p_DataType As RiskFitDataType, Optional ByVal p_Name As String = "") As RiskFitDefinition
        Return AddInternal(False, p_DataRange, p_DataType, p_Name)
    End Function


    ''' <summary>
    ''' Adds a batch fit definition to the collection.
    ''' </summary>
    ''' <param name="p_DataRange">The worksheet range containing the data to be fitted</param>
    ''' <param name="p_DataType">What type of data to fit</param>
    ''' <param name="p_Name">The name of the fit. This name is used when referring to this fit programatically. The default is "", which causes a default name to be generated of the form "Fit1"</param>
    ''' <value>A RiskFitDefinition object</value>
    ''' <remarks></remarks>
    Public Function AddBatch(ByVal p_DataRange As Microsoft.Office.Interop.Excel.Range, _
                        ByVal p_DataType As RiskFitDataType, Optional ByVal p_Name As String = "") As RiskFitDefinition
        Return AddInternal(True, p_DataRange, p_DataType, p_Name)
    End Function

    Private Function AddInternal(ByVal p_BatchFit As Boolean, ByVal p_DataRange As Microsoft.Office.Interop.Excel.Range, _
                        ByVal p_DataType As RiskFitDataType, Optional ByVal p_Name As String = "") As RiskFitDefinition
        ' Checked before ParentWorkbook reads the range.
        If p_DataRange Is Nothing Then Throw New ArgumentNullException("DataRange")
        Dim ParentWorkbook As Microsoft.Office.Interop.Excel.Workbook = Galvator.DT.XLUtil.XLRange.ParentWorkbook(p_DataRange)

        ' Blank or whitespace-only names become Nothing, so no name is assigned and the
        ' FitDefinition keeps its own. Other names are stored trimmed, so " Fit1 " and "Fit1"
        ' collide.
        If String.IsNullOrWhiteSpace(p_Name) Then p_Name = Nothing Else p_Name = p_Name.Trim

        If p_Name IsNot Nothing Then
            ' Duplicate names are checked only within the data's own workbook. The same name
            ' may exist in another workbook, which is why Item searches the active workbook
            ' first.
            If g_Context.KnownWorkbook(ParentWorkbook).FitDefinitionByName(p_Name) IsNot Nothing Then
                Throw New ArgumentException("A fit named '" & p_Name & "' already exists in workbook '" & ParentWorkbook.Name & "'.")
            End If
        End If

        Dim InnerObject As New FitDefinition(g_Context, p_BatchFit, ParentWorkbook, p_DataRange, False)
        ' The data type is checked before FitDefinitionAdd, so an invalid type throws without
        ' the definition being registered in the workbook.
        InnerObject.DataType = CType(CheckEnumeration.FitDataType(p_DataType, "DataType"), FitDataType)
        If p_Name IsNot Nothing Then InnerObject.Name = p_Name
        g_Context.KnownWorkbook(ParentWorkbook).FitDefinitionAdd(InnerObject)

        UpdateCollection()
        Return FindWrapperForItem(InnerObject)
    End Function
End Class

#End Region
