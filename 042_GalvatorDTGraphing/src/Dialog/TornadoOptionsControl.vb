' Tornado-graph tab of the options dialog. It copies the first curve's fill formatting, the
' bar-value label flag and the maximum bar count into the controls, and copies them back again.
' PutValuesIntoControl loads the graph's state and GetValuesFromControl writes it back.
' ConfigureControl enables the fill controls only while the Automatic header button is unchecked.
' PreventRecursion keeps the change handlers quiet while the constructor builds and configures the
' controls.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports System.ComponentModel

Namespace Dialog
Friend Class TornadoOptionsControl
    Inherits OptionsControl

    Public Sub New(p_Graph As TornadoGraph)
        MyBase.New(p_Graph)

        PreventRecursion = True
        InitializeComponent()
        LocalizeComponent()
        ' This runs after LocalizeComponent because it reads the label's localized text. The field
        ' accepts integers from 2 up to the tornado data source's bar limit.
        ComboMaximumNumBarsToDisplay.Manager.ConfigureIntegerField(Me.Graph.WinFormsProductContext, LabelMaximumNumBarsToDisplay.Text, 2, TornadoDataSource.MAX_NUM_TORNADO_BARS)
        PreventRecursion = False

    End Sub

    Private Sub LocalizeComponent()

        AssignControlText(PalGroupDisplay)
        AssignControlText(LabelFillColor)
        AssignControlText(PalGroupFormatting)
        AssignControlText(LabelFillStyle)

        AssignControlText(CheckDisplayLabels)
        AssignControlText(LabelMaximumNumBarsToDisplay)

        ' Do the standard 'Automatic' button on the group formatting
        PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Me.Graph.AppContext.CommonString(Core.CommonString.Automatic, Nothing, Nothing, Nothing)

    End Sub

    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The resource key comes from the control name, with "PalGroup" turned into "Label". For
        ' example, PalGroupDisplay looks up
        ' "OptionsDialog_TornadoTab_ControlCaption_LabelDisplay".
        p_Control.Text = Me.Graph.GetString("OptionsDialog_TornadoTab_ControlCaption_" _
                                            & p_Control.Name.Replace("PalGroup", "Label"))
    End Sub

    Friend Overrides Sub PutValuesIntoControl()
        Dim g As TornadoGraph = Me.Graph
        Dim i As Integer

        ' Only the first curve's formatting is shown and edited on this tab.
        With g.Curves(0)
            PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = .FormattingIsAutomatic
            CComboFillColor.Color = .Color
            FSComboFillStyle.SetState(.FillStyle, .HatchStyle)
        End With

        CheckDisplayLabels.Checked = g.DisplayBarValues
        ComboMaximumNumBarsToDisplay.Text = g.MaximumNumberOfBarsToDisplay
        ' The dropdown offers 2 through 16 as quick choices. Typed values are still checked
        ' against the configured range.
        For i = 2 To 16
            ComboMaximumNumBarsToDisplay.Properties.Items.Add(i)
        Next i

    End Sub

    Friend Overrides Sub GetValuesFromControl()
        Dim g As TornadoGraph = Me.Graph

        With g.Curves(0)
            .FormattingIsAutomatic = PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked
            ' Color and fill style are written only in manual mode, so the curve's manual settings
            ' survive while Automatic is on.
            If Not .FormattingIsAutomatic Then
                .Color = CComboFillColor.Color
                FSComboFillStyle.GetState(.FillStyle, .HatchStyle)
            End If
        End With

        g.DisplayBarValues = CheckDisplayLabels.Checked

        ' The combo text is converted implicitly to the integer property.
        g.MaximumNumberOfBarsToDisplay = ComboMaximumNumBarsToDisplay.Text
    End Sub

#Region "Context Activation"

    Public Overrides Function ActivateContext(contextObject As Object) As Boolean
        ' Accepts the graph's own curve collection or any curve that belongs to this graph. Curves
        ' of other graphs are refused.
        If contextObject Is Me.Graph.Curves Then
            Return True
        ElseIf TypeOf contextObject Is GraphCurve Then
            If (DirectCast(contextObject, GraphCurve).Graph Is Me.Graph) Then Return True
        End If

        Return False
    End Function

#End Region

#Region "State configuration"

    Private Sub StateChangeEvent(sender As Object, e As EventArgs) Handles CComboFillColor.ColorChanged
        If PreventRecursion Then Exit Sub
        ConfigureControl()
    End Sub

    Private Sub PalGroupFormatting_CustomButtonChecked(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) _
            Handles PalGroupFormatting.CustomButtonChecked,
        PalGroupFormatting.CustomButtonUnchecked
        If PreventRecursion Then Exit Sub
        ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        Dim fillControlsEnabled As Boolean = Not PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked

        Me.LabelFillColor.Enabled = fillControlsEnabled
        Me.CComboFillColor.Enabled = fillControlsEnabled
        Me.LabelFillStyle.Enabled = fillControlsEnabled
        Me.FSComboFillStyle.Enabled = fillControlsEnabled

        ' The fill-style previews are drawn in the current fill color over the dialog's plot-area
        ' and foreground colors. Refresh redraws them after each change.
        With FSComboFillStyle
            .CurveColor = CComboFillColor.Color
            .BackgroundColor = Dialog.GraphPlotAreaColor
            .FadeColor = Dialog.GraphForegroundColor
            .Refresh()
        End With

    End Sub

    Friend Overrides Sub DisabledControlClicked(p_Control As Control)
        ' Clicking a disabled fill control unchecks Automatic when that button is usable. The
        ' unchecked event then calls ConfigureControl, which enables the fill controls.
        If (p_Control Is CComboFillColor Or p_Control Is FSComboFillStyle) AndAlso
            PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled Then
            PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False
        End If
    End Sub

#End Region

    Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean

        ' errControl is set first so that a failed check points at the bar-count combo.
        errControl = Me.ComboMaximumNumBarsToDisplay

        If Not ComboMaximumNumBarsToDisplay.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then
            Return False
        End If
        Return True
    End Function


    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            ' Key used to look up this tab's help topic.
            Return "Tornado"
        End Get
    End Property

End Class
End Namespace
