''' <summary>
''' Base of the curves a tornado graph draws (single and multi tornado): the curves whose baseline
''' the tornado baseline marker labels.
''' </summary>
Public MustInherit Class TornadoBaseCurve
    Inherits GraphCurve

    Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_Classification As CurveClassification, ByVal gr As GraphReader)
        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)
    End Sub

End Class
