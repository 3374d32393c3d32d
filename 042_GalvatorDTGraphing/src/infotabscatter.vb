Option Strict Off
Option Explicit On

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

'ScatterDataInfoPanelView class
Public Class ScatterDataInfoPanelView
    Inherits InfoPanelView

    ''' <summary>
    ''' Filled only when a GridStructure update is prepared, and kept across other updates so
    ''' column order stays stable between structure rebuilds.
    ''' </summary>
    Private m_CurvesToDisplay As Collection
    Private m_NumRows As Integer
    Private m_NumColumns As Integer
    ''' <summary>
    ''' One entry per grid column, so a curve with both X and Y shown appears twice in a row.
    ''' AssociatedCurve maps a column index to its curve through this array.
    ''' </summary>
    Private m_AssociatedCurves() As GraphCurve = New GraphCurve() {}

    'Friend New
    Friend Sub New(ByVal p_Graph As ScatterGraph, ByVal p_Index As Integer)

        'Call the base class New
        MyBase.New(p_Graph, p_Index, "Data", True)

    End Sub

    'DetermineRequiredUpdates method
    '===============================
    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates

        ' A curve collection change forces a full rebuild, which already covers any interior
        ' data change. Otherwise new data only extends the grid (GridStructureAppended)
        ' instead of rebuilding the columns.
        Dim l_RequiredUpdates As InfoPanelRequiredUpdates = InfoPanelRequiredUpdates.None

        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.ColumnHeaders Or InfoPanelRequiredUpdates.InteriorData
        Else
            If (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> 0 Then
                l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.GridStructureAppended Or InfoPanelRequiredUpdates.InteriorData
            End If
        End If

        ' Colour and description changes only alter column headers, never the row or column
        ' counts.
        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        DetermineRequiredUpdates = l_RequiredUpdates

    End Function

    'PrepareForUpdate method
    '=======================
    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)

        'If we need to add or remove columns, we will need to determine
        '  which curves to display
        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> 0 Then
            ' Without GridStructure the curve collection from the last rebuild is reused, so
            ' columns are recounted against the same curves.
            m_CurvesToDisplay = DetermineCurvesToDisplay()
        End If

        'Allocate a new array of associated curves
        m_NumColumns = 0
        ' Each curve gives at most two columns (X and Y), so this is the upper bound. For
        ' example, 3 curves give slots 0 to 5. With no curves this is a zero-length array.
        ReDim m_AssociatedCurves(2 * m_CurvesToDisplay.Count - 1)

        'Find the number of columns in the table
        For Each l_Curve As ScatterCurve In m_CurvesToDisplay
            ' Column order is X then Y for each curve, in collection order.
            ' GetGridColumnHeaders and FillDataCache walk the curves in the same order and
            ' must stay in step with this loop.
            If Not l_Curve.InfoPanelXDataSuppressed Then
                m_AssociatedCurves(m_NumColumns) = l_Curve
                m_NumColumns += 1
            End If

            If Not l_Curve.InfoPanelYDataSuppressed Then
                m_AssociatedCurves(m_NumColumns) = l_Curve
                m_NumColumns += 1
            End If
        Next

        'Resize the associated curves array, preserving the contents
        ReDim Preserve m_AssociatedCurves(m_NumColumns)

        'If the row count has changed then redetermine it
        If ((p_RequiredUpdates And (InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.GridStructureAppended)) <> 0) Then
            ' Rows are recounted only when the structure changed or data was appended. A
            ' header-only update keeps the old count.
            m_NumRows = DetermineRowCount()
        End If

    End Sub

    'DetermineCurvesToDisplay method
    '===============================
    Private Function DetermineCurvesToDisplay() As Collection

        'Declare local variables
        Dim l_CurvesToDisplay As New Collection
        Dim l_Curve As ScatterCurve

        'Put all graph curves with non-Null DataSources into the collection of curves to display
        For Each l_Curve In Graph.Curves
            If Not l_Curve.DataSource Is Nothing Then
                ' Curves with both X and Y suppressed are left out, so every displayed curve
                ' gives at least one column.
                If Not l_Curve.InfoPanelXDataSuppressed Or Not l_Curve.InfoPanelYDataSuppressed Then l_CurvesToDisplay.Add(l_Curve)
            End If
        Next

        'Return the function result
        DetermineCurvesToDisplay = l_CurvesToDisplay

    End Function

    'DetermineRowCount method
    '========================
    Private Function DetermineRowCount() As Integer

        'Declare local variables
        Dim l_Curve As ScatterCurve
        Dim l_DataSource As ScatterDataSource

        'Add the max number of data points of the curves to display
        For Each l_Curve In m_CurvesToDisplay
            If Not l_Curve.DataSource Is Nothing Then
                l_DataSource = l_Curve.DataSource
                ' The grid is as tall as the longest curve. Shorter curves are padded with
                ' empty cells in FillDataCache. Returns 0 when no curve is displayed.
                DetermineRowCount = Math.Max(DetermineRowCount, CInt(l_DataSource.NumDataPoints))
            End If
        Next

    End Function

    'GetGridStructure method
    '=======================
    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)

        'Set the return values
        p_NumRows = m_NumRows
        ' Both counts come from the last PrepareForUpdate, so they match the headers and
        ' cached data only if that ran first.
        p_NumColumns = m_NumColumns

    End Sub

    'GetGridColumnHeaders method
    '===========================
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders As String(), ByRef p_ColumnColors As Integer(), ByRef p_AssociatedCurves() As Integer) As Integer

        'Allocate new arrays
        ReDim p_ColumnHeaders(m_NumColumns - 1)
        ReDim p_ColumnColors(m_NumColumns - 1)
        ReDim p_AssociatedCurves(m_NumColumns - 1)

        'Declare local variables
        Dim l_Curve As ScatterCurve
        ' Starts at 0 and counts displayed columns, independent of the curve index.
        Dim l_CurveColumnIndex As Integer

        'Add the column headers for the columns to display
        For Each l_Curve In m_CurvesToDisplay
            If Not l_Curve.InfoPanelXDataSuppressed Then
                p_ColumnHeaders(l_CurveColumnIndex) = l_Curve.InfoPanelXLabel
                ' An empty header colour falls back to the curve's own colour.
                If l_Curve.InfoPanelXHeaderColor.IsEmpty Then
                    p_ColumnColors(l_CurveColumnIndex) = ColorUtil.ColorToCOMRGBInteger(l_Curve.Color)
                Else
                    p_ColumnColors(l_CurveColumnIndex) = ColorUtil.ColorToCOMRGBInteger(l_Curve.InfoPanelXHeaderColor)
                End If

                ' The curve's Index is reported for each column, so the X and Y columns of one
                ' curve report the same value.
                p_AssociatedCurves(l_CurveColumnIndex) = l_Curve.Index
                l_CurveColumnIndex += 1
            End If

            If Not l_Curve.InfoPanelYDataSuppressed Then
                p_ColumnHeaders(l_CurveColumnIndex) = l_Curve.InfoPanelYLabel
                If l_Curve.InfoPanelYHeaderColor.IsEmpty Then
                    p_ColumnColors(l_CurveColumnIndex) = ColorUtil.ColorToCOMRGBInteger(l_Curve.Color)
                Else
                    p_ColumnColors(l_CurveColumnIndex) = ColorUtil.ColorToCOMRGBInteger(l_Curve.InfoPanelYHeaderColor)
                End If

                p_AssociatedCurves(l_CurveColumnIndex) = l_Curve.Index
                l_CurveColumnIndex += 1
            End If
        Next

        'Return the number of columns
        Return m_NumColumns

    End Function

    'GetGridRowHeaders method
    '========================
    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders As String()) As Integer

        'This type has no row headers
        Return 0

    End Function

    'GetGridInteriorData method
    '==========================
    Public Overrides Sub GetGridInteriorData(ByRef p_Values As String(,))

        'Shouldn't be called for this type
        Throw New GraphingException("GetGridInteriorData not supported in the InfoPanelView type.")

    End Sub

    'FillDataCache method
    '====================
    Public Overrides Sub FillDataCache(ByRef p_Values As String(,), ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)

        'If there are columns to fill then fill them
        If m_NumRows <> 0 AndAlso p_FirstRowIndex <= m_NumRows - 1 AndAlso m_NumColumns <> 0 Then

            'Declare local variables
            Dim l_RowIndex As Integer
            ' Starts at 0 and advances in the same X-then-Y order as the headers, so each
            ' value lands under its own header.
            Dim l_CurveColumnIndex As Integer
            ' Rows are X (0) and Y (1); the second dimension runs over the data points.
            Dim l_Data(,) As Double = Nothing
            Dim l_NumMembers As Integer
            ' Row indexes in p_Values are relative to p_FirstRowIndex, while l_Data is indexed
            ' absolutely.
            Dim l_LastRowIndex As Integer
            ' For example, first row 95 and cache size 10 with 100 rows gives a last row of 99
            ' and 5 rows to fill.
            Dim l_NumRowsToFill As Integer
            Dim l_Curve As ScatterCurve

            'Determine the last row to fill
            l_LastRowIndex = p_FirstRowIndex + p_CacheSize - 1

            'Truncate the number of rows to display if necessary
            If l_LastRowIndex > m_NumRows - 1 Then l_LastRowIndex = m_NumRows - 1

            'Determine the number of data rows to fill
            l_NumRowsToFill = l_LastRowIndex - p_FirstRowIndex + 1

            ' Read once per fill, so X and Y values are formatted as dates according to their
            ' own axis.
            Dim l_XDateScaling As Boolean = CType(Me.Graph, ScatterGraph).XAxis.DateScaling
            Dim l_YDateScaling As Boolean = CType(Me.Graph, ScatterGraph).YAxis.DateScaling

            'Loop through each curve in the array in creating the output table
            '=================================================================
            For Each l_Curve In m_CurvesToDisplay

                'Determine the number of points for this curve
                l_Data = CType(l_Curve.DataSource, ScatterDataSource).DataArray

                ' Curves may be shorter than m_NumRows. Rows past this curve's last point are
                ' set to an empty string rather than left unset.
                l_NumMembers = l_Data.GetLength(1)

                'Generate the X values
                '=====================
                If Not l_Curve.InfoPanelXDataSuppressed Then
                    For l_RowIndex = 0 To l_NumRowsToFill - 1
                        If p_FirstRowIndex + l_RowIndex <= l_NumMembers - 1 Then
                            p_Values(l_RowIndex, l_CurveColumnIndex) = FormatUtil.FormatSampledDataValue(l_Data(0, p_FirstRowIndex + l_RowIndex), l_XDateScaling, CType(Me.Graph, ScatterGraph).AppContext.Language)
                        Else
                            p_Values(l_RowIndex, l_CurveColumnIndex) = ""
                        End If
                    Next
                    l_CurveColumnIndex += 1
                End If

                'Generate the Y values
                '=====================
                If Not l_Curve.InfoPanelYDataSuppressed Then
                    For l_RowIndex = 0 To l_NumRowsToFill - 1
                        If p_FirstRowIndex + l_RowIndex <= l_NumMembers - 1 Then
                            p_Values(l_RowIndex, l_CurveColumnIndex) = FormatUtil.FormatSampledDataValue(l_Data(1, p_FirstRowIndex + l_RowIndex), l_YDateScaling, CType(Me.Graph, ScatterGraph).AppContext.Language)
                        Else
                            p_Values(l_RowIndex, l_CurveColumnIndex) = ""
                        End If
                    Next
                    l_CurveColumnIndex += 1
                End If
            Next

        End If

    End Sub

    'GetEnabledState property
    '========================
    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get

            'Update the panel content if necessary
            PrepareForUpdate(m_UpdatesRequired)

            'Return the function result
            GetEnabledState = (Not m_CurvesToDisplay Is Nothing AndAlso m_CurvesToDisplay.Count > 0)
        End Get
    End Property

    'AssociatedCurve method
    '======================
    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve

        'Make sure the specified column belongs to the tab
        If p_ColIndex < 0 Or p_ColIndex > m_AssociatedCurves.Length - 1 Then
            AssociatedCurve = Nothing
        Else
            AssociatedCurve = m_AssociatedCurves(p_ColIndex)
        End If

    End Function

    'SortComparer method
    '===================
    Friend Overrides Function SortComparer(p_ColIndex As Integer, p_RowIndex1 As Integer, p_RowIndex2 As Integer, p_SortOrder As PalFieldSortOrder) As Integer

        'Shouldn't be called for this type
        Throw New GraphingException("SortComparer not supported in the InfoPanelTab type.")

    End Function

