' Shows a what-if analysis table in a banded DevExpress grid backed by an UnboundSource, with one
' row per entry of the configuration's DataIndices. Each row is an input, step, iteration and
' simulation. A fixed left band holds the input fields, and each simulated output gets its own
' scrolling band. Cell values are fetched on demand in CustomUnboundColumnData from the context's
' simulation results, and an output column is recognised by the "_<outputIndex>" suffix on its
' field name. User actions such as focus changes, the iteration-step toggle, heading choices and
' report requests are only raised as interface events. UpdateWindowState rebuilds the grid from
' the configuration, and while it runs m_PreventEvents stops those handlers from raising events
' back.
Imports System.ComponentModel
Imports DevExpress
Imports DevExpress.Data
Imports DevExpress.Export
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DXGridUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Public Class WhatIfAnalysisDataWindow
    Inherits ResultGridWindow
    Implements IWhatIfAnalysisDataWindow

#Region " Events "
    ''' <summary>
    ''' The events are Private but implement interface events, so listeners can subscribe only
    ''' through an IWhatIfAnalysisDataWindow reference.
    ''' </summary>
    Private Event GenerateReportRequested(p_ReportDestinationType As ReportDestinationType) _
        Implements IWhatIfAnalysisDataWindow.GenerateReportRequested

    Private Event ActiveSimulationChanged(p_SimulationIndex As Integer) _
        Implements IWhatIfAnalysisDataWindow.ActiveSimulationChanged

    Private Event FocusedResultChanged(p_FocusedResult As SimulatedResultReference) _
        Implements IWhatIfAnalysisDataWindow.FocusedResultChanged

    Private Event FocusedIterationChanged(p_FocusedIteration As Integer) _
        Implements IWhatIfAnalysisDataWindow.FocusedIterationChanged

    Private Event IterationStepModeChanged(p_Enabled As Boolean) _
        Implements IWhatIfAnalysisDataWindow.IterationStepModeChanged

    ''' <summary>
    ''' Raised from the settings menu with the chosen heading type. The window does not change
    ''' WindowConfiguration.DefaultCategoriesOrRanges itself; it only reports the choice.
    ''' </summary>
    Private Event DefaultCategoriesOrRangesChanged(p_HeadingType As HeadingType) _
        Implements IWhatIfAnalysisDataWindow.DefaultCategoriesOrRangesChanged
#End Region ' Events 

