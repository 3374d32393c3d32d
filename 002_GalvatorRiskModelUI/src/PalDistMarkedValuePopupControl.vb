' Provides a popup editor for choosing which marked values to show on a distribution: check boxes
' for minimum, maximum, mean, mode, median, mean plus or minus a delta, two percentiles and the
' splice point, plus a count of marked curves. The constructor sets localized captions and
' configures the text fields. SetState copies a PalDistMarkedValuesPopupInfo into the controls,
' and GetState copies the controls back into one. Percentiles are stored in the info on a 0 to 100
' scale but edited as fractions from 0 to 1. ValidatePopup checks the four text fields and is
' meant to be called before GetState reads them.
Option Strict On
Option Explicit On

Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports DevExpress.XtraEditors

Public Class PalDistMarkedValuePopupControl

#Region "Member Variables"
    ''' <summary>
    ''' Kept for the localized captions and field configuration set up in the constructor.
    ''' </summary>
    Private m_Context As RiskContext
    Private m_Localizer As FormLocalizer
#End Region

#Region "Constructors and Destructors"
    Public Sub New(ByVal p_Context As Risk.Main.RiskContext)
        m_Context = p_Context
        InitializeComponent()
        ' Created after InitializeComponent, because SetControlText and the casts below refer to
        ' controls that only exist once the designer code has run.
        m_Localizer = New FormLocalizer(p_Context, Me, Nothing)
        m_Localizer.SetControlText(PalLabelNumMarkedCurves, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' These captions come from the statistic enum text instead of the form localizer, so they
        ' match the statistic names used elsewhere.
        CType(PalCheckMinimum, CheckEdit).Properties.Caption = EnumText.DistributionStatistic(m_Context, Galvator.DT.Core.DistributionStatistic.Minimum, True)
        CType(PalCheckMaximum, CheckEdit).Properties.Caption = EnumText.DistributionStatistic(m_Context, Galvator.DT.Core.DistributionStatistic.Maximum, True)
        CType(PalCheckMean, CheckEdit).Properties.Caption = EnumText.DistributionStatistic(m_Context, Galvator.DT.Core.DistributionStatistic.Mean, True)
        CType(PalCheckMode, CheckEdit).Properties.Caption = EnumText.DistributionStatistic(m_Context, Galvator.DT.Core.DistributionStatistic.Mode, True)
        CType(PalCheckMedian, CheckEdit).Properties.Caption = EnumText.DistributionStatistic(m_Context, Galvator.DT.Core.DistributionStatistic.Median, True)

        m_Localizer.SetControlText(PalCheckMeanDelta, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(PalLabelStdDevs, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Both percentile check boxes get the same caption. The two fields differ only in their
        ' values.
        CType(PalCheckPercentile1, CheckEdit).Properties.Caption = EnumText.DistributionStatistic(m_Context, Galvator.DT.Core.DistributionStatistic.Percentile, True)
        CType(PalCheckPercentile2, CheckEdit).Properties.Caption = EnumText.DistributionStatistic(m_Context, Galvator.DT.Core.DistributionStatistic.Percentile, True)

        m_Localizer.SetControlText(PalCheckSplicePoint, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The count of marked curves is configured as an integer field with limits 1 and 10.
        Me.PalTextNumMarkedCurves.Manager.ConfigureIntegerField(m_Context, PalLabelNumMarkedCurves, 1, 10)
        Me.PalTextMeanDelta.Manager.ConfigureDoubleField(m_Context, PalCheckMeanDelta, TextManagerPercentSupport.DisallowPercent, 0, 10, True, False, Double.NaN, Double.NaN)
        ' Percentile fields are configured from 0 to 1 with percent entry allowed, which is why
        ' SetState and GetState rescale by 100.
        Me.PalTextPercentile1.Manager.ConfigureDoubleField(m_Context, PalCheckPercentile1, TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, False, False, Double.NaN, Double.NaN)
        Me.PalTextPercentile2.Manager.ConfigureDoubleField(m_Context, PalCheckPercentile2, TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, False, False, Double.NaN, Double.NaN)
    End Sub
#End Region

#Region "Methods"

#Region "SetState"

    Public Sub SetState(ByVal p_Info As PalDistMarkedValuesPopupInfo)

        ' The integer count is widened to a double for writing. GetState reads it back as an
        ' integer.
        Me.PalTextNumMarkedCurves.Manager.WriteDoubleToControl(p_Info.NumMarkedCurves)

        CType(Me.PalCheckMinimum, CheckEdit).Checked = p_Info.Minimum
        CType(Me.PalCheckMaximum, CheckEdit).Checked = p_Info.Maximum
        CType(Me.PalCheckMean, CheckEdit).Checked = p_Info.Mean
        CType(Me.PalCheckMode, CheckEdit).Checked = p_Info.Mode
        CType(Me.PalCheckMedian, CheckEdit).Checked = p_Info.Median

        CType(Me.PalCheckMeanDelta, CheckEdit).Checked = p_Info.MeanDelta
        Me.PalTextMeanDelta.Manager.WriteDoubleToControl(p_Info.MeanDeltaValue)

        CType(Me.PalCheckPercentile1, CheckEdit).Checked = p_Info.Percentile1
        ' Scales from the stored 0 to 100 value into the field's 0 to 1 range. For example, a
        ' stored 95 is written as 0.95.
        Me.PalTextPercentile1.Manager.WriteDoubleToControl(p_Info.Percentile1Value / 100)

        CType(Me.PalCheckPercentile2, CheckEdit).Checked = p_Info.Percentile2
        Me.PalTextPercentile2.Manager.WriteDoubleToControl(p_Info.Percentile2Value / 100)

        CType(Me.PalCheckSplicePoint, CheckEdit).Checked = p_Info.SplicePoint

    End Sub

#End Region

#Region "GetState"
    ''' <summary>
    ''' Overwrites every property of p_Info from the controls. Run ValidatePopup first so the text
    ''' fields hold values that pass their configured checks.
    ''' </summary>
    Public Sub GetState(ByVal p_Info As PalDistMarkedValuesPopupInfo)
        p_Info.NumMarkedCurves = PalTextNumMarkedCurves.Manager.ReadIntegerFromControl(Integer.MinValue)
        p_Info.Minimum = CType(PalCheckMinimum, CheckEdit).Checked
        p_Info.Maximum = CType(PalCheckMaximum, CheckEdit).Checked
        p_Info.Mean = CType(PalCheckMean, CheckEdit).Checked
        p_Info.Mode = CType(PalCheckMode, CheckEdit).Checked
        p_Info.Median = CType(PalCheckMedian, CheckEdit).Checked
        p_Info.MeanDelta = CType(PalCheckMeanDelta, CheckEdit).Checked
        p_Info.MeanDeltaValue = PalTextMeanDelta.Manager.ReadDoubleFromControl()
        p_Info.Percentile1 = CType(PalCheckPercentile1, CheckEdit).Checked
        ' Reverses the scaling in SetState. For example, 0.95 read from the field is stored as 95.
        p_Info.Percentile1Value = PalTextPercentile1.Manager.ReadDoubleFromControl() * 100
        p_Info.Percentile2 = CType(PalCheckPercentile2, CheckEdit).Checked
        p_Info.Percentile2Value = PalTextPercentile2.Manager.ReadDoubleFromControl() * 100
        p_Info.SplicePoint = CType(PalCheckSplicePoint, CheckEdit).Checked
    End Sub
#End Region

#Region "ValidatePopup"
    Public Function ValidatePopup() As Boolean
        Dim l_Form = Me.FindForm()

        'Validate Num Marked Curves
        If Me.PalTextNumMarkedCurves.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) = False Then
            ' Returns at the first field that fails, so the later fields are not validated on that
            ' call.
            Return False
        End If

        'Validate Mean +/-
        If Me.PalTextMeanDelta.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) = False Then
            Return False
        End If

        'Validate Percentile 1
        If Me.PalTextPercentile1.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) = False Then
            Return False
        End If

        'Validate Percentile 2
        If Me.PalTextPercentile2.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) = False Then
            Return False
        End If

        ' Reached only when all four text fields pass. The check boxes need no validation.
        Return True
    End Function
#End Region

#End Region

End Class
