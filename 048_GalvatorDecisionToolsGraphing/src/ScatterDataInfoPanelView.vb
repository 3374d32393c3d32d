Option Explicit On
Option Strict On
Option Compare Binary

Imports Galvator.DecisionTools.Core

''' <summary>
''' This panel lists, for each displayed curve, an X column and then a Y column, minus any that
''' are suppressed. PrepareForUpdate, GetGridColumnHeaders and FillDataCache must all walk the
''' curves in this same order.
''' </summary>
Public Class ScatterDataInfoPanelView
    Inherits InfoPanelView

    'basic layout:
    Private m_CurvesToDisplay As Collection
    Private m_NumRows As Integer, m_NumColumns As Integer

    'For a given column in the data grid, identifies the curve to which the values belong.  This is needed because the way a given data grid value is rendered depends on whether it belongs to a dynamic or a normal axis
    Private m_AssociatedCurves() As GraphCurve

    Friend Sub New(ByVal p_Graph As ScatterGraph, ByVal p_Index As Integer)
        MyBase.New(p_Graph, p_Index, "Data", True) ' don't localize
        ' This starts as an empty array, so AssociatedCurve returns Nothing before the first
        ' update.
        ReDim m_AssociatedCurves(-1)
    End Sub

    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates

        DetermineRequiredUpdates = InfoPanelRequiredUpdates.None
        'if the curve collection contents have changed, we will eventually need to recompute the number of rows afterwards:
        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> 0 Then
            ' A change to the curve collection rebuilds everything. This already covers
            ' interior data, so the ElseIf below is skipped.
            DetermineRequiredUpdates = DetermineRequiredUpdates _
              Or InfoPanelRequiredUpdates.GridStructure _
              Or InfoPanelRequiredUpdates.ColumnHeaders _
              Or InfoPanelRequiredUpdates.InteriorData
        ElseIf (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> 0 Then
            ' Changed data can only add rows, so the existing structure is extended rather
            ' than rebuilt.
            DetermineRequiredUpdates = DetermineRequiredUpdates _
              Or InfoPanelRequiredUpdates.GridStructureAppended _
              Or InfoPanelRequiredUpdates.InteriorData
        End If

        'if the title of a curve or the color of a curve have changed then it will
        'affect the column headers:
        If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> 0 Then DetermineRequiredUpdates = DetermineRequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
        If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> 0 Then DetermineRequiredUpdates = DetermineRequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders

    End Function

    ''' <summary>
    ''' m_CurvesToDisplay starts as Nothing, so the first call must request GridStructure.
    ''' </summary>
    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)

        'determine the list of curves to display:
        If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> 0 Then m_CurvesToDisplay = DetermineCurvesToDisplay()

        'determine the AssociatedCurves array:
        m_NumColumns = 0
        ' This sizes for the worst case of two columns per curve.
        ReDim m_AssociatedCurves(0 To 2 * m_CurvesToDisplay.Count - 1)
        Dim curCurve As ScatterCurve
        For Each curCurve In m_CurvesToDisplay
            'for each curve in the list of curves to display, get its data source and
            '1 separate column of data for X and Y data values:
            '================================================
            ' get X data 
            '================================
            If Not curCurve.InfoPanelXDataSuppressed Then
                ' The column index follows the X-then-Y order used by the headers and the data
                ' cache.
                m_AssociatedCurves.SetValue(curCurve, m_NumColumns)
                m_NumColumns += 1
            End If
            '================================================
            ' get Y data  
            '=================================
            If Not curCurve.InfoPanelYDataSuppressed Then
                m_AssociatedCurves.SetValue(curCurve, m_NumColumns)
                m_NumColumns += 1
            End If
        Next




        'redimension the AssociatedCurves array:

        ReDim Preserve m_AssociatedCurves(0 To m_NumColumns)

        'compute the number of rows in the grid:
        If (p_RequiredUpdates And (InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.GridStructureAppended)) <> 0 Then m_NumRows = DetermineRowCount()

    End Sub

    ''' <summary>
    ''' Curves without a data source, or with both columns suppressed, produce no columns and
    ''' are left out.
    ''' </summary>
    Private Function DetermineCurvesToDisplay() As Collection

        DetermineCurvesToDisplay = New Collection
        Dim curCurve As ScatterCurve
        For Each curCurve In Graph.Curves

            'include any curve which has data and at least one X or Y column that is not suppressed:
            If Not (curCurve.DataSource Is Nothing) _
            AndAlso (Not curCurve.InfoPanelXDataSuppressed Or Not curCurve.InfoPanelYDataSuppressed) Then
                DetermineCurvesToDisplay.Add(curCurve)
            End If
        Next

    End Function

    ''' <summary>
    ''' The row count is the longest curve's point count. Shorter curves show empty cells in the
    ''' rows beyond their data.
    ''' </summary>
    Private Function DetermineRowCount() As Integer
        DetermineRowCount = 0
        Dim curScatterDataSource As ScatterDataSource
        Dim curScatterCurve As ScatterCurve
        For Each curScatterCurve In m_CurvesToDisplay
            If Not (curScatterCurve.DataSource Is Nothing) Then
                'this is in fact a curve to display: get its data source and figure out how many data points it contains:
                curScatterDataSource = CType(curScatterCurve.DataSource, ScatterDataSource)
                DetermineRowCount = Math.Max(DetermineRowCount, CInt(curScatterDataSource.NumDataPoints()))
            End If
        Next
    End Function

    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        p_NumRows = m_NumRows
        p_NumColumns = m_NumColumns
    End Sub

    ''' <summary>
    ''' This returns the curve's Index for each column, not the curve object. With zero columns,
    ''' all three arrays are empty.
    ''' </summary>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, _
     ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves() As Integer) As Integer
        'redimension the output array:
        ReDim p_ColumnHeaders(0 To m_NumColumns - 1)
        ReDim p_ColumnColors(0 To m_NumColumns - 1)
        ReDim p_AssociatedCurves(0 To m_NumColumns - 1)

        Dim curColIndex As Integer
        Dim curScatterCurve As ScatterCurve
        For Each curScatterCurve In m_CurvesToDisplay

            'see if X and/or Y columns should be included for this Graph curve 
            If Not curScatterCurve.InfoPanelXDataSuppressed Then

                p_ColumnHeaders(curColIndex) = curScatterCurve.InfoPanelXLabel

                ' An empty header color falls back to the curve color.
                If curScatterCurve.InfoPanelXHeaderColor.IsEmpty Then
                    p_ColumnColors(curColIndex) = ColorUtil.ColorToCOMRGBInteger(curScatterCurve.Color)
                Else
                    p_ColumnColors(curColIndex) = ColorUtil.ColorToCOMRGBInteger(curScatterCurve.InfoPanelXHeaderColor)
                End If
                p_AssociatedCurves(curColIndex) = curScatterCurve.Index
                curColIndex += 1
            End If
            If Not curScatterCurve.InfoPanelYDataSuppressed Then
                p_ColumnHeaders(curColIndex) = curScatterCurve.InfoPanelYLabel
                If curScatterCurve.InfoPanelYHeaderColor.IsEmpty Then
                    p_ColumnColors(curColIndex) = ColorUtil.ColorToCOMRGBInteger(curScatterCurve.Color)
                Else
                    p_ColumnColors(curColIndex) = ColorUtil.ColorToCOMRGBInteger(curScatterCurve.InfoPanelYHeaderColor)
                End If
                p_AssociatedCurves(curColIndex) = curScatterCurve.Index
                curColIndex += 1
            End If

        Next

        Return m_NumColumns
    End Function

    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
        ' This panel has no row headers.
        Return 0
    End Function

    Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)
        Throw New GraphingException("GetGridInteriorData not supported in the InfoPanelView type.") ' don't localize
    End Sub

    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String, ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)

        ' There is nothing to fill when there are no rows or the requested start is past the
        ' last row.
        If (m_NumRows = 0) Then Exit Sub
        If (p_FirstRowIndex > m_NumRows - 1) Then Exit Sub


        If m_NumColumns = 0 Then Exit Sub  ' can't display anything if we don't have at least one X or Y axis

        ' find the real first and last rows to be displayed
        Dim lastRow As Integer
        Dim rowsWritten As Integer
        Dim localRow As Integer
        Dim curScatterDataSource As ScatterDataSource
        Dim localDataPoints(,) As Double = Nothing
        Dim localColumn As Integer
        Dim curScatterCurve As ScatterCurve

        ' The end row is clamped to the grid. For example, 50 rows, a first row of 40 and a
        ' cache size of 20 give rows 40 to 49, so 10 rows are written.
        lastRow = p_FirstRowIndex + p_CacheSize - 1
        If lastRow >= m_NumRows Then lastRow = m_NumRows - 1

        rowsWritten = lastRow - p_FirstRowIndex + 1

        Dim XDateScaling As Boolean = Me.Graph.XAxis.DateScaling
        Dim YDateScaling As Boolean = Me.Graph.YAxis.DateScaling
        Dim curScatterDataSourceNumPoints As Integer
        'write values to the output fields
        For Each curScatterCurve In m_CurvesToDisplay
            curScatterDataSource = CType(curScatterCurve.DataSource, ScatterDataSource)
            localDataPoints = curScatterDataSource.DataArray(False, False)
            curScatterDataSourceNumPoints = localDataPoints.GetLength(1)

            If Not curScatterCurve.InfoPanelXDataSuppressed Then
                For localRow = 0 To rowsWritten - 1
                    ' Rows past this curve's own data get an empty string.
                    If p_FirstRowIndex + localRow <= curScatterDataSourceNumPoints - 1 Then
                        ' Values are always formatted in English, with date formatting
                        ' following each axis's DateScaling.
                        p_Values(localRow, localColumn) = FormatUtil.FormatSimpleValue(localDataPoints(0, p_FirstRowIndex + localRow), XDateScaling, PalLanguageID.English, "")
                    Else
                        p_Values(localRow, localColumn) = ""
                    End If
                Next
                localColumn += 1
            End If
            If Not curScatterCurve.InfoPanelYDataSuppressed Then
                For localRow = 0 To rowsWritten - 1
                    If p_FirstRowIndex + localRow <= curScatterDataSourceNumPoints - 1 Then
                        p_Values(localRow, localColumn) = FormatUtil.FormatSimpleValue(localDataPoints(1, p_FirstRowIndex + localRow), YDateScaling, PalLanguageID.English, "")
                    Else
                        p_Values(localRow, localColumn) = ""
                    End If
                Next
                localColumn += 1
            End If


        Next

    End Sub

    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get

            ' Reading this property runs PrepareForUpdate, which can rebuild the column and
            ' row state.
            Me.PrepareForUpdate(m_UpdatesRequired)
            If m_CurvesToDisplay Is Nothing OrElse m_CurvesToDisplay.Count <= 0 Then
                Return False
            Else
                Return True
            End If

        End Get
    End Property

    ''' <summary>
    ''' The associated-curve array keeps one extra Nothing slot at index m_NumColumns, so that
    ''' index returns Nothing, as out-of-range indices do.
    ''' </summary>
    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve
        ' If column index is valid...
        If p_ColIndex >= 0 And p_ColIndex <= m_AssociatedCurves.Length - 1 Then
            Return m_AssociatedCurves(p_ColIndex)
        Else
            Return Nothing
        End If

    End Function

End Class
