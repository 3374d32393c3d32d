Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' This class derives from InfoPanelView and formats up the letter value oustliers data in tabular
''' form on the grid.
''' </summary>
Public Class SummaryLetterValueOutliersInfoPanelView

    Inherits InfoPanelView

    ''' <summary>
    ''' The values for one or all of the curves to be displayed on the info panel.
    ''' </summary>
    Private m_SourceCurve As SummaryLetterValueCurve

    ''' <summary>
    ''' The total number of rows required
    ''' </summary>
    Private m_NumRows As Integer

    ''' <summary>
    ''' Initializes a new instance of the info panel view for the supplied graph.
    ''' </summary>
    ''' <param name="p_Graph">The graph for which these info panel views are required</param>
    ''' <param name="p_Index">The info panel view index.</param>
    Friend Sub New(ByVal p_Graph As SummaryLetterValueGraph, ByVal p_Index As Integer)
        MyBase.New(p_Graph, p_Index, "Outliers", True, False)
    End Sub

    ''' <summary>
    ''' Investigates a supplied dirty state and returns the specific actions that
    ''' would be required to bring this panel into a consistent state.
    ''' </summary>
    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As Galvator.DT.Graphing.InfoPanelDirtyState) As Galvator.DT.Graphing.InfoPanelRequiredUpdates
        Dim required As InfoPanelRequiredUpdates = InfoPanelRequiredUpdates.None

        ' The comments below correspond to the switches in the calling function which
        ' map dirty state to recommended update.  The code here implements those recommendations
        ' and has been simplified into a series of "if" statements.

        ' Repopulate the Grid
        ' Change in the curves in the collection
        ' The change of the simulation settings is ignored, since the layout ignores them.
        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> InfoPanelDirtyState.None Then
            ' The source curve may now be a different one, so structure, headers and data are
            ' all rebuilt.
            required = required Or InfoPanelRequiredUpdates.GridStructure Or _
                                   InfoPanelRequiredUpdates.ColumnHeaders Or _
                                   InfoPanelRequiredUpdates.InteriorData
        ElseIf (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> InfoPanelDirtyState.None Then
            ' This branch runs only without a curve collection change, which already covers
            ' everything an interior data change needs.
            required = required Or InfoPanelRequiredUpdates.GridStructureAppended Or _
                                   InfoPanelRequiredUpdates.InteriorData
        End If

        ' Rebuild Column Headers
        ' Change in the color of a particular curve
        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> InfoPanelDirtyState.None Then
            ' Color and description changes only rebuild headers. Rows, columns and data stay
            ' as they are.
            required = required Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        ' Changes in the curve description corresponds to changes in the "Statistics." of the curve.
        ' Display the new one.
        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> InfoPanelDirtyState.None Then
            required = required Or InfoPanelRequiredUpdates.ColumnHeaders
        End If
        Return required
    End Function

    ''' <summary>
    ''' Refresh the lists and sorted orders before an update is performed
    ''' </summary>
    ''' <param name="p_RequiredUpdates">The list of updates to be applied</param>
    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As Galvator.DT.Graphing.InfoPanelRequiredUpdates)
        ' The curve is re-chosen only on a full rebuild. An appended update keeps the current
        ' curve and only recounts rows. The curve must be set first because the row count
        ' reads it.
        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> InfoPanelRequiredUpdates.None Then
            m_SourceCurve = DetermineCurveToDisplay()
        End If
        If (p_RequiredUpdates And (InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.GridStructureAppended)) <> InfoPanelRequiredUpdates.None Then
            m_NumRows = DetermineRowCount()
        End If
    End Sub

    ''' <summary>
    ''' Determine the curve for which values must be displayed.
    ''' For the letter value outlier info panel view, only the first letter value curve
    ''' with a data source on the graph is displayed.
    ''' </summary>
    ''' <returns>The letter value curve for which values must be displayed on the grid,
    ''' otherwise, nothing</returns>
    Private Function DetermineCurveToDisplay() As SummaryLetterValueCurve
        Dim lvCurve As SummaryLetterValueCurve = Nothing
        If Graph.Curves IsNot Nothing Then
            ' Only curves with a data source qualify. The first match wins, and later letter
            ' value curves are never shown.
            For Each aCurve As GraphCurve In Graph.Curves
                ' Must be in the correct data range
                If (aCurve.DataSource IsNot Nothing) AndAlso (TypeOf aCurve Is SummaryLetterValueCurve) Then
                    lvCurve = CType(aCurve, SummaryLetterValueCurve)
                    Exit For
                End If
            Next aCurve
        End If
        Return lvCurve
    End Function

    ''' <summary>
    ''' Determine the number of rows required. The maximum # of outliers
    ''' </summary>
    ''' <returns>The maximum number of outliers for all outputs and simulations and
    ''' all curves.  If none, then 0</returns>
    Private Function DetermineRowCount() As Integer
        ' Rows equal the largest outlier count over all output and simulation columns, so one
        ' output with many outliers sets the height for all.
        If m_SourceCurve Is Nothing Then Return 0
        ' Find the maximum number of outliers
        Return m_SourceCurve.SummaryLetterValueDataSource.GetMaxNumOutliers()
    End Function

    ''' <summary>
    ''' Determines the column and row count to be displayed
    ''' </summary>
    ''' <param name="p_NumRows">The row count</param>
    ''' <param name="p_NumColumns">The column count</param>
    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        Dim dataSource As SummaryLetterValueDataSource
        ' With no source curve the ByRef counts are left unchanged.
        If m_SourceCurve IsNot Nothing Then
            dataSource = m_SourceCurve.SummaryLetterValueDataSource
            p_NumRows = m_NumRows
            p_NumColumns = dataSource.NumSimulations * dataSource.NumOutputs
        End If
    End Sub

    ''' <summary>
    ''' Returns a list of column headers with the associated curve color and curve 
    ''' indices.  There is one header for each possible unique combination of
    ''' output and simulation in the model for this letter value data set.
    ''' </summary>
    ''' <param name="p_ColumnHeaders">List of column headers expected for this 
    ''' info panel and data.</param>
    ''' <param name="p_ColumnColors">The fill colors for each column in the RGB hex representation</param>
    ''' <param name="p_AssociatedCurves">The curves (identified by their index)
    ''' associated with the specific column</param>
    ''' <returns>The count of columns (presumably the length of the returned arrays)</returns>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves() As Integer) As Integer
        ' With no source curve the arrays are left untouched and 0 is returned.
        If m_SourceCurve IsNot Nothing Then
            Dim summaryDataSource As SummaryLetterValueDataSource = m_SourceCurve.SummaryLetterValueDataSource
            Dim colIndex As Integer
            Dim numCols As Integer
            Dim colSimulationLabels() As String
            Dim colOutputLabels() As String

            numCols = summaryDataSource.NumSimulations * summaryDataSource.NumOutputs
            colSimulationLabels = summaryDataSource.SimulationLabels
            colOutputLabels = summaryDataSource.OutputLabels

            ReDim p_ColumnHeaders(numCols - 1)
            ReDim p_ColumnColors(numCols - 1)
            ReDim p_AssociatedCurves(numCols - 1)
            For outputIndex As Integer = 0 To summaryDataSource.NumOutputs - 1
                For simulationIndex As Integer = 0 To summaryDataSource.NumSimulations - 1
                    ' The simulation label is added only when there is more than one
                    ' simulation, giving "output (simulation)".
                    Dim currentCol As String = If(summaryDataSource.NumSimulations > 1, _
                                                  String.Format("{0} ({1})", colOutputLabels(outputIndex), colSimulationLabels(simulationIndex)), _
                                                  colOutputLabels(outputIndex))

                    ' Columns are output-major: all simulations of output 0, then those of
                    ' output 1. With 2 simulations, output 1 of simulation 0 lands in column
                    ' 2. FillDataCache uses the same formula, so both must change together.
                    colIndex = simulationIndex + outputIndex * summaryDataSource.NumSimulations
                    p_ColumnHeaders(colIndex) = currentCol
                    ' Every column shares the one source curve's color and index.
                    p_ColumnColors(colIndex) = ColorUtil.ColorToCOMRGBInteger(m_SourceCurve.Color, False)
                    p_AssociatedCurves(colIndex) = m_SourceCurve.Index
                Next
            Next
            Return numCols
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Always returns 0 since there are no row headers to report on.
    ''' </summary>
    ''' <param name="p_RowHeaders">This is the passed array which would contain the values 
    ''' of the row headers.  This argument is ignored.</param>
    ''' <returns>A count of the number of row headers (0)</returns>
    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' This is not used here since the data is being sent to the info panel from the graph 
    ''' using FillDataCache() below.
    ''' </summary>
    ''' <param name="p_Values">The values for the interior of the grid being populated.  This 
    ''' argument is ignored.</param>
    Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)
        ' The grid must read data through FillDataCache; calling this always throws.
        Throw New GraphingException("GetGridInteriorData not supported in the InfoPanelTab type.")
    End Sub

    ''' <summary>
    ''' Returns the data values for the sorted rank from p_FirstRowIndex to p_FirstRowIndex + p_CacheSize - 1.
    ''' When the data is sorted, the drawing order is based on the sorted order. (For draggable info panels,
    ''' the drawing is in the order of the rows.) The data may itself not be returned in the sorted ranks.
    ''' </summary>
    ''' <param name="p_Values">A two dimensional array of string values that should be filled in
    ''' with the interior values of the grid.  The number of rows, corresponds to the number of
    ''' columns.</param>
    ''' <param name="p_FirstRowIndex">The row index of the first item to return.</param>
    ''' <param name="p_CacheSize">The number of items to return in order.  This should not exceed
    ''' the matrix dimensions specified in the sorted tab. </param>
    ''' <remarks>
    ''' This should be called only from the grid.
    ''' Needs to return the data for the sorted ranks, so in short, all the data on the curve will
    ''' need to be accessed.
    ''' </remarks>
    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String, ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)
        ' m_NumRows is the longest outlier list, so a first row at or past it has nothing to
        ' fill in any column.
        If m_NumRows <> 0 AndAlso p_FirstRowIndex <= m_NumRows - 1 AndAlso m_SourceCurve IsNot Nothing Then
            Dim dataSource As SummaryLetterValueDataSource = m_SourceCurve.SummaryLetterValueDataSource
            ' Outliers are formatted as dates when the Y axis uses date scaling, in the
            ' application's language.
            Dim dateScaling As Boolean = Graph.YAxis.DateScaling
            For outputIndex As Integer = 0 To dataSource.NumOutputs - 1
                For simulationIndex As Integer = 0 To dataSource.NumSimulations - 1
                    Dim outliers As IEnumerable(Of Double) = dataSource.Data(simulationIndex, outputIndex).Outliers
                    ' Columns without outliers are skipped and shorter columns stop early, so
                    ' those cells keep whatever the caller put in p_Values.
                    If outliers IsNot Nothing AndAlso outliers.Count <> 0 Then
                        ' Rows run from p_FirstRowIndex to the end of the cache or the last
                        ' outlier, whichever comes first. With 5 outliers, first row 3 and
                        ' cache size 10, min(4, 12) - 3 + 1 = 2 rows. With only 2 outliers the
                        ' result is -1 and the loop does not run.
                        Dim totalCount As Integer = Math.Min(outliers.Count - 1, p_FirstRowIndex + p_CacheSize - 1) - p_FirstRowIndex + 1
                        Dim colIndex As Integer = simulationIndex + outputIndex * dataSource.NumSimulations
                        For rowIndex As Integer = 0 To totalCount - 1
                            ' Source rows are offset by p_FirstRowIndex, but p_Values is
                            ' filled from row 0, so the cache holds rows relative to the first
                            ' requested one.
                            Dim value As Double = outliers(rowIndex + p_FirstRowIndex)
                            p_Values(rowIndex, colIndex) = FormatUtil.FormatSampledDataValue(value, dateScaling, Graph.AppContext.Language)
                        Next
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' This method determines if the panel contains any data or not.
    ''' </summary>
    '''<value>
    ''' True if the info panel would display any data, otherwise 
    ''' False.
    ''' </value>
    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get
            ' Before the first PrepareForUpdate m_SourceCurve is still Nothing, so the curves
            ' are searched directly. That result is not stored.
            Return If(m_SourceCurve, DetermineCurveToDisplay()) IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Determine the curve for which the column values are shared by p_ColIndex 
    ''' </summary>
    ''' <param name="p_ColIndex">The column index (not used)[0..(number of columns-1)]</param>
    ''' <returns>The letter value curve for which values must be displayed</returns>
    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve

        ' Every column maps to the source curve; a negative index returns Nothing.
        If p_ColIndex < 0 Then
            Return Nothing
        Else
            ' Possible null value - when no curves are visible
            Return m_SourceCurve
        End If
    End Function

    ''' <summary>
    ''' Not used in this info panel.  Column values are not in the main grid.
    ''' </summary>
    ''' <param name="p_ColIndex">The column to be sorted</param>
    ''' <param name="p_RowIndex1">The first row index</param>
    ''' <param name="p_RowIndex2">The second row index</param>
    ''' <param name="p_SortOrder">The sort order to be used in the comparison</param>
    ''' <returns>The sort result of the two rows.  This would be -1 if p_RowIndex1 row is
    ''' less than p_RowIndex2, 1, if p_RowIndex1 is greater than p_RowIndex2, 0 if they're equivalent.</returns>
    Friend Overrides Function SortComparer(ByVal p_ColIndex As Integer, ByVal p_RowIndex1 As Integer, ByVal p_RowIndex2 As Integer, ByVal p_SortOrder As PalFieldSortOrder) As Integer
        ' Sorting is not supported and calling this always throws, so the grid must not sort
        ' this view.
        Throw New GraphingException("SortComparer not supported in the InfoPanelTab type.")
    End Function

End Class