#Region " Private Variables "
    ''' <summary>
    ''' Set for the whole of UpdateWindowState. The CheckedChanged, FocusedRowChanged,
    ''' FocusedColumnChanged and EndSorting handlers raise nothing while it is True, and a nested
    ''' UpdateWindowState call returns at once.
    ''' </summary>
    Private m_PreventEvents As Boolean = False
    ''' <summary>
    ''' Created over DXGridViewData in InitializeControls. The row popup menu calls it for Select
    ''' All and passes it to CopyGridView for both copy commands.
    ''' </summary>
    Private m_SelectionHelper As CellMergeSelectionHelper
    ''' <summary>
    ''' Output columns get the field name "&lt;field&gt;_&lt;outputIndex&gt;", for example
    ''' "OutputValue_3". Splitting a field name into exactly two tokens is how the data, drawing and
    ''' focus code tells an output column from an input column, so input field names must not
    ''' contain this character.
    ''' </summary>
    Private Const FIELD_NAME_SEPARATOR As Char = "_"c
#End Region ' Private Variables

#Region " Constructors And Initializers "

    ''' <summary>
    ''' Builds the controls only; no context or configuration is handed to the base class.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeControls()
    End Sub

    ''' <summary>
    ''' Gives the base class a fresh WhatIfAnalysisDataWindowConfiguration, which the typed
    ''' WindowConfiguration property casts back.
    ''' </summary>
    Public Sub New(p_Context As RiskContext)

        MyBase.New(p_Context, New WhatIfAnalysisDataWindowConfiguration())

        ' This call is required by the Windows Form Designer.
        InitializeControls()
        Me.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlTooltip(DXDropDownButtonSimulation, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlTooltip(DXCheckButtonIterationStep, Nothing, Nothing, Nothing, Nothing)

        ' The iteration-step button starts hidden. FocusedRowChanged enables it once a data row
        ' gets focus.
        DXCheckButtonIterationStep.Visible = False

    End Sub

    ''' <summary>
    ''' InitializeComponent has to run first because the check-button setup and the selection helper
    ''' both use controls created by the designer.
    ''' </summary>
    Private Sub InitializeControls()
        InitializeComponent()
        InitializeCheckButton(DXCheckButtonIterationStep, SVGButtonImage.IterationStep, Nothing)
        m_SelectionHelper = New CellMergeSelectionHelper(DXGridViewData)
    End Sub

#End Region ' Constructors And Initializers

#Region " Public Methods and Operators "

    ''' <summary>
    ''' Narrows the base configuration to the what-if type. The cast relies on the base having been
    ''' given a WhatIfAnalysisDataWindowConfiguration, as the context constructor does.
    ''' </summary>
    Private ReadOnly Property WindowConfiguration As WhatIfAnalysisDataWindowConfiguration _
    Implements IWhatIfAnalysisDataWindow.WindowConfiguration
        Get
            Return CType(MyBase.WindowConfiguration, WhatIfAnalysisDataWindowConfiguration)
        End Get
    End Property

    Public Property FocusedResult As SimulatedResultReference _
        Implements IWhatIfAnalysisDataWindow.FocusedResult

    Public Property FocusedIteration As Integer _
        Implements IWhatIfAnalysisDataWindow.FocusedIteration

    ''' <summary>
    ''' Read by UpdateWindowState, CustomDrawCell, EndSorting, the grid Leave handler and Closing.
    ''' This class never assigns it: toggling the check button only raises IterationStepModeChanged,
    ''' and the value changes from outside.
    ''' </summary>
    Public Property IterationStepModeEnabled As Boolean _
    Implements IWhatIfAnalysisDataWindow.IterationStepModeEnabled

    Public Overrides Sub UpdateWindowState() Implements IWhatIfAnalysisDataWindow.UpdateWindowState

        ' Skips the rebuild while one is already running or while the grid is busy with an
        ' asynchronous operation, so the row count and columns are not changed underneath it.
        If Not m_PreventEvents AndAlso Not DXGridViewData.IsAsyncInProgress Then
            Try
                m_PreventEvents = True

                'Initializations
                MyBase.UpdateWindowState()

                'Create local variables from window configuration for speed and ease of coding
                Dim l_NumCompletedSimulations As Integer = Context.SimulationResults.NumCompletedSimulations
                Dim l_MultipleSimsSelectedIndex As Integer = WindowConfiguration.MultipleSimsSelectedIndex
                ' Handed to the unbound source as the row count. Each row's list index is looked
                ' up in WindowConfiguration.DataIndices, so this must not exceed that collection's
                ' size.
                Dim l_NumGridRows As Integer = WindowConfiguration.NumGridRows
                Dim l_NumGridColumns As Integer = WindowConfiguration.NumGridColumns
                Dim l_NumPredefinedGridColumns As Integer = WindowConfiguration.NumPredefinedGridColumns

                'Configure the Grid
                With DXGridViewData
                    Try
                        ' Batches all column and band changes into one layout pass. EndUpdate sits
                        ' in the Finally block so the view is not left locked when SetRowCount is
                        ' cancelled.
                        .BeginUpdate()
                        ' Bands and columns are built only while the view has no data source.
                        ' Later calls only reset the row count and reapply column properties. The
                        ' code after this expects the grid control's data source to be an
                        ' UnboundSource.
                        If .DataSource Is Nothing Then
                            ApplyCustomizationsToGridView(DXGridViewData, WindowConfiguration.InputFields)
                            ' Adds one band per output, using that output's result for simulation
                            ' 0 for the caption and number formats. Output 2, for example, gets
                            ' the band name "Output_2".
                            For l_OutputIndex As Integer = 0 To Context.SimulationResults.NumOutputs - 1
                                Dim l_SimulatedOutput As SimulatedOutput = Context.SimulationResults.SimulatedOutputResult(l_OutputIndex, 0)
                                Dim l_BandName As String = "Output_" & l_OutputIndex
                                ' {0} is the newline, so the caption is three lines: the name, the
                                ' table-header description and the workbook-qualified address,
                                ' each followed by a line break.
                                Dim l_BandCaption As String = String.Format("{1}{0}{2}{0}{3}{0}",
                                        Environment.NewLine, l_SimulatedOutput.Name(True),
                                        l_SimulatedOutput.Description(SimResultDescriptionStyle.InputOutputTableHeader, False),
                                        l_SimulatedOutput.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook))
                                ' Passes p_BandFixed False so output bands scroll and can be
                                ' moved. The SimulatedOutput is passed so the value columns get
                                ' its number formats and the "_<ItemIndex>" field-name suffix.
                                AddColumnsToGridView(DXGridViewData, WindowConfiguration.OutputFields, l_BandName, l_BandCaption, False, l_SimulatedOutput)
                            Next


                        End If

                        'Set the rows property.  This triggers a getValue for all cells inside the 
                        'IV database. As a result, it can take a while to execute. 
                        Dim l_RowSource As DevExpress.Data.UnboundSource = TryCast(.GridControl.DataSource, DevExpress.Data.UnboundSource)
                        l_RowSource.SetRowCount(l_NumGridRows)

                        ' Merging is switched on if any input field allows it. The CellMerge
                        ' handler then decides which neighbouring cells actually merge.
                        .OptionsView.AllowCellMerge = WindowConfiguration.InputFields.Any(Function(x) x.MergeEnabled)
                        Dim l_VisibleIndex As Integer = 0

                        ' Fields are walked in GroupIndex order, so visible positions are handed
                        ' out in that order. For example, two ungrouped visible fields with
                        ' GroupIndex 0 and 1 get positions 0 and 1. Grouped or hidden fields take
                        ' no position.
                        For Each l_Field As RiskFieldInfo In WindowConfiguration.InputFields.OrderBy(Function(x) x.GroupIndex)
                            Dim l_GridColumn As BandedGridColumn = .Columns.ColumnByFieldName(l_Field.Name)

                            If l_GridColumn IsNot Nothing Then
                                With l_GridColumn
                                    UpdateUnboundGridColumnProperties(l_GridColumn, l_Field)

                                    If Not l_Field.GroupEnabled AndAlso l_Field.Visible Then
                                        If l_VisibleIndex > .VisibleIndex Then
                                            .Visible = False
                                        End If
                                        .VisibleIndex = l_VisibleIndex
                                        l_VisibleIndex += 1
                                    End If

                                    ' Every column found is put back into the input band, whose
                                    ' name is InputFields.Name because no band name was given when
                                    ' it was built. This reattaches columns that EndGrouping
                                    ' detached once they are no longer grouped.
                                    .OwnerBand = DXGridViewData.Bands(WindowConfiguration.InputFields.Name)
                                End With

                            End If
                        Next
                    Catch ex As OperationCanceledException

                        'this is triggered when SetRowCount() gets cancelled from the Results manager
                        'close the window which triggers window disposal so that results manager
                        'does not keep on calling update
                        BeginInvoke(New MethodInvoker(Sub()
                                                          ' Close is deferred with BeginInvoke so it runs
                                                          ' after this handler and both Finally blocks have
                                                          ' ended the update and cleared m_PreventEvents. Exit
                                                          ' Sub still runs those Finally blocks.
                                                          Me.Close()

                                                      End Sub))
                        Exit Sub
                    Finally

                        .EndUpdate()
                    End Try

                    ' In iteration-step mode the whole focused row is selected, so the row for the
                    ' current iteration stays highlighted.
                    If IterationStepModeEnabled Then
                        .OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect

                        .FocusRectStyle = DrawFocusRectStyle.RowFocus
                        .ClearSelection()
                        .SelectRow(.FocusedRowHandle)
                    End If

                    Dim l_ColumnFieldName As String = Nothing

                    ' Picks the column for ApplyBestFit: "Function" if visible, then "Name",
                    ' otherwise the last visible column.
                    If .VisibleColumns.Any(Function(x) x.FieldName = "Function") Then
                        l_ColumnFieldName = "Function"
                    ElseIf .VisibleColumns.Any(Function(x) x.FieldName = "Name") Then
                        l_ColumnFieldName = "Name"
                    Else
                        l_ColumnFieldName = .VisibleColumns.Last.FieldName
                    End If

                    DXGridUtil.ApplyBestFit(DXGridViewData, GridBestFitMode.Fast, -1, l_ColumnFieldName, 0, 300)

                    Dim l_FocusedColumn As GridColumn = .VisibleColumns.FirstOrDefault
                    If l_FocusedColumn IsNot Nothing Then
                        ' The input fields' Note is shown as a warning icon on the first visible
                        ' column, if there is one.
                        Utilities.DisplayWarningIconInGridColumn(l_FocusedColumn, WindowConfiguration.InputFields.Note)
                    End If

                    ' Makes the grid ask again for unbound values, so changed results or
                    ' configuration appear even when the row count is unchanged.
                    .RefreshData()

                End With
                ' Set while m_PreventEvents is still True, so the CheckedChanged handler does not
                ' echo this back as an IterationStepModeChanged event.
                DXCheckButtonIterationStep.Checked = IterationStepModeEnabled
            Finally
                m_PreventEvents = False
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Adds the heading-type choices, the group-by submenu, Collapse, Expand and the Find toggle to
    ''' the settings menu. Each heading item is checked when it matches
    ''' WindowConfiguration.DefaultCategoriesOrRanges, and clicking one only raises
    ''' DefaultCategoriesOrRangesChanged.
    ''' </summary>
    Protected Overrides Sub OnSettingsMenuShowing(p_Menu As DXPopupMenu)
        MyBase.OnSettingsMenuShowing(p_Menu)

        Dim l_DefaultCategoriesOrRangesMenuLabel As String = Localizer.SubmenuHeadingText(NameOf(DXDropDownButtonSettings), "DefaultCategoriesOrRanges", Nothing, Nothing, Nothing)
        Dim DefaultCategoriesOrRangesMenu As DXSubMenuItem = DXPopupMenuUtil.AddSubMenu(p_Menu, l_DefaultCategoriesOrRangesMenuLabel, True, False, Nothing)

        DXPopupMenuUtil.AddCheckMenuItem(DefaultCategoriesOrRangesMenu,
                         Localizer.MenuItemText(NameOf(DXDropDownButtonSettings), "RowHeading", Nothing, Nothing, Nothing),
                         Sub() RaiseEvent DefaultCategoriesOrRangesChanged(HeadingType.RowHeading),
                         WindowConfiguration.DefaultCategoriesOrRanges = HeadingType.RowHeading, True, False, Nothing, Nothing)

        DXPopupMenuUtil.AddCheckMenuItem(DefaultCategoriesOrRangesMenu,
                         Localizer.MenuItemText(NameOf(DXDropDownButtonSettings), "ColumnHeading", Nothing, Nothing, Nothing),
                         Sub() RaiseEvent DefaultCategoriesOrRangesChanged(HeadingType.ColumnHeading),
                         WindowConfiguration.DefaultCategoriesOrRanges = HeadingType.ColumnHeading, True, False, Nothing, Nothing)

        DXPopupMenuUtil.AddCheckMenuItem(DefaultCategoriesOrRangesMenu,
                         Localizer.MenuItemText(NameOf(DXDropDownButtonSettings), "UserDefined", Nothing, Nothing, Nothing),
                         Sub() RaiseEvent DefaultCategoriesOrRangesChanged(HeadingType.UserDefined),
                         WindowConfiguration.DefaultCategoriesOrRanges = HeadingType.UserDefined, True, False, Nothing, Nothing)

        With DXGridViewData

            Dim l_InputFields As RiskFieldInfoCollection = WindowConfiguration.InputFields

            ' Derived from the current group count; for example, 0 groups gives False. It is
            ' handed to the group submenu and to the Collapse and Expand items.
            Dim l_GroupMenuItemsEnabled As Boolean = .GroupCount > 0
            Dim l_GroupMenu As DXSubMenuItem = DXPopupMenuUtil.AddSubMenu(p_Menu,
                                                          RiskTable.SettingsMenu(Context,
                                                                                     RiskTableSettingsMenu.GroupRowsBy, Nothing, Nothing, Nothing), l_GroupMenuItemsEnabled, True, Nothing)

            For Each l_SortedField As PalFieldInfo In l_InputFields.GroupFields
                DXPopupMenuUtil.AddCheckMenuItem(l_GroupMenu, l_SortedField.Caption,
                                 Sub()
                                     ' Flips GroupEnabled on the shared field info, then rebuilds
                                     ' through UpdateWindowState, which reapplies each field's
                                     ' properties to its column.
                                     l_SortedField.GroupEnabled = Not l_SortedField.GroupEnabled
                                     UpdateWindowState()
                                 End Sub, l_SortedField.GroupEnabled, l_SortedField.Visible, False, Nothing, Nothing)
            Next

            DXPopupMenuUtil.AddMenuItem(p_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.Collapse, Nothing, Nothing, Nothing), Sub() .CollapseAllGroups(), l_GroupMenuItemsEnabled, False, Nothing, Nothing)
            DXPopupMenuUtil.AddMenuItem(p_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.Expand, Nothing, Nothing, Nothing), Sub() .ExpandAllGroups(), l_GroupMenuItemsEnabled, False, Nothing, Nothing)
            DXPopupMenuUtil.AddCheckMenuItem(p_Menu, RiskTable.SettingsMenu(Context, RiskTableSettingsMenu.Find, Nothing, Nothing, Nothing),
                             Sub()
                                 If .IsFindPanelVisible Then

                                     .HideFindPanel()
                                 Else

                                     .Focus()
                                     .ShowFindPanel()

                                 End If
                             End Sub, .IsFindPanelVisible, .OptionsFind.AllowFindPanel, True, Nothing, Nothing)
        End With

    End Sub

    ''' <summary>
    ''' The two copy items copy the whole view, without and with headers, using the same fixed
    ''' limits as the row popup menu. The Print, PDF and Excel items only raise
    ''' GenerateReportRequested; the report itself is built in GenerateReport.
    ''' </summary>
    Protected Overrides Sub OnExportMenuShowing(p_Menu As DevExpress.XtraBars.BarItemLinkCollection)
        MyBase.OnExportMenuShowing(p_Menu)

        Dim l_GridView As GridView = DXGridViewData
        Galvator.Risk.MainUI.Utilities.ApplyDefaultsToExportMenu(Context, p_Menu,
                                            Sub(s, ea) DXGridUtil.CopyGridView(l_GridView, False, True, 100000, 16000, Nothing),
                                            Sub(s, ea) DXGridUtil.CopyGridView(l_GridView, True, True, 100000, 16000, Nothing),
                                            Sub(s, ea) RaiseEvent GenerateReportRequested(ReportDestinationType.Print),
                                            Sub(s, ea) RaiseEvent GenerateReportRequested(ReportDestinationType.PDF),
                                            Sub(s, ea) RaiseEvent GenerateReportRequested(ReportDestinationType.Excel),
                                            ExportLimitsThreshold.Normal)

    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)

        Context.DisplayHelp(HelpContext.WhatIfResults_DataOneWay)

    End Sub

    ''' <summary>
    ''' Lets the base handle the change first, then forwards the new index to listeners.
    ''' </summary>
    Protected Overrides Sub OnSimulationChanged(p_SimulationIndex As Integer)
        MyBase.OnSimulationChanged(p_SimulationIndex)

        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)

    End Sub


    ''' <summary>
    ''' Ignored during UpdateWindowState. Otherwise the event is raised through BeginInvoke, after
    ''' the check change has finished, and it reads the button's Checked state at that time.
    ''' </summary>
    Private Sub DXCheckButtonIterationStep_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonIterationStep.CheckedChanged

        If Not m_PreventEvents Then
            BeginInvoke(Sub()
                            Dim l_CheckButton As CheckButton = CType(sender, CheckButton)
                            RaiseEvent IterationStepModeChanged(l_CheckButton.Checked)
                        End Sub)
        End If

    End Sub

    ''' <summary>
    ''' If step mode is still on when the window closes, it raises IterationStepModeChanged(False)
    ''' so listeners can leave that mode.
    ''' </summary>
    Private Sub DataWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles Me.Closing


        If IterationStepModeEnabled Then ' error occurred during last update in IterationStep mode
            RaiseEvent IterationStepModeChanged(False)
        End If
    End Sub

    ''' <summary>
    ''' Relabels the base menu's first item as "AllRuns"; this relies on the base adding at least
    ''' one item.
    ''' </summary>
    Protected Overrides Sub OnSimulationMenuShowing(p_Menu As DXPopupMenu)

        MyBase.OnSimulationMenuShowing(p_Menu)
        p_Menu.Items(0).Caption = Localizer.MenuItemText(DXDropDownButtonSimulation, "AllRuns", Nothing, Nothing, Nothing)


    End Sub


