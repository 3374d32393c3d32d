' Holds two COM-visible settings objects for risk analyses. RiskAdvSensInputs keeps an ordered
' list of RiskAdvSensInput wrappers and converts them to and from
' AdvSensitivityAnalysisSetup.InputGroup objects. RiskStressAnalysis keeps the stress-analysis
' options and an output cell. It loads them from a workbook through StressAnalysisSetup, or falls
' back to defaults. ExportSettings copies them into a new StressAnalysisSetup, which is then
' either saved to a workbook or passed to AdvancedToolsCommands.RunStressAnalysis. Both of those
' paths run ValidateSettings first, so an output cell must be set before either can succeed.
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports Galvator.Risk.Main
Imports Galvator.Risk.Manager


<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskAdvSensInputs
	Implements IEnumerable(Of RiskAdvSensInput)

	''' <summary>
	''' List order is the external order: Item indexes into it and ToInternalObjects emits groups in
	''' this same sequence.
	''' </summary>
	Private m_Items As List(Of RiskAdvSensInput)

	Public Sub New()

		' Only the public constructor checks the licence; the Friend constructor used for internal
		' conversion skips it.
		Call CheckXDKLicense()

		m_Items = New List(Of RiskAdvSensInput)

	End Sub

	Friend Sub New(ByVal p_InternalInputGroups As IEnumerable(Of AdvSensitivityAnalysisSetup.InputGroup))

		' Wraps each internal group in its original order, so converting back with
		' ToInternalObjects yields the groups in the same order.
		m_Items = p_InternalInputGroups.Select(Function(g) New RiskAdvSensInput(g)).ToList()

	End Sub

	Public Overloads Sub Reserved(ByVal param8 As Integer)
	End Sub

	<System.Runtime.InteropServices.ComVisible(False)> _
	Public Overrides Function GetHashCode() As Integer
		Return MyBase.GetHashCode()
	End Function

	<System.Runtime.InteropServices.ComVisible(False)> _
	Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
		Return MyBase.Equals(obj)
	End Function

	Public ReadOnly Property Count() As Integer
		Get
			Return m_Items.Count
		End Get
	End Property

	Friend Function Remove(ByVal p_Item As RiskAdvSensInput) As Boolean
		Return m_Items.Remove(p_Item)
	End Function

	Private Function GetTypedEnumerator() As System.Collections.Generic.IEnumerator(Of RiskAdvSensInput) Implements System.Collections.Generic.IEnumerable(Of RiskAdvSensInput).GetEnumerator
		Return m_Items.GetEnumerator()
	End Function

	Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return m_Items.GetEnumerator()
	End Function

	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
	Public Function GetEnumerator() As IEnumerator
		Return m_Items.GetEnumerator()
	End Function

	Default Public ReadOnly Property Item(ByVal p_Index As Integer) As RiskAdvSensInput
		Get
			' Shifts the caller's index by g_BaseIndex; for example, if g_BaseIndex is 1, Item(1)
			' reads m_Items(0). An index outside the shifted range raises the List's out-of-range
			' exception.
			Return m_Items(p_Index - g_BaseIndex)
		End Get
	End Property

    ''' <summary>
    ''' Add an input specified by an input type and an optional reference cell or alternate name.
    ''' </summary>
    ''' <param name="p_InputType">Specifies the type of input to be added.</param>
    ''' <param name="p_InputReferenceCell">Specifies a reference cell for this input.</param>
    ''' <param name="p_AlternateName">Specifies a name that will be used in place of the name in the reference cell.</param>
    ''' <param name="p_DistributionFunctionPosition">Specifies a position in the reference cell's function.</param>
    ''' <returns>A RiskAdvSensInput object that represents the new input.</returns>
	Public Function Add(ByVal p_InputType As RiskAdvSensInputType, Optional ByVal p_InputReferenceCell As Range = Nothing, Optional ByVal p_AlternateName As String = Nothing, Optional ByVal p_DistributionFunctionPosition As Integer = 1) As RiskAdvSensInput
		Dim l_NewInput As New RiskAdvSensInput(p_InputType)
		' The input joins the collection before its reference is attached, so an exception from
		' AddInputReference leaves it in the list without a reference.
		m_Items.Add(l_NewInput)

		' The alternate name and function position are used only when a reference cell is given;
		' without a cell they are ignored.
		If Not (p_InputReferenceCell Is Nothing) Then
            l_NewInput.AddInputReference(p_InputReferenceCell, p_AlternateName, p_DistributionFunctionPosition)
		End If

		Return l_NewInput
	End Function

	Friend Function ToInternalObjects() As List(Of AdvSensitivityAnalysisSetup.InputGroup)
		Return m_Items.Select(Function(item) item.ToInternalObject()).ToList()
	End Function


