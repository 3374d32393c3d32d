' Presents a DevExpress options panel where the user picks the centerline statistic and the inner
' and outer band ranges for a time-series trend graph, and exposes those picks through
' IReportTimeSeriesOptions. The constructor localizes the captions, then fills each combo with
' integer enum values and a function that turns each value into display text through EnumText and
' the shared RiskContext. The three properties read and write each combo's SelectedEnum, casting
' between the enum types and Integer. Each combo's SelectedIndexChanged is passed on as the
' matching argument-free interface event, so listeners read the property to get the new choice.
Imports Galvator.DT.Core

Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports DevExpress.XtraEditors


Public Class PalReportTimeSeriesOptions
    Implements IReportTimeSeriesOptions

    ''' <summary>
    ''' Kept so the item-text lambdas built in the constructor can pass the context to EnumText
    ''' whenever a combo needs display text.
    ''' </summary>
    Private m_Context As Galvator.Risk.Main.RiskContext
    Private m_Localizer As FormLocalizer


    Public Sub New(p_Context As Galvator.Risk.Main.RiskContext)

        m_Context = p_Context
        ' The localizer can be built before InitializeComponent, but the SetControlText calls must
        ' come after it, because the designer code creates the group and label controls they
        ' target.
        m_Localizer = New FormLocalizer(p_Context, Me, Nothing)

        ' This call is required by the designer.
        InitializeComponent()

        ' Localization
        m_Localizer.SetControlText(DXGroupTrendStatistics, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(DXLabelTrendCenterlineStatistic, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(DXLabelTrendInnerBandStatistic, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(DXLabelTrendOuterBandStatistic, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Initialize 
        PalEnumComboTrendCenterlineStatistic.ConfigureEnumItems(Function(p_Value As Integer) As String
                                                                    ' Each offered integer is cast to
                                                                    ' SummaryGraphCenterlineStatistic to get its text;
                                                                    ' only 0, 1 and 2 are listed, so this combo offers
                                                                    ' three choices.
                                                                    Return (EnumText.SummaryGraphCenterlineStatistic(m_Context, CType(p_Value, SummaryGraphCenterlineStatistic)))
                                                                End Function, New Integer() {0, 1, 2})

        ' The inner and outer band combos use the same range enum and the same eight values, 0
        ' through 7, so both offer identical choices.
        PalEnumComboTrendInnerBandStatistic.ConfigureEnumItems(Function(p_Value As Integer) As String
                                                                   Return (EnumText.SummaryGraphRange(m_Context, CType(p_Value, SummaryGraphRange)))
                                                               End Function, New Integer() {0, 1, 2, 3, 4, 5, 6, 7})

        PalEnumComboTrendOuterBandStatistic.ConfigureEnumItems(Function(p_Value As Integer) As String
                                                                   Return (EnumText.SummaryGraphRange(m_Context, CType(p_Value, SummaryGraphRange)))
                                                               End Function, New Integer() {0, 1, 2, 3, 4, 5, 6, 7})
    End Sub

    ''' <summary>
    ''' The events are declared Private but bound to the interface events, so handlers attach
    ''' through an IReportTimeSeriesOptions reference; the delegates carry no arguments, so
    ''' listeners read the property to learn the new value.
    ''' </summary>
    Private Event CenterLineStatistic_Change As IReportTimeSeriesOptions.ChangeCenterLineEventHandler Implements IReportTimeSeriesOptions.ChangeCenterLine
    Private Event InnerBandStatistic_Change As IReportTimeSeriesOptions.ChangeInnerBandEventHandler Implements IReportTimeSeriesOptions.ChangeInnerBand
    Private Event OuterBandStatistic_Change As IReportTimeSeriesOptions.ChangeOuterBandEventHandler Implements IReportTimeSeriesOptions.ChangeOuterBand

    Public Property CenterLine As SummaryGraphCenterlineStatistic Implements IReportTimeSeriesOptions.CenterLine
        Get
            ' The combo holds an Integer, so the getter casts it back to the enum and the setter
            ' converts with CInt; the enum and the combo's item values therefore share one
            ' numbering.
            Return CType(PalEnumComboTrendCenterlineStatistic.SelectedEnum, SummaryGraphCenterlineStatistic)
        End Get
        Set(value As SummaryGraphCenterlineStatistic)
            PalEnumComboTrendCenterlineStatistic.SelectedEnum = CInt(value)
        End Set
    End Property

    Public Property InnerBand As SummaryGraphRange Implements IReportTimeSeriesOptions.InnerBand
        Get
            Return CType(PalEnumComboTrendInnerBandStatistic.SelectedEnum, SummaryGraphRange)
        End Get
        Set(value As SummaryGraphRange)
            PalEnumComboTrendInnerBandStatistic.SelectedEnum = CInt(value)
        End Set
    End Property

    Public Property OuterBand As SummaryGraphRange Implements IReportTimeSeriesOptions.OuterBand
        Get
            Return CType(PalEnumComboTrendOuterBandStatistic.SelectedEnum, SummaryGraphRange)
        End Get
        Set(value As SummaryGraphRange)
            PalEnumComboTrendOuterBandStatistic.SelectedEnum = CInt(value)
        End Set
    End Property

    Public Sub UpdateControl(p_ReportSetup As ReportSetup)

    End Sub

    ' =========================================================================
    Private Sub PalEnumComboTrendCenterlineStatistic_Change(s As Object, e As EventArgs) Handles PalEnumComboTrendCenterlineStatistic.SelectedIndexChanged
        ' Turns the combo's SelectedIndexChanged into the interface's ChangeCenterLine
        ' notification, with no sender or value attached.
        RaiseEvent CenterLineStatistic_Change()
    End Sub

    ' =========================================================================
    Private Sub PalEnumComboTrendInnerBandStatistic_Change(s As Object, e As EventArgs) Handles PalEnumComboTrendInnerBandStatistic.SelectedIndexChanged
        RaiseEvent InnerBandStatistic_Change()
    End Sub

    ' =========================================================================
    Private Sub PalEnumComboTrendOuterBandStatistic_Change(s As Object, e As EventArgs) Handles PalEnumComboTrendOuterBandStatistic.SelectedIndexChanged
        RaiseEvent OuterBandStatistic_Change()
    End Sub
End Class