#End Region

#Region " DXGrid Event Handlers "

    Private Sub DXGridViewData_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) _
        Handles DXGridViewData.PopupMenuShowing

        ' Only the row menu on a data row gets the extra items; group rows and other menu types
        ' keep the default menu.
        If e.MenuType <> GridMenuType.Row Or e.HitInfo.InGroupRow Then
            Return
        End If
        Dim l_GridView As GridView = CType(e.HitInfo.View, GridView)

        DXPopupMenuUtil.AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.SelectAll, Nothing, Nothing, Nothing),
                               Sub() m_SelectionHelper.SelectAll(),
                               True, True, Nothing, Nothing)

        DXPopupMenuUtil.AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.CopySelection, Nothing, Nothing, Nothing),
                               Sub() DXGridUtil.CopyGridView(l_GridView, False, False, 100000, 16000, m_SelectionHelper),
                               True, False, Nothing, Nothing)

        DXPopupMenuUtil.AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.CopyWithHeaders, Nothing, Nothing, Nothing),
                                  Sub() DXGridUtil.CopyGridView(l_GridView, True, False, 100000, 16000, m_SelectionHelper),
                           True, False, Nothing, Nothing)

    End Sub

    Private Sub DXGridData_Leave(sender As Object, e As EventArgs) Handles DXGridData.Leave
        ' Leaving the grid ends step mode unless focus moved to the step button itself, so
        ' clicking the toggle is not cancelled by this Leave first.
        If IterationStepModeEnabled AndAlso ActiveControl IsNot DXCheckButtonIterationStep Then
            RaiseEvent IterationStepModeChanged(False)
        End If

    End Sub

    ''' <summary>
    ''' Supplies each unbound cell from its row's data index. For example, "OutputChange_2" splits
    ''' into two tokens and becomes GetOutputValue("OutputChange", index, 2), while "Category" gives
    ''' one token and goes to GetInputValue. If a lookup throws, e.Value is left unset.
    ''' </summary>
    Private Sub DXGridViewData_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) _
        Handles DXGridViewData.CustomUnboundColumnData

        If e.IsGetData AndAlso e.Column IsNot Nothing Then
            Try

                Dim l_FieldNameTokens As String() = e.Column.FieldName.Split(FIELD_NAME_SEPARATOR)
                Dim l_IsOutputField As Boolean = (l_FieldNameTokens.Length = 2)
                Dim l_DataIndex As WhatIfAnalysisDataIndex = WindowConfiguration.DataIndices(e.ListSourceRowIndex)
                If l_IsOutputField Then
                    e.Value = GetOutputValue(l_FieldNameTokens(0), l_DataIndex, CInt(l_FieldNameTokens(1)))
                Else
                    e.Value = GetInputValue(l_FieldNameTokens(0), l_DataIndex)
                End If
            Catch ex As Exception
                ' swallow exception.

            End Try
        End If

    End Sub


    Private Sub DXGridViewData_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) _
        Handles DXGridViewData.CustomColumnDisplayText

        ' Only Double values in InputValue and InputChange are reformatted with the input's own
        ' number formatter. The NA strings that GetInputValue returns for NaN keep their default
        ' text, and output columns are formatted by their repository items.
        If e.Value IsNot Nothing AndAlso e.Value.GetType() Is GetType(Double) Then
            Dim l_FieldName As String = e.Column.FieldName
            If l_FieldName.Equals("InputValue") Or l_FieldName.Equals("InputChange") Then

                Dim l_SampleValue As Double = DirectCast(e.Value, Double)
                Dim l_DataIndex As WhatIfAnalysisDataIndex = WindowConfiguration.DataIndices(e.ListSourceRowIndex)

                e.DisplayText = FormatInputValue(l_FieldName, l_DataIndex, l_SampleValue)
            End If
        End If

    End Sub

    Private Sub DXGridViewData_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) _
        Handles DXGridViewData.CustomDrawCell

        ' In step mode, the focused cell in a non-fixed column is coloured with the output or
        ' input colour from preferences, chosen by the two-token field-name test. Text colour is
        ' set to contrast with it.
        If e.Column IsNot Nothing AndAlso
           e.Column.Fixed = FixedStyle.None AndAlso
           IterationStepModeEnabled Then
            Dim l_GridView As GridView = CType(sender, GridView)

            If e.Column Is l_GridView.FocusedColumn AndAlso
                e.RowHandle = l_GridView.FocusedRowHandle Then

                Dim l_Color As Color = If(e.Column.FieldName.Split(FIELD_NAME_SEPARATOR).Length = 2,
                                          Context.Preferences.CellFormatting.OutputColor,
                                          Context.Preferences.CellFormatting.InputColor)
                Dim l_TextColor As Color = ColorUtil.TextConstrastColor(l_Color)

                e.Appearance.BackColor = l_Color
                e.Appearance.ForeColor = l_TextColor

            End If
        End If
    End Sub

    ''' <summary>
    ''' Used by the columns that AddColumnsToGridView sets to custom sort mode. Values are compared
    ''' by absolute value, so -5 and 3 are compared as 5 and 3. Non-Double values, such as the NA
    ''' strings, become NaN, and their place is left to CompareDoubles. Comparing Nothing with a
    ''' value gives 1 when ascending and -1 when descending, and two Nothing values compare equal.
    ''' </summary>
    Private Sub DXGridViewData_CustomColumnSort(ByVal sender As Object, ByVal e As CustomColumnSortEventArgs) _
        Handles DXGridViewData.CustomColumnSort

        If e.Value1 IsNot Nothing And e.Value2 IsNot Nothing Then

            Dim l_Value1 As Double = If(e.Value1.GetType() Is GetType(Double), CDbl(e.Value1), Double.NaN)
            Dim l_Value2 As Double = If(e.Value2.GetType() Is GetType(Double), CDbl(e.Value2), Double.NaN)

            e.Result = DoubleUtil.CompareDoubles(
                Math.Abs(l_Value1),
                Math.Abs(l_Value2),
                e.SortOrder = ColumnSortOrder.Ascending)

        ElseIf e.Value1 Is Nothing And e.Value2 IsNot Nothing Then
            e.Result = If(e.SortOrder = ColumnSortOrder.Ascending, 1, -1)
        ElseIf e.Value1 IsNot Nothing And e.Value2 Is Nothing Then
            e.Result = If(e.SortOrder = ColumnSortOrder.Ascending, -1, 1)
        Else
            e.Result = 0
        End If
        e.Handled = True
        Return
    End Sub

    'The purpose of this code is to set the grid back top the start
    ' when sorting changes.
    Private Sub DXGridViewData_EndSorting(sender As Object, e As EventArgs) _
        Handles DXGridViewData.EndSorting

        ' Skipped during UpdateWindowState and in step mode, so the focused iteration row is not
        ' scrolled away. Scrolling to the top is deferred until the grid has finished applying the
        ' sort.
        If Not m_PreventEvents AndAlso
            Not IterationStepModeEnabled Then

            BeginInvoke(New MethodInvoker(Sub()
                                              DXGridViewData.TopRowIndex = 0
                                          End Sub))
        End If

    End Sub

    ''' <summary>
    ''' Handles display gridlines when there are multiple simulations until 
    ''' the table data is refactored at a later date.
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <param name="e">RowFilterEventArgs</param>
    ''' <remarks></remarks>
    Private Sub DXGridViewData_CustomRowFilter(sender As Object, e As RowFilterEventArgs) _
        Handles DXGridViewData.CustomRowFilter

        If WindowConfiguration.MultipleSimsEnabled Then
            Dim l_SimSelected As Integer = WindowConfiguration.MultipleSimsSelectedIndex


            ' A negative selected index shows every row. Otherwise each row's simulation is its
            ' list index modulo NumSimulations; with 3 simulations, row 7 gives 1, so it is hidden
            ' unless simulation 1 is selected. Matching rows are not handled, so normal filtering
            ' still applies to them.
            If l_SimSelected >= 0 Then
                ' matching grouped data generator computation.
                Dim l_RiskSimindex As Integer = e.ListSourceRow Mod WindowConfiguration.NumSimulations

                If l_SimSelected <> l_RiskSimindex Then

                    e.Visible = False
                    e.Handled = True
                End If
            End If

        End If

    End Sub

#Region " CellMerge "
    ''' <summary>
    ''' The handler always sets Handled, so the grid's own value-based merging is never used.
    ''' </summary>
    Private Sub DXGridViewData_CellMerge(sender As Object, e As CellMergeEventArgs) Handles DXGridViewData.CellMerge

        Dim l_GridView As GridView = CType(sender, GridView)

        e.Merge = False
        If l_GridView.IsDataRow(e.RowHandle1) And l_GridView.IsDataRow(e.RowHandle2) Then
            Dim l_DataIndex1 As WhatIfAnalysisDataIndex _
                = WindowConfiguration.DataIndices(l_GridView.GetDataSourceRowIndex(e.RowHandle1))
            Dim l_DataIndex2 As WhatIfAnalysisDataIndex _
                = WindowConfiguration.DataIndices(l_GridView.GetDataSourceRowIndex(e.RowHandle2))

            ' RiskFieldCommonType.Cell.ToString gives "Cell". Two rows for input 2 in simulations
            ' 0 and 1 merge in other mergeable columns such as "Name", but not in "Cell", because
            ' the cell address is per simulation.
            If e.Column.FieldName = RiskFieldCommonType.Cell.ToString Then
                e.Merge = (l_DataIndex1.InputIndex = l_DataIndex2.InputIndex AndAlso
                           l_DataIndex1.SimIndex = l_DataIndex2.SimIndex)
            Else
                e.Merge = (l_DataIndex1.InputIndex = l_DataIndex2.InputIndex)
            End If

        End If
        e.Handled = True

    End Sub
