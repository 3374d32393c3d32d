' Provides the options panel for a summary domain axis. PutValuesIntoControl copies the axis
' settings into checkboxes, combos, text boxes and font and color selectors. ConfigureControl then
' enables, shows or moves those controls according to the display-axis, automatic-tick-labeling
' and automatic-formatting checkboxes and the chosen tick unit. DoControlValidation checks the
' title and the manual tick-labeling entries. PreventRecursion is raised while controls are being
' built or filled, so change events fired during loading do not rerun ConfigureControl partway
' through.
Imports System.Windows.Forms

Namespace Dialog
    Friend NotInheritable Class SummaryDomainAxisOptionsControl

        Inherits OptionsControl

        ''' <summary>
        ''' Axis being edited, set only by the parameterized constructor; the members that read it
        ''' (PutValuesIntoControl, ConfigureControl, ActivateContext) rely on that constructor
        ''' having been used.
        ''' </summary>
        Private m_Axis As SummaryDomainAxis

        ''' <summary>
        ''' Builds the designer layout only: no axis is stored and no captions or combo lists are
        ''' loaded.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.

        End Sub

        Public Sub New(ByVal p_Axis As SummaryDomainAxis)
            MyBase.New(p_Axis.Graph)
            m_Axis = p_Axis

            ' InitializeComponent and LocalizeControl both raise change events, such as
            ' SelectedIndexChanged when combo items are cleared and added; the flag makes
            ' StateChange ignore them.
            PreventRecursion = True
            Call InitializeComponent()
            Call LocalizeControl()
            PreventRecursion = False
        End Sub

        Private Sub LocalizeControl()
            AssignControlText(LabelSimulationLabelFont)
            AssignControlText(LabelTitleFont)
            AssignControlText(LabelTickLabelFont)
            AssignControlText(LabelAxisColor)
            AssignControlText(CheckBoxAutomaticFormatting)
            AssignControlText(CheckBoxDisplayTitle)
            AssignControlText(CheckBoxDisplaySimulationLabels)
            AssignControlText(CheckBoxDisplayGridLines)
            AssignControlText(CheckBoxDisplayTickLabels)
            AssignControlText(CheckBoxDisplayAxis)
            AssignControlText(LabelFormatting)
            AssignControlText(LabelDisplay)
            AssignControlText(LabelTickLabeling)
            AssignControlText(CheckBoxAutomaticTickLabeling)
            AssignControlText(LabelTickLabelingUnits)
            AssignControlText(LabelTickLabelingStartingValue)
            AssignControlText(LabelTickLabelingIncrement)
            AssignControlText(LabelTickLabelOrientation)

            Dim l As Integer
            ' Item order must match the numeric values of SummaryTickLabelUnit (Month first, then
            ' Year), because ComboBoxTickLabelingUnits_Value and PutValuesIntoControl convert
            ' directly between the index and the enum.
            With Me.ComboBoxTickLabelingUnits.Items
                .Clear()
                .Add(Me.Graph.GetString("OptionsDialog_SummaryDomainAxisTab_ComboList_ComboTickLabelingUnits_Month"))
                .Add(Me.Graph.GetString("OptionsDialog_SummaryDomainAxisTab_ComboList_ComboTickLabelingUnits_Year"))
            End With

            ' Months are added in order 1 to 12, so index equals month minus one; for example,
            ' month 3 is index 2.
            With Me.ComboBoxTickLabelingStartingMonth.Items
                .Clear()
                For l = 1 To 12
                    .Add(DateSuppoort.MonthString(Me.Graph, l))
                Next
            End With

            ' Index 0 means horizontal and index 1 vertical, which
            ' ComboTickLabelOrientation_IsHorizontal relies on.
            With Me.ComboTickLabelOrientation.Items
                .Clear()
                .Add(Me.Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Horizontal"))
                .Add(Me.Graph.GetString("OptionsDialog_GenericAxisTab_ComboList_ComboTickLabelOrientation_Vertical"))
            End With
        End Sub

        Private Sub AssignControlText(ByVal p_Control As Windows.Forms.Control)
            ' The resource key is built from the control's Name; for example, LabelAxisColor looks
            ' up OptionsDialog_SummaryDomainAxisTab_ControlCaption_LabelAxisColor, so renaming a
            ' control changes its caption key.
            p_Control.Text = Graph.GetString("OptionsDialog_SummaryDomainAxisTab_ControlCaption_" + p_Control.Name)
        End Sub

        Friend Overrides Sub PutValuesIntoControl()
            PreventRecursion = True

            CheckBoxDisplayAxis.Checked = m_Axis.DisplayAxis
            CheckBoxDisplayGridLines.Checked = m_Axis.DisplayGridLines

            AutoComboTitle.SetState(Me.Graph, m_Axis.TitleTextIsAutomatic, m_Axis.TitleText)
            ' Whether the title is shown is derived from the text the title combo holds after
            ' SetState, not from a stored flag.
            CheckBoxDisplayTitle.Checked = (AutoComboTitle.Text <> "")
            CheckBoxDisplayTickLabels.Checked = m_Axis.DisplayTickLabels
            CheckBoxDisplaySimulationLabels.Checked = m_Axis.DisplayZoneLabels

            CheckBoxAutomaticTickLabeling.Checked = m_Axis.TickLabelingIsAutomatic
            ComboBoxTickLabelingUnits.SelectedIndex = CByte(m_Axis.TickLabelingUnitType)
            ' With Month units a starting year of 0 means no year and is shown blank; with Year
            ' units the stored year is shown as is and the month combo is reset to its first
            ' entry.
            If m_Axis.TickLabelingUnitType = SummaryTickLabelUnit.Month Then
                ComboBoxTickLabelingStartingMonth.SelectedIndex = m_Axis.TickLabelingStartingMonth - 1
                If m_Axis.TickLabelingStartingYear = 0 Then
                    TextBoxTickLabelingStartingYear.Text = ""
                Else
                    TextBoxTickLabelingStartingYear.Text = m_Axis.TickLabelingStartingYear
                End If
            Else
                ComboBoxTickLabelingStartingMonth.SelectedIndex = 0
                TextBoxTickLabelingStartingYear.Text = m_Axis.TickLabelingStartingYear
            End If
            ' The numeric properties are converted to text implicitly.
            TextBoxTickLabelingIncrement.Text = m_Axis.TickLabelingIncrement

            CheckBoxAutomaticFormatting.Checked = m_Axis.FormattingIsAutomatic
            ColorComboAxisColor.SelectedColor = m_Axis.Color
            FontSelectorTickLabel.SelectedFont = m_Axis.TickLabelFont
            FontSelectorTitle.SelectedFont = m_Axis.TitleFont
            FontSelectorSimulationLabel.SelectedFont = m_Axis.ZoneLabelFont

            ComboTickLabelOrientation_IsHorizontal = m_Axis.ForceHorizontalTickLabels
            PreventRecursion = False
        End Sub

        ''' <summary>
        ''' Only these five controls change what ConfigureControl enables or shows; the other
        ''' checkboxes do not need to trigger it.
        ''' </summary>
        Private Sub StateChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxDisplayAxis.CheckedChanged, CheckBoxAutomaticFormatting.CheckedChanged, CheckBoxAutomaticTickLabeling.CheckedChanged, CheckBoxDisplayTitle.CheckedChanged, ComboBoxTickLabelingUnits.SelectedIndexChanged
            If PreventRecursion = False Then Call ConfigureControl()
        End Sub

        Public Overrides Sub ConfigureControl()
            ' Each group is gated on the display-axis checkbox. The manual tick fields also need
            ' automatic tick labeling off, and the color and font selectors also need automatic
            ' formatting off.
            Dim l_Enabled As Boolean = CheckBoxDisplayAxis.Checked

            CheckBoxDisplayTitle.Enabled = l_Enabled
            AutoComboTitle.Enabled = l_Enabled And CheckBoxDisplayTitle.Checked
            CheckBoxDisplayTickLabels.Enabled = l_Enabled
            CheckBoxDisplaySimulationLabels.Enabled = l_Enabled

            ' Resetting the base value at the start of each group keeps one group's extra
            ' condition from leaking into the next.
            l_Enabled = CheckBoxDisplayAxis.Checked
            LabelTickLabeling.Enabled = l_Enabled
            CheckBoxAutomaticTickLabeling.Enabled = l_Enabled
            l_Enabled = l_Enabled And Not (CheckBoxAutomaticTickLabeling.Checked)
            LabelTickLabelingUnits.Enabled = l_Enabled
            ComboBoxTickLabelingUnits.Enabled = l_Enabled
            LabelTickLabelingStartingValue.Enabled = l_Enabled
            ComboBoxTickLabelingStartingMonth.Enabled = l_Enabled
            TextBoxTickLabelingStartingYear.Enabled = l_Enabled
            LabelTickLabelingIncrement.Enabled = l_Enabled
            TextBoxTickLabelingIncrement.Enabled = l_Enabled

            ' With Month units the month combo is visible and the year box sits beside it at x =
            ' 307; with Year units the combo is hidden and the year box takes the combo's
            ' position.
            ComboBoxTickLabelingStartingMonth.Visible = (ComboBoxTickLabelingUnits_Value = SummaryTickLabelUnit.Month)
            If ComboBoxTickLabelingUnits_Value = SummaryTickLabelUnit.Month Then
                TextBoxTickLabelingStartingYear.Left = 307
            Else
                TextBoxTickLabelingStartingYear.Left = ComboBoxTickLabelingStartingMonth.Left
            End If

            l_Enabled = CheckBoxDisplayAxis.Checked
            LabelFormatting.Enabled = l_Enabled
            CheckBoxAutomaticFormatting.Enabled = l_Enabled
            l_Enabled = l_Enabled And Not (CheckBoxAutomaticFormatting.Checked)
            LabelAxisColor.Enabled = l_Enabled
            ColorComboAxisColor.Enabled = l_Enabled
            LabelTickLabelFont.Enabled = l_Enabled
            FontSelectorTickLabel.Enabled = l_Enabled
            LabelTitleFont.Enabled = l_Enabled
            FontSelectorTitle.Enabled = l_Enabled
            LabelSimulationLabelFont.Enabled = l_Enabled
            FontSelectorSimulationLabel.Enabled = l_Enabled

            ' The orientation choice is offered only when the axis is the X axis.
            LabelTickLabelOrientation.Visible = (m_Axis.AxisPosition = AxisPosition.XAxis)
            ComboTickLabelOrientation.Visible = (m_Axis.AxisPosition = AxisPosition.XAxis)
        End Sub

        ''' <summary>
        ''' Clicking a disabled selector clears the matching automatic checkbox. Its CheckedChanged
        ''' event goes through StateChange to ConfigureControl, which then enables the selector.
        ''' Nothing happens while the checkbox itself is disabled, that is, while the axis is
        ''' hidden.
        ''' </summary>
        Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Windows.Forms.Control)
            If p_Control Is ColorComboAxisColor Or p_Control Is FontSelectorTickLabel Or p_Control Is FontSelectorTitle Or p_Control Is FontSelectorSimulationLabel Then
                If CheckBoxAutomaticFormatting.Enabled Then CheckBoxAutomaticFormatting.Checked = False
            ElseIf p_Control Is ComboBoxTickLabelingUnits Or p_Control Is ComboBoxTickLabelingStartingMonth Or p_Control Is TextBoxTickLabelingStartingYear Or p_Control Is TextBoxTickLabelingIncrement Then
                If CheckBoxAutomaticTickLabeling.Enabled Then CheckBoxAutomaticTickLabeling.Checked = False
            End If
        End Sub

        Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
            ' The title combo is preset as the error control, so it is reported if the first check
            ' fails.
            errControl = AutoComboTitle
            ' A blank title is an error only when the title is meant to be shown and its combo is
            ' enabled.
            If Trim(AutoComboTitle.Text) = "" And CheckBoxDisplayTitle.Checked And AutoComboTitle.Enabled Then
                errMsg = Graph.GetString("OptionsDialog_AxisTitleMissingError")
                DoControlValidation = False
                Exit Function
            Else
                ' Tick-labeling fields are checked only when labeling is manual.
                If Not CheckBoxAutomaticTickLabeling.Checked Then
                    Dim l_StartingYearTrimText As String = Trim(TextBoxTickLabelingStartingYear.Text)
                    ' The year must be 1 to 9999. It may be left blank only with Month units,
                    ' matching how PutValuesIntoControl shows 0; AndAlso skips the check when the
                    ' year is blank under Month units.
                    If (l_StartingYearTrimText <> "" Or ComboBoxTickLabelingUnits_Value = SummaryTickLabelUnit.Year) AndAlso ValidateValue(Graph, l_StartingYearTrimText, True, 1, 9999, False, errMsg) = False Then
                        errControl = TextBoxTickLabelingStartingYear
                        DoControlValidation = False
                        Exit Function
                    ElseIf ComboBoxTickLabelingUnits_Value = SummaryTickLabelUnit.Month Then
                        If Not ValidateValue(Graph, TextBoxTickLabelingIncrement.Text, True, 1, 12, False, errMsg) Then
                            errControl = TextBoxTickLabelingIncrement
                            DoControlValidation = False
                            Exit Function
                        End If
                    ElseIf Not ValidateValue(Graph, TextBoxTickLabelingIncrement.Text, True, False, errMsg) Then
                        errControl = TextBoxTickLabelingIncrement
                        DoControlValidation = False
                        Exit Function
                    End If
                End If
            End If
            DoControlValidation = True
        End Function

        Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
            ' The match is by reference, so the tab is selected only for this exact axis instance.
            If contextObject Is m_Axis Then
                Dialog.TabControlMain.SelectedTab = TabPage
                ActivateContext = True
            Else
                ActivateContext = False
            End If
        End Function

        Public Property ComboBoxTickLabelingUnits_Value() As SummaryTickLabelUnit
            Get
                ' The selected index is cast straight to the enum, relying on the item order set
                ' in LocalizeControl.
                Return CType(ComboBoxTickLabelingUnits.SelectedIndex, SummaryTickLabelUnit)
            End Get
            Set(ByVal Value As SummaryTickLabelUnit)
                ComboBoxTickLabelingUnits.SelectedIndex = Value
            End Set
        End Property

        Private Property ComboTickLabelOrientation_IsHorizontal() As Boolean
            Get
                ' Any index other than 0, including -1 for no selection, reads as not horizontal.
                Return ComboTickLabelOrientation.SelectedIndex = 0
            End Get
            Set(ByVal Value As Boolean)
                If Value Then ComboTickLabelOrientation.SelectedIndex = 0 Else ComboTickLabelOrientation.SelectedIndex = 1
            End Set
        End Property

        Public Overrides ReadOnly Property HelpContextString() As String
            Get
                ' A fixed help topic key, returned whatever the axis position is.
                Return "X-Axis"
            End Get
        End Property
    End Class
End Namespace
