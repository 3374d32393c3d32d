' Binds the tornado tab of the graph options dialog to a TornadoGraph. PutValuesIntoControl copies
' the first curve's formatting and the graph's bar settings into the controls, DoControlValidation
' checks the bar count, and GetValuesFromControl writes the values back. ConfigureControl keeps
' the colour and fill-style pickers disabled while automatic formatting is checked. It runs again
' whenever that check box or the selected colour changes. PreventRecursion is raised during
' construction so that events fired while the controls are built and captioned do not call
' ConfigureControl early.
Imports System.Windows.Forms

#If TORNADO Then
Namespace Dialog
Public Class TornadoOptionsControl

    Public Sub New(ByVal p_Graph As TornadoGraph)
        MyBase.New(p_Graph)

        'This call is required by the Windows Form Designer.
        PreventRecursion = True
        InitializeComponent()
        LocalizeComponent()
        PreventRecursion = False
    End Sub

    Private Sub LocalizeComponent()
        AssignControlText(LabelDisplay)
        AssignControlText(LabelFillColor)
        AssignControlText(LabelFormatting)
        AssignControlText(CheckAutomaticFormatting)
        AssignControlText(LabelFillStyle)
        AssignControlText(CheckDisplayLabels)
        AssignControlText(LabelMaximumNumBarsToDisplay)
    End Sub
    ''' <summary>
    ''' Each caption is looked up under a key built from the control's name. For example,
    ''' LabelDisplay reads OptionsDialog_TornadoTab_ControlCaption_LabelDisplay, so renaming a
    ''' control changes which string it receives.
    ''' </summary>
    Private Sub AssignControlText(ByVal p_Control As System.Windows.Forms.Control)
        p_Control.Text = Graph.GetString("OptionsDialog_TornadoTab_ControlCaption_" & p_Control.Name)
    End Sub


    Friend Overrides Sub PutValuesIntoControl()
        Dim p_Graph As TornadoGraph = CType(Graph, TornadoGraph)
        ' Formatting on this tab is read from the first curve only, and GetValuesFromControl
        ' writes it back to that same curve.
        Dim p_Curve As GraphCurve = p_Graph.Curves(0)

        CheckAutomaticFormatting.Checked = p_Curve.FormattingIsAutomatic
        CComboFillColor.SelectedColor = p_Curve.Color
        FSComboFillStyle.SetState(p_Curve.FillStyle, p_Curve.HatchStyle)
        p_Curve = Nothing

        CheckDisplayLabels.Checked = p_Graph.DisplayBarValues
        ' The text is set before the list is filled, so the graph's current value shows even if it
        ' does not match any item.
        ComboMaximumNumBarsToDisplay.Text = CStr(p_Graph.MaximumNumberOfBarsToDisplay)
        For i As Int32 = 2 To 16
            ComboMaximumNumBarsToDisplay.Items.Add(i)
        Next
    End Sub

    Friend Overrides Sub GetValuesFromControl()
        Dim p_Graph As TornadoGraph = CType(Graph, TornadoGraph)
        Dim p_Curve As GraphCurve = p_Graph.Curves(0)

        p_Curve.FormattingIsAutomatic = CheckAutomaticFormatting.Checked
        ' Colour and fill style are written only when formatting is manual. With automatic
        ' formatting checked, the curve keeps whatever colour and style it had before.
        If Not p_Curve.FormattingIsAutomatic Then
            p_Curve.Color = CComboFillColor.SelectedColor
            With FSComboFillStyle
                .GetState(p_Curve.FillStyle, p_Curve.HatchStyle)
            End With
        End If
        p_Curve = Nothing


        p_Graph.DisplayBarValues = CheckDisplayLabels.Checked
        ' CInt throws on non-numeric text. DoControlValidation checks this same text against the
        ' bounds 2 and 16, which match the items added to the combo.
        p_Graph.MaximumNumberOfBarsToDisplay = CInt(ComboMaximumNumBarsToDisplay.Text)
    End Sub

    ''' <summary>
    ''' Returns True for the graph's own curve collection or for a curve whose Graph is this graph,
    ''' and False for anything else.
    ''' </summary>
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        If (contextObject Is Graph.Curves) Then Return True
        If TypeOf contextObject Is GraphCurve AndAlso CType(contextObject, GraphCurve).Graph Is Graph Then Return True
        Return False
    End Function

    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles CComboFillColor.SelectedColorChanged, _
    CheckAutomaticFormatting.CheckedChanged
        If PreventRecursion Then Return
        ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        Dim p_Enabled As Boolean = Not CheckAutomaticFormatting.Checked

        LabelFillColor.Enabled = p_Enabled
        CComboFillColor.Enabled = p_Enabled

        LabelFillStyle.Enabled = p_Enabled
        FSComboFillStyle.Enabled = p_Enabled
        With FSComboFillStyle
            .CurveColor = CComboFillColor.SelectedColor
            .BackgroundColor = Dialog.GraphPlotAreaColor
            .FadeColor = Dialog.GraphForegroundColor
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Clicking the disabled colour or fill-style picker unchecks automatic formatting. The
    ''' CheckedChanged event that follows runs ConfigureControl, which enables both pickers.
    ''' </summary>
    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As System.Windows.Forms.Control)
        If p_Control Is CComboFillColor Or p_Control Is FSComboFillStyle Then
            If CheckAutomaticFormatting.Enabled Then
                CheckAutomaticFormatting.Checked = False
            End If
        End If
    End Sub

    Protected Overloads Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, _
                                                                ByRef errMsg As String) As Boolean
        If Not Validation.ValidateValue(Graph, ComboMaximumNumBarsToDisplay.Text, True, 2, 16, False, errMsg) Then
            errControl = ComboMaximumNumBarsToDisplay
            Return False
        End If
        Return True
    End Function
    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Tornado"
        End Get
    End Property
End Class
End Namespace
#End If