#End Region ' CellMerge

    ''' <summary>
    ''' Deferred with BeginInvoke so the grid has settled its focus before the focused column and
    ''' row are read. A group row enables nothing and raises no iteration change.
    ''' </summary>
    Private Sub DXGridViewData_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) _
        Handles DXGridViewData.FocusedRowChanged

        If Not m_PreventEvents Then
            BeginInvoke(Sub()
                            Dim l_GridView As GridView = CType(sender, GridView)
                            Dim l_FocusedResult As SimulatedResultReference = GetFocusedResultReference(l_GridView.FocusedColumn)

                            If l_GridView.IsDataRow(e.FocusedRowHandle) Then 'enable IterationStep Button
                                Dim l_DataSourceRowIndex As Integer = l_GridView.GetFocusedDataSourceRowIndex
                                Dim l_DataIndex As WhatIfAnalysisDataIndex = WindowConfiguration.DataIndices(l_DataSourceRowIndex)
                                DXCheckButtonIterationStep.Enabled = True
                                RaiseEvent FocusedIterationChanged(l_DataIndex.IterationIndex)
                            End If

                            ' FocusedResultChanged is raised only when a data row and column gave
                            ' a real reference.
                            If l_FocusedResult.Type <> SimulatedResultReferenceType.Unspecified Then

                                RaiseEvent FocusedResultChanged(l_FocusedResult)

                            End If

                        End Sub)
        End If

    End Sub

    ''' <summary>
    ''' Unlike the row handler, this runs at once and raises even an unspecified reference. It then
    ''' calls only the base UpdateWindowState, so the grid is not rebuilt.
    ''' </summary>
    Private Sub DXGridViewData_FocusedColumnChanged(sender As Object, e As FocusedColumnChangedEventArgs) _
        Handles DXGridViewData.FocusedColumnChanged

        If Not m_PreventEvents Then
            Dim l_FocusedResult As SimulatedResultReference = GetFocusedResultReference(e.FocusedColumn)
            RaiseEvent FocusedResultChanged(l_FocusedResult)
            MyBase.UpdateWindowState()
        End If

    End Sub

    Private Sub DXGridViewData_DoubleClick(sender As Object, e As EventArgs) _
        Handles DXGridViewData.DoubleClick

        Dim l_GridView As GridView = CType(sender, GridView)
        Dim l_HitInfo As GridHitInfo = l_GridView.CalcHitInfo(l_GridView.GridControl.PointToClient(MousePosition))

        ' Double-clicking a column header sorts by that column alone. Ascending becomes
        ' descending, and any other state becomes ascending. Other sorts are cleared first.
        If l_HitInfo.InColumn Then
            If l_HitInfo.Column.SortOrder = ColumnSortOrder.Ascending Then
                l_GridView.ClearSorting()
                l_HitInfo.Column.SortOrder = ColumnSortOrder.Descending
            Else
                l_GridView.ClearSorting()
                l_HitInfo.Column.SortOrder = ColumnSortOrder.Ascending
            End If
        End If

    End Sub


    Private Sub DXGridViewData_EndGrouping(sender As Object, e As EventArgs) _
        Handles DXGridViewData.EndGrouping

        Dim l_GridView As BandedGridView = CType(sender, BandedGridView)

        ' Grouped columns are taken out of their band; UpdateWindowState puts them back into the
        ' input band.
        For Each l_GridColumn As BandedGridColumn In l_GridView.GroupedColumns
            l_GridColumn.OwnerBand = Nothing
        Next

    End Sub