End Class

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskStressAnalysis

	Private m_OutputCell As Range
	Private m_IncludeSummaryReport As Boolean
	Private m_IncludeBoxWhiskerPlot As Boolean
	Private m_IncludeQuickReport As Boolean
	Private m_IncludeComparisonGraphs As Boolean
	Private m_IncludeHistogramsAndCDFs As Boolean
	Private m_ReportPlacement As RiskExcelReportPlacement
	Private m_StressMultipleInputsSimulataneously As Boolean
    ''' <summary>
    ''' Starts as an empty collection; ImportSettings replaces the whole instance, so callers
    ''' holding the old Inputs object lose sight of later changes.
    ''' </summary>
    Private m_Inputs As New RiskStressInputs()

	''' <summary>
	''' A missing workbook, or a workbook with no stored settings, gives defaults. The setup
	''' constructor reports through l_SettingsImported whether settings were found, and only then
	''' are they copied in.
	''' </summary>
	Friend Sub New(ByVal p_SourceWorkbook As Workbook)
		If p_SourceWorkbook Is Nothing Then
			Call SetSettingsToDefaults()
		Else
			Dim l_SettingsImported As Boolean
			Dim l_SourceSettings As New StressAnalysisSetup(g_Context, p_SourceWorkbook, l_SettingsImported)

			If l_SettingsImported Then
				Call ImportSettings(l_SourceSettings)
			Else
                Call SetSettingsToDefaults()
			End If
		End If
	End Sub

	Public Overloads Sub Reserved(ByVal param8 As Integer)
	End Sub

	<System.Runtime.InteropServices.ComVisible(False)> _
	Public Overrides Function GetHashCode() As Integer
		Return MyBase.GetHashCode()
	End Function

	<System.Runtime.InteropServices.ComVisible(False)> _
	Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
		Return MyBase.Equals(obj)
	End Function

	''' <summary>
	''' m_Inputs is not touched here and keeps whatever collection it already holds. With no output
	''' cell, ValidateSettings throws until OutputCell is assigned.
	''' </summary>
	Private Sub SetSettingsToDefaults()
		m_OutputCell = Nothing
		m_StressMultipleInputsSimulataneously = False
		m_IncludeSummaryReport = True
		m_IncludeBoxWhiskerPlot = True
		m_IncludeQuickReport = False
		m_IncludeComparisonGraphs = True
		m_IncludeHistogramsAndCDFs = False
		m_ReportPlacement = RiskExcelReportPlacement.NewWorkbook
	End Sub

	Public Sub WriteSettingsToWorkbook(ByVal p_Workbook As Workbook)
		' Checks this object's own fields first. The setup's own Validate then runs after export,
		' before anything is saved.
		Call ValidateSettings()
		
		Dim l_DestinationSettings As New StressAnalysisSetup(g_Context)
		Call ExportSettings(l_DestinationSettings)
		l_DestinationSettings.Validate()
		l_DestinationSettings.SaveSettings(p_Workbook)
	End Sub

	Private Sub ValidateSettings()
		If m_OutputCell Is Nothing Then
			' An unset output cell is reported as a NullReferenceException whose message is
			' "OutputCell".
			Throw New NullReferenceException("OutputCell")
        End If

        ' Each stress input validates itself, and the first one that fails stops the loop with its
        ' exception.
        For Each l_Input As RiskStressInput In m_Inputs
            l_Input.Validate()
		Next
	End Sub

	Public Property OutputCell() As Range
		Get
			Return m_OutputCell
		End Get
		Set(ByVal value As Range)
			' Rejects any range spanning more than one cell. ImportSettings assigns m_OutputCell
			' directly, so this check does not apply to imported values.
			If Galvator.DT.XLUtil.XLRange.ContainsMultipleCells(value) Then
				Throw New ArgumentException("OutputCell must be a single cell.")
			End If
			m_OutputCell = value
		End Set
	End Property

	Public Property IncludeSummaryReport() As Boolean
		Get
			Return m_IncludeSummaryReport
		End Get
		Set(ByVal value As Boolean)
			m_IncludeSummaryReport = value
		End Set
	End Property

	Public Property IncludeBoxWhiskerPlot() As Boolean
		Get
			Return m_IncludeBoxWhiskerPlot
		End Get
		Set(ByVal value As Boolean)
			m_IncludeBoxWhiskerPlot = value
		End Set
	End Property

	Public Property IncludeQuickReport() As Boolean
		Get
			Return m_IncludeQuickReport
		End Get
		Set(ByVal value As Boolean)
			m_IncludeQuickReport = value
		End Set
	End Property

	Public Property IncludeComparisonGraphs() As Boolean
		Get
			Return m_IncludeComparisonGraphs
		End Get
		Set(ByVal value As Boolean)
			m_IncludeComparisonGraphs = value
		End Set
	End Property

	Public Property IncludeHistogramsAndCDFs() As Boolean
		Get
			Return m_IncludeHistogramsAndCDFs
		End Get
		Set(ByVal value As Boolean)
			m_IncludeHistogramsAndCDFs = value
		End Set
	End Property

	Public Property ReportPlacement() As RiskExcelReportPlacement
		Get
			Return m_ReportPlacement
		End Get
		Set(ByVal value As RiskExcelReportPlacement)
			m_ReportPlacement = value
		End Set
	End Property

	Public Property StressMultipleInputsSimulataneously() As Boolean
		Get
			Return m_StressMultipleInputsSimulataneously
		End Get
		Set(ByVal value As Boolean)
			m_StressMultipleInputsSimulataneously = value
		End Set
	End Property

	Public ReadOnly Property Inputs() As RiskStressInputs
		Get
			Return m_Inputs
		End Get
	End Property

	Public Sub RunAnalysis()
		Call ValidateSettings()

        Dim l_ToolSettings As New StressAnalysisSetup(g_Context)
		Call ExportSettings(l_ToolSettings)
        ' Builds a fresh setup from the current fields on each run, so changes made between runs
        ' take effect.
        Call AdvancedToolsCommands.RunStressAnalysis(l_ToolSettings, True, Nothing)
	End Sub

    Private Sub ExportSettings(ByVal p_Settings As StressAnalysisSetup)
        With p_Settings
            .CellToMonitor = Me.OutputCell
            .StressMultipleInputsSimultaneously = Me.StressMultipleInputsSimulataneously
            .Inputs = m_Inputs.ToInternalObjects()

            ' Clears every report flag before rebuilding the mask, so reports turned off since the
            ' last export are dropped.
            .IncludedReports = CType(0, StressAnalysisSetup.ReportType)

            If Me.IncludeSummaryReport Then
                ' A plain assignment works here because the mask is still zero. For example,
                ' Summary plus QuickReport gives SummaryReport Or QuickReport.
                .IncludedReports = StressAnalysisSetup.ReportType.SummaryReport
            End If

            If Me.IncludeBoxWhiskerPlot Then
                .IncludedReports = .IncludedReports Or StressAnalysisSetup.ReportType.BoxWhiskerPlot
            End If

            If Me.IncludeQuickReport Then
                .IncludedReports = .IncludedReports Or StressAnalysisSetup.ReportType.QuickReport
            End If

            If Me.IncludeComparisonGraphs Then
                .IncludedReports = .IncludedReports Or StressAnalysisSetup.ReportType.ComparisonGraphs
            End If

            If Me.IncludeHistogramsAndCDFs Then
                .IncludedReports = .IncludedReports Or StressAnalysisSetup.ReportType.HistogramsAndCDFs
            End If

            ' Any placement other than NewWorkbook maps to ActiveWorkbook.
            .ReportDestination = If(Me.ReportPlacement = RiskExcelReportPlacement.NewWorkbook, Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook, Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook)
        End With
    End Sub

	Private Sub ImportSettings(ByVal p_Settings As StressAnalysisSetup)
		With p_Settings
			m_OutputCell = .CellToMonitor
			m_StressMultipleInputsSimulataneously = .StressMultipleInputsSimultaneously
            ' The imported inputs replace the existing collection instead of merging with it.
            m_Inputs = New RiskStressInputs(.Inputs)

            ' Each Boolean is read back by masking a single bit. For example, a mask of
            ' SummaryReport Or BoxWhiskerPlot sets those two flags and clears the other three.
            m_IncludeSummaryReport = (.IncludedReports And StressAnalysisSetup.ReportType.SummaryReport) <> 0
            m_IncludeBoxWhiskerPlot = (.IncludedReports And StressAnalysisSetup.ReportType.BoxWhiskerPlot) <> 0
            m_IncludeQuickReport = (.IncludedReports And StressAnalysisSetup.ReportType.QuickReport) <> 0
            m_IncludeComparisonGraphs = (.IncludedReports And StressAnalysisSetup.ReportType.ComparisonGraphs) <> 0
            m_IncludeHistogramsAndCDFs = (.IncludedReports And StressAnalysisSetup.ReportType.HistogramsAndCDFs) <> 0

			' Any destination other than NewWorkbook becomes InWorkbookWithModel. Export followed
			' by import therefore keeps the NewWorkbook-or-not distinction.
			m_ReportPlacement = CType(If(.ReportDestination = Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook, RiskExcelReportPlacement.NewWorkbook, RiskExcelReportPlacement.InWorkbookWithModel), RiskExcelReportPlacement)
		End With
	End Sub


End Class
