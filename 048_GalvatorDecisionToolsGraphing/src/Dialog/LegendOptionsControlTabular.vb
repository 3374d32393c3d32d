' An options tab that edits a StandardLegend. The constructor records which legend features are
' available, sets captions and fills the view and position combos. PutValuesIntoControl copies the
' legend's state into the controls and clones its statistics into m_LegendStatistics, so edits
' stay in that copy until GetValuesFromControl writes them back. ConfigureControl recomputes which
' controls are enabled or visible whenever a watched control changes, unless PreventRecursion is
' set during loading. Each StatisticsList row matches the m_LegendStatistics item at the same
' index, and the list helpers, the selected-statistic property and the redefine button all rely on
' that.
Imports Galvator.DecisionTools.Core

Namespace Dialog

    ''' <summary>
    ''' Reads its initial state from Graph.Legend but writes results to the legend passed to the
    ''' constructor, and several checks also consult Graph.Legend.
    ''' </summary>
    Public Class LegendOptionsControlTabular
        Inherits OptionsControl

        ''' <summary>
        ''' The legend that GetValuesFromControl updates.
        ''' </summary>
        Private m_Legend As StandardLegend
        ''' <summary>
        ''' True only when the info panel is enabled, statistics tables are supported and the
        ''' statistics hold a "MeanCI" item. It gates the confidence-level entry and is computed
        ''' once, so later changes to the legend do not update it.
        ''' </summary>
        Private m_SupportsConfidenceLevelEntryForStatisticsGrid As Boolean
        ''' <summary>
        ''' Gates the "StatsLegend" combo entry, loading of the statistics list and the write-back
        ''' of the statistics selection.
        ''' </summary>
        Private m_SupportsStatsTables As Boolean

        ''' <summary>
        ''' Stays Nothing when statistics tables are unsupported, because only PutValuesIntoControl
        ''' assigns it, and only under m_SupportsStatsTables.
        ''' </summary>
        Private m_LegendStatistics As SelectableStatCollection      'Used to store the legend's statistics while we change them

        Public Sub New( _
        ByVal p_Legend As StandardLegend)
            ' The base class receives the legend's graph, which later code reaches through Graph
            ' for strings and for the legend itself.
            MyBase.new(p_Legend.Graph)
            m_Legend = p_Legend

            m_SupportsConfidenceLevelEntryForStatisticsGrid = p_Legend.InfoPanelEnabled AndAlso p_Legend.SupportsStatisticsTable AndAlso p_Legend.Statistics.HasItem("MeanCI", False)
            m_SupportsStatsTables = p_Legend.SupportsStatisticsTable

            PreventRecursion = True                             'Disable onChange handlers and such while initializing control state
            InitializeComponent()
            ' Must follow InitializeComponent, because the controls it captions and fills are
            ' created there.
            LocalizeControl()
            PreventRecursion = False
        End Sub

        ''' <summary>
        ''' Sets localized captions and rebuilds both combos. Item order matters: "Legend" is always
        ''' index 0 and "StatsLegend" index 1 when supported, because ComboLegendStyle_DisplayTable
        ''' and ConfigureControl test those indices.
        ''' </summary>
        Private Sub LocalizeControl()
            AssignControlText(CheckBoxDisplayLegend)
            AssignControlText(LabelView)
            AssignControlText(LabelLegendPosition)
            AssignControlText(CheckAutomaticStatisticTable)
            AssignControlText(LabelStatisticsTable)
            AssignControlText(RedefineButton)
            AssignControlText(CheckBoxAutomaticFormatting)
            AssignControlText(LabelFormatting)
            AssignControlText(LabelLegendFont)
            AssignControlText(LabelLegendColor)
            AssignControlText(LabelTableFont)
            AssignControlText(LabelConfidenceLevel)

            With ComboLegendView.Items
                .Clear()
                ' Each entry pairs an internal view name, used for matching and write-back, with
                ' localized text shown to the user.
                .Add(New ComboItem("Legend", Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendStyle_SimpleLegend")))
                If (m_SupportsStatsTables) Then
                    .Add(New ComboItem("StatsLegend", Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendStyle_LegendWithStatisticsTable")))
                End If

                ' Only enabled info-panel views are added, keyed by InternalName. An active view
                ' that is disabled therefore matches nothing, and the combo is left with no
                ' selection.
                If Graph.Legend.InfoPanelEnabled Then
                    For i As Integer = 0 To Graph.Legend.InfoPanelViewCount - 1
                        Dim view As InfoPanelView = Graph.Legend.Item(i)
                        If (view.GetEnabledState()) Then
                            ComboLegendView.Items.Add(New ComboItem(view.InternalName, view.DialogDescription))
                        End If
                    Next
                End If

            End With

            ' The position combo's index is used directly as the LegendPosition value, so this
            ' item order must match that enumeration.
            With ComboLegendPosition.Items
                .Clear()
                .Add(Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_Automatic"))
                .Add(Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_RightOfGraph"))
                .Add(Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_BottomOfGraph"))
            End With
        End Sub

        Private Sub AssignControlText(ByVal p_Control As Control)
            ' The resource key is built from the control's Name; for example, LabelView looks up
            ' "OptionsDialog_TabularLegendTab_ControlCaption_LabelView". Renaming a control
            ' changes its key.
            p_Control.Text = Graph.GetString("OptionsDialog_TabularLegendTab_ControlCaption_" & p_Control.Name)
        End Sub


        'Take the properties values and insert them into the control
        Friend Overrides Sub PutValuesIntoControl()
            PreventRecursion = True                             'Disable onChange handlers and such while initializing control state
            ' Values are read from Graph.Legend here, while GetValuesFromControl writes to
            ' m_Legend.
            With DirectCast(Graph.Legend, StandardLegend)

                'New in 5.5.  Set data for mean CI confidence level *before* setting the display table (otherwise, the resulting change messes it up))
                If m_SupportsConfidenceLevelEntryForStatisticsGrid Then
                    ' The level is stored as a fraction and shown as a percent, so 0.95 displays
                    ' as "95%". The validation and write-back code strip the "%" and divide by
                    ' 100.
                    TextConfidenceLevel.Text = (DirectCast(m_Legend.Statistics("MeanCI").StatisticDefinition, DistributionMeanConfIntervalStatistic).ConfidenceLevel * 100) & "%"

                    'Show confidence level & align it with placement
                    LabelConfidenceLevel.Location = LabelLegendPosition.Location
                    ' The confidence controls take the place of the position controls.
                    ' ConfigureControl shows position only for the "Legend" entry and confidence
                    ' only for the "Statistics" view, so the two are never visible together.
                    TextConfidenceLevel.Location = ComboLegendPosition.Location
                End If

                'Set up combo and display settings (requires tricky logic)
                If Graph.Legend.InfoPanelEnabled Then
                    'The new legend code is enabled
                    Dim v As String = .InfoPanelActiveView
                    ' An empty or "None" view means the legend is hidden. "Legend" is still
                    ' selected so that re-checking the box shows the simple legend.
                    If v = "None" OrElse v = "" Then
                        CheckBoxDisplayLegend.Checked = False
                        ComboItem.SetComboSeletion(ComboLegendView, "Legend")
                    ElseIf v = "Legend" Then
                        CheckBoxDisplayLegend.Checked = True
                        ComboItem.SetComboSeletion(ComboLegendView, "Legend")
                    ElseIf v = "StatsLegend" Then
                        CheckBoxDisplayLegend.Checked = True
                        ComboItem.SetComboSeletion(ComboLegendView, "StatsLegend")
                    Else
                        CheckBoxDisplayLegend.Checked = True
                        ' Any other name selects the info-panel view item with that internal name,
                        ' if one exists.
                        ComboItem.SetComboSeletion(ComboLegendView, .InfoPanelActiveView)
                    End If

                Else
                    'Legacy-style legend code
                    CheckBoxDisplayLegend.Checked = .Visible
                    ' In legacy mode the combo stands for the statistics-table flag: index 1 means
                    ' a table is shown, index 0 means a plain legend.
                    ComboLegendStyle_DisplayTable = .DisplayStatisticsTable
                End If

                ComboLegendPosition_TypedValue = .Position

                If m_SupportsStatsTables Then
                    CheckAutomaticStatisticTable.Checked = .StatisticsTableIsAutomatic
                    ' A clone, so checking items or redefining statistics leaves the legend
                    ' untouched until GetValuesFromControl assigns the copy back.
                    m_LegendStatistics = .Statistics.Clone()
                    ' Filled from the clone, so list row i matches m_LegendStatistics item i.
                    StatisticsList_FillList(m_LegendStatistics)
                End If

                CheckBoxAutomaticFormatting.Checked = .FormattingIsAutomatic
                ColorComboLegend.SelectedColor = .Color
                FontSelectorLegend.SelectedFont = .MainFont
                FontSelectorTable.SelectedFont = .DetailFont
            End With
            PreventRecursion = False
        End Sub


        'Take the values from the control and set the properties values to reflect them
        Friend Overrides Sub GetValuesFromControl()

            With m_Legend
                If Graph.Legend.InfoPanelEnabled Then
                    'The new legend code is enabled
                    If CheckBoxDisplayLegend.Checked Then
                        ' When display is checked but nothing is selected, the legend's active
                        ' view is left as it was.
                        If ComboLegendView.SelectedItem IsNot Nothing Then .InfoPanelActiveView = ComboItem.GetComboSelection(ComboLegendView)
                    Else
                        ' "None" is read back by PutValuesIntoControl as a hidden legend.
                        .InfoPanelActiveView = "None"
                    End If

                    'handle displayed text (new in 5.5)
                    If (m_SupportsConfidenceLevelEntryForStatisticsGrid And .InfoPanelActiveView = "Statistics") Then
                        ' Trims the text and removes a trailing "%", so " 95% " becomes "95" and
                        ' then 0.95. CDbl throws if the remaining text is not numeric.
                        Dim strValue As String = StringUtil.RemoveTrailingString(Trim(TextConfidenceLevel.Text), "%")

                        Dim confPercent As Double = CDbl(strValue)
                        Dim confProp As Double = confPercent / 100
                        ' The level is written to both the legend's statistic and the working
                        ' clone. Otherwise, assigning m_LegendStatistics below would bring back
                        ' the old level.
                        DirectCast(.Statistics.Item("MeanCI").StatisticDefinition, DistributionMeanConfIntervalStatistic).ConfidenceLevel = confProp
                        If m_LegendStatistics IsNot Nothing AndAlso m_LegendStatistics.HasItem("MeanCI", False) Then DirectCast(m_LegendStatistics.Item("MeanCI").StatisticDefinition, DistributionMeanConfIntervalStatistic).ConfidenceLevel = confProp

                    End If
                Else
                    'Legacy-style code
                    .Visible = CheckBoxDisplayLegend.Checked
                    .DisplayStatisticsTable = ComboLegendStyle_DisplayTable
                End If

                ' Converts the selected index to a LegendPosition.
                .Position = ComboLegendPosition_TypedValue

                If m_SupportsStatsTables Then
                    .StatisticsTableIsAutomatic = CheckAutomaticStatisticTable.Checked
                    ' With automatic selection on, checks in the list are discarded and the legend
                    ' keeps its current statistics.
                    If (.StatisticsTableIsAutomatic = False) Then
                        ' Copies each row's checked state into the clone by index, and the clone
                        ' then replaces the legend's collection.
                        StatisticsList_GetSelectedItems(m_LegendStatistics)
                        .Statistics = m_LegendStatistics
                    End If
                End If

                .FormattingIsAutomatic = CheckBoxAutomaticFormatting.Checked
                ' With automatic formatting on, the legend's color and fonts are left unchanged.
                If (.FormattingIsAutomatic = False) Then
                    .Color = ColorComboLegend.SelectedColor
                    .MainFont = FontSelectorLegend.SelectedFont
                    .DetailFont = FontSelectorTable.SelectedFont
                End If

            End With
        End Sub


        'We need to call ConfigureControl whenever the control's state changes
        Private Sub ChangeStateEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboLegendView.SelectedIndexChanged, CheckBoxDisplayLegend.CheckedChanged, StatisticsList.SelectedIndexChanged, ComboLegendPosition.SelectedIndexChanged, CheckAutomaticStatisticTable.CheckedChanged, CheckBoxAutomaticFormatting.CheckedChanged
            ' Skipped while PreventRecursion is set, so that setting controls during loading does
            ' not reconfigure the tab partway through.
            If (Not PreventRecursion) Then ConfigureControl()
        End Sub


        'Call this whenever the control's state changes, so other parts of the control are
        ' enabled appropriately based on the new state
        Public Overrides Sub ConfigureControl()

            ' An empty string when no view is selected, which matches none of the names tested
            ' below.
            Dim localComboLegendView As String = ComboItem.GetComboSelection(ComboLegendView)
            Dim temp As Boolean
            Dim temp2 As Boolean

            'Confidence level level (see comments in appropriate place in Graph subroutine for why this is tricky)
            'm_SupportsConfidenceLevelEntryForStatisticsGrid = MEAN_CI entry is selected, and legend shows the statistics info panel
            temp = (CheckBoxDisplayLegend.Checked And m_SupportsConfidenceLevelEntryForStatisticsGrid And (localComboLegendView = "Statistics"))
            ' Shown only when the legend is displayed, MeanCI entry is supported and the
            ' "Statistics" view is selected.
            LabelConfidenceLevel.Visible = temp
            TextConfidenceLevel.Visible = temp

            'View/Position
            temp = CheckBoxDisplayLegend.Checked
            ' The position controls are visible only while the first entry, "Legend", is selected,
            ' and hidden for every other view.
            temp2 = ComboLegendView.SelectedIndex = 0
            LabelView.Enabled = temp
            ComboLegendView.Enabled = temp
            LabelLegendPosition.Enabled = temp
            ComboLegendPosition.Enabled = temp
            LabelLegendPosition.Visible = temp2
            ComboLegendPosition.Visible = temp2

            'Statistis checked listbox
            temp = (CheckBoxDisplayLegend.Checked And ComboLegendStyle_DisplayTable)
            ' The statistics-table section is visible only for the "StatsLegend" view.
            temp2 = (localComboLegendView = "StatsLegend")
            LabelStatisticsTable.Enabled = temp
            LabelStatisticsTable.Visible = temp2
            CheckAutomaticStatisticTable.Enabled = temp
            CheckAutomaticStatisticTable.Visible = temp2
            GroupBoxStatisticsTable.Visible = temp2

            'The list and redefine button are only enabled if automatic selection is off
            temp = temp And Not CheckAutomaticStatisticTable.Checked
            StatisticsList.Enabled = temp
            StatisticsList.Visible = temp2

            'The redefine button is only enabled if the statistic is redefinable
            Dim statisticEmbedded As Statistic = StatisticsList_SelectedStatistic
            ' Enabled only when the list is enabled, a row is selected and that row's statistic is
            ' redefinable.
            RedefineButton.Enabled = (StatisticsList.Enabled AndAlso statisticEmbedded IsNot Nothing AndAlso statisticEmbedded.Redefinable)
            RedefineButton.Visible = temp2

            'Fonts/color
            temp = CheckBoxDisplayLegend.Checked
            ' Formatting controls appear only for the two built-in views and are hidden for
            ' info-panel views.
            temp2 = (localComboLegendView = "StatsLegend") Or (localComboLegendView = "Legend")
            LabelFormatting.Enabled = temp
            LabelFormatting.Visible = temp2
            GroupBoxFormatting.Visible = temp2
            CheckBoxAutomaticFormatting.Enabled = temp
            CheckBoxAutomaticFormatting.Visible = temp2
            ' Color and font pickers are editable only when the legend is displayed and automatic
            ' formatting is off.
            temp = (CheckBoxDisplayLegend.Checked And (Not CheckBoxAutomaticFormatting.Checked))
            LabelLegendColor.Enabled = temp
            LabelLegendColor.Visible = temp2
            ColorComboLegend.Enabled = temp
            ColorComboLegend.Visible = temp2
            LabelLegendFont.Enabled = temp
            LabelLegendFont.Visible = temp2
            FontSelectorLegend.Enabled = temp
            FontSelectorLegend.Visible = temp2
            LabelTableFont.Enabled = temp
            LabelTableFont.Visible = temp2
            FontSelectorTable.Enabled = temp
            FontSelectorTable.Visible = temp2
        End Sub


        ''' <summary>
        ''' Clicking a disabled list or picker unchecks the automatic box that disabled it, but only
        ''' if that box is enabled. The resulting CheckedChanged event runs ConfigureControl, which
        ''' then enables the clicked control.
        ''' </summary>
        Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)
            If (p_Control Is StatisticsList) Then
                If (CheckAutomaticStatisticTable.Enabled) Then CheckAutomaticStatisticTable.Checked = False

            ElseIf ((p_Control Is ColorComboLegend) Or (p_Control Is FontSelectorLegend) Or (p_Control Is FontSelectorTable)) Then
                'Handle the FONTS & COLOR section of the control
                If (CheckBoxAutomaticFormatting.Enabled) Then CheckBoxAutomaticFormatting.Checked = False
            End If
        End Sub


        'Validate the contents of the control.  If an error is found, return false and
        ' set errControl to the problem control & put an appropriate string in errMsg
        Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean
            '(No other validation necessary)


            If (TextConfidenceLevel.Visible) Then
                ' Assigned before the check, so on failure the caller knows which control holds
                ' the error.
                errControl = TextConfidenceLevel
                Dim strValue As String = StringUtil.RemoveTrailingString(Trim(TextConfidenceLevel.Text), "%")
                ' Checks the same stripped text that GetValuesFromControl parses, with 0 and 100
                ' passed as the range.
                If (Not Validation.ValidateValue(Graph, strValue, False, 0.0, 100.0, False, errMsg)) Then Return False
            End If

            Return True
        End Function

        Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
            ' Selects this tab only when the context object is the graph's legend; any other
            ' object returns False.
            If (contextObject Is Graph.Legend) Then
                Dialog.TabControlMain.SelectedTab = TabPage
                Return True
            End If
            Return False
        End Function