#End Region

#Region " Private Helper Methods "

    ''' <summary>
    ''' Attached in GenerateReport. For data-area cells of InputValue or InputChange that hold a
    ''' Double, it sets that input's Excel number format; NA strings and all other cells keep the
    ''' report's default format.
    ''' </summary>
    Private Sub OnReport_CustomizeCell(s As GridView, e As CustomizeCellEventArgs)
        If e.Value IsNot Nothing Then
            If e.AreaType = SheetAreaType.DataArea Then
                Dim l_FieldName As String = e.ColumnFieldName
                If l_FieldName.Equals("InputValue") Or l_FieldName.Equals("InputChange") Then
                    If e.Value.GetType Is GetType(Double) Then
                        Dim l_SampleValue As Double = DirectCast(e.Value, Double)
                        Dim l_DataIndex As WhatIfAnalysisDataIndex = WindowConfiguration.DataIndices(e.DataSourceRowIndex)

                        Dim l_NumberFormat As String = FormatInputValueInXL(l_FieldName, l_DataIndex, l_SampleValue)
                        e.Formatting.NumberFormat = l_NumberFormat
                        e.Handled = True
                    End If
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' For an output column the reference is a SimulatedOutput built from the field-name suffix and
    ''' the row's simulation. For an input column it is a SimulatedInput built from the row's input
    ''' index and simulation.
    ''' </summary>
    Private Function GetFocusedResultReference(p_FocusedColumn As GridColumn) As SimulatedResultReference
        Dim l_SimulatedResultReference As SimulatedResultReference
        ' A focused group row has no data index, so it gives no reference, as no focused column does.
        If p_FocusedColumn IsNot Nothing AndAlso p_FocusedColumn.View.IsDataRow(p_FocusedColumn.View.FocusedRowHandle) Then
            Dim l_FieldName As String = p_FocusedColumn.FieldName
            Dim l_FieldNameTokens As String() = l_FieldName.Split(FIELD_NAME_SEPARATOR)
            Dim l_DataSourceRowIndex As Integer = p_FocusedColumn.View.GetFocusedDataSourceRowIndex
            Dim l_DataIndex As WhatIfAnalysisDataIndex = WindowConfiguration.DataIndices(l_DataSourceRowIndex)
            If l_FieldNameTokens.Length = 2 Then
                l_SimulatedResultReference =
                    New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, CInt(l_FieldNameTokens(1)), l_DataIndex.SimIndex)
            Else
                l_SimulatedResultReference = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, l_DataIndex.InputIndex, l_DataIndex.SimIndex)
            End If
        End If
        Return l_SimulatedResultReference
    End Function

    ''' <summary>
    ''' Returns the value for an input field of one row, looked up by the row's input and
    ''' simulation. NaN numbers become the localised NA string, so these columns can hold both
    ''' strings and Doubles. That is why sorting and display formatting check the value's type.
    ''' Field names not listed here give Nothing.
    ''' </summary>
    Private Function GetInputValue(p_FieldName As String, p_DataIndex As WhatIfAnalysisDataIndex) As Object

        Dim l_Value As Object = Nothing
        Dim l_InputResult As SimulatedInput = Context.SimulationResults.SimulatedInputResult(p_DataIndex.InputIndex, p_DataIndex.SimIndex)
        Select Case p_FieldName
            Case "Workbook"
                l_Value = l_InputResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook)
            Case "Worksheet"
                l_Value = l_InputResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.OnlyWorksheet)
            Case "Category"
                Dim l_Category As String = l_InputResult.InputCategoryName(WindowConfiguration.DefaultCategoriesOrRanges)
                ' An input with no category shows the localised "None" text instead of an empty
                ' cell.
                l_Value = If(String.IsNullOrEmpty(l_Category),
                             Localizer.ControlText("DXGridData_CategoryColumn", "None", Nothing, Nothing, Nothing, Nothing),
                             l_Category)
            Case "Name"
                l_Value = l_InputResult.Name(True)
            Case "Cell"
                l_Value = l_InputResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
            Case "Function"
                l_Value = l_InputResult.FormulaLocal
            Case "InputValue"
                Dim l_SampleValue As Double = l_InputResult.GetSampleValue(p_DataIndex.IterationIndex)
                If Double.IsNaN(l_SampleValue) Then
                    l_Value = Context.CommonString(CommonString.NA, Nothing, Nothing, Nothing)
                Else
                    l_Value = l_SampleValue
                End If
            Case "InputChange"
                Dim l_ChangeValue As Double = l_InputResult.GetChangeValue(p_DataIndex.IterationIndex)
                If Double.IsNaN(l_ChangeValue) Then
                    l_Value = Context.CommonString(CommonString.NA, Nothing, Nothing, Nothing)
                Else
                    l_Value = l_ChangeValue
                End If
            Case "InputPercentChange"
                Dim l_PercentChange As Double = l_InputResult.GetPercentChange(p_DataIndex.IterationIndex)
                If Double.IsNaN(l_PercentChange) Then
                    l_Value = Context.CommonString(CommonString.NA, Nothing, Nothing, Nothing)
                Else
                    l_Value = l_PercentChange
                End If
            Case "Step"
                ' Step and simulation are stored zero-based and shown one-based, so StepIndex 0
                ' displays as 1.
                l_Value = p_DataIndex.StepIndex + 1
            Case "Simulation"
                l_Value = p_DataIndex.SimIndex + 1

        End Select

        Return l_Value
    End Function

    ''' <summary>
    ''' Unlike GetInputValue, this returns the raw Double from the output result, NaN included, and
    ''' leaves formatting to the column's repository item.
    ''' </summary>
    Private Function GetOutputValue(p_FieldName As String, p_DataIndex As WhatIfAnalysisDataIndex, p_OutputIndex As Integer) As Object
        Dim l_Value As Object = Nothing
        Dim l_OutputResult As SimulatedOutput = Context.SimulationResults.SimulatedOutputResult(p_OutputIndex, p_DataIndex.SimIndex)


        Select Case p_FieldName
            Case "OutputValue"
                l_Value = l_OutputResult.GetSampleValue(p_DataIndex.IterationIndex)
            Case "OutputChange"
                l_Value = l_OutputResult.GetChangeValue(p_DataIndex.IterationIndex)
            Case "OutputPercentChange"
                l_Value = l_OutputResult.GetPercentChange(p_DataIndex.IterationIndex)
            Case Else
                'nothing
        End Select
        Return l_Value

    End Function


    ''' <summary>
    ''' Formats a sample or change value with the number formatter of the row's own input, so inputs
    ''' in one column can show different formats. Other field names give Nothing.
    ''' </summary>
    Private Function FormatInputValue(p_FieldName As String, p_DataIndex As WhatIfAnalysisDataIndex, p_Value As Double) As String
        Dim l_Str As String = Nothing
        Dim l_InputResult As SimulatedInput = Context.SimulationResults.SimulatedInputResult(p_DataIndex.InputIndex, p_DataIndex.SimIndex)

        Select Case p_FieldName
            Case "InputValue", "InputChange"
                l_Str = l_InputResult.NumberFormatter.FormatDistributedValue(p_Value, False, True)
            Case Else
                'do nothing
        End Select

        Return l_Str

    End Function

    ''' <summary>
    ''' Gives the Excel number-format string that matches the row's input formatter, for use in
    ''' OnReport_CustomizeCell.
    ''' </summary>
    Private Function FormatInputValueInXL(p_FieldName As String, p_DataIndex As WhatIfAnalysisDataIndex, p_Value As Double) As String
        Dim l_Str As String = Nothing
        Dim l_InputResult As SimulatedInput = Context.SimulationResults.SimulatedInputResult(p_DataIndex.InputIndex, p_DataIndex.SimIndex)

        Select Case p_FieldName
            Case "InputValue", "InputChange"
                l_Str = l_InputResult.NumberFormatter.ExcelNumberFormatEquivalent(p_Value)
            Case Else
                'do nothing
        End Select

        Return l_Str

    End Function


    ''' <summary>
    ''' Applies shared grid defaults, then sets row selection. ForceInitialize runs before
    ''' Columns.Clear so any designer columns exist before they are removed and the input band is
    ''' built.
    ''' </summary>
    Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As BandedGridView, p_Fields As RiskFieldInfoCollection)

        Dim l_GridView As BandedGridView = p_GridView
        Galvator.Risk.MainUI.Utilities.ApplyGridViewDefaults(Context, p_GridView, False, False, True, False, True, True)
        RemoveIconsFromFindPanelPopups(l_GridView.GridControl, BarManager)
        l_GridView.ViewCaption = Localizer.ControlText(NameOf(DXGridData), "Report", Nothing, Nothing, Nothing, Nothing)
        l_GridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
        l_GridView.FocusRectStyle = DrawFocusRectStyle.RowFocus
        l_GridView.GridControl.ForceInitialize()
        l_GridView.Columns.Clear()
        AddColumnsToGridView(p_GridView, p_Fields)

    End Sub


    ''' <summary>
    ''' Creates one band and one unbound column per field. Fixed bands, used for inputs, are pinned
    ''' left, cannot move and have centred headers; output bands scroll and can be moved. Band name
    ''' and caption fall back to the field collection's own values.
    ''' </summary>
    Private Sub AddColumnsToGridView(ByRef p_GridView As BandedGridView,
                                        p_Fields As RiskFieldInfoCollection,
                                        Optional p_BandName As String = Nothing,
                                        Optional p_BandCaption As String = Nothing,
                                        Optional p_BandFixed As Boolean = True,
                                        Optional p_SimResult As SimulatedResult = Nothing)

        Dim l_Band As GridBand = p_GridView.Bands.Add
        l_Band.Name = If(p_BandName, p_Fields.Name)
        l_Band.Caption = If(p_BandCaption, p_Fields.Caption)
        l_Band.ToolTip = l_Band.Caption
        l_Band.Fixed = If(p_BandFixed, FixedStyle.Left, FixedStyle.None)
        l_Band.OptionsBand.AllowMove = Not p_BandFixed
        l_Band.AppearanceHeader.TextOptions.HAlignment = If(p_BandFixed,
                                                            HorzAlignment.Center,
                                                            HorzAlignment.Default)
        l_Band.AppearanceHeader.Options.UseTextOptions = True

        For Each l_Field As RiskFieldInfo In p_Fields
            ' input and output fields are handled differently.

            Dim l_GridColumn As BandedGridColumn
            'persistence based on fieldname
            l_GridColumn = AddUnboundGridColumn(p_GridView, l_Field, True)

            l_GridColumn.DisplayFormat.FormatType = FormatType.None
            l_GridColumn.OwnerBand = l_Band

            ' Matched on the plain field name, before the output suffix is added below. The
            ' OutputValue and OutputChange cases read p_SimResult, so those fields must be passed
            ' with a result.
            Select Case l_GridColumn.FieldName
                Case "Name", "Function"
                    Dim l_NameRepositoryItemMemoEdit = New RepositoryItemMemoEdit
                    With l_NameRepositoryItemMemoEdit
                        .Appearance.Options.UseTextOptions = True
                        .Appearance.TextOptions.WordWrap = WordWrap.NoWrap
                    End With
                    l_GridColumn.ColumnEdit = l_NameRepositoryItemMemoEdit

                Case "InputValue", "InputChange"

                    l_GridColumn.SortMode = ColumnSortMode.Custom

                Case "OutputValue", "OutputChange"
                    Dim l_ValueRepositoryItemTextEdit = New RepositoryItemTextEdit
                    With l_ValueRepositoryItemTextEdit
                        .DisplayFormat.FormatType = FormatType.Custom
                        .DisplayFormat.Format = New Utilities.DistributedValueFormatter(p_SimResult.NumberFormatter)
                        .XlsxFormatString = p_SimResult.ExcelNumberFormat
                    End With

                    l_GridColumn.SortMode = ColumnSortMode.Custom
                    l_GridColumn.ColumnEdit = l_ValueRepositoryItemTextEdit


                Case "OutputPercentChange", "InputPercentChange"
                    Dim l_PercentRepositoryItemTextEdit = New RepositoryItemTextEdit
                    With l_PercentRepositoryItemTextEdit
                        .DisplayFormat.FormatType = FormatType.Custom
                        .DisplayFormat.Format = New Utilities.PercentageFormatter(Context.Language)
                        .XlsxFormatString = "0.00%"
                    End With

                    l_GridColumn.SortMode = ColumnSortMode.Custom
                    l_GridColumn.ColumnEdit = l_PercentRepositoryItemTextEdit
                Case Else
                    'nothing
            End Select

            ' Appends the result's ItemIndex, for example "OutputValue" becomes "OutputValue_4".
            ' GetOutputValue later uses that number as the output index, so it has to match the
            ' position the output was fetched from.
            If p_SimResult IsNot Nothing Then
                l_GridColumn.FieldName &= FIELD_NAME_SEPARATOR & p_SimResult.ItemIndex
            End If
        Next

    End Sub
