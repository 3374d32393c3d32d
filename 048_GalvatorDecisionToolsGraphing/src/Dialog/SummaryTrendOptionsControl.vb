' Provides the options tab for a summary trend graph, covering the centerline statistic, the inner
' and outer band ranges, and either automatic or manual formatting of three curves. The
' constructor fills captions and combo lists from the graph's localized strings. ConfigureControl
' enables the manual formatting controls only while automatic formatting is off, and
' DoControlValidation rejects band ranges that conflict. GetValuesFromControl then writes the
' selections back to the graph and to its curves 0, 1 and 2. Each combo's SelectedIndex is cast
' straight to an enum, so the order of the list items must match the order of the enum values.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Dialog
Public Class SummaryTrendOptionsControl
    Inherits OptionsControl

#Region "Boilerplate Code"

    Public Sub New(ByVal p_Graph As SummaryTrendGraph)
        MyBase.New(p_Graph)
        ' The flag is cleared again before the combos are filled, so it only covers control
        ' creation and caption assignment.
        Me.PreventRecursion = True ' initializing the controls will trigger events
        Me.InitializeComponent()
        Me.LocalizeControl()
        Me.PreventRecursion = False
        ' Clearing and refilling the item lists leaves each combo with no selection until its
        ' TypedValue setter assigns one.
        Me.ComboCenterLineStatistic_Initialize()
        Me.ComboRangeStatistic_Initialize(True)
        Me.ComboRangeStatistic_Initialize(False)
    End Sub

    Private Sub LocalizeControl()
        Me.AssignControlText(Me.LabelCenterlineStatistic)
        Me.AssignControlText(Me.LabelStatistics)
        Me.AssignControlText(Me.LabelCenterLineFormat)
        Me.AssignControlText(Me.LabelInnerBandFormat)
        Me.AssignControlText(Me.LabelInnerBandRange)
        Me.AssignControlText(Me.LabelFormatting)
        Me.AssignControlText(Me.LabelOuterBandFormat)
        Me.AssignControlText(Me.LabelOuterBandRange)
        Me.AssignControlText(Me.CheckBoxAutomaticFormatting)
        Me.AssignControlText(Me.LabelCenterlineColor)
        Me.AssignControlText(Me.LabelCenterlineStyle)
        Me.AssignControlText(Me.LabelInnerBandColor)
        Me.AssignControlText(Me.LabelOuterBandStyle)
        Me.AssignControlText(Me.LabelOuterBandColor)
        Me.AssignControlText(Me.LabelInnerBandStyle)
    End Sub

    ''' <summary>
    ''' The resource key is a fixed prefix plus the control's Name, so LabelInnerBandRange reads
    ''' "OptionsDialog_TrendTab_ControlCaption_LabelInnerBandRange". Renaming a control therefore
    ''' changes which string it gets.
    ''' </summary>
    Private Sub AssignControlText(ByVal p_Control As Control)
        p_Control.Text = Me.Graph.GetString("OptionsDialog_TrendTab_ControlCaption_" & p_Control.Name)
    End Sub

    ''' <summary>
    ''' Curve 0 takes the centerline settings, curve 1 the inner band and curve 2 the outer band.
    ''' When automatic formatting is checked, only the flag is written and the curve's manual color
    ''' and style values are left as they were.
    ''' </summary>
    Friend Overrides Sub GetValuesFromControl()
        Dim graph As SummaryTrendGraph = DirectCast(Me.Graph, SummaryTrendGraph)
        Dim useAutoFormat As Boolean

        graph.CenterlineStatistic = Me.ComboCenterLineStatistic_TypedValue
        graph.InnerBandRange = Me.ComboRangeStatistic_TypedValue(True)
        graph.OuterBandRange = Me.ComboRangeStatistic_TypedValue(False)
        useAutoFormat = Me.CheckBoxAutomaticFormatting.Checked

        ' DirectCast throws if a curve at this index is not a SummaryTrendCurve.
        With DirectCast(graph.Curves(0), SummaryTrendCurve)
            If useAutoFormat Then
                .FormattingIsAutomatic = True
            Else
                .FormattingIsAutomatic = False
                .Color = Me.ColorComboCenterline.SelectedColor
                .LineStyle = Me.LineStyleComboCenterline.SelectedStyle
                .LineWidth = Me.LineStyleComboCenterline.SelectedWidth
            End If
        End With
        With DirectCast(graph.Curves(1), SummaryTrendCurve)
            If useAutoFormat Then
                .FormattingIsAutomatic = True
            Else
                .FormattingIsAutomatic = False
                .Color = Me.ColorComboInnerBand.SelectedColor
                Me.FillStyleComboInnerBand.GetState(.FillStyle, .HatchStyle)
            End If
        End With
        With DirectCast(graph.Curves(2), SummaryTrendCurve)
            If useAutoFormat Then
                .FormattingIsAutomatic = True
            Else
                .FormattingIsAutomatic = False
                .Color = Me.ColorComboOuterBand.SelectedColor
                Me.FillStyleComboOuterBand.GetState(.FillStyle, .HatchStyle)
            End If
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Accepts the graph's own curve collection or any curve whose Graph is this graph; every other
    ''' object returns False.
    ''' </summary>
    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        If contextObject Is Me.Graph.Curves Then Return True
        If TypeOf contextObject Is GraphCurve Then
            If DirectCast(contextObject, GraphCurve).Graph Is Me.Graph Then
                Return True
            End If
        End If
        Return False
    End Function

