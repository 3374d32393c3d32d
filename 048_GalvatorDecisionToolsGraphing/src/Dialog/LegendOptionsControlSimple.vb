' Provides a simple legend options page that copies the graph's legend settings into its controls
' and writes them back. PutValuesIntoControl fills the checkboxes, position list, color and font
' from the legend, and GetValuesFromControl copies them back into the same legend.
' ConfigureControl enables or disables controls from the two checkbox states and reruns whenever
' either checkbox changes. Captions and list items are looked up through the graph's GetString by
' key.
Imports Galvator.DecisionTools

Namespace Dialog
Public Class LegendOptionsControlSimple
    ''' <summary>
    ''' Initializes a new instance of <see cref="LegendOptionsControlSimple"/>
    ''' </summary>
    Public Sub New(ByVal p_Legend As Legend)
        MyBase.New(p_Legend.Graph)
        ' The flag stays true while the controls are built and localized, and is cleared once they
        ' are ready.
        PreventRecursion = True
        InitializeComponent()
        LocalizeControl()
        PreventRecursion = False
    End Sub

    Private Sub LocalizeControl()
        AssignControlText(CheckBoxDisplayLegend)
        AssignControlText(LabelLegendPosition)
        AssignControlText(CheckBoxAutomaticFormatting)
        AssignControlText(LabelFormatting)
        AssignControlText(LabelLegendFont)
        AssignControlText(LabelLegendColor)
        Dim legendPostitionItems As ComboBox.ObjectCollection = Me.ComboLegendPosition.Items
        legendPostitionItems.Clear()
        ' The list index is stored directly as the legend Position, so the order Automatic,
        ' RightOfGraph, BottomOfGraph has to match the LegendPosition values.
        legendPostitionItems.Add(Me.Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_Automatic"))
        legendPostitionItems.Add(Me.Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_RightOfGraph"))
        legendPostitionItems.Add(Me.Graph.GetString("OptionsDialog_TabularLegendTab_ComboList_ComboLegendPosition_BottomOfGraph"))
        legendPostitionItems = Nothing
    End Sub

    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The key is made from the control name, so CheckBoxDisplayLegend looks up
        ' "OptionsDialog_SimpleLegendTab_ControlCaption_CheckBoxDisplayLegend". Renaming a control
        ' changes its key.
        p_Control.Text = Me.Graph.GetString("OptionsDialog_SimpleLegendTab_ControlCaption_" & p_Control.Name)
    End Sub

    Friend Overrides Sub PutValuesIntoControl()
        PreventRecursion = True
        ' put values into controls
        Dim objLegend As Legend = Me.Graph.Legend
        CheckBoxDisplayLegend.Checked = objLegend.Visible
        ComboLegendPosition.SelectedIndex = objLegend.Position
        CheckBoxAutomaticFormatting.Checked = objLegend.FormattingIsAutomatic
        ColorComboLegend.SelectedColor = objLegend.Color
        FontSelectorLegend.SelectedFont = objLegend.MainFont
        objLegend = Nothing
        PreventRecursion = False
    End Sub

    Friend Overrides Sub GetValuesFromControl()
        Dim objLegend As Legend = Me.Graph.Legend
        objLegend.Visible = CheckBoxDisplayLegend.Checked
        objLegend.Position = CType(ComboLegendPosition.SelectedIndex, LegendPosition)
        objLegend.FormattingIsAutomatic = CheckBoxAutomaticFormatting.Checked
        ' With automatic formatting on, the legend keeps its earlier color and font, and the combo
        ' values are ignored.
        If Not objLegend.FormattingIsAutomatic Then
            objLegend.Color = ColorComboLegend.SelectedColor
            objLegend.MainFont = FontSelectorLegend.SelectedFont
        End If
        objLegend = Nothing
    End Sub

    Private Sub ChangeStateEvent(ByVal sender As Object, ByVal e As EventArgs) _
        Handles CheckBoxDisplayLegend.CheckedChanged, CheckBoxAutomaticFormatting.CheckedChanged
        ' This also runs when PutValuesIntoControl sets the checkboxes, so the enabled states
        ' follow the loaded values.
        ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        Dim legendEnable As Boolean
        ' position controls
        legendEnable = CheckBoxDisplayLegend.Checked
        LabelLegendPosition.Enabled = legendEnable
        ComboLegendPosition.Enabled = legendEnable
        ' formatting if not automatic
        legendEnable = CheckBoxDisplayLegend.Checked
        LabelFormatting.Enabled = legendEnable
        CheckBoxAutomaticFormatting.Enabled = legendEnable
        ' color and fonts
        legendEnable = CheckBoxDisplayLegend.Checked And Not CheckBoxAutomaticFormatting.Checked
        LabelLegendColor.Enabled = legendEnable
        ColorComboLegend.Enabled = legendEnable
        LabelLegendFont.Enabled = legendEnable
        FontSelectorLegend.Enabled = legendEnable
    End Sub

    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
        ' Clicking a disabled color or font control clears automatic formatting, which raises
        ' CheckedChanged and enables them. This happens only when the legend is displayed.
        If p_Control Is ColorComboLegend Or p_Control Is FontSelectorLegend Then
            If CheckBoxAutomaticFormatting.Enabled Then
                CheckBoxAutomaticFormatting.Checked = False
            End If
        End If
    End Sub

    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' This is a reference comparison, so only the graph's own legend object selects this
        ' page's tab.
        If contextObject Is Me.Graph.Legend Then
            Me.Dialog.TabControlMain.SelectedTab = Me.TabPage
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Legend"
        End Get
    End Property
End Class
End Namespace