#End Region

    Public Sub GenerateReport(p_Report As Report) Implements IWhatIfAnalysisDataWindow.GenerateReport
        Dim l_ReportDestinationType As ReportDestinationType = p_Report.DevExReport.ReportOutput
        ' Estimates the cell count from the visible columns of the first band, which is the input
        ' band, times RowCount minus 2. CLng comes first so the product is computed as Long.
        Dim l_NumCells As Long = CLng(DXGridViewData.Bands(0).Columns.VisibleColumnCount) * (DXGridViewData.RowCount - 2)
        ' Excel allows 10,000,000 cells and other destinations 1,000,000. For example, 8 columns
        ' by 200,000 rows is 1,600,000, which blocks a PDF but not an Excel export.
        Dim l_CellsLimit As Integer = If(l_ReportDestinationType = ReportDestinationType.Excel, 10000000, 1000000)

        If l_NumCells > l_CellsLimit Then
            Dim l_Message As String
            Select Case l_ReportDestinationType
                Case ReportDestinationType.Excel
                    l_Message = Localizer.Message("ExcelCellsLimitError", Context.ProductName, Format(l_CellsLimit, "N0"), Nothing)
                Case ReportDestinationType.PDF
                    l_Message = Localizer.Message("PDFCellsLimitError", Context.ProductName, Format(l_CellsLimit, "N0"), Nothing)
                Case ReportDestinationType.Print
                    l_Message = Localizer.Message("PrintCellsLimitError", Context.ProductName, Format(l_CellsLimit, "N0"), Nothing)
                Case Else
                    ' Only reached when the limit is exceeded and the destination is not Excel,
                    ' PDF or Print.
                    Throw New ArgumentOutOfRangeException("ReportType")
            End Select
            Context.DisplayFormMessage(Me, l_Message, Nothing)
            Return
        End If

        ' Attached before generation so exported input cells get their per-input Excel number
        ' formats. The report covers only this grid view.
        AddHandler p_Report.CustomizeCell, AddressOf OnReport_CustomizeCell
        p_Report.GenerateGridReport(Context, Me, New GridView() {DXGridViewData})
    End Sub
End Class
