' Shows and edits the options of a letter-value summary graph, covering the centerline label and
' the formatting of the graph's first curve. PutValuesIntoControl copies the graph's settings into
' the controls, and GetValuesFromControl writes them back. ConfigureControl enables the manual
' colour, fill and point controls only while the group's Automatic header button is unchecked.
' Event handlers call ConfigureControl again unless PreventRecursion is set.
Option Infer On

Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraBars.Docking2010
Imports System.Windows.Forms.TreeView
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.Core

Namespace Dialog
Partial Friend Class LetterValueOptionsControl

  Inherits OptionsControl

  Public Sub New(p_Graph As SummaryLetterValueGraph)

    MyBase.New(p_Graph)

    ' Raised while the designer controls are built and captioned, so change events fired meanwhile
    ' return early instead of calling ConfigureControl.
    PreventRecursion = True

    InitializeComponent()

    LocalizeControl()

    PreventRecursion = False

  End Sub

  Private Sub LocalizeControl()

    AssignControlText(LabelFillColor)
    AssignControlText(PalGroupFormatting)
    AssignControlText(LabelFillStyle)
    AssignControlText(CheckDisplayCenterlineValues)
    AssignControlText(PalGroupDisplay)
    AssignControlText(LabelPointStyle)
    ' The formatting group's first header button is the Automatic toggle that the rest of this
    ' class reads.
    PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.Automatic, Nothing, Nothing, Nothing)

  End Sub
  Private Sub AssignControlText(p_Control As System.Windows.Forms.Control)
    ' Group names map to the label key scheme, so PalGroupFormatting looks up
    ' OptionsDialog_LetterValueTab_ControlCaption_LabelFormatting.
    p_Control.Text = Graph.GetString("OptionsDialog_LetterValueTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
  End Sub

#Region "Data transfer"

  Friend Overrides Sub PutValuesIntoControl()

    With CType(Graph, SummaryLetterValueGraph)

      CheckDisplayCenterlineValues.Checked = .DisplayCenterlineLabel

      With .Curves(0)
        PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = .FormattingIsAutomatic

        CComboFillColor.Color = .Color

        FSComboFillStyle.SetState(.FillStyle, .HatchStyle)

        ' The combo index equals the PointStyle enum's byte value, so the combo items must follow
        ' the enum order.
        ComboBoxPointStyle.SelectedIndex = CByte(.PointStyle)

      End With
    End With

  End Sub

  Friend Overrides Sub GetValuesFromControl()

    With CType(Graph, SummaryLetterValueGraph)

      .DisplayCenterlineLabel = CheckDisplayCenterlineValues.Checked

      Dim l_Curve = .Curves(0)
      With l_Curve
        .FormattingIsAutomatic = PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked
        ' With Automatic checked, the curve's existing colour, fill and point style are left as
        ' they were.
        If Not .FormattingIsAutomatic Then

          .Color = CComboFillColor.Color

          FSComboFillStyle.GetState(.FillStyle, .HatchStyle)

          .PointStyle = CType(CByte(ComboBoxPointStyle.SelectedIndex), PointStyle)

        End If
      End With

    End With

  End Sub

#End Region

#Region "Control event handlers"

  Public Overrides Function ActivateContext(ContextObject As Object) As Boolean

    ' The tab claims the graph's curve collection and any curve that belongs to this graph.
    If ContextObject Is Graph.Curves Then
      Return True
    ElseIf TypeOf ContextObject Is GraphCurve AndAlso DirectCast(ContextObject, GraphCurve).Graph Is Graph Then
      Return True
    Else
      Return False
    End If

  End Function

  Private Sub StateChangeEvent(sender As System.Object, e As System.EventArgs) Handles CComboFillColor.ColorChanged

    If PreventRecursion Then
      Exit Sub
    End If

    ConfigureControl()

  End Sub

  Private Sub LabelFormatting_CustomButtonChecked(sender As System.Object, e As BaseButtonEventArgs) Handles PalGroupFormatting.CustomButtonChecked,
                                                                                                             PalGroupFormatting.CustomButtonUnchecked

    If PreventRecursion Then
      Exit Sub
    End If

    ConfigureControl()

  End Sub

  Private Sub CheckDisplayOutliers_CheckedChanged(sender As System.Object, e As System.EventArgs)

    If PreventRecursion Then
      Exit Sub
    End If

    ConfigureControl()

  End Sub

#End Region

#Region "Control layout"

  Public Overrides Sub ConfigureControl()

    ' True when Automatic is unchecked, which is when the manual formatting controls are usable.
    Dim l_AutoState = Not PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked

    LabelFillColor.Enabled = l_AutoState
    CComboFillColor.Enabled = l_AutoState
    LabelFillStyle.Enabled = l_AutoState
    FSComboFillStyle.Enabled = l_AutoState
    ComboBoxPointStyle.Enabled = l_AutoState

    ' The fill-style preview is redrawn in the current curve colour over the dialog's plot-area
    ' and foreground colours.
    With Me.FSComboFillStyle
      .CurveColor = CComboFillColor.Color
      .BackgroundColor = Dialog.GraphPlotAreaColor
      .FadeColor = Dialog.GraphForegroundColor
      .Refresh()
    End With

    ' The default colour is only read from the first curve when at least one curve exists.
    If Graph.Curves.Count > 0 Then

      CComboFillColor.DefaultColor = Graph.Curves(0).AutomaticColor

    End If

  End Sub

  Friend Overrides Sub DisabledControlClicked(p_Control As System.Windows.Forms.Control)

    ' Clicking a disabled colour or fill control switches formatting to manual, but only if the
    ' Automatic button itself is enabled.
    If (p_Control Is CComboFillColor Or p_Control Is FSComboFillStyle) AndAlso PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled Then

      PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False

    End If

  End Sub

#End Region

  Protected Overrides Function DoControlValidation(ByRef errControl As System.Windows.Forms.Control, ByRef errMsg As String) As Boolean
    ' Every combination of values on this tab is accepted.
    Return True
  End Function

#Region " Properties "

  Public Overrides ReadOnly Property HelpContextString() As String
    Get
      Return "Letter Value"
    End Get
  End Property

#End Region

End Class
End Namespace
