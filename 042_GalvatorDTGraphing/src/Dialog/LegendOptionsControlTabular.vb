' Provides the legend tab of a graph options dialog, which edits a StandardLegend. The constructor
' decides which features the legend supports and fills the combo boxes. PutValuesIntoControl
' copies the legend's settings into the controls and clones its statistics into
' m_LegendStatistics. Each user change re-runs ConfigureControl, which shows, hides, enables or
' disables the child controls from the current control values. After DoControlValidation accepts
' the confidence text, GetValuesFromControl writes everything back to the legend. PreventRecursion
' is set while values are loaded so that control events do not trigger ConfigureControl partway
' through.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports System.Resources
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base

Namespace Dialog
Friend Class LegendOptionsControlTabular
    Inherits OptionsControl

    ''' <summary>
    ''' The graphing legend that we are working with
    ''' </summary>
    Private m_Legend As StandardLegend

    ''' <summary>
    ''' When the graph's legend has an information panel enabled, this
    ''' field indicates whether we have a control to support the 
    ''' confidence used to calculate the statistics in the statistics
    ''' grid.
    ''' </summary>
    Private m_SupportsConfidenceLevelEntryForStatisticsGrid As Boolean

    ''' <summary>
    ''' This is true is the graph is this type that supports a table
    ''' </summary>
    Private m_SupportsStatsTables As Boolean

    Public Sub New(ByVal p_Legend As StandardLegend)
        MyBase.New(p_Legend.Graph)
        m_Legend = p_Legend
        ' Confidence entry needs an enabled info panel, a statistics collection and a "MeanCI"
        ' item. AndAlso short-circuits, so a Nothing Statistics is never dereferenced.
        Me.m_SupportsConfidenceLevelEntryForStatisticsGrid = (p_Legend.InfoPanelEnabled AndAlso (Not p_Legend.Statistics Is Nothing) AndAlso p_Legend.Statistics.HasItem("MeanCI", False))
        Me.m_SupportsStatsTables = p_Legend.SupportsStatisticsTable
        ' Set before InitializeComponent and the combo filling, so the change events they raise
        ' skip ConfigureControl.
        PreventRecursion = True
        InitializeComponent()
        ' Runs after the support flags are set, because LocalizeControl reads
        ' m_SupportsStatsTables to decide whether to offer the "StatsLegend" view.
        Call LocalizeControl()
        ' The legend stores the confidence level as a fraction. That is why PutValuesIntoControl
        ' multiplies it by 100 for display and GetValuesFromControl divides the entered text by
        ' 100.
        TextConfidenceLevel.Manager.ConfigureDoubleField(Graph.WinFormsProductContext, LabelConfidenceLevel.Text, TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, True, True, Double.NaN, Double.NaN)
        With StatisticsList
            .CheckOnClick = True
            .HorizontalScrollbar = False
            .Appearance.TextOptions.Trimming = Trimming.EllipsisCharacter
            .ShowToolTipForTrimmedText = DefaultBoolean.True
            ' This context button is the redefine button for a statistic. Clicking it reaches
            ' StatisticsList_ContextButtonClick, and StatisticsList_CustomizeContextItem decides
            ' on which row it appears.
            Dim btn As New DevExpress.Utils.SimpleContextButton
            btn.AlignmentOptions.Panel = ContextItemPanel.Bottom
            btn.AlignmentOptions.Position = ContextItemPosition.Far
            btn.Id = Guid.NewGuid
            btn.ImageOptionsCollection.ItemNormal.SvgImage = SVGImages.GetButtonImage(SVGButtonImage.BriefcaseEmpty)
            btn.Name = "DXCButtonEdit"
            .ContextButtons.Add(btn)
        End With
        PreventRecursion = False
    End Sub

    ''' <summary>Localizes the control</summary>
    Private Sub LocalizeControl()
        ' Each caption's resource key is built from the control's name by AssignControlText.
        AssignControlText(CheckBoxDisplayLegend)
        AssignControlText(LabelView)
        AssignControlText(LabelLegendPosition)
        AssignControlText(PalGroupStatisticsTable)
        AssignControlText(PalGroupFormatting)
        AssignControlText(LabelLegendFont)
        AssignControlText(LabelLegendColor)
        AssignControlText(LabelTableFont)
        AssignControlText(LabelConfidenceLevel)
        PalGroupLegendOptions.Text = Graph.GetString("OptionsDialog_TabularLegendTab_Label_LegendOptions")
        ' In each group, the first custom header button is the "Automatic" toggle. Its Checked
        ' state maps to FormattingIsAutomatic or StatisticsTableIsAutomatic.
        PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.Automatic, Nothing, Nothing, Nothing)
        PalGroupStatisticsTable.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.Automatic, Nothing, Nothing, Nothing)
        PalGroupStatisticsTable.Text = Graph.GetString("InfoPanelView_DisplayName_Statistics")

        ' Item order matters here. "Legend" is always index 0, and "StatsLegend" is index 1 only
        ' when stats tables are supported. ComboLegendStyle_DisplayTable and ConfigureControl test
        ' these indexes directly.
        With ComboLegendView.Properties.Items
            .Clear()                    ' Clear Previous Values
            .Add(New ComboItem("Legend", Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendStyle_SimpleLegend")))
            If m_SupportsStatsTables Then .Add(New ComboItem("StatsLegend", Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendStyle_LegendWithStatisticsTable")))
            If Graph.Legend.InfoPanelEnabled Then
                For i As Integer = 0 To Graph.Legend.InfoPanelViewCount - 1
                    Dim ipv As InfoPanelView = Graph.Legend(i)
                    ' Only enabled info panel views are offered. A saved active view with no
                    ' matching item leaves the combo with no selection after SetComboSeletion.
                    If ipv.GetEnabledState Then
                        .Add(New ComboItem(ipv.InternalName, ipv.DialogDescription))
                    End If
                Next
            End If
        End With

        ' Show Legend - Placement
        With ComboLegendPosition.Properties.Items
            .Clear()                    ' Clear Previous Values
            ' These three entries must follow the numeric order of LegendPosition, because
            ' ComboLegendPosition_TypedValue converts directly between the selected index and the
            ' enum.
            .Add(Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_Automatic"))
            .Add(Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_RightOfGraph"))
            .Add(Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_BottomOfGraph"))
        End With

    End Sub

    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The resource key uses the control name, with "PalGroup" replaced by "Label". For
        ' example, PalGroupFormatting looks up
        ' "OptionsDialog_TabularLegendTab_ControlCaption_LabelFormatting", while
        ' CheckBoxDisplayLegend keeps its own name.
        p_Control.Text = Graph.GetString("OptionsDialog_TabularLegendTab_ControlCaption_" + p_Control.Name.Replace("PalGroup", "Label"))
    End Sub

    ''' <summary>
    ''' Loads the controls from the graph's legend with PreventRecursion set, so that setting values
    ''' fires no ConfigureControl calls.
    ''' </summary>
    Friend Overrides Sub PutValuesIntoControl()
        Me.PreventRecursion = True
        Dim l As StandardLegend = DirectCast(Me.Graph.Legend, StandardLegend)
        If Me.m_SupportsConfidenceLevelEntryForStatisticsGrid Then
            ' The stored fraction becomes a percent string, so 0.95 is shown as "95%".
            Me.TextConfidenceLevel.Text = (DirectCast(m_Legend.Statistics.Item("MeanCI").StatisticDefinition, DistributionMeanConfIntervalStatistic).ConfidenceLevel * 100.0#) & "%"
            ' The confidence controls take over the position controls' place. ConfigureControl
            ' shows the position controls only for index 0 and the confidence controls only for
            ' the "Statistics" view, so both pairs are never visible together.
            Me.LabelConfidenceLevel.Location = Me.LabelLegendPosition.Location
            Me.TextConfidenceLevel.Location = Me.ComboLegendPosition.Location
        End If
        If Me.Graph.Legend.InfoPanelEnabled Then
            ' "None" or an empty view means the legend is hidden. The view combo still selects
            ' "Legend" so it has a valid choice if the box is checked again.
            Select Case l.InfoPanelActiveView
                Case "None", ""
                    CheckBoxDisplayLegend.Checked = False
                    ComboItem.SetComboSeletion(ComboLegendView, "Legend")
                Case "Legend"
                    CheckBoxDisplayLegend.Checked = True
                    ComboItem.SetComboSeletion(ComboLegendView, "Legend")
                Case "StatsLegend"
                    CheckBoxDisplayLegend.Checked = True
                    ComboItem.SetComboSeletion(ComboLegendView, "StatsLegend")
                Case Else
                    CheckBoxDisplayLegend.Checked = True
                    ComboItem.SetComboSeletion(ComboLegendView, l.InfoPanelActiveView)
            End Select
        Else
            ' Without an info panel, visibility and the table choice come straight from Visible
            ' and DisplayStatisticsTable.
            CheckBoxDisplayLegend.Checked = l.Visible
            ComboLegendStyle_DisplayTable = l.DisplayStatisticsTable
        End If
        ComboLegendPosition_TypedValue = l.Position

        If m_SupportsStatsTables Then
            Me.PalGroupStatisticsTable.CustomHeaderButtons(0).Properties.Checked = l.StatisticsTableIsAutomatic
            ' Edits happen on a clone, so the legend's statistics stay untouched until
            ' GetValuesFromControl assigns the clone. StatisticsList_DrawItem also compares the
            ' clone against the legend's originals.
            Me.m_LegendStatistics = l.Statistics.Clone
            StatisticsList_FillList(m_LegendStatistics)
        End If

        Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = l.FormattingIsAutomatic
        Me.ColorComboLegend.Color = l.Color
        Me.FontSelectorLegend.SelectedFont = l.MainFont
        Me.FontSelectorTable.SelectedFont = l.DetailFont
        l = Nothing
        Me.PreventRecursion = False
    End Sub

    ''' <summary>
    ''' Writes the control values back into m_Legend. It is meant to run after DoControlValidation
    ''' has accepted the confidence text.
    ''' </summary>
    Friend Overrides Sub GetValuesFromControl()
        Dim l As StandardLegend = m_Legend
        If Me.Graph.Legend.InfoPanelEnabled Then
            If CheckBoxDisplayLegend.Checked Then
                ' If the view combo has no selection, the legend's active view is left unchanged.
                If Not ComboLegendView.SelectedItem Is Nothing Then l.InfoPanelActiveView = ComboItem.GetComboSelection(ComboLegendView.SelectedItem)
            Else
                l.InfoPanelActiveView = "None"
            End If
            ' Confidence level 
            If (Me.m_SupportsConfidenceLevelEntryForStatisticsGrid And l.InfoPanelActiveView = "Statistics") Then
                Dim conf As Double = CDbl(StringUtil.RemoveTrailingString(Trim(Me.TextConfidenceLevel.Text), "%")) / 100.0#
                DirectCast(l.Statistics.Item("MeanCI").StatisticDefinition, DistributionMeanConfIntervalStatistic).ConfidenceLevel = conf
                If (Not Me.m_LegendStatistics Is Nothing) AndAlso Me.m_LegendStatistics.HasItem("MeanCI", False) Then DirectCast(Me.m_LegendStatistics.Item("MeanCI").StatisticDefinition, DistributionMeanConfIntervalStatistic).ConfidenceLevel = conf
            End If
        Else
            ' Without an info panel, the check box and view index drive Visible and
            ' DisplayStatisticsTable directly.
            l.Visible = CheckBoxDisplayLegend.Checked
            l.DisplayStatisticsTable = ComboLegendStyle_DisplayTable
        End If
        l.Position = ComboLegendPosition_TypedValue

        If m_SupportsStatsTables Then
            l.StatisticsTableIsAutomatic = Me.PalGroupStatisticsTable.CustomHeaderButtons(0).Properties.Checked
            ' When the table is Automatic, the list's check marks are discarded and the legend
            ' keeps its own statistics.
            If l.StatisticsTableIsAutomatic = False Then
                ' Check states are copied into the clone by index, which works because the list
                ' was filled from that clone in order. The clone then becomes the legend's
                ' collection.
                StatisticsList_GetSelectedItems(Me.m_LegendStatistics)
                l.Statistics = Me.m_LegendStatistics
            End If
        End If

        l.FormattingIsAutomatic = Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked
        ' When formatting is Automatic, the legend's color and fonts are not overwritten.
        If l.FormattingIsAutomatic = False Then
            l.Color = ColorComboLegend.Color
            l.MainFont = FontSelectorLegend.SelectedFont
            l.DetailFont = FontSelectorTable.SelectedFont
        End If
        l = Nothing
    End Sub

    ''' <summary>
    ''' One handler serves all four controls. Each change recomputes the layout unless values are
    ''' currently being loaded.
    ''' </summary>
    Private Sub ChangeStateEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxDisplayLegend.CheckedChanged, ComboLegendView.SelectedIndexChanged, ComboLegendPosition.SelectedIndexChanged, StatisticsList.SelectedIndexChanged
        If Not Me.PreventRecursion Then Call Me.ConfigureControl()
    End Sub

    Private Sub LabelStatisticsTable_CustomButtonChecked(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupStatisticsTable.CustomButtonChecked, PalGroupStatisticsTable.CustomButtonUnchecked
        If Not Me.PreventRecursion Then Call Me.ConfigureControl()
    End Sub

    Private Sub LabelFormatting_CustomButtonChecked(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked
        If Not Me.PreventRecursion Then Call Me.ConfigureControl()
    End Sub

    Private Sub StatisticsList_ContextButtonClick(sender As Object, e As ContextItemClickEventArgs) Handles StatisticsList.ContextButtonClick
        Dim stat As Statistic = Me.StatisticsList_SelectedStatistic
        ' Redefinition runs only for a selected, redefinable statistic, and only if the
        ' interactive dialog reports a change. The list item is then rebuilt from the statistic's
        ' new display for this graph, keeping its check state.
        If (Not stat Is Nothing) AndAlso stat.Redefinable AndAlso stat.RedefineInteractively(Me.Graph, Me.ParentForm) Then
            Dim index As Integer = Me.StatisticsList.SelectedIndex
            Me.StatisticsList.Items(index) = New CheckedListBoxItem(stat(Me.Graph), StatisticsList.GetItemChecked(index))
        End If
    End Sub

    Private Sub StatisticsList_CustomizeContextItem(sender As Object, e As ListBoxControlContextButtonCustomizeEventArgs) Handles StatisticsList.CustomizeContextItem
        ' The row index found with IndexOf is used to look up the clone's statistic. This depends
        ' on the list and m_LegendStatistics keeping the same order.
        Dim i As Integer = Me.StatisticsList.Items.IndexOf(e.Item)
        Dim stat As Statistic = Me.m_LegendStatistics.Item(i).StatisticDefinition
        ' The redefine button is shown only on the selected row, and only when that statistic is
        ' redefinable.
        e.ContextItem.Visibility = If(Me.StatisticsList.SelectedIndex = i AndAlso stat.Redefinable, ContextItemVisibility.Visible, ContextItemVisibility.Hidden)
    End Sub

    ''' <summary>
    ''' A cached bold font reused across StatisticsList_DrawItem calls. It is disposed when the
    ''' control is disposed.
    ''' </summary>
    Private m_BoldFont As Font

    Private Sub LegendOptionsControlTabular_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If Not m_BoldFont Is Nothing Then m_BoldFont.Dispose()
        m_BoldFont = Nothing
    End Sub

    ''' <summary>
    ''' Redefinable statistics are drawn in bold. A statistic whose definition string differs from
    ''' the legend's original at the same index is also drawn in italic, which marks redefinitions
    ''' made in this dialog.
    ''' </summary>
    Private Sub StatisticsList_DrawItem(sender As Object, e As ListBoxDrawItemEventArgs) Handles StatisticsList.DrawItem
        Dim stat As Statistic = Me.m_LegendStatistics.Item(e.Index).StatisticDefinition
        If (Not stat Is Nothing) AndAlso stat.Redefinable Then
            ' The bold font is rebuilt only when the item font's name or size changes, and the old
            ' one is disposed first.
            If m_BoldFont Is Nothing OrElse m_BoldFont.Name <> e.Appearance.Font.Name OrElse m_BoldFont.Size <> e.Appearance.Font.Size Then
                If Not m_BoldFont Is Nothing Then m_BoldFont.Dispose()
                m_BoldFont = New Font(e.Appearance.Font, FontStyle.Bold)
            End If
            e.Appearance.Font = m_BoldFont
            Dim origStat As Statistic = (DirectCast(Graph.Legend, StandardLegend)).Statistics.Item(e.Index).StatisticDefinition
            If Not (stat.DefinitionString = origStat.DefinitionString) Then e.Appearance.FontStyleDelta = FontStyle.Italic
        End If
    End Sub

    ''' <summary>
    ''' CheckOnClick is on, so any click would toggle an item. This handler cancels the toggle
    ''' unless the mouse is inside the item's check box. If the mouse is over no item, the toggle
    ''' proceeds.
    ''' </summary>
    Private Sub StatisticsList_ItemChecking(sender As Object, e As ItemCheckingEventArgs) Handles StatisticsList.ItemChecking
        ' Code is here to prevent that inadvertent checking of an item
        ' with a single click is supported on the list. 
        ' We discovered that when we right click on the selected item
        ' even when we require a double click, we get the checking envent.
        Dim sg As CheckedListBoxControl = DirectCast(sender, DevExpress.XtraEditors.CheckedListBoxControl)
        Dim vi As CheckedListBoxViewInfo = DirectCast(sg.GetViewInfo, CheckedListBoxViewInfo)
        Dim ptControl As Point = sg.PointToClient(Control.MousePosition)
        Dim itemInfo As CheckedListBoxViewInfo.CheckedItemInfo = DirectCast(vi.GetItemInfoByPoint(ptControl), CheckedListBoxViewInfo.CheckedItemInfo)
        If Not itemInfo Is Nothing Then e.Cancel = Not itemInfo.CheckArgs.Bounds.Contains(ptControl)
    End Sub

    ''' <summary>
    ''' Configures the control so that each child only visible and enabled when appropriate
    ''' </summary>
    Public Overrides Sub ConfigureControl()
        ' Show the confidence interval level
        Const xMeanConfidenceID As String = "Statistics"
        Dim enable As Boolean
        Dim vis As Boolean
        ' The layout is derived from the current control values, not from the legend, so it
        ' follows unsaved edits. An empty selection yields "".
        Dim infoPanelView As String = ComboItem.GetComboSelection(Me.ComboLegendView.SelectedItem)

        ' Show the confidence interval level entry textbox. there are two Iffs because we become visible if the
        ' the graph supports it and were trying to display the mean with a specifi confidence.
        vis = (Me.m_SupportsConfidenceLevelEntryForStatisticsGrid And infoPanelView = xMeanConfidenceID)
        Me.LabelConfidenceLevel.Visible = vis
        Me.TextConfidenceLevel.Visible = vis

        ' is the display legend box enabled
        enable = CheckBoxDisplayLegend.Checked

        ' Show - Legend - Placement
        vis = Me.ComboLegendView.SelectedIndex = 0
        ' The legend options group is disabled when the legend is not displayed. The position
        ' controls appear only for the plain "Legend" view at index 0.
        Me.PalGroupLegendOptions.Enabled = enable
        Me.LabelLegendPosition.Visible = vis
        Me.ComboLegendPosition.Visible = vis

        ' enable the statistics table if the legend is visible and we are showing a stats table with the legend itself
        enable = CheckBoxDisplayLegend.Checked And Me.ComboLegendStyle_DisplayTable
        vis = infoPanelView = "StatsLegend"
        Me.PalGroupStatisticsTable.Enabled = enable
        Me.PalGroupStatisticsTable.Visible = vis
        Me.PalGroupStatisticsTable.CustomHeaderButtons(0).Properties.Enabled = enable
        Me.PalGroupStatisticsTable.CustomHeaderButtons(0).Properties.Visible = vis

        ' The statistics list is editable only when its group is enabled and the Automatic toggle
        ' is off. A click on the disabled list is handled by DisabledControlClicked.
        enable = enable And (Me.PalGroupStatisticsTable.CustomHeaderButtons(0).Properties.Checked = False)
        Me.StatisticsList.Enabled = enable
        Me.StatisticsList.Visible = vis

        ' Formatting
        enable = CheckBoxDisplayLegend.Checked
        ' Formatting controls appear for the two legend views only, not for other info panel
        ' views.
        vis = infoPanelView = "StatsLegend" Or infoPanelView = "Legend"
        Me.PalGroupFormatting.Enabled = enable
        Me.PalGroupFormatting.Visible = vis
        Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled = enable
        Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Visible = vis

        ' Color and font editors follow the same pattern: enabled only while the legend is
        ' displayed and formatting Automatic is off.
        enable = CheckBoxDisplayLegend.Checked And (Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False)
        Me.LabelLegendColor.Enabled = enable
        Me.LabelLegendColor.Visible = vis
        Me.ColorComboLegend.Enabled = enable
        Me.ColorComboLegend.Visible = vis
        Me.LabelLegendFont.Enabled = enable
        Me.LabelLegendFont.Visible = vis
        Me.FontSelectorLegend.Enabled = enable
        Me.FontSelectorLegend.Visible = vis
        Me.LabelTableFont.Enabled = enable
        Me.LabelTableFont.Visible = vis
        Me.FontSelectorTable.Enabled = enable
        Me.FontSelectorTable.Visible = vis

        ' The color combo's default shows the color the legend uses when formatting is automatic.
        ColorComboLegend.DefaultColor = Graph.Legend.AutomaticColor
    End Sub

    ''' <summary>
    ''' Clicking a disabled editor turns off the matching Automatic toggle, so the editor becomes
    ''' usable. This happens only when the toggle itself is enabled, that is, when the legend is
    ''' displayed.
    ''' </summary>
    Friend Overrides Sub DisabledControlClicked(p_Control As Control)
        If p_Control Is StatisticsList Then
            If PalGroupStatisticsTable.CustomHeaderButtons(0).Properties.Enabled Then
                PalGroupStatisticsTable.CustomHeaderButtons(0).Properties.Checked = False
            End If
        ElseIf p_Control Is ColorComboLegend Or p_Control Is FontSelectorLegend Or p_Control Is FontSelectorTable Then
            If PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled Then
                PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False
            End If
        End If
    End Sub

    ''' <summary>Carries out validation of this control</summary>
    ''' <param name="errControl">Receives the control in error</param>
    ''' <param name="errMsg">Receives the error message to display</param>
    ''' <returns>True if validation succeeded</returns>
    Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean
        ' Make sure the confidence entry box has a valid confidence interval
        If (Me.TextConfidenceLevel.Visible) Then
            ' errControl is set before validating so the caller can point at the confidence box if
            ' validation fails. A hidden confidence box is never validated.
            errControl = Me.TextConfidenceLevel
            If Me.TextConfidenceLevel.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
                Return True
            Else
                Return False
            End If
        End If
        Return True
    End Function


    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' Reference comparison: the tab is brought forward only for the graph's own legend object.
        ' Any other context returns False so other tabs can claim it.
        If contextObject Is Graph.Legend Then
            Me.Dialog.TabControlMain.SelectedTabPage = TabPage
            Return True
        Else
            Return False
        End If
    End Function

#Region "Statistics List"
    ''' <summary>
    ''' The statistics that we are modifing. Once this object is transfered to the legend,
    ''' the object here is no longer valid.
    ''' </summary>
    Private m_LegendStatistics As SelectableStatCollection

    ''' <summary>
    ''' The statistic that is selected by the list box. If nothing is selected, nothing is returned.
    ''' </summary>
    Private ReadOnly Property StatisticsList_SelectedStatistic() As Statistic
        Get
            ' SelectedIndex -1 means no selection. Otherwise the row index selects the matching
            ' statistic in the clone.
            If StatisticsList.SelectedIndex = -1 Then
                Return Nothing
            Else
                Return Me.m_LegendStatistics.Item(StatisticsList.SelectedIndex).StatisticDefinition
            End If
        End Get
    End Property

    ''' <summary>
    ''' Fill the list with the input set of statistics.
    ''' </summary>
    ''' <param name="p_Statistics">The set of statistics to fill up th elist box</param>
    Private Sub StatisticsList_FillList(ByVal p_Statistics As SelectableStatCollection)
        Dim g As CheckedListBoxControl = StatisticsList
        g.Items.Clear()
        ' Items are added in collection order, with each statistic's display for this graph and
        ' its Selected flag as the check state. Index-based lookups elsewhere rely on this order.
        For Each ss As SelectableStatDefinition In p_Statistics
            g.Items.Add(ss.StatisticDefinition(Graph), ss.Selected)
        Next
    End Sub

    ''' <summary>Get the list of selected and unselected statstics from the list box</summary>
    ''' <param name="p_Statistics">The result</param>
    Private Sub StatisticsList_GetSelectedItems(ByVal p_Statistics As SelectableStatCollection)
        Dim g As CheckedListBoxControl = StatisticsList
        ' Each list row's check state is written to the statistic at the same index in
        ' p_Statistics.
        For i As Integer = 0 To g.Items.Count - 1
            p_Statistics.Item(i).Selected = g.GetItemChecked(i)
        Next
    End Sub

