' Shows, in a grid, the valid outliers of the first box-whisker curve that has a data source.
' There is one column per simulation/output pair and one row per outlier position. The host first
' asks DetermineRequiredUpdates which parts are stale, then calls PrepareForUpdate, which
' refreshes the cached curve and row count. Only after that does it read the structure, the
' headers and windows of rows through FillDataCache. m_SourceCurve and m_NumRows are the state
' shared between those steps. GetGridInteriorData and SortComparer throw, so cells are only ever
' delivered through the cached-window path.
Imports Galvator.DT.XLUtil

Public Class SummaryBoxWhiskerOutliersInfoPanelView
    Inherits InfoPanelView

    Friend Sub New(p_Graph As SummaryBoxWhiskerGraph, p_Index As Integer)
        MyBase.New(p_Graph, p_Index, "Outliers", True, False)
    End Sub

#Region "Update"

    ''' <summary>
    ''' Turns panel dirty flags into update requests. A curve collection change rebuilds the whole
    ''' grid. Colour and description changes only touch column headers.
    ''' </summary>
    Friend Overrides Function DetermineRequiredUpdates(p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates

        Dim requiredUpdate As InfoPanelRequiredUpdates = InfoPanelRequiredUpdates.None

        ' The And result is an integer that converts to Boolean, so any nonzero overlap with the
        ' flag counts as set.
        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) Then
            requiredUpdate = requiredUpdate Or InfoPanelRequiredUpdates.GridStructure Or
                                               InfoPanelRequiredUpdates.ColumnHeaders Or
                                               InfoPanelRequiredUpdates.InteriorData
        ElseIf (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) Then
            ' This branch is reached only when the collection did not change.
            ' GridStructureAppended makes PrepareForUpdate recount rows while keeping the current
            ' curve.
            requiredUpdate = requiredUpdate Or InfoPanelRequiredUpdates.GridStructureAppended Or
                                               InfoPanelRequiredUpdates.InteriorData
        End If

        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) Then
            requiredUpdate = requiredUpdate Or InfoPanelRequiredUpdates.ColumnHeaders
        End If
        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) Then
            requiredUpdate = requiredUpdate Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        Return requiredUpdate

    End Function

    Friend Overrides Sub PrepareForUpdate(p_RequiredUpdates As InfoPanelRequiredUpdates)

        ' The curve is re-chosen only on a full structure change. An appended change keeps the
        ' curve already cached.
        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) Then
            m_SourceCurve = DetermineCurveToDisplay()
        End If

        ' The row count is refreshed for both full and appended structure changes, so new outliers
        ' can grow the grid.
        If (p_RequiredUpdates And (InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.GridStructureAppended)) Then
            m_NumRows = DetermineRowCount()
        End If

    End Sub

    ''' <summary>
    ''' Returns the first curve, in Graph.Curves order, that has a non-null DataSource and is a
    ''' SummaryBoxWhiskerCurve. It returns Nothing when Curves is Nothing or no curve matches.
    ''' </summary>
    Private Function DetermineCurveToDisplay() As SummaryBoxWhiskerCurve

        Dim sourceCurve As SummaryBoxWhiskerCurve = Nothing

        If Graph.Curves IsNot Nothing Then
            For Each curve As GraphCurve In Graph.Curves
                If curve.DataSource IsNot Nothing AndAlso TypeOf curve Is SummaryBoxWhiskerCurve Then
                    sourceCurve = CType(curve, SummaryBoxWhiskerCurve)
                    Exit For
                End If
            Next
        End If

        Return sourceCurve

    End Function

    ''' <summary>
    ''' The row count is whatever GetMaxNumOutliers reports for the source data, or 0 when there is
    ''' no curve.
    ''' </summary>
    Private Function DetermineRowCount() As Integer

        If m_SourceCurve Is Nothing Then
            Return 0
        End If

        Return m_SourceCurve.SummaryDataSource.GetMaxNumOutliers()

    End Function

    Private m_SourceCurve As SummaryBoxWhiskerCurve
    Private m_NumRows As Integer

#End Region