End Class

'ScatterStatsInfoPanelView class
Public Class ScatterStatsInfoPanelView
    Inherits InfoPanelView

    ''' <summary>
    ''' Holds only curves with a DataSource. Position i is grid column i, and headers, values
    ''' and AssociatedCurve all rely on that.
    ''' </summary>
    Private m_CurvesToDisplay() As GraphCurve = New GraphCurve() {}
    Private m_NumRows As Integer
    Private m_NumColumns As Integer

    ''' <summary>
    ''' Both flags are captured when the structure is rebuilt. Row headers and values read these
    ''' cached flags, not the live graph state.
    ''' </summary>
    Private m_CellLocationVisible As Boolean
    Private m_DelimiterValuesVisible As Boolean

    'Friend New
    Friend Sub New(ByVal p_Graph As ScatterGraph, ByVal p_Index As Integer)

        'Call the base class New
        MyBase.New(p_Graph, p_Index, "Statistics", False)

    End Sub

    'DetermineRequiredUpdates method
    '===============================
    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates

        ' Every change that touches statistics values only asks for InteriorData. Only a curve
        ' collection change or a delimiter visibility change rebuilds the structure and the row
        ' headers.
        Dim l_RequiredUpdates As InfoPanelRequiredUpdates = InfoPanelRequiredUpdates.None

        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.ColumnHeaders Or InfoPanelRequiredUpdates.RowHeaders Or InfoPanelRequiredUpdates.InteriorData
        End If

        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders

        End If

        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders

        End If

        If (p_PanelDirt And InfoPanelDirtyState.DelimiterVisibilityChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.ColumnHeaders Or InfoPanelRequiredUpdates.RowHeaders Or InfoPanelRequiredUpdates.InteriorData
        End If

        If (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> 0 Then
            l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.InteriorData
        End If

        DetermineRequiredUpdates = l_RequiredUpdates

    End Function

    'PrepareForUpdate method
    '=======================
    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)

        'Declare local variables
        Dim l_Curve As ScatterCurve
        Dim l_CurveIndex As Integer

        'If the grid structure has changed then redetermine the curves to display
        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> 0 Then

            'Allocate a new array of associated curves
            ReDim m_CurvesToDisplay(Graph.Curves.Count - 1)

            'Loop through the CurveObjects in the graph collection to find the curves to display
            '===================================================================================
            For Each l_Curve In Graph.Curves
                If Not l_Curve.DataSource Is Nothing Then
                    ' Curves without a DataSource get no column, which keeps the array dense.
                    m_CurvesToDisplay(l_CurveIndex) = l_Curve
                    l_CurveIndex += 1
                End If
            Next

            'Resize the curves array to match the number of columns
            ReDim Preserve m_CurvesToDisplay(l_CurveIndex - 1)

            'Get the number of columns
            m_NumColumns = l_CurveIndex

            'Determine whether any cell locations are enabled
            m_CellLocationVisible = False
            For Each l_Curve In m_CurvesToDisplay
                ' If any curve has a cell location, the row is added for all columns. Curves
                ' without one show an empty string there.
                If l_Curve.CellLocation <> "" Then m_CellLocationVisible = True
            Next

            'Determine whether the delimiter values are visible
            m_DelimiterValuesVisible = CType(Graph, ScatterGraph).Delimiters.Visible

            'Get the number of rows
            m_NumRows = 6
            If m_CellLocationVisible Then m_NumRows += 1
            If m_DelimiterValuesVisible Then m_NumRows += 6

        End If

    End Sub

    'GetGridStructure method
    '=======================
    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)

        'Set the return values
        p_NumRows = m_NumRows
        p_NumColumns = m_NumColumns

    End Sub

    'GetGridColumnHeaders method
    '===========================
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders As String(), ByRef p_ColumnColors As Integer(), ByRef p_AssociatedCurves As Integer()) As Integer

        'Allocate new arrays
        ReDim p_ColumnHeaders(m_NumColumns - 1)
        ReDim p_ColumnColors(m_NumColumns - 1)
        ReDim p_AssociatedCurves(m_NumColumns - 1)

        'Declare local variables
        Dim l_Curve As ScatterCurve
        ' Advances once per curve, so headers line up with m_CurvesToDisplay positions.
        Dim l_ColumnIndex As Integer

        'Add the column headers for the columns to be included
        For Each l_Curve In m_CurvesToDisplay
            p_ColumnHeaders(l_ColumnIndex) = l_Curve.Description
            p_ColumnColors(l_ColumnIndex) = ColorUtil.ColorToCOMRGBInteger(l_Curve.Color)
            p_AssociatedCurves(l_ColumnIndex) = l_Curve.Index
            l_ColumnIndex += 1
        Next

        'Return the number of columns
        Return m_NumColumns

    End Function

    'GetGridRowHeaders method
    '========================
    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders As String()) As Integer

        'Allocate a new array
        ReDim p_RowHeaders(m_NumRows - 1)

        ' The cell location row, when present, comes first, so every later row shifts down by
        ' one.
        Dim l_RowIndex As Integer

        'Define the cell location row header
        If m_CellLocationVisible Then p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_LabelText_Cell") : l_RowIndex += 1

        'Define the X and Y mean and standard deviation headers
        p_RowHeaders(l_RowIndex) = "|" + Graph.GetString("Statistic_Scatter_LabelText_XMean") : l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Scatter_LabelText_XStdDev") : l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Scatter_LabelText_YMean") : l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Scatter_LabelText_YStdDev") : l_RowIndex += 1

        'Define the correlation coefficient headers
        p_RowHeaders(l_RowIndex) = "|" + Graph.GetString("Statistic_Scatter_LabelText_PearsonCorrCoeff") : l_RowIndex += 1
        p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Scatter_LabelText_RankCorrCoeff") : l_RowIndex += 1

        'Define the delimiter headers
        If m_DelimiterValuesVisible Then
            p_RowHeaders(l_RowIndex) = "|" & Graph.GetString("Statistic_Scatter_LabelText_DelimiterX") : l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Scatter_LabelText_DelimiterY") : l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Scatter_LabelText_Quadrant1") : l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Scatter_LabelText_Quadrant2") : l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Scatter_LabelText_Quadrant3") : l_RowIndex += 1
            p_RowHeaders(l_RowIndex) = Graph.GetString("Statistic_Scatter_LabelText_Quadrant4") : l_RowIndex += 1
        End If

        'Return the number of rows
        Return m_NumRows

    End Function

    'GetGridInteriorData method
    '==========================
    Public Overrides Sub GetGridInteriorData(ByRef p_Values As String(,))

        'Allocate a new array
        ReDim p_Values(m_NumRows - 1, m_NumColumns - 1)

        'Declare local variables
        Dim l_RowIndex As Integer
        Dim l_DataSource As ScatterDataSource
        Dim l_Delimiters As ScatterDelimiters
        Dim l_QuadrantPercentages() As Double = Nothing
        ' Counts display columns, not the curve's Index. It is also the index passed to
        ' GetQuadrantPercentages.
        Dim l_CurveIndex As Integer

        'Loop through each CurveObject in the graph collection (or at least those which have non-Null DataSources) in creating the output table
        '======================================================================================================================================
        For Each l_ScatterCurve As ScatterCurve In m_CurvesToDisplay

            ' Each column restarts at the top row, so the optional cell row must be written
            ' before the statistics.
            l_RowIndex = 0

            With l_ScatterCurve

                'Fill in the cell location
                If m_CellLocationVisible Then p_Values(l_RowIndex, l_CurveIndex) = .CellLocation : l_RowIndex += 1

                'If a DataSource is present then retrieve the statistic values
                '=============================================================
                If Not .DataSource Is Nothing Then

                    l_DataSource = CType(.DataSource, ScatterDataSource)

                    'Mean X
                    p_Values(l_RowIndex, l_CurveIndex) = l_DataSource.GetStatistic(New ScatterStatistic(ScatterStatisticType.XMean)).ValueText(Graph) : l_RowIndex += 1

                    'X Standard deviation
                    p_Values(l_RowIndex, l_CurveIndex) = l_DataSource.GetStatistic(New ScatterStatistic(ScatterStatisticType.XStdDeviation)).ValueText(Graph) : l_RowIndex += 1

                    'Mean Y
                    p_Values(l_RowIndex, l_CurveIndex) = l_DataSource.GetStatistic(New ScatterStatistic(ScatterStatisticType.YMean)).ValueText(Graph) : l_RowIndex += 1

                    'Y Standard deviation
                    p_Values(l_RowIndex, l_CurveIndex) = l_DataSource.GetStatistic(New ScatterStatistic(ScatterStatisticType.YStdDeviation)).ValueText(Graph) : l_RowIndex += 1

                    'Pearson correlation coefficient
                    p_Values(l_RowIndex, l_CurveIndex) = l_DataSource.GetStatistic(New ScatterStatistic(ScatterStatisticType.PearsonCorrelationCoefficient)).ValueText(Graph) : l_RowIndex += 1

                    'Rank correlation coefficient
                    p_Values(l_RowIndex, l_CurveIndex) = l_DataSource.GetStatistic(New ScatterStatistic(ScatterStatisticType.RankCorrelationCoefficient)).ValueText(Graph) : l_RowIndex += 1

                    If m_DelimiterValuesVisible Then
                        ' While the graph reports an error text, the six delimiter cells are
                        ' left unset but still counted, so the column keeps its row layout.
                        If CType(Me.Graph, ScatterGraph).ErrorText = "" Then

                            'Delimiter X and Y values
                            '========================
                            l_Delimiters = CType(Me.Graph, ScatterGraph).Delimiters

                            ' Delimiter values use Language.None, while the data grid formats
                            ' values with the application language. The data range (maximum
                            ' minus minimum) of this curve is passed along with the value.
                            p_Values(l_RowIndex, l_CurveIndex) = FormatUtil.FormatDistributedValue(l_Delimiters.XValue, l_DataSource.XMaximum - l_DataSource.XMinimum, CType(Me.Graph, ScatterGraph).XAxis.DateScaling, Language.None) : l_RowIndex += 1
                            p_Values(l_RowIndex, l_CurveIndex) = FormatUtil.FormatDistributedValue(l_Delimiters.YValue, l_DataSource.YMaximum - l_DataSource.YMinimum, CType(Me.Graph, ScatterGraph).YAxis.DateScaling, Language.None) : l_RowIndex += 1

                            'Quadrant percentages
                            '====================
                            l_Delimiters.GetQuadrantPercentages(l_CurveIndex, l_QuadrantPercentages)

                            ' "0.0%" scales the fraction by 100, so 0.256 shows as 25.6%.
                            p_Values(l_RowIndex, l_CurveIndex) = l_QuadrantPercentages(0).ToString("0.0%") : l_RowIndex += 1
                            p_Values(l_RowIndex, l_CurveIndex) = l_QuadrantPercentages(1).ToString("0.0%") : l_RowIndex += 1
                            p_Values(l_RowIndex, l_CurveIndex) = l_QuadrantPercentages(2).ToString("0.0%") : l_RowIndex += 1
                            p_Values(l_RowIndex, l_CurveIndex) = l_QuadrantPercentages(3).ToString("0.0%") : l_RowIndex += 1
                        Else
                            l_RowIndex += 6
                        End If
                    End If
                End If
            End With

            ' Advanced after each curve even if no values were written, so columns stay
            ' aligned with the headers.
            l_CurveIndex += 1

        Next

    End Sub

    'FillDataCache method
    '====================
    Public Overrides Sub FillDataCache(ByRef p_Values As String(,), ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)

        'Shouldn't be called for this type
        Throw New GraphingException("FillDataCache not supported in this InfoPanelView type.")

    End Sub

    'GetEnabledState property
    '========================
    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get
            ' The statistics tab is always enabled, even when it has no columns.
            GetEnabledState = True
        End Get
    End Property

    'AssociatedCurve method
    '======================
    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve

        'Make sure the specified column belongs to the tab
        If p_ColIndex < 0 Or p_ColIndex > m_CurvesToDisplay.Length - 1 Then
            ' An out-of-range column returns Nothing instead of raising an error.
            AssociatedCurve = Nothing
        Else
            AssociatedCurve = m_CurvesToDisplay(p_ColIndex)
        End If

    End Function

    'SortComparer method
    '===================
    Friend Overrides Function SortComparer(p_ColIndex As Integer, p_RowIndex1 As Integer, p_RowIndex2 As Integer, p_SortOrder As PalFieldSortOrder) As Integer

        'Shouldn't be called for this type
        Throw New GraphingException("SortComparer not supported in the InfoPanelTab type.")

    End Function
End Class
