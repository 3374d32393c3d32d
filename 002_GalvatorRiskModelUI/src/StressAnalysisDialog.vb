' Edits a stress-analysis setup: the cell to monitor, an ordered list of input groups shown in a
' grouped unbound grid, whether multiple inputs are stressed separately or together, which reports
' to include and where to send them. SetDialogState copies a setup into m_Groups and flattens it
' into m_GridRecords, and the grid pulls every cell value from those lists through
' CustomUnboundColumnData. Adding or editing a group raises an event whose handler returns the
' group by reference, and GetDialogState builds a new setup back from the lists and controls.
' Every change to either list must sit between GridInputs_BeginDataUpdate and
' GridInputs_EndDataUpdate, which save and restore collapsed groups. m_PreventEvents keeps control
' events from re-entering while state is being written.
Imports DT = Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Columns
Imports System.ComponentModel
Imports Galvator.Risk.MainUI
Imports DTReporting = Galvator.DT.Reporting

Partial Public Class StressAnalysisDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IStressAnalysisDialog

    ''' <summary>
    ''' One grid row, pairing a group with one of its single inputs. A group with no single inputs
    ''' gets one record whose Input is Nothing, so the group still appears as a group row.
    ''' </summary>
    Public Class GridInputRecord
        Public Property Group As StressAnalysisSetup.InputGroup
        Public Property Input As StressAnalysisSetup.AnalysisInput
        Sub New(p_Group As StressAnalysisSetup.InputGroup, p_Input As StressAnalysisSetup.AnalysisInput)
            Group = p_Group
            Input = p_Input
        End Sub
    End Class

    ''' <summary>
    ''' Field names for the unbound columns, used both to create them and to pick the value in
    ''' CustomUnboundColumnData.
    ''' </summary>
    Const COLUMN_GROUP = "Group"
    Const COLUMN_ENABLE = "Enable"
    Const COLUMN_LOCATION = "Location"
    Const COLUMN_NAME = "Name"
    Const COLUMN_CURRENTFORMULA = "CurrentFormula"

#Region "Events"
    ''' <summary>
    ''' Starts True so that control events raised while the constructor fills controls are ignored,
    ''' until the constructor's last line sets it to False.
    ''' </summary>
    Private m_PreventEvents As Boolean = True

    ''' <summary>
    ''' Stays 0 until OK or Save and Exit passes validation; the caller reads it through
    ''' ActionToPerform.
    ''' </summary>
    Private m_ActionToPerform As IStressAnalysisDialog.Action = 0
    ''' <summary>
    ''' Flat row list whose positions are the grid's list-source row indices. Display order comes
    ''' from the Group column, not from the list order, so new records can be appended at the end.
    ''' </summary>
    Private m_GridRecords As List(Of GridInputRecord)
    ''' <summary>
    ''' Order defines the group order, because a group's index here is the grid's grouping key.
    ''' Records are tied to groups by reference identity (Is), not by equality.
    ''' </summary>
    Private m_Groups As List(Of StressAnalysisSetup.InputGroup)

    ''' <summary>
    ''' The handler sets the ByRef argument to the new group; if it is left Nothing, the add is
    ''' cancelled.
    ''' </summary>
    Private Event AddInputGroup(ByRef p_InputGroup As StressAnalysisSetup.InputGroup) Implements IStressAnalysisDialog.AddInputGroup
    ''' <summary>
    ''' The handler receives the focused group and may replace it; setting it to Nothing cancels the
    ''' edit.
    ''' </summary>
    Private Event EditInputGroup(ByRef p_InputGroup As StressAnalysisSetup.InputGroup) Implements IStressAnalysisDialog.EditInputGroup

    ''' <summary>
    ''' Raised from a click on the cell box; the args carry the range manager so the handler can
    ''' write the chosen range back.
    ''' </summary>
    Private Event DisplayExcelRangeSelector(e As ExcelRangeSelectorEventArgs) Implements IStressAnalysisDialog.DisplayExcelRangeSelector

    ''' <summary>
    ''' Raised by UpdateDialog with the parsed cell, or with Nothing when the text does not
    ''' validate.
    ''' </summary>
    Private Event UpdateCallout(p_Range As Microsoft.Office.Interop.Excel.Range) Implements IStressAnalysisDialog.UpdateCallout
    ''' <summary>
    ''' Casts the base context back to RiskContext, which holds because the constructor only accepts
    ''' a RiskContext.
    ''' </summary>
    Private Shadows ReadOnly Property Context As RiskContext
        Get
            Return CType(MyBase.Context, RiskContext)
        End Get
    End Property

    Private ReadOnly Property ActionToPerform() As IStressAnalysisDialog.Action Implements IStressAnalysisDialog.ActionToPerform
        Get
            Return m_ActionToPerform
        End Get
    End Property
