' Shows a simple panel of options for the graph legend. It copies the legend's visibility,
' position, automatic-formatting flag, color and font into editor controls and writes them back.
' PutValuesIntoControl loads the legend's state with PreventRecursion set, and
' GetValuesFromControl writes the edited values back. ConfigureControl runs whenever the display
' checkbox or the Automatic header button changes, and it enables or disables the editors that
' depend on them. Captions come from Graph.GetString keys built from the names of the controls.
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core

Namespace Dialog
Friend Class LegendOptionsControlSimple
    Inherits OptionsControl

    Sub New(ByVal p_Legend As Legend)
        MyBase.New(p_Legend.Graph)
        PreventRecursion = True
        InitializeComponent()
        LocalizeControl()
        PreventRecursion = False
    End Sub

    Private Sub LocalizeControl()

        'Assign label captions
        AssignControlText(CheckBoxDisplayLegend)
        AssignControlText(LabelLegendPosition)
        AssignControlText(PalGroupFormatting)
        AssignControlText(LabelLegendFont)
        AssignControlText(LabelLegendColor)

        PalGroupLegendOptions.Text = Graph.GetString("OptionsDialog_TabularLegendTab_Label_LegendOptions")

        'Automatic
        PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.Automatic, Nothing, Nothing, Nothing)

        'Fill the combos
        With ComboLegendPosition.Properties.Items
            ' The list is cleared first so it holds exactly three items if localization runs
            ' again. Their order must match the numeric LegendPosition values, because
            ' SelectedIndex is converted straight to and from the enum.
            .Clear()
            .Add(Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_Automatic"))
            .Add(Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_RightOfGraph"))
            .Add(Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_BottomOfGraph"))

        End With

    End Sub

    Private Sub AssignControlText(ByVal p_Control As Windows.Forms.Control)
        ' The key comes from the control's name, with PalGroup changed to Label. For example,
        ' PalGroupFormatting looks up
        ' OptionsDialog_SimpleLegendTab_ControlCaption_LabelFormatting.
        p_Control.Text = Graph.GetString("OptionsDialog_SimpleLegendTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
    End Sub

    Friend Overrides Sub PutValuesIntoControl()
        PreventRecursion = True

        With Graph.Legend
            '**VISIBILITY**
            CheckBoxDisplayLegend.Checked = .Visible

            ' The enum's byte value becomes the combo index, so a Position of 2 selects the third
            ' item, BottomOfGraph.
            ComboLegendPosition.SelectedIndex = CByte(.Position)

            ' The first custom header button is the Automatic toggle that was captioned in
            ' LocalizeControl.
            PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = .FormattingIsAutomatic

            ColorComboLegend.Color = .Color

            FontSelectorLegend.SelectedFont = .MainFont

        End With

        PreventRecursion = False
    End Sub

    Friend Overrides Sub GetValuesFromControl()

        With Graph.Legend
            '**VISIBILITY*
            .Visible = CheckBoxDisplayLegend.Checked

            .Position = CType(CByte(ComboLegendPosition.SelectedIndex), LegendPosition)

            .FormattingIsAutomatic = PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked

            ' Color and font are written only when automatic formatting is off. Otherwise the
            ' legend keeps whatever color and font it already had.
            If Not .FormattingIsAutomatic Then
                .Color = ColorComboLegend.Color

                .MainFont = FontSelectorLegend.SelectedFont
            End If

        End With

    End Sub

    Private Sub ChangeStateEvent(sender As Object, e As EventArgs) Handles _
        CheckBoxDisplayLegend.CheckedChanged

        ConfigureControl()

    End Sub

    Private Sub LabelFormatting_CustomButtonChecked(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles _
      PalGroupFormatting.CustomButtonChecked,
      PalGroupFormatting.CustomButtonUnchecked

        ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        'Manage the state of the controls to match their current usage

        PalGroupLegendOptions.Enabled = CheckBoxDisplayLegend.Checked

        PalGroupFormatting.Enabled = CheckBoxDisplayLegend.Checked
        PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled = CheckBoxDisplayLegend.Checked

        ' The color and font editors are usable only when the legend is displayed and Automatic is
        ' unchecked. A legend that is displayed with Automatic checked gives False.
        Dim state = CheckBoxDisplayLegend.Checked And Not PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked
        LabelLegendColor.Enabled = state
        ColorComboLegend.Enabled = state

        LabelLegendFont.Enabled = state
        FontSelectorLegend.Enabled = state

        'Update default color
        ColorComboLegend.DefaultColor = Graph.Legend.AutomaticColor

    End Sub

    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Windows.Forms.Control)
        ' Clicking a disabled color or font editor unchecks Automatic, but only while the
        ' Automatic button itself is enabled, that is, while the legend is displayed.
        If p_Control Is ColorComboLegend Or p_Control Is FontSelectorLegend Then
            'disable the automatic setting
            If PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled Then PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False
        End If


    End Sub

    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' This tab page is selected only when the object asked for is this graph's legend. True
        ' tells the caller the context was handled here.
        If contextObject Is Graph.Legend Then
            Dialog.TabControlMain.SelectedTabPage = TabPage

            ActivateContext = True
        Else
            ActivateContext = False
        End If
    End Function

    Public Overrides ReadOnly Property HelpContextString As String
        Get
            Return "Legend"
        End Get
    End Property

End Class
End Namespace
