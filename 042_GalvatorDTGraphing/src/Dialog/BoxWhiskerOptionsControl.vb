Option Strict On
Option Explicit On
Option Infer On

Namespace Dialog

    ''' <summary>
    ''' Options page for a summary box-and-whisker graph. It maps combo indices directly onto the
    ''' graph's enum values, so each combo's item order must follow its enum's order.
    ''' </summary>
    Friend Class BoxWhiskerOptionsControl
        Inherits OptionsControl

#Region " standard, generic code for managing the relationship with the parent"
        Public Sub New(p_Graph As SummaryBoxWhiskerGraph)

            MyBase.New(p_Graph)

            ' While this is True, the change handlers below exit at once. Designer-set values such
            ' as the colour picker's EditValue therefore do not run ConfigureControl before the
            ' page is built.
            PreventRecursion = True

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' set up the localization strings for this control instance
            LocalizeControl()

            ' Add any initialization after the InitializeComponent() call.

            PreventRecursion = False

            ' build the combo box items
            ComboPercentileRange_Initialize(p_Box:=True)
            ' Both range lists must be filled before any SelectedIndex is set through
            ' ComboPercentileRange_TypedValue.
            ComboPercentileRange_Initialize(p_Box:=False)
        End Sub

        Private Sub LocalizeControl()
            ' this function assigns the localized text to all UI items and is called only in the constructor

            AssignControlText(Me.LabelCenterlineStatistic)
            AssignControlText(Me.PalGroupStatistics)
            AssignControlText(Me.LabelFillColor)
            AssignControlText(Me.LabelBoxRange)
            AssignControlText(Me.PalGroupFormatting)
            AssignControlText(Me.LabelWhiskerRange)
            AssignControlText(Me.LabelFillStyle)
            AssignControlText(Me.CheckDisplayCenterlineValues)
            AssignControlText(Me.PalGroupDisplay)
            AssignControlText(Me.CheckDisplayOutliers)
            AssignControlText(Me.LabelPointStyle)

            ' the button text is AUTOMATIC.  Since the string name would be rather long, use a common string
            PalGroupFormatting.CustomHeaderButtons(0).Properties.Caption = Me.Graph.AppContext.CommonString(Core.CommonString.Automatic, Nothing, Nothing, Nothing)

            ' Mean, Median, Mode must stay in the order of SummaryCenterlineStatistic, because
            ' ComboCenterLineStatistic_TypedValue casts the index straight to that enum.
            With Me.ComboCenterLineStatistic.Properties.Items
                .Clear()
                .Add(Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ComboList_ComboCenterLineStatistic_Mean"))
                .Add(Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ComboList_ComboCenterLineStatistic_Median"))
                .Add(Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ComboList_ComboCenterLineStatistic_Mode"))
            End With
        End Sub

        Private Sub AssignControlText(p_Control As Control)

            ' The resource key comes from the control name, with "PalGroup" read as "Label". For
            ' example, PalGroupStatistics looks up ..._ControlCaption_LabelStatistics. Renaming a
            ' control changes its key.
            p_Control.Text = Graph.GetString("OptionsDialog_BoxWhiskerTab_ControlCaption_" & p_Control.Name.Replace("PalGroup", "Label"))
        End Sub

        Friend Overrides Sub PutValuesIntoControl()

            Dim box As SummaryBoxWhiskerGraph = DirectCast(Graph, SummaryBoxWhiskerGraph)

            ' automatically look up the control value that corresponds to the graph value.
            Me.ComboCenterLineStatistic_TypedValue = box.CenterlineStatistic

            Me.ComboPercentileRange_TypedValue(p_Box:=True) = box.BoxRange
            Me.ComboPercentileRange_TypedValue(p_Box:=False) = box.WhiskerRange

            Me.CheckDisplayCenterlineValues.Checked = box.DisplayCenterlineValues
            Me.CheckDisplayOutliers.Checked = box.DisplayOutliers

            ' Only the first curve carries the formatting, so the graph must hold at least one
            ' curve here.
            With box.Curves.Item(0)
                Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = .FormattingIsAutomatic

                Me.CComboFillColor.Color = .Color
                Me.FSComboFillStyle.SetState(.FillStyle, .HatchStyle)
                Me.ComboBoxPointStyle.SelectedIndex = CInt(.PointStyle)
            End With
        End Sub

        Friend Overrides Sub GetValuesFromControl()

            Dim box As SummaryBoxWhiskerGraph = DirectCast(Graph, SummaryBoxWhiskerGraph)

            ' Captured before the assignment below so that a change can be detected.
            Dim prevOutliers As Boolean = box.DisplayOutliers

            ' automatically look up the value that corresponds to the control value.
            box.CenterlineStatistic = Me.ComboCenterLineStatistic_TypedValue

            box.BoxRange = Me.ComboPercentileRange_TypedValue(p_Box:=True)
            box.WhiskerRange = Me.ComboPercentileRange_TypedValue(p_Box:=False)

            box.DisplayCenterlineValues = Me.CheckDisplayCenterlineValues.Checked
            box.DisplayOutliers = Me.CheckDisplayOutliers.Checked

            With box.Curves.Item(0)
                .FormattingIsAutomatic = Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked
                ' In automatic mode the curve's colour, fill and point style keep their previous
                ' values.
                If Not .FormattingIsAutomatic Then
                    .Color = Me.CComboFillColor.Color
                    Dim fillStyleValue As FillStyle = .FillStyle
                    Dim hatchStyleValue As System.Drawing.Drawing2D.HatchStyle = .HatchStyle
                    Me.FSComboFillStyle.GetState(fillStyleValue, hatchStyleValue)
                    .HatchStyle = hatchStyleValue
                    .FillStyle = fillStyleValue
                    ' Index-to-enum cast; the point style list order must match PointStyle.
                    .PointStyle = CType(CByte(Me.ComboBoxPointStyle.SelectedIndex), PointStyle)
                End If
            End With

            ' Recorded only when outliers go from shown to hidden, not when they were already off.
            If box.DisplayOutliers <> prevOutliers AndAlso Not box.DisplayOutliers Then
                Graph.AppContext?.Telemetry?.RecordEvent_GraphingOptionsWindow_DisableOutliers()
            End If
        End Sub

        Public Overrides Function ActivateContext(contextObject As Object) As Boolean
            If contextObject Is Me.Graph.Curves Then Return True
            ' Accepts only a curve that belongs to this graph.
            If TypeOf contextObject Is GraphCurve AndAlso DirectCast(contextObject, GraphCurve).Graph Is Me.Graph Then Return True
            Return False
        End Function
#End Region

#Region " control event handlers"
        Private Sub StateChangeEvent(sender As Object, e As EventArgs) Handles _
            CComboFillColor.ColorChanged

            If Me.PreventRecursion Then Exit Sub

            ConfigureControl()
        End Sub

        Private Sub LabelFormatting_CustomButtonChecked(sender As Object, e As DevExpress.XtraBars.Docking2010.BaseButtonEventArgs) Handles PalGroupFormatting.CustomButtonChecked, PalGroupFormatting.CustomButtonUnchecked

            If Me.PreventRecursion Then Exit Sub

            ConfigureControl()
        End Sub

        Private Sub CheckDisplayOutliers_CheckedChanged(sender As Object, e As EventArgs) Handles CheckDisplayOutliers.CheckedChanged
            If Me.PreventRecursion Then Exit Sub

            ConfigureControl()
        End Sub

#End Region

#Region " set up the visible and enabled states of controls on this page"
        ''' <summary>
        ''' Configure the enabled state of the controls
        ''' </summary>
        Public Overrides Sub ConfigureControl()
            ' True when the Automatic button is unchecked, i.e. manual formatting. The manual
            ' editors are enabled only then.
            Dim automaticChecked As Boolean = Not ((Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked))

            Me.LabelFillColor.Enabled = automaticChecked
            Me.CComboFillColor.Enabled = automaticChecked

            Me.LabelFillStyle.Enabled = automaticChecked
            Me.FSComboFillStyle.Enabled = automaticChecked

            ' point styles relate to outliers only.
            Dim outliersAreDisplayed As Boolean = Me.CheckDisplayOutliers.Checked
            ' Point style needs both manual formatting and displayed outliers.
            Me.LabelPointStyle.Enabled = automaticChecked And outliersAreDisplayed
            Me.ComboBoxPointStyle.Enabled = automaticChecked And outliersAreDisplayed

            ' if the stat type does not support additional stats, then the stats info should not be configurable
            Dim supportsOutliers As Boolean = DirectCast(Graph.GlobalDataSource, SummaryDataSource).SupportAdditionalStatistics
            ' Hiding the check box keeps its Checked state. That state still gates the point style
            ' editor and is still written back by GetValuesFromControl.
            Me.CheckDisplayOutliers.Visible = supportsOutliers
            Me.LabelPointStyle.Visible = supportsOutliers
            Me.ComboBoxPointStyle.Visible = supportsOutliers

            With Me.FSComboFillStyle
                .CurveColor = Me.CComboFillColor.Color
                .BackgroundColor = Dialog.GraphPlotAreaColor
                .FadeColor = Dialog.GraphForegroundColor
                .Refresh()
            End With

            If Me.Graph.Curves.Count > 0 Then
                Me.CComboFillColor.DefaultColor = Me.Graph.Curves.Item(0).AutomaticColor
            End If
        End Sub

        Friend Overrides Sub DisabledControlClicked(p_Control As Control)
            ' Only the colour and fill style editors switch to manual on click. The point style
            ' editor does not.
            If p_Control Is Me.CComboFillColor Or p_Control Is Me.FSComboFillStyle Then
                ' handle the situation that the user clicks on a disabled but not hidden control for example FSComboFillStyle or CComboFillColor 
                ' we would expect them to change to manual mode
                If Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Enabled Then
                    ' display control is allowed to switch from auto-to-manual
                    Me.PalGroupFormatting.CustomHeaderButtons(0).Properties.Checked = False
                End If
            End If
        End Sub
#End Region

#Region " standard validation rule"
        Protected Overrides Function DoControlValidation(ByRef errControl As Control, ByRef errMsg As String) As Boolean

            Dim boxDefinition As SummaryPercentileRange = Me.ComboPercentileRange_TypedValue(p_Box:=True)
            Dim whiskerDefinition As SummaryPercentileRange = Me.ComboPercentileRange_TypedValue(p_Box:=False)

            ' Equal ranges are checked first so that they get their own message.
            If boxDefinition = whiskerDefinition Then
                errControl = Me.ComboWhiskerRange
                errMsg = Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ValidationMessage_WhiskerDefinitionCannotBeSameAsBoxDefinition")
                Return False
            End If

            ' A higher enum value is a wider range (0 = 25-75 … 4 = full min-max). For example,
            ' box 10-90 (1) with whisker 25-75 (0) gives 1 > 0 and is rejected. The whisker must
            ' always be wider than the box.
            Dim boxIsNarrowerThanWhisker As Boolean = (boxDefinition > whiskerDefinition)
            If boxIsNarrowerThanWhisker Then
                errControl = Me.ComboWhiskerRange
                errMsg = Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ValidationMessage_WhiskerRangeCannotBeNarrowerThanTheBoxRange")
                Return False
            End If

            Return True
        End Function
#End Region

#Region " combo box centerline stat: conversions between values and control values"
        ' control the selection inside the combo box, referencing the value in the type stored in the graph

        Private Property ComboCenterLineStatistic_TypedValue As SummaryCenterlineStatistic
            Get
                ' An empty selection (-1) makes CByte throw an OverflowException, so the combo
                ' needs a selection before it is read.
                Return CType(CByte(Me.ComboCenterLineStatistic.SelectedIndex), SummaryCenterlineStatistic)
            End Get
            Set(value As SummaryCenterlineStatistic)
                Me.ComboCenterLineStatistic.SelectedIndex = CInt(CByte(value))
            End Set
        End Property
#End Region

#Region " combo box percentile range: conversions between values and control values"
        ' sets up the content of the percentile range combo box.  This is a bit awkward as
        ' we have a different view to the 'value' in the business layer:
        '   - the UI must say whether the bound is an upper or lower bound
        '   - the UI works to control the range of percentiles, where the business layer uses the POV of the lower bound percentile
        '   - the UI list uses the Full range min-max text
        ' ITEM                  INDEX   LOWERBOUND  UPPERBOUND  GRAPH CRITERIA
        ' 25 - 75               0       25.00%      75.00%      lowerBoundPercentile <= 25%
        ' 10 - 90               1       10.00%      90.00%      lowerBoundPercentile <= 10%
        '  5 - 95               2       5.00%       95.00%      lowerBoundPercentile <= 5%
        '  1 - 99               3       1.00%       99.00%      lowerBoundPercentile <= 1%
        ' Full Min - Max range 4       0.00%       100.00&     lowerBoundPercentile <= 0%
        Private Sub ComboPercentileRange_Initialize(p_Box As Boolean)

            Dim combo As CoreUI.PalComboEdit
            If p_Box Then
                combo = Me.ComboBoxRange
            Else
                combo = Me.ComboWhiskerRange
            End If
            With combo.Properties.Items
                .Clear()

                ' change percentile definition based on ascending or descending cumulative percentile calculation preference
                If Graph.CumulativeDescendingPercentiles Then
                    ' The descending preference only changes the label wording. Index i still
                    ' stands for the same enum value in both branches.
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

                ' setting the selected index of the underlying combo box to 4 here
                ' performs the corect selection of the full min-max range entry
                ' in the two combo boxes. No special handling is required within
                ' the private ComboPercentileRange_TypedValue routine below.
                .Add(Me.Graph.GetString("OptionsDialog_BoxWhiskerTab_ComboList_ComboPercentileRange_FullMinMaxRange"))
            End With
        End Sub

        ' control the selection inside the combo box, referencing the value in the type stored in the graph
        Private Property ComboPercentileRange_TypedValue(p_Box As Boolean) As SummaryPercentileRange
            Get
                Dim combo As CoreUI.PalComboEdit
                If p_Box Then
                    combo = Me.ComboBoxRange
                Else
                    combo = Me.ComboWhiskerRange
                End If
                ' As with the centre line, SelectedIndex -1 overflows CByte. Index 4 is the full
                ' min-max entry added last.
                Return CType(CByte(combo.SelectedIndex), SummaryPercentileRange)
            End Get
            Set(value As SummaryPercentileRange)
                Dim combo As CoreUI.PalComboEdit
                If p_Box Then
                    combo = Me.ComboBoxRange
                Else
                    combo = Me.ComboWhiskerRange
                End If
                combo.SelectedIndex = CInt(CByte(value))
            End Set
        End Property
#End Region

        Public Overrides ReadOnly Property HelpContextString As String
            Get
                Return "Box-Whisker"
            End Get
        End Property
    End Class
End Namespace