#End Region

    Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)

        Me.InitializeComponent()

        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetTabCaptions(PalTabMain, Nothing)

        Localizer.SetControlText(DXGroupCellToMonitor, Nothing, Nothing, Nothing, Nothing, Nothing) 'Cell to Monitor
        Localizer.SetControlText(DXLabelCellToMonitor, Nothing, Nothing, Nothing, Nothing, Nothing) 'Cell
        Me.ExcelTextCellToMonitor.Manager.ConfigureForExcelRangeSupport(Context, DXLabelCellToMonitor, True, False, False, True, 1, 1, False, False)

        Localizer.SetControlText(DXGroupInputs, Nothing, Nothing, Nothing, Nothing, Nothing) 'Inputs

        ' Both lists must exist before the grid is attached, since the unbound-data handler and
        ' UpdateDialog read m_GridRecords.Count.
        Me.m_GridRecords = New List(Of GridInputRecord)
        Me.m_Groups = New List(Of StressAnalysisSetup.InputGroup)
        ApplyDefaultsGridInputs()

        InitializeSimpleButton(DXButtonInputGroupAdd, SVGButtonImage.AddButton16x16, Localizer.ControlToolTip(DXButtonInputGroupAdd, Nothing, Nothing, Nothing, Nothing))
        InitializeSimpleButton(DXButtonInputGroupEdit, SVGButtonImage.EditButton16x16, Localizer.ControlToolTip(DXButtonInputGroupEdit, Nothing, Nothing, Nothing, Nothing))
        InitializeSimpleButton(DXButtonInputGroupDelete, SVGButtonImage.DeleteButton16x16, Localizer.ControlToolTip(DXButtonInputGroupDelete, Nothing, Nothing, Nothing, Nothing))
        InitializeSimpleButton(DXButtonInputGroupUp, SVGButtonImage.MoveUpButton16x16, Localizer.ControlToolTip(DXButtonInputGroupUp, Nothing, Nothing, Nothing, Nothing))
        InitializeSimpleButton(DXButtonInputGroupDown, SVGButtonImage.MoveDownButton16x16, Localizer.ControlToolTip(DXButtonInputGroupDown, Nothing, Nothing, Nothing, Nothing))

        Localizer.SetControlText(DXGroupMultipleInputs, Nothing, Nothing, Nothing, Nothing, Nothing) 'Multiple Inputs
        ' Index 0 means stress separately and index 1 means together; SetDialogState and
        ' GetDialogState rely on this order.
        Localizer.SetRadioButtonItems(PalRadioGroupStressInputsSimulataneously, {"StressSeparately", "StressTogether"})

        Localizer.SetControlText(DXGroupReports, Nothing, Nothing, Nothing, Nothing, Nothing) 'Reports
        Localizer.SetControlText(DXCheckIncludeSummaryReport, Nothing, Nothing, Nothing, Nothing, Nothing) 'Include Summary Report
        Localizer.SetControlText(DXCheckIncludeBoxWhiskerPlot, Nothing, Nothing, Nothing, Nothing, Nothing) 'Include Box-Whisker Plot
        Localizer.SetControlText(DXCheckIncludeQuickReport, Nothing, Nothing, Nothing, Nothing, Nothing) 'Include Compact Report
        Localizer.SetControlText(DXCheckIncludeComparisonGraphs, Nothing, Nothing, Nothing, Nothing, Nothing) 'Include Comparison Graphs
        Localizer.SetControlText(DXCheckIncludeHistogramsAndCDFs, Nothing, Nothing, Nothing, Nothing, Nothing) 'Include Histograms and CDFs
        Localizer.SetControlText(DXLabelReportDestination, Nothing, Nothing, Nothing, Nothing, Nothing) 'Report Destination
        ' Only two destinations are offered. NewWorkbook is the default until SetDialogState
        ' overwrites it.
        Me.PalEnumComboReportDestination.ConfigureLocalizedEnumItems(Context, New Object() {DTReporting.ReportExcelWorkbookType.ActiveWorkbook, _
                                                            DTReporting.ReportExcelWorkbookType.NewWorkbook})
        Me.PalEnumComboReportDestination.SelectedEnum = DTReporting.ReportExcelWorkbookType.NewWorkbook

        Localizer.SetAlternateButtonOKText(Nothing, Nothing, Nothing, Nothing) 'Save and &Exit
        Localizer.SetControlText(DXButtonSaveExit, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Control events are handled from here on.
        m_PreventEvents = False
    End Sub

    ''' <summary>
    ''' Resizes columns once the form is visible, using the same call GridInputs_EndDataUpdate makes
    ''' when asked to update widths.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        DXGridUtil.ApplyBestFit(Me.DXGridViewInputs, GridBestFitMode.Fast, -1, COLUMN_CURRENTFORMULA, 0, 300)
    End Sub


#Region "Grid Inputs"

#Region "General Stuff"
    Private Sub ApplyDefaultsGridInputs()
        DXGridUtil.ApplyGridViewDefaults(Me.DXGridViewInputs, True, False, False)
        Me.DXGridViewInputs.OptionsBehavior.EditorShowMode = EditorShowMode.Click
        Me.DXGridViewInputs.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect

        ' Creates one unbound column whose field name is the internal name and whose header is
        ' localized from that same name.
        Dim l_AddColumn = Function(p_InternalName As String, p_UnboundType As DevExpress.Data.UnboundColumnType, p_AllowEdit As Boolean, p_CellHorzAlignment As HorzAlignment) _
                                         DXGridUtil.AddUnboundGridColumn(DXGridViewInputs, p_InternalName, Localizer.GridColumnHeader(Me.DXGridInputs, p_InternalName, Nothing, Nothing, Nothing), p_UnboundType, , , p_AllowEdit, p_CellHorzAlignment:=p_CellHorzAlignment)
        ' Holds the group's index in m_Groups; it only drives grouping and is hidden below.
        l_AddColumn(COLUMN_GROUP, DevExpress.Data.UnboundColumnType.Integer, False, DevExpress.Utils.HorzAlignment.Far)
        ' The only editable column. Edits come back through the set-data branch of
        ' CustomUnboundColumnData.
        l_AddColumn(COLUMN_ENABLE, DevExpress.Data.UnboundColumnType.Boolean, True, DevExpress.Utils.HorzAlignment.Far)
        l_AddColumn(COLUMN_LOCATION, DevExpress.Data.UnboundColumnType.String, False, DevExpress.Utils.HorzAlignment.Near)
        l_AddColumn(COLUMN_NAME, DevExpress.Data.UnboundColumnType.String, False, DevExpress.Utils.HorzAlignment.Near)
        l_AddColumn(COLUMN_CURRENTFORMULA, DevExpress.Data.UnboundColumnType.String, False, DevExpress.Utils.HorzAlignment.Near)

        ' In DevExpress group formats {2} is the summary text, so each group row shows only the
        ' string produced by CustomSummaryCalculate.
        DXGridViewInputs.GroupFormat = "{2}"
        ' Grouping on the hidden index turns each InputGroup into one group row, ordered by its
        ' position in m_Groups.
        DXGridViewInputs.Columns(COLUMN_GROUP).Visible = False
        DXGridViewInputs.Columns(COLUMN_GROUP).Group()
        ' Custom summary on the Group column; its text comes from the CustomSummaryCalculate
        ' handler.
        DXGridViewInputs.GroupSummary.Add(DevExpress.Data.SummaryItemType.Custom, COLUMN_GROUP, Nothing, "{0}")

        ' Binds an unbound source; its row count is set later by GridInputs_EndDataUpdate.
        DXGridUtil.AttachUnboundSource(DXGridViewInputs)
    End Sub

    Public Sub SetDialogState(p_Settings As StressAnalysisSetup) Implements IStressAnalysisDialog.SetDialogState
        ' Keeps the caller's flag so this can run both during and outside event suppression; the
        ' Finally restores it and runs UpdateDialog only when events were enabled before.
        Dim l_SavePreventEvents As Boolean = m_PreventEvents
        m_PreventEvents = True
        Try
            With p_Settings
                ExcelTextCellToMonitor.Manager.WriteRangeToControl(.CellToMonitor)

                Me.GridInputs_BeginDataUpdate()

                ' Builds a new InputGroup from each group in the setup, so the dialog's list holds
                ' its own group objects rather than the ones in p_Settings.
                Me.m_Groups = (From g In .Inputs Select New StressAnalysisSetup.InputGroup(g)).ToList

                ' Flattens groups into rows. Example: groups with 3 inputs and 0 inputs give 3 + 1
                ' = 4 records, the last being a placeholder.
                m_GridRecords.Clear()
                For Each l_Group In m_Groups
                    If l_Group.SingleInputs.Count = 0 Then
                        m_GridRecords.Add(New GridInputRecord(l_Group, Nothing))
                    Else
                        m_GridRecords.AddRange(From i In l_Group.SingleInputs Select New GridInputRecord(l_Group, i))
                    End If
                Next

                ' True also refits column widths; the end call collapses placeholder groups.
                GridInputs_EndDataUpdate(True)

                PalRadioGroupStressInputsSimulataneously.SelectedIndex = If(.StressMultipleInputsSimultaneously, 1, 0)

                ' Each check box shows one bit of the IncludedReports flag set.
                DXCheckIncludeSummaryReport.Checked = (.IncludedReports And StressAnalysisSetup.ReportType.SummaryReport) <> StressAnalysisSetup.ReportType.None
                DXCheckIncludeBoxWhiskerPlot.Checked = (.IncludedReports And StressAnalysisSetup.ReportType.BoxWhiskerPlot) <> StressAnalysisSetup.ReportType.None
                DXCheckIncludeQuickReport.Checked = (.IncludedReports And StressAnalysisSetup.ReportType.QuickReport) <> StressAnalysisSetup.ReportType.None
                DXCheckIncludeComparisonGraphs.Checked = (.IncludedReports And StressAnalysisSetup.ReportType.ComparisonGraphs) <> StressAnalysisSetup.ReportType.None
                DXCheckIncludeHistogramsAndCDFs.Checked = (.IncludedReports And StressAnalysisSetup.ReportType.HistogramsAndCDFs) <> StressAnalysisSetup.ReportType.None
                PalEnumComboReportDestination.SelectedEnum = .ReportDestination
            End With
        Finally
            m_PreventEvents = l_SavePreventEvents
            If Not m_PreventEvents Then
                Me.UpdateDialog()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh setup rather than changing the caller's. Enable edits reach it because each
    ''' record's Input is the same object held in its group's SingleInputs.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_Settings As StressAnalysisSetup) Implements IStressAnalysisDialog.GetDialogState
        Dim l_Settings As New StressAnalysisSetup(Context)
        With l_Settings
            .CellToMonitor = ExcelTextCellToMonitor.Manager.ReadRangeFromControl()
            ' Groups go out in m_Groups order, which is the order the user arranged with Up and
            ' Down.
            .Inputs = (From g In m_Groups Select New StressAnalysisSetup.InputGroup(g)).ToList
            .StressMultipleInputsSimultaneously = (PalRadioGroupStressInputsSimulataneously.SelectedIndex = 1)

            ' Nothing is the zero enum value, so it starts with no reports. Example: with Summary
            ' and Quick checked the result is SummaryReport Or QuickReport.
            .IncludedReports = Nothing
            If DXCheckIncludeSummaryReport.Checked Then .IncludedReports = .IncludedReports Or StressAnalysisSetup.ReportType.SummaryReport
            If DXCheckIncludeBoxWhiskerPlot.Checked Then .IncludedReports = .IncludedReports Or StressAnalysisSetup.ReportType.BoxWhiskerPlot
            If DXCheckIncludeQuickReport.Checked Then .IncludedReports = .IncludedReports Or StressAnalysisSetup.ReportType.QuickReport
            If DXCheckIncludeComparisonGraphs.Checked Then .IncludedReports = .IncludedReports Or StressAnalysisSetup.ReportType.ComparisonGraphs
            If DXCheckIncludeHistogramsAndCDFs.Checked Then .IncludedReports = .IncludedReports Or StressAnalysisSetup.ReportType.HistogramsAndCDFs

            .ReportDestination = CType(PalEnumComboReportDestination.SelectedEnum, DTReporting.ReportExcelWorkbookType)
        End With

        p_Settings = l_Settings
    End Sub

    ''' <summary>
    ''' Refreshes the callout and enables group buttons from the focused row's group index.
    ''' </summary>
    Private Sub UpdateDialog()
        'Validate everything that's recognizeable
        With Me.ExcelTextCellToMonitor.Manager
            If .Validate("", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) Then
                RaiseEvent UpdateCallout(ExcelTextCellToMonitor.Manager.ReadRangeFromControl)
            Else
                RaiseEvent UpdateCallout(Nothing)
            End If
        End With

        ' Index 0 is used when the grid is empty, and the Available checks then disable every
        ' button that needs it.
        Dim l_InputGroupIndex As Integer = 0

        Dim l_Available As Boolean = (m_GridRecords.Count > 0)

        If l_Available Then
            Dim l_Handle As Integer = DXGridViewInputs.FocusedRowHandle
            If DXGridViewInputs.IsGroupRow(l_Handle) Then
                ' Group row handles are -1, -2, …, in display order, and groups are sorted by
                ' index, so handle -k is group k-1. Example: handle -3 gives index 2.
                l_InputGroupIndex = -l_Handle - 1
            Else
                ' For a data row, maps the handle to its list position and looks up its group by
                ' identity.
                Dim l_DataSourceIndex As Integer = DXGridViewInputs.GetDataSourceRowIndex(l_Handle)
                Dim l_Group As StressAnalysisSetup.InputGroup = m_GridRecords(l_DataSourceIndex).Group
                l_InputGroupIndex = GroupIndex(l_Group)
            End If
        End If

        DXButtonInputGroupEdit.Enabled = l_Available
        DXButtonInputGroupDelete.Enabled = l_Available
        ' Up needs a group above it and Down one below. Example: with 3 groups and the focus on
        ' index 2, only Up is enabled.
        DXButtonInputGroupUp.Enabled = l_Available AndAlso l_InputGroupIndex > 0
        DXButtonInputGroupDown.Enabled = l_Available AndAlso l_InputGroupIndex + 1 < m_Groups.Count
    End Sub

    ''' <summary>
    ''' Returns False after reporting the first failed check; the cell is checked before the input
    ''' count.
    ''' </summary>
    Private Function ValidateDialogInteractive() As Boolean

        If Not ExcelTextCellToMonitor.Manager.ValidateInteractive("") Then
            Return False
        End If

        ' Placeholder records have no Input, so Input?.Enabled is Nothing, which Where treats as
        ' not matching. Example: 21 enabled inputs across all groups fail and show the message.
        If Me.m_GridRecords.Where(Function(x) x.Input?.Enabled).Count > 20 Then
            Context.DisplayFormError(Me, Localizer.Message("MaxNumberOfEnabledInputs", 20.ToString), Nothing)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Finds the group by reference. FindIndex returns -1 when it is absent, and the Catch also
    ''' maps errors to -1.
    ''' </summary>
    Private Function GroupIndex(p_Group As StressAnalysisSetup.InputGroup) As Integer
        Try
            Return m_Groups.FindIndex(Function(x) x Is p_Group)
        Catch ex As Exception

            Return -1
        End Try

    End Function


#Region "Manage Grid Modification"


    ''' <summary>
    ''' Written by GridInputs_BeginDataUpdate and read by GridInputs_EndDataUpdate. It stores group
    ''' objects, not indices, so a group swapped to a new position keeps its collapsed state.
    ''' </summary>
    Private Property CollapsedGroups As List(Of StressAnalysisSetup.InputGroup)

    ''' <summary>
    ''' Must be called before m_GridRecords or m_Groups change, because it maps each group row to a
    ''' record through the current list positions.
    ''' </summary>
    Private Sub GridInputs_BeginDataUpdate()
        Me.DXGridViewInputs.BeginDataUpdate()

        CollapsedGroups = New List(Of StressAnalysisSetup.InputGroup)
        Dim l_GroupIndex = -1
        ' Walks the group row handles -1, -2, … until the grid reports an invalid handle.
        While True
            If Not Me.DXGridViewInputs.IsValidRowHandle(l_GroupIndex) Then
                Exit While
            End If

            If Not Me.DXGridViewInputs.GetRowExpanded(l_GroupIndex) Then
                ' A group row's group is taken from its first child record, since all children
                ' share one group.
                CollapsedGroups.Add(m_GridRecords(Me.DXGridViewInputs.GetDataSourceRowIndex(Me.DXGridViewInputs.GetChildRowHandle(l_GroupIndex, 0))).Group)
            End If
            l_GroupIndex -= 1
        End While

    End Sub

    ''' <summary>
    ''' Sets the row count to the new list size and ends the update, then walks group rows again to
    ''' re-collapse them.
    ''' </summary>
    Private Sub GridInputs_EndDataUpdate(p_UpdateColumnWidths As Boolean)

        CType(Me.DXGridInputs.DataSource, UnboundSource).SetRowCount(Me.m_GridRecords.Count)
        Me.DXGridViewInputs.EndDataUpdate()

        ' Fitting is optional so that edits keep the user's column widths; the initial load and
        ' the first added group pass True.
        If p_UpdateColumnWidths Then
            DXGridUtil.ApplyBestFit(Me.DXGridViewInputs, GridBestFitMode.Fast, -1, COLUMN_CURRENTFORMULA, 0, 300)
        End If

        Dim l_GroupIndex = -1
        While True
            If Not Me.DXGridViewInputs.IsValidRowHandle(l_GroupIndex) Then
                Exit While
            End If

            Dim l_Record As GridInputRecord = Me.m_GridRecords(Me.DXGridViewInputs.GetDataSourceRowIndex(Me.DXGridViewInputs.GetChildRowHandle(l_GroupIndex, 0)))

            ' Placeholder groups are always collapsed, since they have nothing to expand; other
            ' groups are collapsed only if they were collapsed before the update.
            If l_Record.Input Is Nothing OrElse CollapsedGroups.Contains(l_Record.Group) Then
                Me.DXGridViewInputs.CollapseGroupRow(l_GroupIndex)
            End If
            l_GroupIndex -= 1
        End While

    End Sub

#End Region


#End Region

#End Region


#Region "User Accessibility Events"

    ''' <summary>
    ''' Runs a handler only when events are enabled, and sets the flag during the handler so control
    ''' changes it makes do not start nested handlers.
    ''' </summary>
    Private Sub PerformEvent(p_Action As Action)
        If m_PreventEvents Then
            Return
        End If

        ' Reset to False in the Finally, which matches the earlier state because the method
        ' returned when it was True.
        Me.m_PreventEvents = True
        Try
            p_Action.Invoke()
        Finally
            Me.m_PreventEvents = False
        End Try

    End Sub

    ''' <summary>
    ''' Text written by the range-selector handler during this call is not answered by TextChanged,
    ''' because m_PreventEvents is set while it runs.
    ''' </summary>
    Private Sub ExcelTextCellToMonitor_Click(sender As Object, e As System.EventArgs) Handles ExcelTextCellToMonitor.Click
        PerformEvent(Sub()
                         Dim l_Title As String = Localizer.Message("SelectCellToMonitor")
                         Dim l_Args As New ExcelRangeSelectorEventArgs(Context, ExcelTextCellToMonitor.Manager, l_Title, True, "")

                         RaiseEvent DisplayExcelRangeSelector(l_Args)
                     End Sub)
    End Sub

    Private Sub ExcelTextCellToMonitor_TextChanged(sender As Object, e As EventArgs) Handles ExcelTextCellToMonitor.TextChanged
        PerformEvent(AddressOf UpdateDialog)
    End Sub


    Private Sub PalEnumComboTrackingStatistic_SelectedValueChanged(sender As Object, e As System.EventArgs)
        PerformEvent(AddressOf UpdateDialog)
    End Sub

#Region "Grid Inputs"
    ''' <summary>
    ''' Called by the grid both to read and to write cell values for the unbound columns.
    ''' </summary>
    Private Sub DXGridViewInputs_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewInputs.CustomUnboundColumnData
        Dim l_RecordIndex As Integer = e.ListSourceRowIndex
        ' Ignores row indices outside the current list, which can arrive while the row count and
        ' the list disagree.
        If l_RecordIndex < 0 OrElse l_RecordIndex >= m_GridRecords.Count Then
            Return
        End If

        If e.IsGetData Then

            ' Inputs are read with ?., so placeholder rows show empty cells apart from the group
            ' index.
            Select Case e.Column.FieldName
                Case COLUMN_GROUP : e.Value = GroupIndex(m_GridRecords(l_RecordIndex).Group)
                Case COLUMN_ENABLE : e.Value = m_GridRecords(l_RecordIndex).Input?.Enabled
                Case COLUMN_LOCATION
                    ' A distribution position above 1 is appended in parentheses. Example:
                    ' position 2 shows the cell text followed by " (2)".
                    Dim l_Value As String = XLRange.ToDialogDisplayString(m_GridRecords(l_RecordIndex).Input?.Cell)
                    ' For a placeholder the comparison yields Nothing, which If treats as False.
                    If m_GridRecords(l_RecordIndex).Input?.DistributionPosition > 1 Then
                        l_Value &= $" ({m_GridRecords(l_RecordIndex).Input?.DistributionPosition})"
                    End If
                    e.Value = l_Value

                Case COLUMN_NAME : e.Value = m_GridRecords(l_RecordIndex).Input?.ResolvedDefaultName

                Case COLUMN_CURRENTFORMULA : e.Value = m_GridRecords(l_RecordIndex).Input?.FormulaLocal
            End Select

        Else
            ' Only the Enable column is written back, and only for records that have an input.
            If e.Column.FieldName = COLUMN_ENABLE AndAlso m_GridRecords(l_RecordIndex).Input IsNot Nothing Then
                m_GridRecords(l_RecordIndex).Input.Enabled = CBool(e.Value)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Produces each group row's text from the group's Summary.
    ''' </summary>
    Private Sub DXGridViewInputs_CustomSummaryCalculate(sender As Object, e As DevExpress.Data.CustomSummaryEventArgs) Handles DXGridViewInputs.CustomSummaryCalculate
        ' Static, so the text survives between the Start, Calculate and Finalize calls for one
        ' group.
        Static m_String As String

        If e.IsGroupSummary Then
            Select Case e.SummaryProcess
                Case CustomSummaryProcess.Start
                    m_String = Nothing

                Case CustomSummaryProcess.Calculate
                    ' Every row in a group carries the same group index, so the first row is
                    ' enough and the rest are skipped.
                    If m_String IsNot Nothing Then Return

                    Try
                        Dim l_GroupIndex As Integer = CInt(e.FieldValue)
                        Dim l_Group As StressAnalysisSetup.InputGroup = m_Groups(l_GroupIndex)

                        m_String = l_Group.Summary()
                    Catch ex As Exception
                    End Try

                Case CustomSummaryProcess.Finalize
                    e.TotalValue = m_String
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Blocks expanding a group whose first child is a placeholder, so empty groups show only their
    ''' summary row.
    ''' </summary>
    Private Sub DXGridViewInputs_GroupRowExpanding(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowAllowEventArgs) Handles DXGridViewInputs.GroupRowExpanding
        Dim l_SubRowHandle As Integer = Me.DXGridViewInputs.GetChildRowHandle(e.RowHandle, 0)
        Dim l_DataSourceIndex As Integer = Me.DXGridViewInputs.GetDataSourceRowIndex(l_SubRowHandle)
        Dim l_GridRecord As GridInputRecord = m_GridRecords(l_DataSourceIndex)
        ' Example: a group with inputs may expand, while one built with no inputs may not.
        e.Allow = (l_GridRecord.Input IsNot Nothing)
    End Sub

    ''' <summary>
    ''' Refreshes the Up and Down buttons, since they depend on which group is focused.
    ''' </summary>
    Private Sub DXGridViewInputs_FocusedRowChanged() Handles DXGridViewInputs.FocusedRowChanged
        PerformEvent(AddressOf UpdateDialog)
    End Sub

    ''' <summary>
    ''' Appends the new group last, so its index is m_Groups.Count - 1 and it is shown at the
    ''' bottom.
    ''' </summary>
    Private Sub DXButtonInputGroupAdd_Click(sender As Object, e As EventArgs) Handles DXButtonInputGroupAdd.Click
        Dim l_Group As StressAnalysisSetup.InputGroup = Nothing
        RaiseEvent AddInputGroup(l_Group)

        ' A handler that leaves the group Nothing cancels the add before the grid is touched.
        If l_Group Is Nothing Then Return

        Me.GridInputs_BeginDataUpdate()


        ' True only when the grid was empty; it is passed as the width flag, so widths are refit
        ' only for the first group added.
        Dim l_CollapseAll As Boolean = (m_GridRecords.Count = 0)

        m_Groups.Add(l_Group)

        For Each l_SingleInput In l_Group.SingleInputs
            m_GridRecords.Add(New GridInputRecord(l_Group, l_SingleInput))
        Next

        If l_Group.SingleInputs.Count = 0 Then
            m_GridRecords.Add(New GridInputRecord(l_Group, Nothing))
        End If


        GridInputs_EndDataUpdate(l_CollapseAll)

        ' The new group's records were appended last, so the last list row is its last input;
        ' placeholder groups are not focused.
        If l_Group.SingleInputs.Count > 0 Then
            Me.DXGridViewInputs.FocusedRowHandle = Me.DXGridViewInputs.GetRowHandle(m_GridRecords.Count - 1)
        End If

        PerformEvent(Sub()
                         UpdateDialog()
                     End Sub)
    End Sub

    ''' <summary>
    ''' Replaces the focused group while keeping its position in m_Groups.
    ''' </summary>
    Private Sub DXButtonInputGroupEdit_Click(sender As Object, e As EventArgs) Handles DXButtonInputGroupEdit.Click
        Dim l_Handle As Integer = Me.DXGridViewInputs.FocusedRowHandle
        ' A focused group row is resolved through its first child to find its group.
        If Me.DXGridViewInputs.IsGroupRow(l_Handle) Then
            l_Handle = Me.DXGridViewInputs.GetChildRowHandle(l_Handle, 0)
        End If

        Dim l_DataSourceIndex As Integer = Me.DXGridViewInputs.GetDataSourceRowIndex(l_Handle)
        Dim l_Group As StressAnalysisSetup.InputGroup = m_GridRecords(l_DataSourceIndex).Group

        Dim l_ReplacementGroup As StressAnalysisSetup.InputGroup = l_Group
        RaiseEvent EditInputGroup(l_ReplacementGroup)

        ' A handler that sets the group to Nothing cancels the edit.
        If l_ReplacementGroup Is Nothing Then Return

        Me.GridInputs_BeginDataUpdate()
        ' Replaced by identity at the same index, so the group keeps its place in the display
        ' order.
        m_Groups.Item(m_Groups.FindIndex(Function(g) g Is l_Group)) = l_ReplacementGroup
        ' Drops the old group's rows by identity. The new rows are appended, but the grid still
        ' shows them at the group's index.
        m_GridRecords = m_GridRecords.Where(Function(x) x.Group IsNot l_Group).ToList

        For Each l_SingleInput In l_ReplacementGroup.SingleInputs
            m_GridRecords.Add(New GridInputRecord(l_ReplacementGroup, l_SingleInput))
        Next

        If l_ReplacementGroup.SingleInputs.Count = 0 Then
            m_GridRecords.Add(New GridInputRecord(l_ReplacementGroup, Nothing))
        End If

        GridInputs_EndDataUpdate(False)

        ' Focuses the last appended row, which is the replacement group's last input.
        If l_ReplacementGroup.SingleInputs.Count > 0 Then
            Me.DXGridViewInputs.FocusedRowHandle = Me.DXGridViewInputs.GetRowHandle(m_GridRecords.Count - 1)
        End If

        PerformEvent(Sub()
                         UpdateDialog()
                     End Sub)
    End Sub

    ''' <summary>
    ''' Removes the focused group after the user confirms. Later groups shift down one index, and
    ''' their Group column values are recomputed from GroupIndex when the grid reloads.
    ''' </summary>
    Private Sub DXButtonInputGroupDelete_Click(sender As Object, e As EventArgs) Handles DXButtonInputGroupDelete.Click
        Dim l_Handle As Integer = Me.DXGridViewInputs.FocusedRowHandle
        If Me.DXGridViewInputs.IsGroupRow(l_Handle) Then
            l_Handle = Me.DXGridViewInputs.GetChildRowHandle(l_Handle, 0)
        End If

        Dim l_DataSourceIndex As Integer = Me.DXGridViewInputs.GetDataSourceRowIndex(l_Handle)
        Dim l_Group As StressAnalysisSetup.InputGroup = m_GridRecords(l_DataSourceIndex).Group

        ' The prompt names the group by its location text, and a No answer leaves everything
        ' unchanged.
        If Not Context.DisplayFormYesNoQuery(Me, Localizer.Message("ConfirmRemoveGroup", l_Group.LocationDisplayString(False)), Nothing) Then
            Return
        End If

        Me.GridInputs_BeginDataUpdate()
        ' Rows and groups are filtered by reference identity, so only the chosen group's rows go.
        m_GridRecords = m_GridRecords.Where(Function(x) x.Group IsNot l_Group).ToList
        m_Groups = m_Groups.Where(Function(g) g IsNot l_Group).ToList
        GridInputs_EndDataUpdate(False)

        PerformEvent(Sub()
                         UpdateDialog()
                     End Sub)
    End Sub

    Private Sub DXButtonInputGroupUp_Click(sender As Object, e As EventArgs) Handles DXButtonInputGroupUp.Click
        SwapGroups(Function(p_Index1) p_Index1 - 1)
    End Sub

    Private Sub DXButtonInputGroupDown_Click(sender As Object, e As EventArgs) Handles DXButtonInputGroupDown.Click
        SwapGroups(Function(p_Index1) p_Index1 + 1)
    End Sub

    ''' <summary>
    ''' Swaps the focused group with the one at the index computed by the delegate; records are
    ''' untouched because grouping reads the index from m_Groups.
    ''' </summary>
    Private Sub SwapGroups(p_GetReplacementIndex As Func(Of Integer, Integer))
        Dim l_Handle As Integer = Me.DXGridViewInputs.FocusedRowHandle
        Dim l_WasGroup As Boolean = Me.DXGridViewInputs.IsGroupRow(l_Handle)
        If l_WasGroup Then
            l_Handle = Me.DXGridViewInputs.GetChildRowHandle(l_Handle, 0)
        End If

        Dim l_DataSourceIndex As Integer = Me.DXGridViewInputs.GetDataSourceRowIndex(l_Handle)
        Dim l_Group As StressAnalysisSetup.InputGroup = m_GridRecords(l_DataSourceIndex).Group

        ' Example: for groups [A, B, C] with B focused, Up gives index 1 and target 0, so the
        ' result is [B, A, C].
        Dim l_Index1 As Integer = GroupIndex(l_Group)

        Dim l_Index2 As Integer = p_GetReplacementIndex.Invoke(l_Index1)

        ' Out-of-range targets, such as Up on the first group, do nothing.
        If l_Index2 < 0 OrElse l_Index2 >= m_Groups.Count Then
            Return
        End If

        Dim l_Group2 As StressAnalysisSetup.InputGroup = m_Groups(l_Index2)

        Me.GridInputs_BeginDataUpdate()
        ' Swapping the list entries is enough, because the grid regroups by each group's new index
        ' when the update ends.
        m_Groups(l_Index1) = l_Group2
        m_Groups(l_Index2) = l_Group
        GridInputs_EndDataUpdate(False)

        ' When a group row was focused, the focus follows it to its new handle -(index + 1); when
        ' a data row was focused, the grid's own focus is kept.
        If l_WasGroup Then
            DXGridViewInputs.FocusedRowHandle = -(l_Index2 + 1)
        End If

        PerformEvent(Sub()
                         UpdateDialog()
                     End Sub)
    End Sub

#End Region


    ''' <summary>
    ''' Help topic follows the selected tab; any tab other than the second shows the basic setup
    ''' topic.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        Select Case PalTabMain.SelectedTabPageIndex
            Case 0
                Context.DisplayHelp(HelpContext.StressAnalysisBasicSetup)
            Case 1
                Context.DisplayHelp(HelpContext.StressAnalysisAdditionalSetup)
            Case Else
                Context.DisplayHelp(HelpContext.StressAnalysisBasicSetup)
        End Select
    End Sub

    ''' <summary>
    ''' Base OK handling runs first; the action and DialogResult are set only when validation
    ''' passes.
    ''' </summary>
    Private Sub DXButtonSaveExit_Click(sender As Object, e As EventArgs) Handles DXButtonSaveExit.Click
        MyBase.OnOKClick(sender, e)

        If Not ValidateDialogInteractive() Then
            Return
        End If

        ' Records that the setup should be saved without running the analysis.
        m_ActionToPerform = IStressAnalysisDialog.Action.SaveAndExit
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Same validation as Save and Exit, but records that the analysis should run.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)

        If Not ValidateDialogInteractive() Then
            Return
        End If

        ' The caller reads this through ActionToPerform after the dialog returns.
        m_ActionToPerform = IStressAnalysisDialog.Action.PerformAnalysis
        DialogResult = DialogResult.OK
    End Sub

#End Region

End Class
