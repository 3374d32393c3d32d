' Backs the distribution tab of the graph options dialog. The tab covers the display format, the
' cumulative overlay on a secondary axis, the histogram limits, the bin count and the overlay
' mode. PutValuesIntoControl copies the graph's settings into the controls. DoControlValidation
' checks the typed entries, and GetValuesFromControl writes them back to the graph.
' ConfigureControl enables or disables controls according to the effective display format.
' PreventRecursion is shared by every method that fills controls, so the change handlers return
' early while values are being loaded.
Imports Galvator.DecisionTools.Core

Namespace Dialog
Friend NotInheritable Class DistributionOptionsControl
    Inherits OptionsControl

    ''' <summary>
    ''' Designer path: unlike the other constructor, it passes no graph to the base, does not
    ''' localize captions and does not fill the bin-count list.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Constructor for Options Dialog
    ''' </summary>
    Public Sub New(ByVal p_DistributionGraph As DistributionGraph)
        ' The graph goes to the base constructor first, because LocalizeControl below reads every
        ' caption through Graph.
        MyBase.New(p_DistributionGraph)

        ' Controls raise change events while they are created and filled; with this flag set, both
        ' handlers exit instead of calling Dialog or ConfigureControl.
        PreventRecursion = True

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        LocalizeControl()

        ' These preset bin counts all lie inside the 2 to 200 range that DoControlValidation
        ' enforces for a manual count.
        With AutoComboHistogramNumBins
            .Items.Add(10)
            .Items.Add(20)
            .Items.Add(40)
            .Items.Add(80)
            .Items.Add(100)
            .Items.Add(150)
            .Items.Add(200)
        End With

        PreventRecursion = False
    End Sub

    ''' <summary>
    ''' Captions come from string resources, and the two combo lists are rebuilt in a fixed order
    ''' that other members rely on.
    ''' </summary>
    Private Sub LocalizeControl()

        Me.AssignControlText(LabelHistogramNumBins)
        Me.AssignControlText(LabelHistogramMaximum)
        Me.AssignControlText(LabelHistogramMinimum)
        Me.AssignControlText(LabelHistogramBinning)
        Me.AssignControlText(LabelHistogramOverlayMode)
        Me.AssignControlText(CheckOverlayCumulative)

        Me.AssignControlText(LabelDistributionFormat)
        Me.AssignControlText(RadioButtonDiscreteProbability)
        Me.AssignControlText(RadioButtonRelativeFrequency)
        Me.AssignControlText(RadioButtonAutomatic)
        Me.AssignControlText(RadioButtonCumulativeDescending)
        Me.AssignControlText(RadioButtonCumulativeAscending)
        Me.AssignControlText(RadioButtonProbabilityDensity)

        ' Each item's index is used directly as a HistogramOverlayMode value, in both
        ' PutValuesIntoControl and GetValuesFromControl, so this order must follow that
        ' enumeration's values.
        With ComboHistogramOverlayMode.Items
            .Clear()
            .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboHistogramOverlayMode_Automatic"))
            .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboHistogramOverlayMode_UseSingleHistogram"))
            .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboHistogramOverlayMode_UseSingleHistogramWithAdjustedLimits"))
            .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboHistogramOverlayMode_IndependentHistograms"))
        End With
        ' Index 0 is ascending and index 1 is descending, matching the mapping in
        ' ComboSecondaryAxisOverlay_Value.
        With ComboSecondaryAxisOverlay.Items
            .Clear()
            .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboSecondaryAxisOverlay_Ascending"))
            .Add(Graph.GetString("OptionsDialog_DistributionTab_ComboList_ComboSecondaryAxisOverlay_Descending"))
        End With
    End Sub

    Private Sub AssignControlText(ByVal p_Control As Control)
        ' The resource key is built from the control's name, so renaming a control changes its
        ' key. For example, LabelHistogramMinimum reads
        ' "OptionsDialog_DistributionTab_ControlCaption_LabelHistogramMinimum".
        p_Control.Text = Graph.GetString("OptionsDialog_DistributionTab_ControlCaption_" + p_Control.Name)
    End Sub

    Private ReadOnly Property DistributionGraph() As DistributionGraph
        Get
            ' DirectCast throws InvalidCastException if Graph holds any other graph type.
            Return DirectCast(Graph, DistributionGraph)
        End Get
    End Property

    Friend Overrides Sub PutValuesIntoControl()
        Dim l_graph As DistributionGraph = DistributionGraph
        ' Assigning radio buttons, check boxes and combo text below would otherwise fire the
        ' change handlers and reconfigure the dialog midway through loading.
        PreventRecursion = True

        ' Formats the graph does not allow stay visible but cannot be chosen.
        RadioButtonAutomatic.Enabled = l_graph.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.Automatic)
        RadioButtonProbabilityDensity.Enabled = l_graph.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.ProbabilityDensity)
        RadioButtonDiscreteProbability.Enabled = l_graph.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.DiscreteProbability)
        RadioButtonCumulativeAscending.Enabled = l_graph.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.CumulativeAscending)
        RadioButtonCumulativeDescending.Enabled = l_graph.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.CumulativeDescending)
        RadioButtonRelativeFrequency.Enabled = l_graph.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.RelativeFrequency)

        ' The radio handler that normally copies the format to Dialog is suppressed here, so
        ' Dialog's copy is set explicitly to keep it in step.
        DialogDistributionDisplayFormat = l_graph.DistributionDisplayFormat
        Dialog.DistributionDisplayFormat = l_graph.DistributionDisplayFormat

        CheckOverlayCumulative.Checked = (l_graph.SecondaryAxisDisplay <> DistributionSecondaryAxisDisplay.None)

        ' The combo setter throws for None, so when no secondary axis is shown the combo still
        ' gets a valid ascending selection, while the unchecked box records None.
        If l_graph.SecondaryAxisDisplay = DistributionSecondaryAxisDisplay.None Then
            ComboSecondaryAxisOverlay_Value = DistributionSecondaryAxisDisplay.CumulativeAscending
        Else
            ComboSecondaryAxisOverlay_Value = l_graph.SecondaryAxisDisplay
        End If

        With l_graph.HistogramOptions
            ' With date scaling the limits are shown as date strings; validation and
            ' GetValuesFromControl parse them back with DateStringToDouble.
            If Me.Graph.XAxis.DateScaling Then
                AutoComboHistogramMinimum.SetState(Me.Graph, .MinimumIsAutomatic, FormatUtil.FormatSimpleValue(.Minimum, True, l_graph.LanguageC, ""))
                AutoComboHistogramMaximum.SetState(Me.Graph, .MaximumIsAutomatic, FormatUtil.FormatSimpleValue(.Maximum, True, l_graph.LanguageC, ""))
            Else
                AutoComboHistogramMinimum.SetState(Me.Graph, .MinimumIsAutomatic, .Minimum)
                AutoComboHistogramMaximum.SetState(Me.Graph, .MaximumIsAutomatic, .Maximum)
            End If

            AutoComboHistogramNumBins.SetState(Me.Graph, .NumBinsIsAutomatic, .NumBins)
            ComboHistogramOverlayMode.SelectedIndex = .OverlayMode
        End With

        PreventRecursion = False
    End Sub

    ''' <summary>
    ''' Writes the controls back into the graph. CDbl and CShort throw on text that
    ''' DoControlValidation rejects, so validation must pass before this runs.
    ''' </summary>
    Friend Overrides Sub GetValuesFromControl()
        Dim l_graph As DistributionGraph = DistributionGraph
        Dim l_value As String = ""

        ' A disabled tab leaves the graph untouched, matching DoControlValidation, which passes a
        ' disabled tab without checks.
        If Not TabPage.Enabled Then
            Exit Sub
        End If

        l_graph.DistributionDisplayFormat = DialogDistributionDisplayFormat

        If Not CheckOverlayCumulative.Checked Then
            l_graph.SecondaryAxisDisplay = DistributionSecondaryAxisDisplay.None
        Else
            l_graph.SecondaryAxisDisplay = ComboSecondaryAxisOverlay_Value
        End If

        With l_graph.HistogramOptions
            ' GetState writes the automatic flag straight into the options. When that flag is set,
            ' the text is ignored and the stored Minimum keeps its previous value.
            AutoComboHistogramMinimum.GetState(.MinimumIsAutomatic, l_value)
            If Not .MinimumIsAutomatic Then
                If Me.Graph.XAxis.DateScaling Then
                    .Minimum = DateSuppoort.DateStringToDouble(l_value)
                Else
                    .Minimum = CDbl(l_value)
                End If
            End If

            AutoComboHistogramMaximum.GetState(.MaximumIsAutomatic, l_value)
            If Not .MaximumIsAutomatic Then
                If Me.Graph.XAxis.DateScaling Then
                    .Maximum = DateSuppoort.DateStringToDouble(l_value)
                Else
                    .Maximum = CDbl(l_value)
                End If
            End If

            AutoComboHistogramNumBins.GetState(.NumBinsIsAutomatic, l_value)
            If Not .NumBinsIsAutomatic Then
                ' CShort is reached only for a manual count, which validation has limited to 2
                ' through 200.
                .NumBins = CShort(l_value)
            End If
            ' The selected index is cast to the enumeration directly, relying on the item order
            ' built in LocalizeControl.
            .OverlayMode = CType(ComboHistogramOverlayMode.SelectedIndex, HistogramOverlayMode)
        End With
    End Sub

    ''' <summary>
    ''' Clicking a radio button can raise CheckedChanged on both the button losing its check and the
    ''' one gaining it. Each call pushes the current selection to Dialog and has it reconfigure.
    ''' </summary>
    Private Sub DistributionFormatStateChangeEvent(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles RadioButtonAutomatic.CheckedChanged, _
            RadioButtonCumulativeAscending.CheckedChanged, _
            RadioButtonCumulativeDescending.CheckedChanged, _
            RadioButtonDiscreteProbability.CheckedChanged, _
            RadioButtonProbabilityDensity.CheckedChanged, _
            RadioButtonRelativeFrequency.CheckedChanged

        If PreventRecursion Then
            Exit Sub
        End If

        Dialog.DistributionDisplayFormat = DialogDistributionDisplayFormat

        Dialog.ConfigureDialog()
    End Sub

    ''' <summary>
    ''' The min and max text decide whether overlay mode is available, since it requires both to be
    ''' automatic, so each edit re-runs ConfigureControl.
    ''' </summary>
    Private Sub HistogramStateChangeEvent(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles AutoComboHistogramMinimum.TextChanged, _
        AutoComboHistogramMaximum.TextChanged, _
        AutoComboHistogramNumBins.TextChanged

        If PreventRecursion Then
            Exit Sub
        End If

        ConfigureControl()
    End Sub

    ''' <summary>
    ''' Enabled states are derived from the effective format. Automatic is resolved through the
    ''' graph first, so the enabling follows the format that would actually be drawn.
    ''' </summary>
    Public Overrides Sub ConfigureControl()
        Dim l_graph As DistributionGraph = DistributionGraph
        Dim l_effectiveDisplayFormat As DistributionDisplayFormat
        Dim l_boolean As Boolean

        Select Case DialogDistributionDisplayFormat
            Case DistributionDisplayFormat.Automatic
                l_effectiveDisplayFormat = l_graph.ResolveAutomaticDistributionDisplayFormat()
            Case Else
                l_effectiveDisplayFormat = DialogDistributionDisplayFormat
        End Select

        'Overlay Cumulative
        l_boolean = (l_effectiveDisplayFormat <> DistributionDisplayFormat.CumulativeAscending) And _
            (l_effectiveDisplayFormat <> DistributionDisplayFormat.CumulativeDescending)
        ' The cumulative overlay applies only to non-cumulative formats. For example, Automatic
        ' resolving to CumulativeDescending disables both the check box and the combo.
        CheckOverlayCumulative.Enabled = l_boolean
        ComboSecondaryAxisOverlay.Enabled = l_boolean

        'Is the format a histogram?
        l_boolean = (l_effectiveDisplayFormat = DistributionDisplayFormat.ProbabilityDensity) Or _
            (l_effectiveDisplayFormat = DistributionDisplayFormat.RelativeFrequency)
        ' Only ProbabilityDensity and RelativeFrequency are histogram formats that use the binning
        ' settings.
        LabelHistogramBinning.Enabled = l_boolean
        LabelHistogramMinimum.Enabled = l_boolean
        AutoComboHistogramMinimum.Enabled = l_boolean
        LabelHistogramMaximum.Enabled = l_boolean
        AutoComboHistogramMaximum.Enabled = l_boolean
        LabelHistogramNumBins.Enabled = l_boolean
        AutoComboHistogramNumBins.Enabled = l_boolean

        'overlay mode is applicable only for probability density histograms.
        l_boolean = l_boolean And _
            (l_effectiveDisplayFormat = DistributionDisplayFormat.ProbabilityDensity) And _
            AutoComboHistogramMinimum.IsAutomatic() And _
            AutoComboHistogramMaximum.IsAutomatic()
        ' This narrows the histogram flag. RelativeFrequency gives False, and ProbabilityDensity
        ' with a manual minimum also gives False.
        LabelHistogramOverlayMode.Enabled = l_boolean
        ComboHistogramOverlayMode.Enabled = l_boolean

    End Sub

    Public Overrides Function ActivateContext(ByVal contextObject As Object) As Boolean
        ' The context object is ignored, and the call always reports False.
        Return False
    End Function

    Public Overrides ReadOnly Property HelpContextString() As String
        Get
            Return "Distribution"
        End Get
    End Property

    ''' <summary>
    ''' Returns False at the first failing field, with errMsg set. errControl is reassigned before
    ''' each group of checks, so it always names the combo whose value failed.
    ''' </summary>
    Protected Overrides Function DoControlValidation(ByRef errControl As Control, _
            ByRef errMsg As String) As Boolean

        Dim l_value As String = ""

        If Not TabPage.Enabled Then
            Return True
        End If

        Dim l_thisMin As Double
        Dim l_minIsAuto As Boolean
        Dim l_thisMax As Double
        Dim l_maxIsAuto As Boolean
        Dim l_numBinsIsAuto As Boolean

        errControl = AutoComboHistogramMinimum
        AutoComboHistogramMinimum.GetState(l_minIsAuto, l_value)
        If Not l_minIsAuto Then
            If Graph.XAxis.DateScaling Then
                If Not Validation.ValidateDate(Graph, l_value, errMsg) Then
                    Return False
                End If
                l_thisMin = DateSuppoort.DateStringToDouble(l_value)
            Else
                If Not Validation.ValidateValue(Graph, l_value, False, False, errMsg) Then
                    Return False
                End If
                l_thisMin = CDbl(l_value)
                ' Under a logarithmic axis, a manual limit of zero or below, such as 0 or -5, is
                ' rejected.
                If Dialog.XAxisLogScale And l_thisMin <= 0 Then
                    errMsg = Graph.GetString("ValidationMessage_HistogramLimitMustBePositveIfUsingLogScale")
                    Return False
                End If
            End If
        End If

        errControl = AutoComboHistogramMaximum
        AutoComboHistogramMaximum.GetState(l_maxIsAuto, l_value)
        If Not l_maxIsAuto Then
            If Graph.XAxis.DateScaling Then
                If Not Validation.ValidateDate(Graph, l_value, errMsg) Then
                    Return False
                End If
                l_thisMax = DateSuppoort.DateStringToDouble(l_value)
            Else
                If Not Validation.ValidateValue(Graph, l_value, False, False, errMsg) Then
                    Return False
                End If
                l_thisMax = CDbl(l_value)
                If Dialog.XAxisLogScale And l_thisMax <= 0 Then
                    errMsg = Graph.GetString("ValidationMessage_HistogramLimitMustBePositveIfUsingLogScale")
                    Return False
                End If
            End If
        End If

        ' The range is compared only when both limits are manual. Min 10 and max 10 fail because
        ' the test is >=, and the error is attached to the maximum.
        If Not l_minIsAuto And Not l_maxIsAuto Then
            errControl = AutoComboHistogramMaximum
            If l_thisMin >= l_thisMax Then
                errMsg = Graph.GetString("OptionsDialog_InvalidHistogramMinMaxRangeError")
                Return False
            End If
        End If

        errControl = AutoComboHistogramNumBins
        AutoComboHistogramNumBins.GetState(l_numBinsIsAuto, l_value)
        If Not l_numBinsIsAuto Then
            ' A manual bin count is checked with the bounds 2 and 200, matching the CShort
            ' conversion in GetValuesFromControl.
            If Not Validation.ValidateValue(Graph, l_value, True, 2, 200, False, errMsg) Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Maps the six radio buttons to a format. The getter throws if none is checked; the setter
    ''' leaves the buttons unchanged for a value it does not list.
    ''' </summary>
    Private Property DialogDistributionDisplayFormat() As DistributionDisplayFormat
        Get
            If RadioButtonAutomatic.Checked Then
                Return DistributionDisplayFormat.Automatic
            ElseIf RadioButtonProbabilityDensity.Checked Then
                Return DistributionDisplayFormat.ProbabilityDensity
            ElseIf RadioButtonDiscreteProbability.Checked Then
                Return DistributionDisplayFormat.DiscreteProbability
            ElseIf RadioButtonCumulativeAscending.Checked Then
                Return DistributionDisplayFormat.CumulativeAscending
            ElseIf RadioButtonCumulativeDescending.Checked Then
                Return DistributionDisplayFormat.CumulativeDescending
            ElseIf RadioButtonRelativeFrequency.Checked Then
                Return DistributionDisplayFormat.RelativeFrequency
            Else
                Throw New InvalidOperationException
            End If
        End Get
        Set(ByVal Value As DistributionDisplayFormat)
            Select Case Value
                Case DistributionDisplayFormat.Automatic
                    RadioButtonAutomatic.Checked = True
                Case DistributionDisplayFormat.ProbabilityDensity
                    RadioButtonProbabilityDensity.Checked = True
                Case DistributionDisplayFormat.DiscreteProbability
                    RadioButtonDiscreteProbability.Checked = True
                Case DistributionDisplayFormat.CumulativeAscending
                    RadioButtonCumulativeAscending.Checked = True
                Case DistributionDisplayFormat.CumulativeDescending
                    RadioButtonCumulativeDescending.Checked = True
                Case DistributionDisplayFormat.RelativeFrequency
                    RadioButtonRelativeFrequency.Checked = True
            End Select
        End Set
    End Property

    Private Property ComboSecondaryAxisOverlay_Value() As DistributionSecondaryAxisDisplay
        Get
            ' A SelectedIndex of -1, meaning nothing is selected, or any index past 1 throws
            ' EnumerationException.
            Select Case ComboSecondaryAxisOverlay.SelectedIndex
                Case 0
                    Return DistributionSecondaryAxisDisplay.CumulativeAscending
                Case 1
                    Return DistributionSecondaryAxisDisplay.CumulativeDescending
                Case Else
                    Throw New EnumerationException("ComboSecondaryAxisOverlay")
            End Select
        End Get
        Set(ByVal Value As DistributionSecondaryAxisDisplay)
            Dim l_selectedIndex As Integer

            ' None has no combo entry and throws, which is why PutValuesIntoControl substitutes
            ' CumulativeAscending before calling this setter.
            Select Case Value
                Case DistributionSecondaryAxisDisplay.CumulativeAscending
                    l_selectedIndex = 0
                Case DistributionSecondaryAxisDisplay.CumulativeDescending
                    l_selectedIndex = 1
                Case Else
                    Throw New EnumerationException("DistributionSecondaryAxisDisplay")
            End Select
            ComboSecondaryAxisOverlay.SelectedIndex = l_selectedIndex
        End Set
    End Property

End Class
End Namespace
