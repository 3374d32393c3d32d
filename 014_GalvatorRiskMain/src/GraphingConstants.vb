''' <summary>
''' Positions of the curves that the summary graphs create by default (SummaryTrendGraph makes three:
''' centerline, band ranges and band end caps; the box-whisker and letter-value graphs make one).
''' </summary>
Friend NotInheritable Class GraphingConstants
    Public Const SummaryTrendGraphTypeCurveIndex_Centerline As Integer = 0
    Public Const SummaryTrendGraphTypeCurveIndex_BandRanges As Integer = 1
    Public Const SummaryTrendGraphTypeCurveIndex_BandEndCaps As Integer = 2
    Public Const SummaryBoxWhiskerGraphTypeCurveIndex As Integer = 0
    Public Const SummaryLetterValueGraphTypeCurveIndex As Integer = 0
End Class
