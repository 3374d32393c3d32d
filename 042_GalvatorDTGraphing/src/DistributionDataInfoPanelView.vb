' Shows the sample values of each simulation-result curve in its own grid column, and the grid
' fetches rows on demand one window at a time. DetermineRequiredUpdates turns dirty flags into
' update flags. PrepareForUpdate then rebuilds the column list and row count from those flags. The
' grid reads its shape through GetGridStructure and GetGridColumnHeaders before asking
' FillDataCache for rows. m_SourceCurves fixes the column order for headers, cells and
' AssociatedCurve, so PrepareForUpdate must run before any of them reflects a curve change.
Imports Galvator.DT.Core

''' <summary>
''' The information panel containing minimal information for freq/dist graphs.
''' </summary>
Public Class DistributionDataInfoPanelView
    Inherits InfoPanelView

    Private m_FitInputComparisonMode As Boolean
    Private m_SourceCurves() As GraphCurve
    Private m_NumRows As Integer
    Private m_LastRowToIndicateMoreValues As Boolean

    ''' <summary>
    ''' Standard constructor.
    ''' </summary>
    Friend Sub New(ByVal p_Graph As DistributionGraph, ByVal p_Index As Integer)
        MyBase.New(p_Graph, p_Index, "Data", True)
        ' Starts with an empty array so Length is 0, and the grid reports zero columns until
        ' PrepareForUpdate first collects curves.
        ReDim m_SourceCurves(-1)
    End Sub

    ''' <summary>
    ''' A curve-collection change already forces a full rebuild, so the ElseIf skips the lighter
    ''' appended-structure case. Header flags are OR-ed on independently: CurveColorChange plus
    ''' InteriorDataChange yields GridStructureAppended, InteriorData and ColumnHeaders.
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

        ' Only a full structure rebuild re-collects curves, and an appended structure keeps the
        ' current columns. This step must come before the row count below, which reads
        ' m_SourceCurves.
        If ((p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> 0) Then
            m_SourceCurves = DetermineCurvesToDisplay()
        End If

        If ((p_RequiredUpdates And (InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.GridStructureAppended)) <> 0) Then
            m_NumRows = DetermineRowCount()
        End If

    End Sub

    ''' <summary>
    ''' Keeps, in collection order, the curves that are SimResultCurve and have a data source. With
    ''' no curve collection it returns an empty array.
    ''' </summary>
    Private Function DetermineCurvesToDisplay() As GraphCurve()
        If (Me.Graph.Curves Is Nothing) Then
            Return (New GraphCurve() {})
        End If

        ' Sized for every curve, then trimmed at the end to the number kept, so with none kept the
        ' result is an empty array.
        Dim l_FoundCurves() As GraphCurve = New GraphCurve((Me.Graph.Curves.Count - 1)) {}
        Dim l_FoundIndex As Integer
        For Each l_Curve As GraphCurve In Me.Graph.Curves
            ' Validate
            If ((l_Curve.DataSource Is Nothing) OrElse Not TypeOf l_Curve Is SimResultCurve) Then
                ' No data or not the type of curve to display
            Else
                l_FoundCurves(l_FoundIndex) = l_Curve
                l_FoundIndex += 1
            End If
        Next
        ReDim Preserve l_FoundCurves(l_FoundIndex - 1)

        Return l_FoundCurves
    End Function

    Private Function DetermineRowCount() As Integer

        ' No curves or valid data sources?
        If (m_SourceCurves.Length <= 0) Then
            Return 0
        End If

        ' Determine how many rows to allocate - the maximum number of
        ' elements in any of the data sources.
        Dim l_MaxSize As Integer
        ' The cast to SimResultCurve holds because DetermineCurvesToDisplay keeps only that type.
        For Each lCurve As SimResultCurve In m_SourceCurves
            If (Not lCurve.DataSource Is Nothing) Then
                Dim l_DataSource As SimResultDataSource = lCurve.DataSource
                ' The row count is the largest Total count over the curves, and shorter curves
                ' leave blank cells at the bottom. For example, totals of 500 and 800 give 800
                ' rows.
                l_MaxSize = System.Math.Max(l_MaxSize, l_DataSource(SimResultDataSource.SampleDataQueryType.Total))
            End If
        Next

        Return l_MaxSize
    End Function

    Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
        p_NumRows = m_NumRows
        p_NumColumns = m_SourceCurves.Length
    End Sub

    ''' <summary>
    ''' Fills three parallel arrays, one entry per column in m_SourceCurves order: the description,
    ''' the color as a COM RGB integer, and the curve's Index in the graph rather than its column
    ''' position. Returns the column count.
    ''' </summary>
    Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, _
                                                   ByRef p_ColumnColors() As Integer, _
                                                   ByRef p_AssociatedCurves() As Integer) As Integer
        Dim l_NumCols As Integer = m_SourceCurves.Length
        ReDim p_ColumnHeaders(l_NumCols - 1)
        ReDim p_ColumnColors(l_NumCols - 1)
        ReDim p_AssociatedCurves(l_NumCols - 1)
        Dim i As Integer
        For Each lCurve As GraphCurve In m_SourceCurves
            p_ColumnHeaders(i) = lCurve.Description
            p_ColumnColors(i) = ColorUtil.ColorToCOMRGBInteger(lCurve.Color, False)
            p_AssociatedCurves(i) = lCurve.Index
            i = i + 1
        Next

        Return l_NumCols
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
        Throw New GraphingException("GetGridInteriorData not supported in the InfoPanelTab type.")
    End Sub

    Public Overrides Sub FillDataCache(ByRef p_Values(,) As String, _
                                       ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)

        ' Fetch the data arrays and write the values into the output array
        Dim l_Data() As Double = Nothing
        Dim l_CurveIndex As Integer
        ' Leaves p_Values untouched when there are no rows or columns, or when the window starts
        ' past the last row.
        If (m_NumRows = 0) OrElse (p_FirstRowIndex > (m_NumRows - 1)) OrElse (m_SourceCurves.Length = 0) Then
            Exit Sub
        End If

        ' Clamps the window to the rows that exist. With 10 rows, first row 8 and cache size 5,
        ' the last row becomes 9 and l_NumRows is 2.
        Dim l_LastRow As Integer = p_FirstRowIndex + p_CacheSize - 1
        If (l_LastRow > (m_NumRows - 1)) Then
            l_LastRow = m_NumRows - 1
        End If
        Dim l_NumRows As Integer = l_LastRow - p_FirstRowIndex + 1

        Dim lCurve As SimResultCurve
        Dim l_DataSource As SimResultDataSource
        Dim l_DataLength, l_RowIndex As Integer
        Dim l_DateScaling As Boolean = (Me.Graph.XAxis.DateScaling)

        For Each lCurve In m_SourceCurves
            l_DataSource = lCurve.DataSource

            ' GetData returns values for the window starting at p_FirstRowIndex, so l_Data is
            ' indexed from 0 relative to that row. It may hold fewer than l_NumRows values for a
            ' shorter curve, and the remaining cells get empty strings.
            l_DataSource.GetData(p_FirstRowIndex, l_NumRows, l_Data)

            l_DataLength = l_Data.GetLength(0)

            For l_RowIndex = 0 To l_NumRows - 1
                If l_RowIndex <= l_DataLength - 1 Then
                    ' Fill with value.
                    p_Values(l_RowIndex, l_CurveIndex) = FormatUtil.FormatSampledDataValue(l_Data(l_RowIndex), l_DateScaling, Me.Graph.AppContext().Language)
                Else
                    ' Past end of data. Fill with empty string.
                    p_Values(l_RowIndex, l_CurveIndex) = ""
                End If
            Next l_RowIndex
            ' Column position follows m_SourceCurves order, matching the headers.
            l_CurveIndex += 1
        Next lCurve
    End Sub

    Public Overrides ReadOnly Property GetEnabledState() As Boolean
        Get
            ' Applies any pending updates first so the answer reflects the current curve set. The
            ' panel is enabled only when at least one curve qualifies.
            PrepareForUpdate(Me.m_UpdatesRequired)
            Return ((Not m_SourceCurves Is Nothing) AndAlso (m_SourceCurves.Length > 0))
        End Get
    End Property

    Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve
        ' Column index maps directly to m_SourceCurves, and out-of-range indexes give Nothing.
        If p_ColIndex < 0 Or p_ColIndex > m_SourceCurves.Length - 1 Then
            Return Nothing
        Else
            Return m_SourceCurves(p_ColIndex)
        End If
    End Function

    Friend Overrides Function SortComparer(ByVal p_ColIndex As Integer, _
                                           ByVal p_RowIndex1 As Integer, ByVal p_RowIndex2 As Integer, _
                                           ByVal p_SortOrder As CoreUI.PalFieldSortOrder) As Integer
        ' Sorting is not offered for this view.
        Throw New GraphingException("SortComparer not supported in the InfoPanelTab type.")
    End Function

End Class
