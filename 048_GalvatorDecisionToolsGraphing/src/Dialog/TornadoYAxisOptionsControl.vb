' Options-dialog panel for a tornado graph's axis. The constructor localizes captions,
' PutValuesIntoControl copies the axis settings into the checkboxes, color combo and font
' selectors, and ConfigureControl enables or disables dependent controls based on the checkbox
' states. PreventRecursion is raised while values are loaded, so the CheckedChanged handler does
' not reconfigure partway through. Validation rejects a blank title only when the title is shown
' and editable.
Namespace Dialog
Friend NotInheritable Class TornadoYAxisOptionsControl
    Inherits OptionsControl

#Region " Windows Form Designer support "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region " Member variables "

    Private m_Axis As TornadoYAxis

#End Region

#Region " Construction and Initialization "

    Public Sub New(ByVal p_Axis As TornadoYAxis)
        MyBase.New(p_Axis.Graph)

        m_Axis = p_Axis

        ' Held True through InitializeComponent and localization, so CheckedChanged events raised
        ' while initial values are set skip ConfigureControl.
        PreventRecursion = True

        InitializeComponent()
        LocalizeControl()

        PreventRecursion = False
    End Sub

    Private Sub LocalizeControl()
        AssignControlText(LabelDisplay)
        AssignControlText(CheckBoxDisplayAxis)
        AssignControlText(CheckBoxDisplayTitle)
        AssignControlText(CheckBoxDisplayGridLines)
        AssignControlText(CheckBoxDisplayTickLabels)

        AssignControlText(LabelFormatting)
        AssignControlText(CheckBoxAutomaticFormatting)
        AssignControlText(LabelAxisColor)
        AssignControlText(LabelTickLabelFont)
        AssignControlText(LabelTitleFont)
        AssignControlText(CheckBoxDisplayBarValues)
    End Sub

    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The resource key is built from the control's Name, so a control named LabelDisplay reads
        ' "OptionsDialog_GenericAxisTab_ControlCaption_LabelDisplay". Renaming a control changes
        ' which string it gets.
        p_Control.Text = Graph.GetString( _
            "OptionsDialog_GenericAxisTab_ControlCaption_" & p_Control.Name)
    End Sub

    Friend Overrides Sub PutValuesIntoControl()
        PreventRecursion = True

        CheckBoxDisplayAxis.Checked = m_Axis.AxisOn
        CheckBoxDisplayGridLines.Checked = m_Axis.DisplayGridLines
        AutoComboTitle.SetState(Graph, m_Axis.TitleTextIsAutomatic, m_Axis.TitleText)
        ' Derived from the combo text after SetState, so an empty title loads unchecked.
        CheckBoxDisplayTitle.Checked = AutoComboTitle.Text <> ""
        CheckBoxDisplayTickLabels.Checked = m_Axis.DisplayTickLabels

        ' Only a TornadoMultiGraph has bar values. For other graphs the checkbox keeps its default
        ' and ConfigureControl hides it.
        If TypeOf Graph Is TornadoMultiGraph Then
            CheckBoxDisplayBarValues.Checked = DirectCast(Graph, TornadoMultiGraph).DisplayBarValues
        End If

        CheckBoxAutomaticFormatting.Checked = m_Axis.FormattingIsAutomatic

        ColorComboAxisColor.SelectedColor = m_Axis.Color
        FontSelectorTickLabel.SelectedFont = m_Axis.TickLabelFont
        FontSelectorTitle.SelectedFont = m_Axis.TitleFont

        PreventRecursion = False
    End Sub

    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As EventArgs) _
        Handles CheckBoxDisplayAxis.CheckedChanged, CheckBoxAutomaticFormatting.CheckedChanged, _
        CheckBoxDisplayTitle.CheckedChanged
        If PreventRecursion Then Exit Sub
        ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        Dim enable As Boolean = CheckBoxDisplayAxis.Checked

        CheckBoxDisplayTitle.Enabled = enable
        AutoComboTitle.Enabled = enable And CheckBoxDisplayTitle.Checked
        CheckBoxDisplayTickLabels.Enabled = enable

        enable = CheckBoxDisplayAxis.Checked
        LabelFormatting.Enabled = enable
        CheckBoxAutomaticFormatting.Enabled = enable

        ' The pickers need the axis shown and automatic formatting off. With the axis on and
        ' automatic formatting checked, this gives True And Not True = False.
        enable = enable And Not CheckBoxAutomaticFormatting.Checked
        LabelAxisColor.Enabled = enable
        ColorComboAxisColor.Enabled = enable
        LabelTickLabelFont.Enabled = enable
        FontSelectorTickLabel.Enabled = enable
        LabelTitleFont.Enabled = enable
        FontSelectorTitle.Enabled = enable

        CheckBoxDisplayBarValues.Visible = TypeOf Graph Is TornadoMultiGraph

    End Sub

    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)
        ' Clicking a disabled picker clears automatic formatting, which raises StateChangeEvent
        ' and re-enables the pickers. This happens only while the checkbox itself is enabled, that
        ' is, while the axis is shown.
        If ((p_Control Is ColorComboAxisColor) Or _
            (p_Control Is FontSelectorTickLabel) Or _
            (p_Control Is FontSelectorTitle)) _
            AndAlso CheckBoxAutomaticFormatting.Enabled Then _
            CheckBoxAutomaticFormatting.Checked = False
    End Sub

    Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
        errControl = AutoComboTitle
        ' errControl is assigned before the test so the caller knows which control failed.
        ' Whitespace-only text counts as blank.
        If Trim(AutoComboTitle.Text) = "" And CheckBoxDisplayTitle.Checked And AutoComboTitle.Enabled Then
            errMsg = Graph.GetString("OptionsDialog_AxisTitleMissingError")
            Return False
        End If
        Return True
    End Function

    Public Overrides Function ActivateContext( _
        ByVal contextObject As Object) As Boolean

        ' Only this panel's own axis selects its tab. Any other object returns False.
        If contextObject Is m_Axis Then
            Dialog.TabControlMain.SelectedTab = TabPage
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            ' Any position other than XAxis maps to the "Y-Axis" help topic.
            If (m_Axis.AxisPosition = AxisPosition.XAxis) Then
                Return "X-Axis"
            Else
                Return "Y-Axis"
            End If

        End Get
    End Property

#End Region
End Class
End Namespace
