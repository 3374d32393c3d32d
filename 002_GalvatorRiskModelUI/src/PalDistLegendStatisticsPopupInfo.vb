Imports Galvator.DT.Core
Imports Galvator.Risk.Main

''' <summary>
''' The statistics a distribution legend shows, as PalDistLegendStatisticsPopupControl edits them. Levels
''' are percentages (95 means 95%). LegendStatisticsDefinition is the legend's table definition text, as
''' in "{Min,Max,-MeanCI(90),SD,P(10),-P(25),-P(75),-P(90),Cnt}"; "{DEFAULT}" is the graph's own table.
''' </summary>
Public Class PalDistLegendStatisticsPopupInfo
    ''' <summary>
    ''' Used only by DisplayText, to look up the localized statistic names.
    ''' </summary>
    Private m_Context As RiskContext
    ' The text last assigned, and the text the fields built from it give; while they match it is returned unchanged.
    Private m_Definition As String
    Private m_ReadText As String

    ''' <summary>
    ''' Each flag says whether its statistic is shown. The setter and BuildDefinition keep the flags
    ''' in step with the definition text.
    ''' </summary>
    Public Minimum, Maximum, Mean, Mode, Median, StdDeviation, Skewness, Kurtosis, NumberOfValues, ConfidenceIntervalOfMean As Boolean
    Public Percentile1, Percentile2, Percentile3, Percentile4 As Boolean
    ''' <summary>
    ''' Levels are kept even while their statistic is hidden, so 25 stays in Percentile2Value after
    ''' that percentile is turned off.
    ''' </summary>
    Public ConfidenceLevelOfMean, Percentile1Value, Percentile2Value, Percentile3Value, Percentile4Value As Double

    Public Sub New(ByVal p_Context As RiskContext)
        m_Context = p_Context
        ' Going through the setter loads the graph's default flags and levels and takes the
        ' matching snapshot, so the getter returns AUTOMATIC_TEXT until a field changes.
        LegendStatisticsDefinition = GraphingPreferences.AUTOMATIC_TEXT
    End Sub

    Public Property LegendStatisticsDefinition As String
        Get
            Dim l_Text As String = BuildDefinition()
            ' While the fields still match what the last assignment produced, the assigned text
            ' comes back unchanged, keeping "{DEFAULT}" or a hand-written order. Once any field
            ' changes, for example Median is turned on, the rebuilt text is returned instead.
            If l_Text = m_ReadText Then Return m_Definition
            Return l_Text
        End Get
        Set(ByVal value As String)
            m_Definition = value
            ' The distribution graph's default table: Min, Max, Mean, SD and count shown; CI 90%, percentiles 10/25/75/90.
            Minimum = True : Maximum = True : Mean = True : StdDeviation = True : NumberOfValues = True
            Mode = False : Median = False : Skewness = False : Kurtosis = False : ConfidenceIntervalOfMean = False
            Percentile1 = False : Percentile2 = False : Percentile3 = False : Percentile4 = False
            ConfidenceLevelOfMean = 90 : Percentile1Value = 10 : Percentile2Value = 25 : Percentile3Value = 75 : Percentile4Value = 90
            value = Trim(value)
            ' The comparison ignores case, so "{default}" also selects the graph's own table.
            If StrComp(value, GraphingPreferences.AUTOMATIC_TEXT, CompareMethod.Text) <> 0 Then
                ' An explicit table shows only what it names; a percentile keeps its level until named.
                Minimum = False : Maximum = False : Mean = False : StdDeviation = False : NumberOfValues = False
                ' P items fill the four percentile slots in the order they appear. A fifth or
                ' later P item is dropped, and slots left unfilled stay hidden at their default
                ' levels.
                Dim l_PercentileCount As Integer = 0
                ' Braces are stripped only at the ends before the split on commas. "{}" yields one
                ' empty item that matches no name, which leaves every statistic hidden.
                For Each l_Item As String In value.Trim("{"c, "}"c).Split(","c)
                    l_Item = Trim(l_Item)
                    ' A leading "-" hides the statistic but its level is still read, as in
                    ' "-P(25)": hidden, name "P", level 25.
                    Dim l_On As Boolean = Not l_Item.StartsWith("-")
                    l_Item = l_Item.TrimStart("-"c)
                    Dim l_Name As String = l_Item, l_Level As Double = Double.NaN
                    If l_Item.Contains("(") Then
                        l_Name = l_Item.Substring(0, l_Item.IndexOf("("c))
                        l_Level = StringUtil.InvariantTextToDouble(l_Item.Substring(l_Name.Length + 1).TrimEnd(")"c))
                    End If
                    ' Names not listed below are skipped without error.
                    Select Case l_Name
                        Case "Min" : Minimum = l_On
                        Case "Max" : Maximum = l_On
                        Case "Mean" : Mean = l_On
                        Case "Mode" : Mode = l_On
                        Case "Median" : Median = l_On
                        Case "SD" : StdDeviation = l_On
                        Case "Skew" : Skewness = l_On
                        Case "Kurt" : Kurtosis = l_On
                        Case "Cnt" : NumberOfValues = l_On
                        ' A MeanCI written without a level sets the level to NaN, and
                        ' BuildDefinition then writes a bare "MeanCI", or nothing when it is
                        ' hidden.
                        Case "MeanCI" : ConfidenceIntervalOfMean = l_On : ConfidenceLevelOfMean = l_Level
                        Case "P"
                            l_PercentileCount += 1
                            Select Case l_PercentileCount
                                Case 1 : Percentile1 = l_On : Percentile1Value = l_Level
                                Case 2 : Percentile2 = l_On : Percentile2Value = l_Level
                                Case 3 : Percentile3 = l_On : Percentile3Value = l_Level
                                Case 4 : Percentile4 = l_On : Percentile4Value = l_Level
                            End Select
                    End Select
                Next
            End If
            ' The snapshot is taken after parsing, so the getter can tell whether any field has
            ' been edited since.
            m_ReadText = BuildDefinition()
        End Set
    End Property

    ''' <summary>
    ''' The table definition in the graph's order. Statistics with a level are always written ("-" when
    ''' hidden) so the level is kept; the others only when shown.
    ''' </summary>
    Private Function BuildDefinition() As String
        Dim l_Items As New List(Of String)
        Dim l_Add = Sub(p_On As Boolean, p_Name As String, p_Level As Double)
                        If Double.IsNaN(p_Level) Then
                            If p_On Then l_Items.Add(p_Name)
                        Else
                            l_Items.Add(If(p_On, "", "-") & p_Name & "(" & StringUtil.DoubleToInvariantText(Math.Round(p_Level, 5)) & ")")
                        End If
                    End Sub
        ' The output order is fixed whatever order the assigned text used, so a reordered
        ' definition survives only until a field is edited.
        l_Add(Minimum, "Min", Double.NaN) : l_Add(Maximum, "Max", Double.NaN) : l_Add(Mean, "Mean", Double.NaN)
        l_Add(ConfidenceIntervalOfMean, "MeanCI", ConfidenceLevelOfMean)
        l_Add(Mode, "Mode", Double.NaN) : l_Add(Median, "Median", Double.NaN) : l_Add(StdDeviation, "SD", Double.NaN)
        l_Add(Skewness, "Skew", Double.NaN) : l_Add(Kurtosis, "Kurt", Double.NaN)
        l_Add(Percentile1, "P", Percentile1Value) : l_Add(Percentile2, "P", Percentile2Value)
        l_Add(Percentile3, "P", Percentile3Value) : l_Add(Percentile4, "P", Percentile4Value)
        l_Add(NumberOfValues, "Cnt", Double.NaN)
        Return "{" & String.Join(",", l_Items) & "}"
    End Function

    ''' <summary>
    ''' The shown statistics by name, as the editor displays them.
    ''' </summary>
    Public ReadOnly Property DisplayText As String
        Get
            Dim l_Names As New List(Of String)
            ' Hidden statistics are left out entirely, including hidden percentiles that still
            ' hold a level.
            Dim l_Stat = Sub(p_On As Boolean, p_Stat As DistributionStatistic, p_Suffix As String)
                             If p_On Then l_Names.Add(EnumText.DistributionStatistic(m_Context, p_Stat) & p_Suffix)
                         End Sub
            l_Stat(Minimum, DistributionStatistic.Minimum, "") : l_Stat(Maximum, DistributionStatistic.Maximum, "")
            l_Stat(Mean, DistributionStatistic.Mean, "")
            ' The level is joined with "&", which formats the Double by the current culture,
            ' unlike the invariant text that BuildDefinition writes.
            l_Stat(ConfidenceIntervalOfMean, DistributionStatistic.Mean, " CI(" & ConfidenceLevelOfMean & "%)")
            l_Stat(Mode, DistributionStatistic.Mode, "") : l_Stat(Median, DistributionStatistic.Median, "")
            l_Stat(StdDeviation, DistributionStatistic.StdDeviation, "")
            l_Stat(Skewness, DistributionStatistic.Skewness, "") : l_Stat(Kurtosis, DistributionStatistic.Kurtosis, "")
            l_Stat(Percentile1, DistributionStatistic.Percentile, " " & Percentile1Value & "%")
            l_Stat(Percentile2, DistributionStatistic.Percentile, " " & Percentile2Value & "%")
            l_Stat(Percentile3, DistributionStatistic.Percentile, " " & Percentile3Value & "%")
            l_Stat(Percentile4, DistributionStatistic.Percentile, " " & Percentile4Value & "%")
            ' The count is shown as a plain "n" instead of a localized name.
            If NumberOfValues Then l_Names.Add("n")
            Return String.Join(", ", l_Names)
        End Get
    End Property
End Class