#Region "State Changes"
    ''' <summary>
    ''' The band color combos are included because ConfigureControl copies their colors into the
    ''' fill style previews.
    ''' </summary>
    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxAutomaticFormatting.CheckedChanged, ColorComboInnerBand.SelectedColorChanged, ColorComboOuterBand.SelectedColorChanged
        If Me.PreventRecursion Then Return
        Me.ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        Dim enable As Boolean = Not Me.CheckBoxAutomaticFormatting.Checked

        Me.LabelCenterLineFormat.Enabled = enable
        Me.ColorComboCenterline.Enabled = enable
        Me.LineStyleComboCenterline.Enabled = enable
        Me.LabelInnerBandFormat.Enabled = enable
        Me.ColorComboInnerBand.Enabled = enable
        Me.FillStyleComboInnerBand.Enabled = enable
        Me.LabelOuterBandFormat.Enabled = enable
        Me.ColorComboOuterBand.Enabled = enable
        Me.FillStyleComboOuterBand.Enabled = enable
        Me.LabelCenterlineColor.Enabled = enable
        Me.LabelCenterlineStyle.Enabled = enable
        Me.LabelInnerBandColor.Enabled = enable
        Me.LabelOuterBandStyle.Enabled = enable
        Me.LabelOuterBandColor.Enabled = enable
        Me.LabelInnerBandStyle.Enabled = enable

        ' Each fill preview is drawn in its band's chosen color over the dialog's plot area color,
        ' fading toward its foreground color, and Refresh repaints it with these values.
        With Me.FillStyleComboInnerBand
            .CurveColor = Me.ColorComboInnerBand.SelectedColor
            .BackgroundColor = Me.Dialog.GraphPlotAreaColor
            .FadeColor = Me.Dialog.GraphForegroundColor
            .Refresh()
        End With

        With Me.FillStyleComboOuterBand
            .CurveColor = Me.ColorComboOuterBand.SelectedColor
            .BackgroundColor = Me.Dialog.GraphPlotAreaColor
            .FadeColor = Me.Dialog.GraphForegroundColor
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Clicking a disabled manual-format combo unticks automatic formatting. That raises
    ''' CheckedChanged, which reaches ConfigureControl through StateChangeEvent and enables the
    ''' combos. Nothing happens while the checkbox itself is disabled.
    ''' </summary>
    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)
        If p_Control Is Me.ColorComboCenterline _
                Or p_Control Is Me.LineStyleComboCenterline _
                Or p_Control Is Me.ColorComboInnerBand _
                Or p_Control Is Me.FillStyleComboInnerBand _
                Or p_Control Is Me.ColorComboOuterBand _
                Or p_Control Is Me.FillStyleComboOuterBand Then
            If Me.CheckBoxAutomaticFormatting.Enabled Then
                Me.CheckBoxAutomaticFormatting.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Band values 0 to 4 are the four percentile spans plus the full min-max range, and values 5
    ''' to 7 are one, two and three standard deviations. Within either group a larger value is a
    ''' wider band. Across groups no width comparison is made; for example, inner 3 with outer 6
    ''' passes.
    ''' </summary>
    Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean
        Dim innerBandRange As SummaryBandRange = Me.ComboRangeStatistic_TypedValue(True)
        Dim outerBandRange As SummaryBandRange = Me.ComboRangeStatistic_TypedValue(False)

        ' Identical ranges are always rejected, and the outer combo is reported as the faulty
        ' control.
        If outerBandRange = innerBandRange Then
            errControl = Me.ComboOuterBandRange
            errMsg = Me.Graph.GetString("OptionsDialog_TrendTab_ValidationMessage_OuterBandCannotBeSameAsInnerBand")
            Return False
        ElseIf CByte(innerBandRange) < 5 And CByte(outerBandRange) < 5 _
                Or CByte(innerBandRange) >= 5 And CByte(outerBandRange) >= 5 Then
            If innerBandRange > outerBandRange Then
                errControl = Me.ComboOuterBandRange
                errMsg = Me.Graph.GetString("OptionsDialog_TrendTab_ValidationMessage_OuterBandIsNarrowerThanInnerBand")
                Return False
            End If
        End If
        Return True
    End Function
#End Region

#Region "Combo Value Control: Centerline Statistic"
    ''' <summary>
    ''' Item order Mean, Median, Mode gives indexes 0, 1, 2, which the TypedValue property casts
    ''' directly to SummaryCenterlineStatistic.
    ''' </summary>
    Private Sub ComboCenterLineStatistic_Initialize()
        With Me.ComboCenterLineStatistic.Items
            .Clear()
            .Add(Me.Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboCenterlineStatistic_Mean"))
            .Add(Me.Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboCenterlineStatistic_Median"))
            .Add(Me.Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboCenterlineStatistic_Mode"))
        End With
    End Sub
    Private Property ComboCenterLineStatistic_TypedValue() As SummaryCenterlineStatistic
        Get
            Return CType(ComboCenterLineStatistic.SelectedIndex, SummaryCenterlineStatistic)
        End Get
        Set(ByVal Value As SummaryCenterlineStatistic)
            ComboCenterLineStatistic.SelectedIndex = CByte(Value)
        End Set
    End Property
#End Region

#Region "Combo Value Control: Range Statistic"
    ''' <summary>
    ''' Items fill indexes 0 to 7 in a fixed order: four percentile spans, full min-max, then one,
    ''' two and three standard deviations. DoControlValidation's split at 5 depends on this order.
    ''' </summary>
    Private Sub ComboRangeStatistic_Initialize(ByVal innerBand As Boolean)
        Dim target As ComboBox
        If innerBand Then
            target = Me.ComboInnerBandRange
        Else
            target = Me.ComboOuterBandRange
        End If
        With target.Items
            .Clear()
            ' Only the label wording flips with descending percentiles. For example, index 0 shows
            ' "75% - 25%" instead of "25% - 75%" but maps to the same SummaryBandRange value.
            If Me.Graph.CumulativeDescendingPercentiles Then
                .Add("75% - 25%")
                .Add("90% - 10%")
                .Add("95% - 5%")
                .Add("99% - 1%")
            Else
                .Add("25% - 75%")
                .Add("10% - 90%")
                .Add("5% - 95%")
                .Add("1% - 99%")
            End If
            .Add(Me.Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboRangeStatistic_FullMinMaxRange"))
            .Add(Me.Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboRangeStatistic_OneStdDeviation"))
            ' The same resource string is formatted with the multiplier, giving separate items for
            ' 2 and 3 standard deviations.
            .Add(Me.Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboRangeStatistic_MultipleStdDeviations", 2))
            .Add(Me.Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboRangeStatistic_MultipleStdDeviations", 3))
        End With
    End Sub
    ''' <summary>
    ''' Both accessors use innerBand to choose between the inner and outer range combo, and then
    ''' cast or assign the index directly.
    ''' </summary>
    Private Property ComboRangeStatistic_TypedValue(ByVal innerBand As Boolean) As SummaryBandRange
        Get
            Dim target As ComboBox
            If innerBand Then
                target = Me.ComboInnerBandRange
            Else
                target = Me.ComboOuterBandRange
            End If
            Return CType(target.SelectedIndex, SummaryBandRange)
        End Get
        Set(ByVal Value As SummaryBandRange)
            Dim target As ComboBox
            If innerBand Then
                target = Me.ComboInnerBandRange
            Else
                target = Me.ComboOuterBandRange
            End If
            target.SelectedIndex = CByte(Value)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Fixed key identifying this tab's help topic.
    ''' </summary>
    Public Overrides ReadOnly Property HelpContextString() As String
        Get
        Return "Trend"
        End Get
    End Property
End Class
End Namespace