#Region "Data"

    ''' <summary>
    ''' With no curve, the ByRef arguments are left as the caller passed them. Otherwise columns =
    ''' simulations × outputs, for example 3 × 2 = 6.
    ''' </summary>
    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)

        If m_SourceCurve IsNot Nothing Then

            Dim srcData As SummaryDataSource = m_SourceCurve.SummaryDataSource

            p_NumRows = m_NumRows
            p_NumColumns = srcData.NumSimulations * srcData.NumOutputs

        End If

    End Sub

    ''' <summary>
    ''' Columns are output-major: column = simulation + output × NumSimulations. For example, with 3
    ''' simulations, output 1 and simulation 2 land in column 5. Every column gets the curve's
    ''' colour and index. With no curve, the arrays are untouched and the function returns 0.
    ''' </summary>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders As String(),
                                                   ByRef p_ColumnColors As Integer(),
                                                   ByRef p_AssociatedCurves As Integer()) As Integer

        If m_SourceCurve IsNot Nothing Then

            Dim srcData As SummaryDataSource = m_SourceCurve.SummaryDataSource
            Dim numColumns As Integer = srcData.NumSimulations * srcData.NumOutputs

            Dim simLabels As String() = srcData.SimulationLabels
            Dim outputLabels As String() = srcData.OutputLabels

            ReDim p_ColumnHeaders(numColumns - 1)
            ReDim p_ColumnColors(numColumns - 1)
            ReDim p_AssociatedCurves(numColumns - 1)

            For outputIndex As Integer = 0 To srcData.NumOutputs - 1
                For simulationIndex As Integer = 0 To srcData.NumSimulations - 1

                    Dim columnHeader As String
                    If srcData.NumSimulations > 1 Then
                        columnHeader = String.Format("{0} ({1})", outputLabels(outputIndex), simLabels(simulationIndex))
                    Else
                        columnHeader = outputLabels(outputIndex)
                    End If

                    Dim colIndex As Integer = simulationIndex + (outputIndex * srcData.NumSimulations)

                    p_ColumnHeaders(colIndex) = columnHeader
                    p_ColumnColors(colIndex) = Core.ColorUtil.ColorToCOMRGBInteger(m_SourceCurve.Color, False)
                    p_AssociatedCurves(colIndex) = m_SourceCurve.Index

                Next
            Next

            Return numColumns

        End If

    End Function

    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders As String()) As Integer
        Return 0
    End Function

    Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)
        Throw New GraphingException("GetGridInteriorData not supported in the InfoPanelTab type.")
    End Sub

    ''' <summary>
    ''' Writes rows p_FirstRowIndex through p_FirstRowIndex + p_CacheSize - 1, with row 0 of
    ''' p_Values holding p_FirstRowIndex.
    ''' </summary>
    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String,
                                        p_FirstRowIndex As Integer,
                                        p_CacheSize As Integer)

        ' An empty grid, a start beyond the last row or a missing curve leaves p_Values untouched.
        If m_NumRows = 0 OrElse p_FirstRowIndex > m_NumRows - 1 OrElse m_SourceCurve Is Nothing Then Exit Sub

        Dim srcData As SummaryDataSource = m_SourceCurve.SummaryDataSource
        Dim dateScaling As Boolean = Graph.YAxis.DateScaling

        For outputIndex As Integer = 0 To srcData.NumOutputs - 1
            For simulationIndex As Integer = 0 To srcData.NumSimulations - 1

                Dim outliers As IEnumerable(Of Double) = srcData.DataAdditional(simulationIndex, outputIndex).ValidOutliers
                If outliers Is Nothing OrElse outliers.Count = 0 Then Continue For

                ' Each column stops at its own outlier count. For example, 5 outliers, first row 3
                ' and cache size 10 give Min(4, 12) - 3 = 1, so offsets 0 and 1 receive outliers 3
                ' and 4. A column with no more than p_FirstRowIndex outliers gives a negative
                ' value, and that column is skipped.
                Dim numRowsFilledHere As Integer = Math.Min(outliers.Count - 1, p_FirstRowIndex + p_CacheSize - 1) - p_FirstRowIndex
                Dim colIndex As Integer = simulationIndex + (outputIndex * srcData.NumSimulations)
                For rowOffset As Integer = 0 To numRowsFilledHere
                    Dim value As Double = outliers(rowOffset + p_FirstRowIndex)
                    ' Values are formatted using the Y axis date-scaling setting and the
                    ' application language.
                    p_Values(rowOffset, colIndex) = Core.FormatUtil.FormatSampledDataValue(value, dateScaling,
                                                                                           Graph.AppContext.Language)
                Next

            Next
        Next

    End Sub

#End Region

#Region "Enable/Disable/Activate"

    Public Overrides ReadOnly Property GetEnabledState As Boolean
        Get

            ' Call the private DetermineCurveToDisplay method in case the panel is collapsed
            ' and the data hasn't been cached.
            Dim sourceCurve As SummaryBoxWhiskerCurve = m_SourceCurve
            ' Enabled only when a curve exists and its data source reports
            ' SupportAdditionalStatistics.
            If sourceCurve Is Nothing Then
                sourceCurve = DetermineCurveToDisplay()
            End If

            Return sourceCurve IsNot Nothing AndAlso
                   sourceCurve.SummaryDataSource.SupportAdditionalStatistics
        End Get
    End Property

#End Region

    Public Overloads Overrides Function AssociatedCurve(p_ColIndex As Integer) As GraphCurve
        ' Every column maps to the source curve; an index outside the columns returns Nothing.
        If m_SourceCurve Is Nothing Then Return Nothing
        ' The column bound comes from the live data source rather than a cached count.
        If p_ColIndex < 0 OrElse p_ColIndex >= m_SourceCurve.SummaryDataSource.NumSimulations * m_SourceCurve.SummaryDataSource.NumOutputs Then Return Nothing

        Return m_SourceCurve
    End Function

    Friend Overrides Function SortComparer(p_ColIndex As Integer,
                                            p_RowIndex1 As Integer,
                                            p_RowIndex2 As Integer,
                                            p_SortOrder As CoreUI.PalFieldSortOrder) As Integer
        ' Sorting this grid always throws.
        Throw New GraphingException("SortComparer not supported in the InfoPanelTab type.")
    End Function

End Class
