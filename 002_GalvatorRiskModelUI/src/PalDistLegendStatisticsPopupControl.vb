' Presents checkboxes and numeric text fields for choosing which distribution statistics to show,
' and moves those choices to and from a PalDistLegendStatisticsPopupInfo object. The constructor
' captions the checkboxes from the RiskContext and configures the five numeric fields. SetState
' then loads an info object into the controls, ValidatePopup checks the numeric fields, and
' GetState writes the controls back into an info object the caller supplies. The info object holds
' percentages while the fields hold fractions, so each value is divided by 100 on the way in and
' multiplied by 100 on the way out.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.Risk.Main

Public Class PalDistLegendStatisticsPopupControl

    ''' <summary>
    ''' Kept for the constructor's lambda, which reads it each time it configures a numeric field.
    ''' </summary>
    Private m_Context As RiskContext
    ''' <summary>
    ''' Created once in the constructor and used there for the captions that are not taken from a
    ''' statistic name.
    ''' </summary>
    Private m_Localizer As FormLocalizer
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Standard constructor
    ''' </summary>
    ''' <param name="p_Context">The current product context</param>
    ''' ----------------------------------------------------------------------------------------------------
    Public Sub New(ByVal p_Context As RiskContext)
        m_Context = p_Context

        InitializeComponent()

        ' Initialise the localisation manager
        m_Localizer = New FormLocalizer(p_Context, Me, Nothing)

        ' These lines run after InitializeComponent because the controls must exist first.
        ' Checkboxes that match a DistributionStatistic value get their captions from EnumText,
        ' while the standard deviation, number-of-values and confidence-interval boxes take their
        ' text from the localizer.
        PalTLPCheckMinimum.Properties.Caption = EnumText.DistributionStatistic(m_Context, DistributionStatistic.Minimum, True)
        PalTLPCheckMaximum.Properties.Caption = EnumText.DistributionStatistic(m_Context, DistributionStatistic.Maximum, True)
        PalTLPCheckMean.Properties.Caption = EnumText.DistributionStatistic(m_Context, DistributionStatistic.Mean, True)
        PalTLPCheckMode.Properties.Caption = EnumText.DistributionStatistic(m_Context, DistributionStatistic.Mode, True)
        PalTLPCheckMedian.Properties.Caption = EnumText.DistributionStatistic(m_Context, DistributionStatistic.Median, True)
        m_Localizer.SetControlText(PalTLPCheckStdDeviation, Nothing, Nothing, Nothing, Nothing, Nothing)
        PalTLPCheckSkewness.Text = EnumText.DistributionStatistic(m_Context, DistributionStatistic.Skewness, True)
        PalTLPCheckKurtosis.Text = EnumText.DistributionStatistic(m_Context, DistributionStatistic.Kurtosis, True)
        m_Localizer.SetControlText(PalTLPCheckNumberOfValues, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(PalTLPCheckConfIntervalOfMean, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The percentile name is looked up once and shared by all four percentile checkboxes, so
        ' what tells them apart is the value in each one's paired text field.
        Dim l_PercentileText As String = EnumText.DistributionStatistic(m_Context, DistributionStatistic.Percentile, True)
        PalTLPCheckPercentile1.Properties.Caption = l_PercentileText
        PalTLPCheckPercentile2.Properties.Caption = l_PercentileText
        PalTLPCheckPercentile3.Properties.Caption = l_PercentileText
        PalTLPCheckPercentile4.Properties.Caption = l_PercentileText

        ' One lambda gives all five numeric fields the same settings: percent support defaulting
        ' to percent, 1/10000 and 1 - 1/10000, two True flags and two NaN values. The numbers
        ' 0.0001 and 0.9999 are on the fractional scale the fields hold, matching 0.01 and 99.99
        ' in the info object.
        Dim l_ConfigureTextBox As New Action(Of PalTextEdit)(Sub(p_Control)
                                                                 p_Control.Manager.ConfigureDoubleField(m_Context,
                                                                                                        PalTLPCheckPercentile1,
                                                                                                        TextManagerPercentSupport.AllowPercentDefaultPercent,
                                                                                                        1 / 10000,
                                                                                                        1 - (1 / 10000), True, True,
                                                                                                        Double.NaN,
                                                                                                        Double.NaN)
                                                             End Sub)

        ' The confidence-level field is configured like the percentile fields, so it too holds a
        ' fraction rather than a percentage.
        l_ConfigureTextBox(PalTextConfIntervalOfMean)
        l_ConfigureTextBox(PalTextPercentile1)
        l_ConfigureTextBox(PalTextPercentile2)
        l_ConfigureTextBox(PalTextPercentile3)
        l_ConfigureTextBox(PalTextPercentile4)

    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the state of the controls within the popup from the info object passed in
    ''' </summary>
    ''' ----------------------------------------------------------------------------------------------------
    Public Sub SetState(ByVal p_Info As PalDistLegendStatisticsPopupInfo)

        'Set the checkboxes from the info object
        With p_Info
            ' Each checkbox mirrors one Boolean on the info object. Nothing is validated here, and
            ' the numeric fields are expected to have been configured by the constructor.
            Me.PalTLPCheckMinimum.Checked = .Minimum
            Me.PalTLPCheckMaximum.Checked = .Maximum
            Me.PalTLPCheckMean.Checked = .Mean
            Me.PalTLPCheckMode.Checked = .Mode
            Me.PalTLPCheckMedian.Checked = .Median
            Me.PalTLPCheckStdDeviation.Checked = .StdDeviation
            Me.PalTLPCheckSkewness.Checked = .Skewness
            Me.PalTLPCheckKurtosis.Checked = .Kurtosis
            Me.PalTLPCheckNumberOfValues.Checked = .NumberOfValues
            Me.PalTLPCheckConfIntervalOfMean.Checked = .ConfidenceIntervalOfMean
            ' The info object keeps the confidence level as a percentage while the field holds a
            ' fraction, so 95 is written as 0.95.
            Me.PalTextConfIntervalOfMean.Manager.WriteDoubleToControl(.ConfidenceLevelOfMean / 100)

            ' Each percentile pairs a checkbox with a value converted the same way, for example a
            ' Percentile1Value of 5 becomes 0.05 in the field.
            Me.PalTLPCheckPercentile1.Checked = .Percentile1
            Me.PalTextPercentile1.Manager.WriteDoubleToControl(.Percentile1Value / 100)
            Me.PalTLPCheckPercentile2.Checked = .Percentile2
            Me.PalTextPercentile2.Manager.WriteDoubleToControl(.Percentile2Value / 100)
            Me.PalTLPCheckPercentile3.Checked = .Percentile3
            Me.PalTextPercentile3.Manager.WriteDoubleToControl(.Percentile3Value / 100)
            Me.PalTLPCheckPercentile4.Checked = .Percentile4
            Me.PalTextPercentile4.Manager.WriteDoubleToControl(.Percentile4Value / 100)
        End With

    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Writes the state of the controls within the popup into the info object passed in
    ''' </summary>
    ''' ----------------------------------------------------------------------------------------------------
    Public Sub GetState(ByVal p_Info As PalDistLegendStatisticsPopupInfo)

        'Populate the info object from the checkboxes
        With p_Info
            ' Fills the caller's object in place and sets every property that SetState reads, so a
            ' SetState followed by GetState with no edits gives back the same flags.
            .Minimum = Me.PalTLPCheckMinimum.Checked
            .Maximum = Me.PalTLPCheckMaximum.Checked
            .Mean = Me.PalTLPCheckMean.Checked
            .Mode = Me.PalTLPCheckMode.Checked
            .Median = Me.PalTLPCheckMedian.Checked
            .StdDeviation = Me.PalTLPCheckStdDeviation.Checked
            .Skewness = Me.PalTLPCheckSkewness.Checked
            .Kurtosis = Me.PalTLPCheckKurtosis.Checked
            .NumberOfValues = Me.PalTLPCheckNumberOfValues.Checked
            .ConfidenceIntervalOfMean = Me.PalTLPCheckConfIntervalOfMean.Checked
            ' Reverses the division in SetState: a field value of 0.95 is stored as 95, and the
            ' percentile values below follow the same rule.
            .ConfidenceLevelOfMean = Me.PalTextConfIntervalOfMean.Manager.ReadDoubleFromControl * 100
            .Percentile1 = Me.PalTLPCheckPercentile1.Checked
            .Percentile1Value = Me.PalTextPercentile1.Manager.ReadDoubleFromControl * 100
            .Percentile2 = Me.PalTLPCheckPercentile2.Checked
            .Percentile2Value = Me.PalTextPercentile2.Manager.ReadDoubleFromControl * 100
            .Percentile3 = Me.PalTLPCheckPercentile3.Checked
            .Percentile3Value = Me.PalTextPercentile3.Manager.ReadDoubleFromControl * 100
            .Percentile4 = Me.PalTLPCheckPercentile4.Checked
            .Percentile4Value = Me.PalTextPercentile4.Manager.ReadDoubleFromControl * 100
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when all five numeric fields pass interactive validation. The checkboxes
    ''' are not checked, and a field is validated even when its checkbox is cleared.
    ''' </summary>
    Public Function ValidatePopup() As Boolean

        Dim p_Form As Form = Me.FindForm

        ' Starts as False so that every jump to ExitFunction returns failure.
        ValidatePopup = False

        'Validate percentile textboxes
        If Not Me.PalTextConfIntervalOfMean.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then GoTo ExitFunction
        ' Fields are checked in order, and the first failure jumps straight to ExitFunction, so
        ' the fields after it are not validated on that call.
        If Not Me.PalTextPercentile1.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then GoTo ExitFunction
        If Not Me.PalTextPercentile2.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then GoTo ExitFunction
        If Not Me.PalTextPercentile3.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then GoTo ExitFunction
        If Not Me.PalTextPercentile4.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) Then GoTo ExitFunction

        ' Reached only after all five checks succeed.
        ValidatePopup = True

ExitFunction:

        Exit Function

    End Function


End Class