#Region "Statistic Selection List Stuff"

        'Statistics for the legend list panel
        Private Sub StatisticsList_FillList(ByVal p_Statistics As SelectableStatCollection)
            With StatisticsList
                .Items.Clear()
                Dim stat As SelectableStatDefinition
                For Each stat In p_Statistics
                    ' One row per statistic, in collection order, showing the text from
                    ' StatisticDefinition.Item(Graph), and checked according to Selected.
                    .Items.Add(stat.StatisticDefinition.Item(Graph))
                    .SetItemChecked(.Items.Count - 1, stat.Selected)
                Next
            End With
        End Sub

        Private Sub StatisticsList_GetSelectedItems(ByVal p_Statistics As SelectableStatCollection)
            With StatisticsList
                For i As Integer = 0 To .Items.Count - 1
                    ' Assumes the list still has the same count and order as when
                    ' StatisticsList_FillList built it.
                    p_Statistics.Item(i).Selected = .GetItemChecked(i)
                Next
            End With
        End Sub

        Private ReadOnly Property StatisticsList_SelectedStatistic() As Statistic
            Get
                Dim i As Integer = StatisticsList.SelectedIndex
                ' SelectedIndex is -1 when no row is selected, and that case returns Nothing.
                If (i = -1) Then Return Nothing
                ' Uses the row index to look up the statistic in the working clone.
                Return m_LegendStatistics.Item(i).StatisticDefinition
            End Get
        End Property

