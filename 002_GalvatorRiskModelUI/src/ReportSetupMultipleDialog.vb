Imports DevExpress.Utils.Menu
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' Several Risk reports made in one go: which report types are included (each with its own options, edited in the
''' single report setup dialog the controller opens), and where the reports go.
''' </summary>
Public Class ReportSetupMultipleDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IReportSetupMultipleDialog

    ''' <summary>The report types offered, one row each, and the setup flag that includes each in the multiple report.</summary>
    Friend Shared ReadOnly ReportTypes As ReportType() = {ReportType.OutputsV8, ReportType.InputsV8, ReportType.SummaryStatisticsV8,
        ReportType.DetailedStatisticsV8, ReportType.SensitivitiesV8, ReportType.ScenariosV8, ReportType.TemplateSheetV8, ReportType.SimulationData}
    ''' <summary>
    ''' The combo lists these in array order, so combo index i stands for element i. Index 0, Excel,
    ''' is the only destination for which UpdateDialog enables the workbook choice.
    ''' </summary>
    Private Shared ReadOnly s_Destinations As ReportDestinationType() = {ReportDestinationType.Excel, ReportDestinationType.PDF, ReportDestinationType.Print}
    ''' <summary>
    ''' Kept in the same order as the workbook combo's items, so a combo index maps straight to a
    ''' workbook type.
    ''' </summary>
    Private Shared ReadOnly s_Workbooks As ReportExcelWorkbookType() = {ReportExcelWorkbookType.NewWorkbook, ReportExcelWorkbookType.ActiveWorkbook}

    Private m_Context As RiskContext
    Private m_SimulationResults As SimulationResults
    ''' <summary>
    ''' Set by SetDialogState; the options and defaults commands act on this same object.
    ''' </summary>
    Private m_Settings As ReportSetup
    ' Range text the options dialog handed back, by report type.
    Private ReadOnly m_RangeTexts As New Dictionary(Of ReportType, String)

    Public Event ShowReportOptions(p_ReportType As ReportType, ByRef p_Settings As ReportSetup, p_SimulationResults As SimulationResults) Implements IReportSetupMultipleDialog.ShowReportOptions
    Public Event ResetSettingsToDefault(settings As ReportSetup) Implements IReportSetupMultipleDialog.ResetSettingsToDefault
    Public Event SetSettingsToDefault(settings As ReportSetup) Implements IReportSetupMultipleDialog.SetSettingsToDefault

    Public Sub New(ByVal p_SimulationResults As SimulationResults, ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        m_SimulationResults = p_SimulationResults
        InitializeComponent()
        ' Check box, options button and range label at index i all belong to ReportTypes(i). The
        ' type is copied into a local declared inside the loop so that each button's handler keeps
        ' its own type.
        For l_Index = 0 To ReportTypes.Length - 1
            PalTLPCheckReports(l_Index).Properties.Caption = p_Context.EnumString(ReportTypes(l_Index))
            AddHandler PalTLPCheckReports(l_Index).CheckedChanged, Sub() UpdateDialog()
            Dim l_Type = ReportTypes(l_Index)
            AddHandler DXButtonOptions(l_Index).Click, Sub() OnOptionsClick(l_Type)
        Next
        For Each l_Destination In s_Destinations
            DXComboDestination.Properties.Items.Add(p_Context.EnumString(l_Destination))
        Next
        For Each l_Workbook In s_Workbooks
            DXComboWorkbook.Properties.Items.Add(p_Context.EnumString(l_Workbook))
        Next
        Dim l_Menu As New DXPopupMenu()
        ' The first item copies the dialog's choices into the settings before raising
        ' SetSettingsToDefault; the second raises ResetSettingsToDefault with the settings as they
        ' stand.
        l_Menu.Items.Add(New DXMenuItem(p_Context.CommonString(CommonString.SetAsDefaults), Sub() OnDefaultsClick(True)))
        l_Menu.Items.Add(New DXMenuItem(p_Context.CommonString(CommonString.ResetToDefaults), Sub() OnDefaultsClick(False)))
        InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings, l_Menu)
    End Sub

    Public Sub SetDialogState(p_Settings As ReportSetup) Implements IReportSetupMultipleDialog.SetDialogState
        m_Settings = p_Settings
        For l_Index = 0 To ReportTypes.Length - 1
            PalTLPCheckReports(l_Index).Checked = IncludesReport(p_Settings, ReportTypes(l_Index))
        Next
        ' A setting that is not offered gives an IndexOf of -1, so the first entry is shown
        ' instead.
        DXComboDestination.SelectedIndex = Math.Max(0, Array.IndexOf(s_Destinations, p_Settings.ReportDestination))
        DXComboWorkbook.SelectedIndex = Math.Max(0, Array.IndexOf(s_Workbooks, p_Settings.ReportWhichExcelWorkbook))
        UpdateDialog()
    End Sub

    Public Sub GetDialogState(p_Settings As ReportSetup) Implements IReportSetupMultipleDialog.GetDialogState
        For l_Index = 0 To ReportTypes.Length - 1
            IncludeReport(p_Settings, ReportTypes(l_Index), PalTLPCheckReports(l_Index).Checked)
        Next
        ' With nothing selected (-1), the first destination and the first workbook are written.
        p_Settings.ReportDestination = s_Destinations(Math.Max(0, DXComboDestination.SelectedIndex))
        p_Settings.ReportWhichExcelWorkbook = s_Workbooks(Math.Max(0, DXComboWorkbook.SelectedIndex))
    End Sub

    ''' <summary>
    ''' The range text is kept by report type and shown in that report's label on the next
    ''' UpdateDialog.
    ''' </summary>
    Public Sub UpdateReportRangeReferences(p_ReportType As ReportType, p_ReportSettings As ReportSetup, p_ExcelSelectedRange As String) Implements IReportSetupMultipleDialog.UpdateReportRangeReferences
        m_RangeTexts(p_ReportType) = p_ExcelSelectedRange
        UpdateDialog()
    End Sub

    ''' <summary>At least one report must be included.</summary>
    Friend Function ValidateDialog() As Boolean
        ' True as soon as any report's check box is ticked. Otherwise the error is shown and the
        ' dialog stays open.
        If PalTLPCheckReports.Any(Function(c) c.Checked) Then Return True
        m_Context.DisplayFormError(Me, "Select at least one report.")
        Return False
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>The options of one report are edited on the setup itself, after the choices made here are kept in it.</summary>
    Private Sub OnOptionsClick(p_ReportType As ReportType)
        ' The dialog's current choices are written into the settings first, so the options handler
        ' works on what is shown rather than on stale values.
        GetDialogState(m_Settings)
        RaiseEvent ShowReportOptions(p_ReportType, m_Settings, m_SimulationResults)
    End Sub

    Private Sub OnDefaultsClick(p_SetAsDefaults As Boolean)
        If p_SetAsDefaults Then
            GetDialogState(m_Settings)
            RaiseEvent SetSettingsToDefault(m_Settings)
        Else
            ' The dialog's choices are not copied in first, so the reset starts from the settings
            ' as last stored.
            RaiseEvent ResetSettingsToDefault(m_Settings)
        End If
    End Sub

    ''' <summary>A report's options and range show only while it is included; the workbook only for Excel reports.</summary>
    Private Sub UpdateDialog()
        For l_Index = 0 To ReportTypes.Length - 1
            Dim l_Text As String = Nothing
            ' A type with no range text yet shows an empty label.
            m_RangeTexts.TryGetValue(ReportTypes(l_Index), l_Text)
            PalTLPLabelRanges(l_Index).Text = If(l_Text, "")
            PalTLPLabelRanges(l_Index).Enabled = PalTLPCheckReports(l_Index).Checked
            DXButtonOptions(l_Index).Enabled = PalTLPCheckReports(l_Index).Checked
        Next
        ' Enabled for Excel (index 0) and also while nothing is selected (-1), which
        ' GetDialogState also treats as Excel.
        DXComboWorkbook.Enabled = (DXComboDestination.SelectedIndex <= 0)
    End Sub

    Private Sub DXComboDestination_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboDestination.SelectedIndexChanged
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Each type reads one Multi flag. Any type not named here, including SimulationData, reads
    ''' MultiSimulationData.
    ''' </summary>
    Friend Shared Function IncludesReport(p_Settings As ReportSetup, p_ReportType As ReportType) As Boolean
        With p_Settings
            Select Case p_ReportType
                Case ReportType.OutputsV8 : Return .MultiOutputReports
                Case ReportType.InputsV8 : Return .MultiInputReports
                Case ReportType.SummaryStatisticsV8 : Return .MultiSummaryOutputResults
                Case ReportType.DetailedStatisticsV8 : Return .MultiDetailedStatistics
                Case ReportType.SensitivitiesV8 : Return .MultiSensitivities
                Case ReportType.ScenariosV8 : Return .MultiScenarios
                Case ReportType.TemplateSheetV8 : Return .MultiTemplate
                Case Else : Return .MultiSimulationData
            End Select
        End With
    End Function

    ''' <summary>
    ''' The mirror of IncludesReport: a type not named here writes MultiSimulationData.
    ''' </summary>
    Private Shared Sub IncludeReport(p_Settings As ReportSetup, p_ReportType As ReportType, p_Include As Boolean)
        With p_Settings
            Select Case p_ReportType
                Case ReportType.OutputsV8 : .MultiOutputReports = p_Include
                Case ReportType.InputsV8 : .MultiInputReports = p_Include
                Case ReportType.SummaryStatisticsV8 : .MultiSummaryOutputResults = p_Include
                Case ReportType.DetailedStatisticsV8 : .MultiDetailedStatistics = p_Include
                Case ReportType.SensitivitiesV8 : .MultiSensitivities = p_Include
                Case ReportType.ScenariosV8 : .MultiScenarios = p_Include
                Case ReportType.TemplateSheetV8 : .MultiTemplate = p_Include
                Case Else : .MultiSimulationData = p_Include
            End Select
        End With
    End Sub

End Class
