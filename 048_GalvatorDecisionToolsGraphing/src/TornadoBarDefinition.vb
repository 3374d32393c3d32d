' Holds one tornado bar: a name, a lower and an upper limit, optional extra text for each end, and
' a shading style. The constructor enforces LowerLimit <= UpperLimit and turns missing labels into
' empty strings, so the label properties can test those strings without null checks. LowerBarLabel
' and UpperBarLabel format their limit with a formatter chosen from the graph context and then
' attach the extra text. An extra text that starts with a tab replaces the number altogether.
#If TORNADO Then
''' <summary>
''' AutoDual exposes the class to COM clients through a dual interface generated from its public
''' members.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class TornadoBarDefinition
    Private m_Name As System.String
    Private m_LowerLimit, m_UpperLimit As Double
    Private m_LowerAdditionalLabel As String
    Private m_UpperAdditionalLabel As String
    Private m_ShadingStyle As TornadoBarShadingStyle

    Public Sub New(ByVal p_Name As System.String, ByVal p_LowerLimit As Double, ByVal p_UpperLimit As Double, _
        ByVal p_LowerAdditionalLabel As String, ByVal p_UpperAdditionalLabel As String, _
        Optional ByVal p_ShadingStyle As TornadoBarShadingStyle = TornadoBarShadingStyle.None)
        ' Equal limits pass this check; only a LowerLimit greater than UpperLimit throws.
        If p_LowerLimit > p_UpperLimit Then Throw New ArgumentException("LowerLimit must be less than UpperLimit")
        ' Trim strips surrounding spaces, so " Sales " is stored and matched as "Sales".
        m_Name = Trim(p_Name)
        m_LowerLimit = p_LowerLimit
        m_UpperLimit = p_UpperLimit
        m_LowerAdditionalLabel = p_LowerAdditionalLabel
        If m_LowerAdditionalLabel Is Nothing Then m_LowerAdditionalLabel = ""
        m_UpperAdditionalLabel = p_UpperAdditionalLabel
        If m_UpperAdditionalLabel Is Nothing Then m_UpperAdditionalLabel = ""
        m_ShadingStyle = p_ShadingStyle
    End Sub

    Public ReadOnly Property Name() As System.String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property LowerLimit() As Double
        Get
            Return m_LowerLimit
        End Get
    End Property

    Public ReadOnly Property UpperLimit() As Double
        Get
            Return m_UpperLimit
        End Get
    End Property

    ''' <summary>
    ''' As the default property, bar(graph, isCoefficient) returns this lower-end label.
    ''' </summary>
    Default Friend ReadOnly Property LowerBarLabel(ByVal p_GraphContext As Graph, ByVal p_IsCoefficient As Boolean) As String
        Get
            ' A tab-prefixed extra text overrides formatting, so vbTab & "Low" yields just "Low"
            ' with no number.
            If m_LowerAdditionalLabel.StartsWith(vbTab) And m_LowerAdditionalLabel.Length > 1 Then
                Return m_LowerAdditionalLabel.Substring(1)
            End If

            Dim p_Label As String
            If Not p_IsCoefficient Then
                If p_GraphContext.XAxis.DateScaling Then
                    ' With date scaling, the span UpperLimit - LowerLimit is passed with the
                    ' value. For limits 10 and 40, this passes 10 and 30.
                    p_Label = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(m_LowerLimit, m_UpperLimit - m_LowerLimit, "")
                Else
                    ' Without date scaling, the value's own magnitude is passed, so a limit of -5
                    ' is formatted with 5 as the second argument.
                    p_Label = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_LowerLimit, Math.Abs(m_LowerLimit), "")
                End If
            Else
                ' Coefficients use the dimensionless formatter with format string F2 and -1 in
                ' place of a magnitude.
                p_Label = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDimensionless).FormatValue(m_LowerLimit, -1, "F2")
            End If

            ' At the lower end the extra text follows the number: a formatted value V with extra
            ' text "min" gives "V min".
            If m_LowerAdditionalLabel <> "" Then
                p_Label += " " & m_LowerAdditionalLabel
            End If

            Return p_Label
        End Get
    End Property


    ''' <summary>
    ''' Follows the same tab and formatter rules as LowerBarLabel but applies them to UpperLimit;
    ''' the date case passes the same span.
    ''' </summary>
    Friend ReadOnly Property UpperBarLabel(ByVal p_GraphContext As Graph, ByVal p_IsCoefficient As Boolean) As String
        Get
            If m_UpperAdditionalLabel.StartsWith(vbTab) And m_UpperAdditionalLabel.Length > 1 Then
                Return m_UpperAdditionalLabel.Substring(1)
            End If

            Dim p_Label As String
            If Not p_IsCoefficient Then
                If p_GraphContext.XAxis.DateScaling Then
                    p_Label = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDate).FormatValue(m_UpperLimit, m_UpperLimit - m_LowerLimit, "")
                Else
                    p_Label = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValue(m_UpperLimit, Math.Abs(m_UpperLimit), "")
                End If
            Else
                p_Label = p_GraphContext.NumberFormatter(NumberFormatUsage.StatisticDimensionless).FormatValue(m_UpperLimit, -1, "F2")
            End If

            If m_UpperAdditionalLabel <> "" Then
                ' At the upper end the extra text goes before the number, mirroring the lower
                ' label: extra text "max" gives "max V".
                p_Label = m_UpperAdditionalLabel & " " & p_Label
            End If

            Return p_Label
        End Get
    End Property


    Public ReadOnly Property ShadingStyle() As TornadoBarShadingStyle
        Get
            Return m_ShadingStyle
        End Get
    End Property
End Class
#End If