#End Region


        'Type-sensitive version of controls
        Private Property ComboLegendPosition_TypedValue() As LegendPosition
            Get
                ' The selected index is converted through Byte to a LegendPosition.
                Return CByte(ComboLegendPosition.SelectedIndex)
            End Get
            Set(ByVal Value As LegendPosition)
                ComboLegendPosition.SelectedIndex = Value
            End Set
        End Property


        Private Property ComboLegendStyle_DisplayTable() As Boolean
            Get
                Return ComboLegendView.SelectedIndex = 1
            End Get
            Set(ByVal Value As Boolean)
                If (Value) Then
                    ' Selects index 1 for a table and index 0 otherwise.
                    ComboLegendView.SelectedIndex = 1
                Else
                    ComboLegendView.SelectedIndex = 0
                End If
            End Set
        End Property


        'MANUALLY change out the statistic with the one that was changed
        Private Sub RedefineButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RedefineButton.Click
            Dim statisticSelected As Statistic = StatisticsList_SelectedStatistic
            If statisticSelected Is Nothing Then Exit Sub
            If Not statisticSelected.Redefinable Then Exit Sub

            ' When the user changes the statistic, its row is refreshed from the same statistic
            ' object.
            If (statisticSelected.RedefineInteractively(Graph)) Then
                Dim i As Integer = StatisticsList.SelectedIndex
                ' Inserts the new text above the old row, copies the old row's checked state (now
                ' at i + 1), removes the old row and reselects it. This keeps the checked state
                ' and the index match with m_LegendStatistics.
                StatisticsList.Items.Insert(i, statisticSelected.Item(Graph))
                StatisticsList.SetItemChecked(i, StatisticsList.GetItemChecked(i + 1))
                StatisticsList.Items.RemoveAt(i + 1)
                StatisticsList.SelectedIndex = i
            End If
        End Sub


        Public Overrides ReadOnly Property HelpContextString() As String
            Get
                ' The help context key for this tab.
                Return "Legend"
            End Get
        End Property


        ''' <summary>
        ''' ComboBox displays each item through ToString, so users see the display name while code
        ''' works with InternalName.
        ''' </summary>
        Friend Class ComboItem

            'Combo item that maps a descriptive name to an actual value, with user-friendly text for the  item
            Private m_InternalName As String
            Private m_DisplayName As String

            Public Sub New(ByVal p_InternalName As String, ByVal p_DisplayName As String)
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

            ''' <summary>
            ''' Selects the first item whose internal name matches, or clears the selection if none
            ''' does. Every item in the combo must be a ComboItem for this loop to work.
            ''' </summary>
            Public Shared Sub SetComboSeletion(ByVal c As ComboBox, ByVal p_InternalName As String)
                Dim item As ComboItem
                For Each item In c.Items
                    If item.InternalName = p_InternalName Then
                        c.SelectedItem = item
                        Exit Sub
                    End If
                Next
                c.SelectedItem = Nothing
            End Sub

            Public Shared Function GetComboSelection(ByVal c As ComboBox) As String
                ' With no selected item, an empty name is returned.
                If c.SelectedItem Is Nothing Then Return ""
                ' The cast assumes the selected item is a ComboItem, as every item in both view
                ' combos is.
                Return (CType(c.SelectedItem, ComboItem)).InternalName
            End Function
        End Class
    End Class
End Namespace
