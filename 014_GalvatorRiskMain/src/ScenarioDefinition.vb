Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports System.Math

''' <summary>Defines SimInsight Scenario Regions (specified in results units)</summary>
Public Structure ScenarioDefinition
    ''' <summary>
    ''' Standard Constructor
    ''' </summary>
    ''' <param name="p_IsPercentile">If true, LowerBound and UpperBound define percentiles; if false, they define output values</param>
    ''' <param name="p_LowerBound">The percentile or output above which the scenario takes place</param>
    ''' <param name="p_UpperBound">The percentile or output below which the scenario takes place</param>
    Public Sub New(p_IsPercentile As Boolean, _
                   p_LowerBound As Double, _
                   p_UpperBound As Double)
        IsPercentile = p_IsPercentile
        LowerBound = p_LowerBound
        UpperBound = p_UpperBound
    End Sub

    ''' <summary>
    ''' Constructor based on a ragged-right string
    ''' </summary>
    ''' <param name="p_SerializationString">A string previously produced by SerializeToString()</param>
    Public Sub New(p_SerializationString As String)
        Dim l_Fields = Split(p_SerializationString, ",")
        ' Exactly three fields are required, in the order SerializeToString writes them: flag,
        ' lower, upper.
        If l_Fields.Length <> 3 Then
            Throw New InvalidOperationException("Invalid ScenarioDefinition serialization string.")
        End If
        IsPercentile = StringUtil.BoolFromSerializedString(l_Fields(0))
        LowerBound = StringUtil.InvariantTextToDouble(l_Fields(1))
        UpperBound = StringUtil.InvariantTextToDouble(l_Fields(2))
    End Sub

    Public Function SerializeToString() As String
        ' The field order must match what the string constructor reads.
        Return "" & StringUtil.BoolToSerializedString(IsPercentile) & "," & StringUtil.DoubleToInvariantText(LowerBound) & "," & StringUtil.DoubleToInvariantText(UpperBound)
    End Function

    ''' <summary>True if the scenario is defined in terms of percentiles; false if defined in output value terms</summary>
    Public Property IsPercentile As Boolean

    ''' <summary>
    ''' The lower bound (exclusive) of the scenario, as a probability (0 to 1) if IsPercentile is true, or an output value if IsPercentile is false
    ''' </summary>
    Public Property LowerBound As Double

    ''' <summary>
    ''' The upper bound (exclusive) of the scenario, as a probability (0 to 1) if IsPercentile is true, or an output value if IsPercentile is false
    ''' </summary>
    Public Property UpperBound As Double

    ''' <summary>Returns a description of the scenario</summary>
    ''' <param name="p_Context">Context in which to interpret numeric values</param>
    ''' <param name="p_IndexToDisplay">The scenario index to include at the front (e.g, 1 to 10) Pass 0 or less to not include an index</param>
    ''' <param name="p_IncludeStandardMenuAccelerators">If true, include standard menu accelerators (ampersands)</param>
    ''' <returns>Descriptive string</returns>
    Public ReadOnly Property Description(p_Context As RiskContext, _
                                         Optional p_IndexToDisplay As Integer = 0, _
                                         Optional p_IncludeStandardMenuAccelerators As Boolean = False) As String
        Get
            Dim l_ReturnValue = ""
            If IsPercentile Then
                ' The "P" format multiplies by 100 and appends a percent sign, so two of the
                ' fraction's decimal places are absorbed by the scaling. A digit order of -4
                ' gives "P2", and orders from -2 to 2 give "P0".
                Dim l_PercentileUpperFormat = "P" & Max(Abs(DoubleUtil.FinalDigitOrder(UpperBound)) - 2, 0)
                Dim l_PercentileLowerFormat = "P" & Max(Abs(DoubleUtil.FinalDigitOrder(LowerBound)) - 2, 0)
                ' Percentile bounds at 0 or 1 mark an open end. The lower bound is tested
                ' first, so a 0..1 range is described as "less than" the upper bound.
                If LowerBound <= 0 Then
                    l_ReturnValue = p_Context.ResourceString(LocalizedStringCategory.Frequency_Graph, "ScenarioDefinition_Description_OutputLessThan", UpperBound.ToString(l_PercentileUpperFormat))
                ElseIf UpperBound >= 1 Then
                    l_ReturnValue = p_Context.ResourceString(LocalizedStringCategory.Frequency_Graph, "ScenarioDefinition_Description_OutputGreaterThan", LowerBound.ToString(l_PercentileLowerFormat))
                Else
                    l_ReturnValue = p_Context.ResourceString(LocalizedStringCategory.Frequency_Graph, "ScenarioDefinition_Description_OutputBetween", LowerBound.ToString(l_PercentileLowerFormat), UpperBound.ToString(l_PercentileUpperFormat))
                End If
            Else
                ' In output-value mode, infinities mark the open ends. Values use default
                ' Double formatting with no precision control.
                If Double.IsNegativeInfinity(LowerBound) Then
                    l_ReturnValue = p_Context.ResourceString(LocalizedStringCategory.Frequency_Graph, "ScenarioDefinition_Description_OutputLessThan", UpperBound.ToString())
                ElseIf Double.IsPositiveInfinity(UpperBound) Then
                    l_ReturnValue = p_Context.ResourceString(LocalizedStringCategory.Frequency_Graph, "ScenarioDefinition_Description_OutputGreaterThan", LowerBound.ToString())
                Else
                    l_ReturnValue = p_Context.ResourceString(LocalizedStringCategory.Frequency_Graph, "ScenarioDefinition_Description_OutputBetween", LowerBound.ToString(), UpperBound.ToString())
                End If
            End If
            If p_IndexToDisplay > 0 Then
                ' "N0" formats the index with the culture's grouping separators and no
                ' decimals.
                l_ReturnValue = p_Context.ResourceString(LocalizedStringCategory.Frequency_Graph, "ScenarioDefinition_FullDescription", p_IndexToDisplay.ToString("N0"), l_ReturnValue)
                ' Without accelerators, single ampersands are dropped and each doubled "&&"
                ' (the menu escape for a literal ampersand) becomes one "&". For example, "&3:
                ' A && B" becomes "3: A & B". The doubled pairs are parked as Chr(7) so the
                ' removal step does not touch them.
                If Not p_IncludeStandardMenuAccelerators Then
                    l_ReturnValue = Replace(l_ReturnValue, "&&", Chr(7)) ' In order to prevent the next line from eliminating them
                    l_ReturnValue = Replace(l_ReturnValue, "&", "")
                    l_ReturnValue = Replace(l_ReturnValue, Chr(7), "&")
                End If
            End If
            Return l_ReturnValue
        End Get
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim l_Other = DirectCast(obj, ScenarioDefinition)
        ' All three fields must match exactly, with no tolerance on the bounds.
        If l_Other.IsPercentile <> IsPercentile Then Return False
        If l_Other.LowerBound <> LowerBound Then Return False
        If l_Other.UpperBound <> UpperBound Then Return False
        Return True
    End Function
End Structure
