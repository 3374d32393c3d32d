' Lists the raw X and Y values of each line curve as grid columns, at most two per curve, and
' either side can be hidden by the curve's suppression flags. DetermineRequiredUpdates maps dirty
' flags to update flags. PrepareForUpdate rebuilds the curve list, the column-to-curve map and the
' row count. The grid then reads its shape and headers before pulling rows through FillDataCache.
' PrepareForUpdate, GetGridColumnHeaders and FillDataCache each walk m_CurvesToDisplay, emitting X
' before Y and skipping suppressed sides. They must stay in step for headers, cells and
' AssociatedCurve to line up.
Imports Galvator.DT.Core

''' <summary>
''' The information panel containing minimal information for X-Y line graph types.
''' </summary>
Public Class LineDataInfoPanelView
    Inherits InfoPanelView

    Private m_CurvesToDisplay() As GraphCurve
    Private m_NumRows As Integer
    Private m_NumColumns As Integer
    ''' <summary>
    ''' Maps each grid column to its curve, so a curve showing both X and Y appears twice in a row.
    ''' </summary>
    Private m_AssociatedCurves() As GraphCurve

    ''' <summary>
    ''' Standard constructor.
    ''' </summary>
    Friend Sub New(ByVal p_Graph As LineGraph, ByVal p_Index As Integer)
        MyBase.New(p_Graph, p_Index, "Data", True)
        ' Empty arrays let GetGridStructure and AssociatedCurve work before the first
        ' PrepareForUpdate.
        ReDim m_CurvesToDisplay(-1)
        ReDim m_AssociatedCurves(-1)
    End Sub

    ''' <summary>
    ''' A collection change already forces a full rebuild, so the ElseIf skips the appended case.
    ''' Color and description changes only add ColumnHeaders.
    ''' </summary>
    Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates

        Dim lUpdatesRequired As InfoPanelRequiredUpdates = InfoPanelRequiredUpdates.None

        ' Might need to rebuild the structure and values.
        If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> 0 Then
            ' Reset structure, recollect headers, reget entire contents
            lUpdatesRequired = lUpdatesRequired Or _
             InfoPanelRequiredUpdates.GridStructure Or _
             InfoPanelRequiredUpdates.ColumnHeaders Or _
             InfoPanelRequiredUpdates.InteriorData

        ElseIf (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> 0 Then
            ' Purge existing structure, extend, but don't newly collect column headers, get new data, 
            lUpdatesRequired = lUpdatesRequired Or _
               InfoPanelRequiredUpdates.GridStructureAppended Or _
               InfoPanelRequiredUpdates.InteriorData

        End If

        If ((p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> 0) Then
            lUpdatesRequired = lUpdatesRequired Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        If ((p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> 0) Then
            lUpdatesRequired = lUpdatesRequired Or InfoPanelRequiredUpdates.ColumnHeaders
        End If

        Return lUpdatesRequired
    End Function

    Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)

        ' Only a full structure rebuild recomputes curves and columns. An appended structure keeps
        ' the columns and only recounts rows below.
        If ((p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> 0) Then
            m_CurvesToDisplay = DetermineCurvesToDisplay()
            m_NumColumns = 0

            ' Build a list of associated curves for later look up into the grid
            ReDim m_AssociatedCurves(2 * m_CurvesToDisplay.Length - 1)
            For Each lCurve As LineCurve In m_CurvesToDisplay
                If Not lCurve.InfoPanelXDataSuppressed Then
                    m_AssociatedCurves(m_NumColumns) = lCurve
                    m_NumColumns += 1
                End If
                If Not lCurve.InfoPanelYDataSuppressed Then
                    m_AssociatedCurves(m_NumColumns) = lCurve
                    m_NumColumns += 1
                End If
            Next
            ReDim Preserve m_AssociatedCurves(m_NumColumns - 1)
        End If

        If ((p_RequiredUpdates And (InfoPanelRequiredUpdates.GridStructure Or _
                                    InfoPanelRequiredUpdates.GridStructureAppended)) <> 0) Then

            m_NumRows = DetermineRowCount()

        End If

    End Sub

    ''' <summary>
    ''' Keeps, in collection order, the curves that have a data source and at least one side not
    ''' suppressed. The array is sized for all curves and then trimmed, ending empty when none
    ''' qualify. Every curve in the collection is treated as a LineCurve.
    ''' </summary>
    Private Function DetermineCurvesToDisplay() As GraphCurve()
        Dim l_VisibleCurves() As GraphCurve = New GraphCurve() {}
        ReDim l_VisibleCurves(Me.Graph.Curves.Count - 1)
        Dim l_Index As Integer
        For Each lCurve As LineCurve In Me.Graph.Curves
            If Not lCurve.DataSource Is Nothing Then
                If (Not lCurve.InfoPanelXDataSuppressed Or Not lCurve.InfoPanelYDataSuppressed) Then
                    l_VisibleCurves(l_Index) = lCurve
                    l_Index += 1
                End If
            End If
        Next

        ReDim Preserve l_VisibleCurves(l_Index - 1)
        Return l_VisibleCurves
    End Function

    ''' <summary>
    ''' The row count is the largest NumDataPoints across the displayed curves, converted to
    ''' Integer. Shorter curves get blank cells below their data.
    ''' </summary>
    Private Function DetermineRowCount() As Integer
        Dim l_MaxSize As Integer

        For Each lCurve As LineCurve In m_CurvesToDisplay
            If Not lCurve.DataSource Is Nothing Then

                Dim l_DataSource As LineDataSource = lCurve.DataSource

                l_MaxSize = System.Math.Max(l_MaxSize, CInt(l_DataSource.NumDataPoints))

            End If
        Next

        Return l_MaxSize

    End Function

    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        p_NumRows = m_NumRows
        p_NumColumns = m_NumColumns
    End Sub

    ''' <summary>
    ''' Fills parallel arrays per column: the X or Y label, the header color as a COM RGB integer,
    ''' and the curve's Index in the graph. The header color is the side's own header color, or the
    ''' curve color when that is empty.
    ''' </summary>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, _
                                                   ByRef p_ColumnColors() As Integer, _
                                                   ByRef p_AssociatedCurves() As Integer) As Integer

        ReDim p_ColumnHeaders(m_NumColumns - 1)
        ReDim p_ColumnColors(m_NumColumns - 1)
        ReDim p_AssociatedCurves(m_NumColumns - 1)
        Dim l_ColIndex As Integer

        For Each lCurve As LineCurve In m_CurvesToDisplay

            If Not lCurve.InfoPanelXDataSuppressed Then
                p_ColumnHeaders(l_ColIndex) = lCurve.InfoPanelXLabel
                If lCurve.InfoPanelXHeaderColor.IsEmpty Then
                    p_ColumnColors(l_ColIndex) = ColorUtil.ColorToCOMRGBInteger(lCurve.Color, False)
                Else
                    p_ColumnColors(l_ColIndex) = ColorUtil.ColorToCOMRGBInteger(lCurve.InfoPanelXHeaderColor, False)
                End If
                p_AssociatedCurves(l_ColIndex) = lCurve.Index
                l_ColIndex = l_ColIndex + 1
            End If
            If Not lCurve.InfoPanelYDataSuppressed Then
                p_ColumnHeaders(l_ColIndex) = lCurve.InfoPanelYLabel
                If lCurve.InfoPanelYHeaderColor.IsEmpty Then
                    p_ColumnColors(l_ColIndex) = ColorUtil.ColorToCOMRGBInteger(lCurve.Color, False)
                Else
                    p_ColumnColors(l_ColIndex) = ColorUtil.ColorToCOMRGBInteger(lCurve.InfoPanelYHeaderColor, False)
                End If
                p_AssociatedCurves(l_ColIndex) = lCurve.Index
                l_ColIndex = l_ColIndex + 1
            End If
        Next

        Return m_NumColumns
    End Function

    ''' <summary>
    ''' No row headers are supplied.
    ''' </summary>
    Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Cell text is supplied only through FillDataCache.
    ''' </summary>
    Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)
        Throw New GraphingException("GetGridInteriorData not supported in the InfoPanelView type.")
    End Sub

    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String, _
                                       ByVal p_FirstRowIndex As Integer, _
                                       ByVal p_CacheSize As Integer)
        ' Fetch the data arrays and write the values into the output array

        Dim l_Data(,) As Double = Nothing
        Dim l_ColIndex As Integer
        ' Returns without touching p_Values when there is nothing to show or the window starts
        ' past the last row.
        If (m_NumRows = 0) OrElse (p_FirstRowIndex > (m_NumRows - 1)) OrElse (m_NumColumns = 0) Then
            Exit Sub
        End If

        ' Clamps the window. With 10 rows, first row 8 and cache size 5, rows 8 and 9 are filled
        ' and l_NumRows is 2.
        Dim l_LastRow As Integer = p_FirstRowIndex + p_CacheSize - 1
        If (l_LastRow > (m_NumRows - 1)) Then
            l_LastRow = m_NumRows - 1
        End If
        Dim l_NumRows As Integer = l_LastRow - p_FirstRowIndex + 1

        Dim lCurve As LineCurve
        Dim l_DataSource As LineDataSource
        Dim l_RowIndex, l_DataLength As Integer
        Dim l_DateScaling As Boolean = (Me.Graph.XAxis.DateScaling)
        Dim l_YDateScaling As Boolean = (Me.Graph.YAxis.DateScaling)

        For Each lCurve In m_CurvesToDisplay
            l_DataSource = lCurve.DataSource
            ' DataArray holds the whole curve, with first index 0 for X and 1 for Y. Its second
            ' dimension is the point count, so cells are read at p_FirstRowIndex plus the window
            ' offset.
            l_Data = l_DataSource.DataArray
            l_DataLength = l_Data.GetLength(1)
            If Not lCurve.InfoPanelXDataSuppressed Then
                For l_RowIndex = 0 To l_NumRows - 1
                    ' Points past this curve's length become empty strings. X values use the X
                    ' axis date scaling and are always formatted in English.
                    If p_FirstRowIndex + l_RowIndex <= l_DataLength - 1 Then
                        ' Fill with value.
                        p_Values(l_RowIndex, l_ColIndex) = FormatUtil.FormatSimpleValue(l_Data(0, p_FirstRowIndex + l_RowIndex), l_DateScaling, Galvator.DT.Core.Language.English, "", False, False)
                    Else
                        ' Past end of data. Fill with empty string.
                        p_Values(l_RowIndex, l_ColIndex) = ""
                    End If
                Next l_RowIndex
                l_ColIndex += 1
            End If
            If Not lCurve.InfoPanelYDataSuppressed Then
                For l_RowIndex = 0 To l_NumRows - 1
                    ' Y values use the Y axis date scaling, so a date-scaled Y axis shows dates
                    ' regardless of the X axis.
                    If p_FirstRowIndex + l_RowIndex <= l_DataLength - 1 Then
                        ' Fill with value.
                        p_Values(l_RowIndex, l_ColIndex) = FormatUtil.FormatSimpleValue(l_Data(1, p_FirstRowIndex + l_RowIndex), l_YDateScaling, Galvator.DT.Core.Language.English, "", False, False)
                    Else
                        ' Past end of data. Fill with empty string.
                        p_Values(l_RowIndex, l_ColIndex) = ""
                    End If
                Next l_RowIndex
                l_ColIndex += 1
            End If
        Next lCurve
    End Sub

    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get
            ' Always enabled, even when there are no columns.
            Return True
        End Get
    End Property

    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve
        ' Out-of-range column indexes return Nothing.
        If p_ColIndex < 0 Or p_ColIndex > m_AssociatedCurves.Length - 1 Then
            Return Nothing
        Else
            Return m_AssociatedCurves(p_ColIndex)
        End If
    End Function

    ''' <summary>
    ''' Sorting is not offered for this view.
    ''' </summary>
    Friend Overrides Function SortComparer(ByVal p_ColIndex As Integer, ByVal p_RowIndex1 As Integer, ByVal p_RowIndex2 As Integer, ByVal p_SortOrder As CoreUI.PalFieldSortOrder) As Integer
        Throw New GraphingException("SortComparer not supported in the InfoPanelTab type.")
    End Function
End Class
