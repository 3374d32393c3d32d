' Contract for time series report options: inner and outer bands plus a center line, each with a
' change event.
Imports Galvator.Risk.Main

Public Interface IReportTimeSeriesOptions
    Event ChangeInnerBand()
    Event ChangeOuterBand()
    Event ChangeCenterLine()
    Property InnerBand As SummaryGraphRange
    Property OuterBand As SummaryGraphRange
    Property CenterLine As SummaryGraphCenterlineStatistic
End Interface
