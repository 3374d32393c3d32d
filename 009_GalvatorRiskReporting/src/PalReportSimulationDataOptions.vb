' A user control that presents two report options, a filters and errors summary and graphs, as
' Boolean properties read from and written to two check boxes. Each check box's CheckedChanged is
' passed on as an argument-free interface event. The context constructor localizes the group and
' both check boxes, then calls UpdateControl.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Public Class PalReportSimulationDataOptions
    Inherits DevExpress.XtraEditors.XtraUserControl
    Implements IReportSimulationDataOptions
    ''' <summary>
    ''' Set only by the context constructor; it stays Nothing when the parameterless constructor is
    ''' used.
    ''' </summary>
    Private m_Localizer As FormLocalizer

    ''' <summary>
    ''' No localization here, so the captions keep the text set in InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(p_Context As RiskContext)
        InitializeComponent()

        ' add any initialization after the InitializeComponent() call.
        m_Localizer = New FormLocalizer(p_Context, Me, Nothing)

        ' This must follow InitializeComponent, because the controls being localized are created
        ' there.
        Me.m_Localizer.SetControlText(Me.DXGroupOptionsDetailedStatisticsOptions, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.m_Localizer.SetControlText(Me.PalTLPCheckEditIncludeFiltersErrorsSummary, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.m_Localizer.SetControlText(Me.PalTLPCheckEditIncludeGraphs, Nothing, Nothing, Nothing, Nothing, Nothing)

        UpdateControl()
    End Sub

    Public Property IncludeFiltersErrorsSummary() As Boolean Implements IReportSimulationDataOptions.IncludeFiltersErrorsSummary
        Get
            Return Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Checked
        End Get
        Set(value As Boolean)
            Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Checked = value
        End Set
    End Property

    Public Property IncludeGraphs() As Boolean Implements IReportSimulationDataOptions.IncludeGraphs
        Get
            Return Me.PalTLPCheckEditIncludeGraphs.Checked
        End Get
        Set(value As Boolean)
            Me.PalTLPCheckEditIncludeGraphs.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Empty body; the context constructor still calls it last.
    ''' </summary>
    Public Sub UpdateControl() Implements IReportSimulationDataOptions.UpdateControl
    End Sub

    Public Event ChangeIncludeFiltersErrorsSummary() Implements IReportSimulationDataOptions.ChangeIncludeFiltersErrorsSummary

    Public Event ChangeIncludeGraphs() Implements IReportSimulationDataOptions.ChangeIncludeGraphs

    Private Sub PalTLPCheckEditIncludeFiltersErrorsSummary_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckEditIncludeFiltersErrorsSummary.CheckedChanged
        ' The event carries no state, so handlers read IncludeFiltersErrorsSummary to learn the
        ' new value.
        RaiseEvent ChangeIncludeFiltersErrorsSummary()
    End Sub

    Private Sub PalTLPCheckEditIncludeGraphs_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckEditIncludeGraphs.CheckedChanged
        ' As above, handlers read IncludeGraphs for the current value.
        RaiseEvent ChangeIncludeGraphs()
    End Sub
End Class
