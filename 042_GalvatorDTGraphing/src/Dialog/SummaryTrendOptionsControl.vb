' An options panel for a summary trend graph. It copies the graph's centerline statistic, inner
' and outer band ranges, and the formatting of curves 0, 1 and 2 (centerline, inner band, outer
' band) into DevExpress editors, and writes them back. The panel works through overrides of
' OptionsControl. PutValuesIntoControl loads the editors and GetValuesFromControl saves them.
' ConfigureControl enables the manual formatting editors only while the Automatic header button is
' unchecked, and DoControlValidation rejects band pairs where the outer band is not wider. Combo
' selected indexes are cast straight to enum values, so the item order must match the enum order.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors

Namespace Dialog
Friend Class SummaryTrendOptionsControl
    Inherits OptionsControl

#Region "Constructor, Localization"

    Public Sub New(ByVal p_Graph As SummaryTrendGraph)
        MyBase.New(p_Graph)

        ' While this flag is set, the ColorChanged and header-button handlers return early. Events
        ' raised while the designer controls are built and captioned therefore never reach
        ' ConfigureControl.
        PreventRecursion = True

        InitializeComponent()
        LocalizeControl()

        PreventRecursion = False

        ' The combo lists are filled here because SelectedIndex, set later from the enums, only
        ' has meaning against these exact item lists.
        ComboCenterLineStatistic_Initialize()
        ' This is called once for the inner band (True) and once for the outer band (False), so
        ' both combos get identical item lists.
        ComboRangeStatistic_Initialize(True)
        ComboRangeStatistic_Initialize(False)
    End Sub

    'NOTE: If we add any new controls to this component, then we'll need to add code
    'in here to ensure that their ToolTips are assigned and therefore user-tweakable.
    Private Sub LocalizeControl()
        AssignControlText(LabelCenterlineStatistic)
        AssignControlText(PalGroupStatistics)
        AssignControlText(PalGroupCenterLineFormat)
        AssignControlText(PalGroupInnerBandFormat)
        AssignControlText(LabelInnerBandRange)
        AssignControlText(PalGroupFormatting)
        AssignControlText(PalGroupOuterBandFormat)
        AssignControlText(LabelOuterBandRange)

        AssignControlText(LabelCenterlineColor)
        AssignControlText(LabelCenterlineStyle)
        AssignControlText(LabelInnerBandColor)
        AssignControlText(LabelOuterBandStyle)
        AssignControlText(LabelOuterBandColor)
        AssignControlText(LabelInnerBandStyle)

        ' Header button 0 is the Automatic toggle. Its caption comes from the application's common
        ' strings, not from the graph's own string table.
        PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Caption = Graph.AppContext.CommonString(CommonString.OptionButton_LabelText_Automatic)
    End Sub
    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The resource key is built from the control's name, with "PalGroup" replaced by "Label".
        ' For example, PalGroupStatistics looks up
        ' "OptionsDialog_TrendTab_ControlCaption_LabelStatistics", the same key form that a label
        ' control uses.
        p_Control.Text = Graph.GetString("OptionsDialog_TrendTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
    End Sub

#End Region

#Region "IOptionsControl"

    Friend Overrides Sub PutValuesIntoControl()
        Dim l_Graph As SummaryTrendGraph = CType(Me.Graph, SummaryTrendGraph)
        ' This starts True and is cleared if any of the three curves has manual formatting. As a
        ' result, Automatic shows checked only when all three curves are automatic.
        Dim l_AutomaticFormatting As Boolean = True

        'Stash these values for later use.
        ComboCenterLineStatistic_TypedValue = l_Graph.CenterlineStatistic
        ComboRangeStatistic_TypedValue(True) = l_Graph.InnerBandRange
        ComboRangeStatistic_TypedValue(False) = l_Graph.OuterBandRange
        'Use the Curve objects to set the values.
        With CType(l_Graph.Curves.Item(0), SummaryTrendCurve)
            ' The editors are loaded even when formatting is automatic, so they show the curve's
            ' current look if the user switches to manual.
            ColorComboCenterline.Color = .Color
            LineStyleComboCenterline.SelectedStyle = .LineStyle
            LineStyleComboCenterline.SelectedWidth = .LineWidth
            If (.FormattingIsAutomatic = False) Then
                l_AutomaticFormatting = False
            End If
        End With

        With CType(l_Graph.Curves.Item(1), SummaryTrendCurve)
            ColorComboInnerBand.Color = .Color
            ' The fill editor takes the fill style and hatch style together as one state.
            FillStyleComboInnerBand.SetState(.FillStyle, .HatchStyle)
            If (.FormattingIsAutomatic = False) Then
                l_AutomaticFormatting = False
            End If
        End With

        With CType(l_Graph.Curves.Item(2), SummaryTrendCurve)
            ColorComboOuterBand.Color = .Color
            FillStyleComboOuterBand.SetState(.FillStyle, .HatchStyle)
            If (.FormattingIsAutomatic = False) Then
                l_AutomaticFormatting = False
            End If
        End With

        PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = l_AutomaticFormatting
    End Sub
    Friend Overrides Sub GetValuesFromControl()
        Dim l_Graph As SummaryTrendGraph = CType(Me.Graph, SummaryTrendGraph)

        l_Graph.CenterlineStatistic = ComboCenterLineStatistic_TypedValue
        l_Graph.InnerBandRange = ComboRangeStatistic_TypedValue(True)
        l_Graph.OuterBandRange = ComboRangeStatistic_TypedValue(False)

        ' This is read once and decides, for all three curves alike, whether the editors' values
        ' are applied.
        Dim l_AutomaticFormatting As Boolean = PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked

        With CType(l_Graph.Curves.Item(0), SummaryTrendCurve)
            ' In the automatic case only the flag is set and the curve's colour and style are left
            ' alone. The manual branch assigns the properties and does not touch
            ' FormattingIsAutomatic directly.
            If l_AutomaticFormatting Then
                .FormattingIsAutomatic = True
            Else
                .Color = Me.ColorComboCenterline.Color
                .LineStyle = LineStyleComboCenterline.SelectedStyle
                .LineWidth = LineStyleComboCenterline.SelectedWidth()
            End If
        End With

        With CType(l_Graph.Curves.Item(1), SummaryTrendCurve)
            If l_AutomaticFormatting Then
                .FormattingIsAutomatic = True
            Else
                .Color = ColorComboInnerBand.Color
                ' The fill editor returns the fill style and hatch style together through its two
                ' arguments.
                FillStyleComboInnerBand.GetState(.FillStyle, .HatchStyle)
            End If
        End With

        With CType(l_Graph.Curves.Item(2), SummaryTrendCurve)
            If l_AutomaticFormatting Then
                .FormattingIsAutomatic = True
            Else
                .Color = ColorComboOuterBand.Color
                FillStyleComboOuterBand.GetState(.FillStyle, .HatchStyle)
            End If
        End With
    End Sub

#End Region

#Region "IOptionsControl w/ Curves"

    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' The panel claims the graph's Curves collection itself and any GraphCurve whose Graph is
        ' this graph. Curves of other graphs and any other object return False.
        If (contextObject Is Graph.Curves) Then Return True
        If (TypeOf (contextObject) Is GraphCurve) AndAlso (CType(contextObject, GraphCurve).Graph Is Graph) Then Return True

        Return False
    End Function

#End Region

#Region "ConfigureEnabled Code"

    ''' <summary>
    ''' Only the two band colours are handled here, because ConfigureControl redraws the fill-style
    ''' previews from them. The centerline colour feeds no preview.
    ''' </summary>
    Private Sub StateChangeEvent(ByVal sender As Object, ByVal e As EventArgs) Handles _
        ColorComboOuterBand.ColorChanged, _
        ColorComboInnerBand.ColorChanged

        If (PreventRecursion) Then
            Return
        End If

        ConfigureControl()
    End Sub
    ''' <summary>
    ''' Checking and unchecking Automatic both rerun ConfigureControl, so the editors' enabled state
    ''' follows the button.
    ''' </summary>
    Private Sub LabelFormatting_CustomButtonChecked(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles _
            PalGroupFormatting.CustomButtonChecked, _
            PalGroupFormatting.CustomButtonUnchecked
        If (PreventRecursion) Then Return

        ConfigureControl()
    End Sub

    Public Overrides Sub ConfigureControl()
        'Conventionally speaking, the "Automatic" checkbox is not named.

        Dim l_ManualFormatting As Boolean
        l_ManualFormatting = Not (PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked)

        Me.PalGroupCenterLineFormat.Enabled = l_ManualFormatting
        Me.ColorComboCenterline.Enabled = l_ManualFormatting
        Me.LineStyleComboCenterline.Enabled = l_ManualFormatting

        Me.PalGroupInnerBandFormat.Enabled = l_ManualFormatting
        Me.ColorComboInnerBand.Enabled = l_ManualFormatting
        Me.FillStyleComboInnerBand.Enabled = l_ManualFormatting

        Me.PalGroupOuterBandFormat.Enabled = l_ManualFormatting
        Me.ColorComboOuterBand.Enabled = l_ManualFormatting
        Me.FillStyleComboOuterBand.Enabled = l_ManualFormatting

        Me.LabelCenterlineColor.Enabled = l_ManualFormatting
        Me.LabelCenterlineStyle.Enabled = l_ManualFormatting
        Me.LabelInnerBandColor.Enabled = l_ManualFormatting
        Me.LabelOuterBandStyle.Enabled = l_ManualFormatting
        Me.LabelOuterBandColor.Enabled = l_ManualFormatting
        Me.LabelInnerBandStyle.Enabled = l_ManualFormatting

        ' The fill-style preview is drawn in the band's current colour over the dialog's plot-area
        ' colour, with the foreground colour as the fade. Refresh repaints it with these values.
        With Me.FillStyleComboInnerBand
            .CurveColor = Me.ColorComboInnerBand.Color
            .BackgroundColor = Dialog.GraphPlotAreaColor
            .FadeColor = Dialog.GraphForegroundColor
            .Refresh()
        End With

        With Me.FillStyleComboOuterBand
            .CurveColor = Me.ColorComboOuterBand.Color
            .BackgroundColor = Dialog.GraphPlotAreaColor
            .FadeColor = Dialog.GraphForegroundColor
            .Refresh()
        End With

        ' Each Count test keeps the indexing in range. With only two curves, for example, the
        ' outer band's default colour is left as it was.
        If (Graph.Curves.Count > 0) Then ColorComboCenterline.DefaultColor = Graph.Curves(0).AutomaticColor
        If (Graph.Curves.Count > 1) Then ColorComboInnerBand.DefaultColor = Graph.Curves(1).AutomaticColor
        If (Graph.Curves.Count > 2) Then ColorComboOuterBand.DefaultColor = Graph.Curves(2).AutomaticColor
    End Sub

    ''' <summary>
    ''' Clicking a disabled formatting editor unchecks Automatic, switching to manual formatting.
    ''' This happens only if the Automatic button itself is enabled.
    ''' </summary>
    Friend Overrides Sub DisabledControlClicked(ByVal p_Control As Control)
        If (p_Control Is ColorComboCenterline _
            Or p_Control Is LineStyleComboCenterline _
            Or p_Control Is ColorComboInnerBand _
            Or p_Control Is FillStyleComboInnerBand _
            Or p_Control Is ColorComboOuterBand _
            Or p_Control Is FillStyleComboOuterBand _
            ) _
            AndAlso PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Enabled Then
            PalGroupFormatting.CustomHeaderButtons.Item(0).Properties.Checked = False
        End If
    End Sub

#End Region

#Region "DoValidate"

    Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean
        'The outer band must be wider than the inner band. Calling this out in the dialog makes it
        '   easier for the user to fix than an error alert after clicking OK.

        Dim l_InnerBandRange As SummaryBandRange = ComboRangeStatistic_TypedValue(True)
        Dim l_OuterBandRange As SummaryBandRange = ComboRangeStatistic_TypedValue(False)

        ' Equal ranges are caught first and reported against the outer band combo, so the later
        ' ordering test only ever compares distinct values.
        If (l_InnerBandRange = l_OuterBandRange) Then
            'Inner and Outer bands can't be set to the same value.
            errControl = ComboOuterBandRange
            errMsg = Graph.GetString("OptionsDialog_TrendTab_ValidationMessage_OuterBandCannotBeSameAsInnerBand")
            Return False
        End If

        ' Bands are compared by enum order only when both lie below SD1 or both lie at or above
        ' it. A mixed pair, with one on each side of SD1, always passes. Within one group, the
        ' outer band must have the larger value, and an inner value greater than the outer is
        ' rejected.
        If ((l_InnerBandRange < SummaryBandRange.SD1) And (l_OuterBandRange < SummaryBandRange.SD1) _
                Or (l_InnerBandRange >= SummaryBandRange.SD1) And (l_OuterBandRange >= SummaryBandRange.SD1)) _
                AndAlso (l_InnerBandRange > l_OuterBandRange) _
                Then
            'Either both bands are percentile-based and the Outer isn't outside (higher) than the Inner,
            '   or both bands are s.d.-based and the Outer isn't outside (greater) than the Inner.
            errControl = ComboOuterBandRange
            errMsg = Graph.GetString("OptionsDialog_TrendTab_ValidationMessage_OuterBandIsNarrowerThanInnerBand")
            Return False
        End If

        Return True
    End Function

#End Region

#Region "Control Initialization Code"

    ''' <summary>
    ''' The items are added in the order Mean, Median, Mode, so index 0 casts to the first
    ''' SummaryCenterlineStatistic value, 1 to the second and 2 to the third.
    ''' </summary>
    Private Sub ComboCenterLineStatistic_Initialize()
        'The enum values map directly to zero-based ComboBoxEdit values.
        With Me.ComboCenterLineStatistic.Properties.Items
            .Clear()
            .Add(Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboCenterlineStatistic_Mean"))
            .Add(Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboCenterlineStatistic_Median"))
            .Add(Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboCenterlineStatistic_Mode"))
        End With
    End Sub
    Private Property ComboCenterLineStatistic_TypedValue() As SummaryCenterlineStatistic
        Get
            ' When nothing is selected, SelectedIndex is -1 and is cast to the enum unchanged.
            Return CType(ComboCenterLineStatistic.SelectedIndex, SummaryCenterlineStatistic)
        End Get
        Set(ByVal value As SummaryCenterlineStatistic)
            ComboCenterLineStatistic.SelectedIndex = value
        End Set
    End Property
    Private Sub ComboRangeStatistic_Initialize(ByVal innerBand As Boolean)
        With If(innerBand, Me.ComboInnerBandRange, Me.ComboOuterBandRange).Properties.Items
            .Clear()
            ' Both branches put the percentile bands in the same positions, so a given index means
            ' the same band. Only the label text follows CumulativeDescendingPercentiles.
            If (Graph.CumulativeDescendingPercentiles) Then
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

            ' Four fixed entries follow the four percentile entries, giving eight items at indexes
            ' 0 to 7. Their order must match SummaryBandRange, because the index is cast straight
            ' to that enum.
            .Add(Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboRangeStatistic_FullMinMaxRange"))
            .Add(Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboRangeStatistic_OneStdDeviation"))
            ' The same resource string serves both the two- and three-standard-deviation entries,
            ' with the multiplier passed as its argument.
            .Add(Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboRangeStatistic_MultipleStdDeviations", 2))
            .Add(Graph.GetString("OptionsDialog_TrendTab_ComboItem_ComboRangeStatistic_MultipleStdDeviations", 3))
        End With
    End Sub
    Private Property ComboRangeStatistic_TypedValue(ByVal innerBand As Boolean) As SummaryBandRange
        Get
            Return CType(If(innerBand, Me.ComboInnerBandRange, Me.ComboOuterBandRange).SelectedIndex, SummaryBandRange)
        End Get
        Set(ByVal value As SummaryBandRange)
            ' The flag picks the combo, True for the inner band and False for the outer band, just
            ' as in the getter and in ComboRangeStatistic_Initialize.
            If (innerBand) Then
                ComboInnerBandRange.SelectedIndex = value
            Else
                ComboOuterBandRange.SelectedIndex = value
            End If
        End Set
    End Property

#End Region

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            ' This fixed key identifies this panel's help topic.
            Return "Trend"
        End Get
    End Property
End Class
End Namespace
