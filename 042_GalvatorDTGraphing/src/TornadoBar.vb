' Holds the read-only data for one tornado-chart bar: its name, vertical position, value span with
' end labels, shading style, and an optional object carried along for hit testing.
Option Explicit On
Option Strict On
Option Infer Off

Friend Class TornadoBar

    Public ReadOnly Property Name As String
    Public ReadOnly Property YPosition As Double
    Public ReadOnly Property MinimumValue As Double
    Public ReadOnly Property MaximumValue As Double
    Public ReadOnly Property MinimumLabel As String
    Public ReadOnly Property MaximumLabel As String
    Public ReadOnly Property ShadingStyle As TornadoBarShadingStyle
    Public ReadOnly Property HitTestAdditionalContext As Object

    Public Sub New(p_Name As String, p_YPosition As Double, p_MinimumValue As Double, p_MaximumValue As Double, p_MinimumLabel As String, p_MaximumLabel As String, p_ShadingStyle As TornadoBarShadingStyle, Optional p_HitTestAdditionalContext As Object = Nothing)
        ' A reversed span is rejected before any property is set. Equal minimum and maximum are
        ' allowed, and the name, labels and context are not checked, so they may be Nothing.
        If p_MaximumValue < p_MinimumValue Then Throw New ArgumentException("MinimumValue/MaximumValue")
        _Name = p_Name
        _YPosition = p_YPosition
        _MinimumValue = p_MinimumValue
        _MaximumValue = p_MaximumValue
        _MinimumLabel = p_MinimumLabel
        _MaximumLabel = p_MaximumLabel
        _ShadingStyle = p_ShadingStyle
        _HitTestAdditionalContext = p_HitTestAdditionalContext
    End Sub

End Class
