' Builds the statistics grid for a letter-value summary graph's info panel, with one column per
' simulation/output pair of a single source curve. DetermineRequiredUpdates turns dirty flags into
' update flags. When GridStructure is among them, PrepareForUpdate picks the curve and caches the
' grid size, the box count and the confidence level in fields. The header and interior-data
' methods only read those fields, so they depend on a prior GridStructure preparation. Sorting and
' cache filling are not supported and throw.
Imports System.Linq
Imports System.Text
Imports Pal = Galvator.DT.CoreUI
Imports Galvator.DT.Core

Public Class SummaryLetterValueStatsInfoPanelView
    Inherits InfoPanelView

#Region " Private member variables "

    ''' <summary>
    ''' Row count is 12 fixed rows, plus 3 per letter box, plus 1 outlier row; for example, 4 boxes
    ''' give 25 rows.
    ''' </summary>
    Private m_NumRows As Integer
    ''' <summary>
    ''' Column count is simulations times outputs; for example, 3 simulations and 2 outputs give 6
    ''' columns.
    ''' </summary>
    Private m_NumColumns As Integer
    ''' <summary>
    ''' Nothing when no suitable curve exists; it is only re-chosen when a GridStructure update is
    ''' prepared.
    ''' </summary>
    Private m_SourceCurve As SummaryLetterValueCurve
    ''' <summary>
    ''' Starts at 0.9 on each GridStructure preparation and is replaced by the legend's MeanCI level
    ''' when that statistic is present.
    ''' </summary>
    Private m_ConfidenceIntervalLevel As Double
    ''' <summary>
    ''' Largest box count over all simulation/output pairs; it sizes the box section so every column
    ''' shares the same row layout.
    ''' </summary>
    Private m_MaxBoxes As Integer

#End Region ' Private member variables

#Region " Constructor "

    Friend Sub New(ByVal p_Graph As SummaryLetterValueGraph, ByVal p_Index As Integer)
        MyBase.New(p_Graph, p_Index, "Statistics", False)
    End Sub

#End Region ' Constructor