#End Region


#Region "LegendPosition and LegendStyle, and DetailsFormatStyle"
    Private Property ComboLegendPosition_TypedValue() As LegendPosition
        Get
            ' A direct cast, so index 0, 1, 2 map to the LegendPosition values 0, 1, 2 in the
            ' order the combo was filled.
            Return CType(ComboLegendPosition.SelectedIndex, LegendPosition)
        End Get
        Set(ByVal value As LegendPosition)
            ComboLegendPosition.SelectedIndex = CByte(value)
        End Set
    End Property
    Private Property ComboLegendStyle_DisplayTable() As Boolean
        Get
            ' True only when the second view, "StatsLegend" when tables are supported, is
            ' selected. Setting False selects "Legend" at index 0.
            Return (ComboLegendView.SelectedIndex = 1)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ComboLegendView.SelectedIndex = 1
            Else
                ComboLegendView.SelectedIndex = 0
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Legend"
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Pairs the internal view name stored in the legend's InfoPanelActiveView with the localized
    ''' text that ToString supplies to the combo.
    ''' </summary>
    Friend Class ComboItem
        Private m_InternalName As String
        Private m_DisplayName As String
        Sub New(ByVal p_InternalName As String, ByVal p_DisplayName As String)
            MyBase.New()
            m_InternalName = p_InternalName
            m_DisplayName = p_DisplayName
        End Sub
        Public ReadOnly Property InternalName() As String
            Get
                Return m_InternalName
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return m_DisplayName
        End Function
        Public Shared Sub SetComboSeletion(ByVal c As PalEnumCombo, ByVal p_InternalName As String)
            ' Linear search in which the first matching internal name wins. Every item is cast to
            ' ComboItem, so this suits only the view combo, not the string-filled position combo.
            For Each ci As ComboItem In c.Properties.Items
                If ci.InternalName = p_InternalName Then
                    c.SelectedItem = ci
                    Exit Sub
                End If
            Next
            ' With no match, the selection is cleared rather than left at its previous item.
            c.SelectedItem = Nothing
        End Sub
        Public Shared Function GetComboSelection(ByVal p_SelectedItem As Object) As String
            ' When no item is selected, an empty name is returned.
            If p_SelectedItem Is Nothing Then Return ""
            ' Returns the internal name, for example "StatsLegend", not the displayed text.
            Return DirectCast(p_SelectedItem, ComboItem).InternalName
        End Function
    End Class

End Class
End Namespace