#Region " InfoPanelTab overrides "

    ''' <summary>
    ''' A curve collection change can swap the source curve or reshape the grid, so it requests
    ''' everything. Color and description changes only touch column headers, and
    ''' delimiter-visibility or data changes only touch cell text. Several dirty flags combine by
    ''' OR.
    ''' </summary>
    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates
        Dim requiredUpdates As InfoPanelRequiredUpdates = InfoPanelRequiredUpdates.None

        If ((p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> InfoPanelDirtyState.None) Then
            requiredUpdates = (requiredUpdates Or (InfoPanelRequiredUpdates.InteriorData Or _
                                                   InfoPanelRequiredUpdates.ColumnHeaders Or _
                                                   InfoPanelRequiredUpdates.RowHeaders Or _
                                                   InfoPanelRequiredUpdates.GridStructure))
        End If

        If ((p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> InfoPanelDirtyState.None) Then
            requiredUpdates = (requiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders)
        End If
        If ((p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> InfoPanelDirtyState.None) Then
            requiredUpdates = (requiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders)
        End If
        If ((p_PanelDirt And InfoPanelDirtyState.DelimiterVisibilityChange) <> InfoPanelDirtyState.None) Then
            requiredUpdates = (requiredUpdates Or InfoPanelRequiredUpdates.InteriorData)
        End If
        If ((p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> InfoPanelDirtyState.None) Then
            requiredUpdates = (requiredUpdates Or InfoPanelRequiredUpdates.InteriorData)
        End If

        Return requiredUpdates
    End Function

    ''' <summary>
    ''' Cached fields are recomputed only when GridStructure is requested. If no curve is found,
    ''' m_SourceCurve becomes Nothing while the row and column counts keep their previous values.
    ''' </summary>
    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)
        If ((p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> InfoPanelRequiredUpdates.None) Then
            m_SourceCurve = DetermineCurveToDisplay()

            If (m_SourceCurve IsNot Nothing) Then
                Dim sourceDataSource As SummaryLetterValueDataSource = m_SourceCurve.SummaryLetterValueDataSource
                m_MaxBoxes = sourceDataSource.GetMaxNumNumberOfBoxes()
                ' The 12 matches the twelve fixed headers written first in GetGridRowHeaders, and
                ' the final 1 is the outlier row; for example, 5 boxes give 12 + 15 + 1 = 28.
                m_NumRows = 12 + (m_MaxBoxes * 3) + 1
                m_NumColumns = (sourceDataSource.NumSimulations * sourceDataSource.NumOutputs)
                m_ConfidenceIntervalLevel = 0.9R

                ' The legend is cast to StandardLegend, so a legend of another type raises an
                ' InvalidCastException here.
                Dim ciStatistic As SelectableStatDefinition = CType(Me.Graph.Legend, StandardLegend).Statistics.Item("MeanCI")
                If (ciStatistic IsNot Nothing) Then
                    ' Assumes the MeanCI entry wraps a DistributionMeanConfIntervalStatistic; the
                    ' cast fails otherwise.
                    Dim meanConfInterval As DistributionMeanConfIntervalStatistic = CType(ciStatistic.StatisticDefinition, DistributionMeanConfIntervalStatistic)
                    m_ConfidenceIntervalLevel = meanConfInterval.ConfidenceLevel
                End If
            End If
        End If
    End Sub

    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        p_NumRows = m_NumRows
        p_NumColumns = m_NumColumns
    End Sub

    ''' <summary>
    ''' Columns are ordered output-major: index = simNum + outNum * NumSimulations, so with 3
    ''' simulations, output 1 and simulation 2 land in column 5. The simulation label is appended
    ''' only when there is more than one simulation. Every column gets the curve's color and index.
    ''' With no curve, it returns 0 and leaves the arrays untouched.
    ''' </summary>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves() As Integer) As Integer
        If (m_SourceCurve IsNot Nothing) Then
            Dim sourceDataSource As SummaryLetterValueDataSource = m_SourceCurve.SummaryLetterValueDataSource
            Dim numCols As Integer = (sourceDataSource.NumSimulations * sourceDataSource.NumOutputs)
            Dim simLabels() As String = sourceDataSource.SimulationLabels
            Dim outputLabels() As String = sourceDataSource.OutputLabels

            ReDim p_ColumnHeaders(numCols - 1)
            ReDim p_ColumnColors(numCols - 1)
            ReDim p_AssociatedCurves(numCols - 1)

            For outNum As Integer = 0 To sourceDataSource.NumOutputs - 1
                For simNum As Integer = 0 To sourceDataSource.NumSimulations - 1
                    Dim header As String
                    If (sourceDataSource.NumSimulations > 1) Then
                        header = String.Format("{0} ({1})", outputLabels(outNum), simLabels(simNum))
                    Else
                        header = outputLabels(outNum)
                    End If
                    Dim colIndex As Integer = (simNum + (outNum * sourceDataSource.NumSimulations))

                    p_ColumnHeaders(colIndex) = header
                    p_ColumnColors(colIndex) = Core.ColorUtil.ColorToCOMRGBInteger(m_SourceCurve.Color, False)
                    p_AssociatedCurves(colIndex) = m_SourceCurve.Index
                Next
            Next

            Return numCols
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Labels must stay in the same order as the rows written by GetGridInteriorData. The array is
    ''' sized from m_NumRows, so it relies on the last GridStructure preparation.
    ''' </summary>
    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
        Dim rowIndex As Integer = 0
        ReDim p_RowHeaders(m_NumRows - 1)

        p_RowHeaders(rowIndex) = Me.Graph.GetString("Statistic_Summary_LabelText_Minimum")
        rowIndex += 1
        p_RowHeaders(rowIndex) = Me.Graph.GetString("Statistic_Summary_LabelText_Maximum")
        rowIndex += 1
        p_RowHeaders(rowIndex) = Me.Graph.GetString("Statistic_Summary_LabelText_Mean")
        rowIndex += 1
        ' The fractional level is scaled to a percentage for the label, so 0.9 becomes "90". The
        ' two leading spaces indent this row under the mean.
        p_RowHeaders(rowIndex) = "  " & Me.Graph.GetString("Statistic_ConfidenceInterval_LabelText", CStr(m_ConfidenceIntervalLevel * 100))
        rowIndex += 1
        p_RowHeaders(rowIndex) = Me.Graph.GetString("Statistic_Summary_LabelText_Mode")
        rowIndex += 1
        p_RowHeaders(rowIndex) = Me.Graph.GetString("Statistic_Summary_LabelText_Median")
        rowIndex += 1
        p_RowHeaders(rowIndex) = Me.Graph.GetString("Statistic_Summary_LabelText_StdDev")
        rowIndex += 1
        p_RowHeaders(rowIndex) = Me.Graph.GetString("Statistic_Summary_LabelText_Skewness")
        rowIndex += 1
        p_RowHeaders(rowIndex) = Me.Graph.GetString("Statistic_Summary_LabelText_Kurtosis")
        rowIndex += 1
        ' A leading "|" goes on the first count row and on the first box row, the two places where
        ' a new row group begins.
        p_RowHeaders(rowIndex) = "|" & Me.Graph.GetString("StandardLegend_LegendText_Values")
        rowIndex += 1
        p_RowHeaders(rowIndex) = Me.Graph.GetString("StandardLegend_LegendText_Errors")
        rowIndex += 1
        p_RowHeaders(rowIndex) = Me.Graph.GetString("StandardLegend_LegendText_Filtered")
        rowIndex += 1

        ' Three labels per box: upper, lower and spread. Each uses the box's letter from
        ' SummaryLetterValueCurve.Letters, which must have at least m_MaxBoxes entries.
        For boxNum As Integer = 0 To m_MaxBoxes - 1
            Dim upperPrefix As String = ""
            If (boxNum = 0) Then
                upperPrefix = "|"
            End If
            p_RowHeaders(rowIndex) = upperPrefix & Me.Graph.GetString("LetterValueStats_Upper", SummaryLetterValueCurve.Letters(boxNum))
            rowIndex += 1
            p_RowHeaders(rowIndex) = Me.Graph.GetString("LetterValueStats_Lower", SummaryLetterValueCurve.Letters(boxNum))
            rowIndex += 1
            p_RowHeaders(rowIndex) = Me.Graph.GetString("LetterValueStats_Spread", SummaryLetterValueCurve.Letters(boxNum))
            rowIndex += 1
        Next

        ' This lands on index 12 + 3 * m_MaxBoxes, which is m_NumRows - 1.
        p_RowHeaders(rowIndex) = Me.Graph.GetString("LetterValueStats_Outliers")

        Return m_NumRows
    End Function

    ''' <summary>
    ''' Dereferences m_SourceCurve without a check, so it needs a prior preparation that found a
    ''' curve. Each column is filled independently from its own SummaryLetterValueStatistics.
    ''' </summary>
    Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)
        ReDim p_Values(m_NumRows - 1, m_NumColumns - 1)

        Dim myGraph As SummaryLetterValueGraph = CType(Me.Graph, SummaryLetterValueGraph)

        Dim sourceDataSource As SummaryLetterValueDataSource = m_SourceCurve.SummaryLetterValueDataSource
        Dim axPos As AxisPosition = AxisPosition.YAxis

        For outNum As Integer = 0 To sourceDataSource.NumOutputs - 1
            For simNum As Integer = 0 To sourceDataSource.NumSimulations - 1
                Dim colIndex As Integer = (simNum + (outNum * sourceDataSource.NumSimulations))
                Dim currRow As Integer = 0
                Dim letterStats As SummaryLetterValueStatistics = sourceDataSource.Data(simNum, outNum)

                ' The min-to-max range is passed to every formatted statistic in this column.
                Dim range As Double = (letterStats.Maximum - letterStats.Minimum)

                ' The t distribution is rebuilt for each column, with
                ' NumValuesUsedForStatistics - 1 degrees of freedom (at least 1) in its definition string.
                Dim tDist As New Core.Distribution("RiskStudent(" & CStr(Math.Max(1, letterStats.NumValuesUsedForStatistics - 1)) & ")")
                ' Half-width of the mean's confidence interval: the negated t quantile at (1 -
                ' level) / 2, times the standard deviation, divided by the square root of the
                ' count. For example, level 0.9 with 11 values (10 degrees of freedom, t about
                ' 1.812) and standard deviation 2 gives about 1.093. With a count of 0, the Double
                ' division by zero gives an infinite or NaN value rather than an exception.
                Dim meantVal As Double = ((-tDist.PToX((1 - m_ConfidenceIntervalLevel) / 2)) * letterStats.StdDeviation) / (Math.Sqrt(letterStats.NumValuesUsedForStatistics))

                p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Minimum, letterStats.Minimum, False, range).ValueText(Me.Graph, axPos)
                currRow += 1
                p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Maximum, letterStats.Maximum, False, range).ValueText(Me.Graph, axPos)
                currRow += 1
                p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean, letterStats.Mean, False, range).ValueText(Me.Graph, axPos)
                currRow += 1
                ' The interval row is built from the half-width and the mean, not from the range.
                p_Values(currRow, colIndex) = New DistributionMeanConfIntervalStatistic(m_ConfidenceIntervalLevel, meantVal, letterStats.Mean).ValueText(Me.Graph, False)
                currRow += 1
                p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mode, letterStats.Mode, False, range).ValueText(Me.Graph, axPos)
                currRow += 1
                p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Median, letterStats.Median, False, range).ValueText(Me.Graph, axPos)
                currRow += 1
                p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.StdDeviation, letterStats.StdDeviation, False, range).ValueText(Me.Graph, axPos)
                currRow += 1
                p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Skewness, letterStats.Skewness, False, range).ValueText(Me.Graph, axPos)
                currRow += 1
                p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Kurtosis, letterStats.Kurtosis, False, range).ValueText(Me.Graph, axPos)
                currRow += 1
                ' Count rows use "N0", meaning whole numbers with the current culture's group
                ' separators.
                p_Values(currRow, colIndex) = (letterStats.NumValuesUsedForStatistics.ToString("N0"))
                currRow += 1
                p_Values(currRow, colIndex) = (letterStats.NumErrorValues.ToString("N0"))
                currRow += 1
                p_Values(currRow, colIndex) = (letterStats.NumFilteredValues.ToString("N0"))
                currRow += 1

                Dim boxStartRow As Integer = currRow
                ' Bounds are projected in box order, so index k of both arrays describes the same
                ' box.
                Dim lowerBounds() As Double = (From x In letterStats.LetterBoxDefinitions Select x.LowerBound).ToArray
                Dim upperBounds() As Double = (From x In letterStats.LetterBoxDefinitions Select x.UpperBound).ToArray
                ' Writes only this column's own boxes. When it has fewer than m_MaxBoxes, the
                ' remaining box rows stay Nothing and show as empty cells.
                For tmpBoxIndex As Integer = 0 To lowerBounds.Count - 1
                    ' Bounds and spreads go through the Mean statistic type, so they are formatted
                    ' like the mean value.
                    p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean, upperBounds(tmpBoxIndex), False, range).ValueText(Me.Graph, axPos)
                    currRow += 1
                    p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean, lowerBounds(tmpBoxIndex), False, range).ValueText(Me.Graph, axPos)
                    currRow += 1
                    ' Spread is upper minus lower; for example, bounds 7.5 and 2.5 give 5.
                    p_Values(currRow, colIndex) = New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean, upperBounds(tmpBoxIndex) - lowerBounds(tmpBoxIndex), False, range).ValueText(Me.Graph, axPos)
                    currRow += 1
                Next

                ' Jumps to the shared outlier row whatever this column's box count is. For
                ' example, with a maximum of 4 boxes and 2 in this column, rows 12 to 17 are
                ' filled, 18 to 23 are left empty, and the outlier count goes to row 24.
                currRow = boxStartRow + (m_MaxBoxes * 3)
                ' A missing outlier collection is shown as a count of zero.
                If (letterStats.Outliers IsNot Nothing) Then
                    p_Values(currRow, colIndex) = (letterStats.Outliers.Count().ToString("N0"))
                Else
                    p_Values(currRow, colIndex) = "0"
                End If

            Next
        Next
    End Sub

    ''' <summary>
    ''' This tab always delivers its whole grid through GetGridInteriorData, so cache-based filling
    ''' throws.
    ''' </summary>
    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String, ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)
        Throw New GraphingException("FillDataCache not supported in this InfoPanelTab type.")
    End Sub

    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get
            ' Short-circuits on the cached curve; only when none is cached does it scan the
            ' graph's curves.
            Return ((m_SourceCurve IsNot Nothing) OrElse (DetermineCurveToDisplay() IsNot Nothing))
        End Get
    End Property

    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve
        ' Every column belongs to the one source curve.
        If (p_ColIndex < 0) Or (p_ColIndex >= m_NumColumns) Then
            Return Nothing
        Else
            Return m_SourceCurve
        End If
    End Function

    ''' <summary>
    ''' Row sorting is not offered for this tab, so any call throws.
    ''' </summary>
    Friend Overrides Function SortComparer(ByVal p_ColIndex As Integer, ByVal p_RowIndex1 As Integer, _
                               ByVal p_RowIndex2 As Integer, ByVal p_SortOrder As Pal.PalFieldSortOrder) As Integer

        Throw New GraphingException("SortComparer not supported in the InfoPanelTab type.")
    End Function

#End Region ' InfoPanelTab overrides

    ''' <summary>
    ''' Returns the first curve, in the graph's order, that has a data source and is a
    ''' SummaryLetterValueCurve. Any later matching curves are ignored. It returns Nothing when
    ''' Curves is Nothing or no curve qualifies.
    ''' </summary>
    Private Function DetermineCurveToDisplay() As SummaryLetterValueCurve
        Dim baseCurve As SummaryLetterValueCurve = Nothing

        If (Me.Graph.Curves IsNot Nothing) Then
            For Each currCurve As GraphCurve In Me.Graph.Curves
                If (currCurve.DataSource IsNot Nothing) Then
                    If (TypeOf (currCurve) Is SummaryLetterValueCurve) Then
                        baseCurve = CType(currCurve, SummaryLetterValueCurve)
                        Exit For
                    End If
                End If
            Next
        End If

        Return baseCurve
    End Function

End Class
