''' <summary>
''' Implements the "Data" info-panel view, which lists the raw x and y points of the graph's line
''' curves. Each curve contributes up to two columns, omitting any it suppresses.
''' DetermineRequiredUpdates turns panel dirt flags into update flags. PrepareForUpdate rebuilds the
''' cached curve list, the column-to-curve map and the row count. GetGridStructure,
''' GetGridColumnHeaders, FillDataCache and AssociatedCurve read those cached fields, so they
''' reflect the most recent PrepareForUpdate. Cell text is supplied a window of rows at a time
''' through FillDataCache; GetGridInteriorData throws.
''' </summary>
Public Class LineDataInfoPanelView
	Inherits InfoPanelView
	
	'///////////////////////////////////////////////////////////////////////////////
	
	Private m_CurvesToDisplay() As GraphCurve = New GraphCurve() {}
	''' <summary>
	''' This is the point count of the longest displayed source.
	''' </summary>
	Private m_NumRows As Integer
	Private m_NumColumns As Integer
	''' <summary>
	''' There is one entry per visible column, so a curve with both x and y shown appears twice in a
	''' row.
	''' </summary>
	Private m_AssociatedCurves() As GraphCurve = New GraphCurve() {}

	Friend Sub New(ByVal p_Graph As LineGraph, ByVal p_Index As Integer)
		MyBase.New(p_Graph, p_Index, "Data", True)
	End Sub

	#Region "InfoPanelView Overrides"

	Friend Overrides Function DetermineRequiredUpdates(ByVal p_PanelDirt As InfoPanelDirtyState) As InfoPanelRequiredUpdates
		Dim l_RequiredUpdates As InfoPanelRequiredUpdates = InfoPanelRequiredUpdates.None

		' A curve-collection change needs the full grid rebuilt. Through the ElseIf, it also
		' covers any interior-data flag set at the same time.
		If (p_PanelDirt And InfoPanelDirtyState.CurveCollectionChange) <> 0 Then
			l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.ColumnHeaders Or InfoPanelRequiredUpdates.InteriorData
		ElseIf (p_PanelDirt And InfoPanelDirtyState.InteriorDataChange) <> 0 Then
			' New or changed points keep the columns and only need the row count and cells
			' refreshed.
			l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.GridStructureAppended Or InfoPanelRequiredUpdates.InteriorData
		End If
		' Color and description changes affect only the column headers, and can combine with
		' either case above.
		If (p_PanelDirt And InfoPanelDirtyState.CurveColorChange) <> 0 Then l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
		If (p_PanelDirt And InfoPanelDirtyState.CurveDescriptionChange) <> 0 Then l_RequiredUpdates = l_RequiredUpdates Or InfoPanelRequiredUpdates.ColumnHeaders
		Return l_RequiredUpdates

	End Function

	Friend Overrides Sub PrepareForUpdate(ByVal p_RequiredUpdates As InfoPanelRequiredUpdates)

		' The array is sized for two columns per curve and then trimmed to the columns actually
		' used. For example, three curves with one y column suppressed fill 5 of 6 slots. With no
		' curves it trims to an empty array.
		If (p_RequiredUpdates And InfoPanelRequiredUpdates.GridStructure) <> 0 Then
			m_CurvesToDisplay = Me.DetermineCurvesToDisplay()

			m_NumColumns = 0
			ReDim m_AssociatedCurves(2 * m_CurvesToDisplay.Length - 1)
			Dim l_Curve As LineCurve
			For Each l_Curve In m_CurvesToDisplay
				If (l_Curve.InfoPanelXDataSuppressed = False) Then
					m_AssociatedCurves(m_NumColumns) = l_Curve
					m_NumColumns += 1
				End If
				If (l_Curve.InfoPanelYDataSuppressed = False) Then
					m_AssociatedCurves(m_NumColumns) = l_Curve
					m_NumColumns += 1
				End If
			Next
			ReDim Preserve m_AssociatedCurves(m_NumColumns - 1)
		End If

		' The row count is recomputed for both full and appended structure updates.
		If (p_RequiredUpdates And (InfoPanelRequiredUpdates.GridStructure Or InfoPanelRequiredUpdates.GridStructureAppended)) <> 0 Then
			m_NumRows = Me.DetermineRowCount
		End If

	End Sub

	Private Function DetermineCurvesToDisplay() As GraphCurve()
		Dim i As Integer
		Dim l_Curves() As GraphCurve = New GraphCurve() {}
		' Sized for every curve, then trimmed to those with a source and at least one unsuppressed
		' column. If none qualify, the trim to -1 leaves an empty array.
		ReDim l_Curves(Me.Graph.Curves.Count - 1)
		Dim l_LineCurve As LineCurve
		For Each l_LineCurve In Me.Graph.Curves
			If (l_LineCurve.DataSource Is Nothing = False) Then
				If (l_LineCurve.InfoPanelXDataSuppressed = False) Or (l_LineCurve.InfoPanelYDataSuppressed = False) Then
					l_Curves(i) = l_LineCurve
					i += 1
				End If
			End If
		Next
		ReDim Preserve l_Curves(i - 1)
		Return l_Curves
	End Function

	''' <summary>
	''' Shorter sources leave the trailing cells of their columns blank in FillDataCache.
	''' </summary>
	Private Function DetermineRowCount() As Integer
		Dim l_Source As LineDataSource
		Dim l_Result As Integer
		Dim l_LineCurve As LineCurve
		For Each l_LineCurve In m_CurvesToDisplay
			If (l_LineCurve.DataSource Is Nothing = False) Then
				l_Source = l_LineCurve.DataSource
				l_Result = Math.Max(l_Result, CInt(l_Source.NumDataPoints))
			End If
		Next
		Return l_Result
	End Function

	Public Overrides Sub GetGridStructure(ByRef p_NumRows As Integer, ByRef p_NumColumns As Integer)
		p_NumRows = m_NumRows
		p_NumColumns = m_NumColumns
	End Sub

	Public Overrides Function GetGridColumnHeaders(ByRef p_ColumnHeaders() As String, ByRef p_ColumnColors() As Integer, ByRef p_AssociatedCurves() As Integer) As Integer
		' Headers, colors and curve indices are built with the same order and suppression rules as
		' PrepareForUpdate, so index i lines up with the cached column map.
		ReDim p_ColumnHeaders(m_NumColumns - 1)
		ReDim p_ColumnColors(m_NumColumns - 1)
		ReDim p_AssociatedCurves(m_NumColumns - 1)
		Dim i As Integer
		Dim l_LineCurve As LineCurve
		For Each l_LineCurve In m_CurvesToDisplay
			If (l_LineCurve.InfoPanelXDataSuppressed = False) Then
				p_ColumnHeaders(i) = l_LineCurve.InfoPanelXLabel
				' An empty header color falls back to the curve's own color. Colors are passed as
				' COM RGB integers.
				If (l_LineCurve.InfoPanelXHeaderColor.IsEmpty = True) Then
					p_ColumnColors(i) = Core.ColorUtil.ColorToCOMRGBInteger(l_LineCurve.Color)
				Else
					p_ColumnColors(i) = Core.ColorUtil.ColorToCOMRGBInteger(l_LineCurve.InfoPanelXHeaderColor)
				End If
				p_AssociatedCurves(i) = l_LineCurve.Index
				i += 1
			End If
			If (l_LineCurve.InfoPanelYDataSuppressed = False) Then
				p_ColumnHeaders(i) = l_LineCurve.InfoPanelYLabel
				If (l_LineCurve.InfoPanelYHeaderColor.IsEmpty = True) Then
					p_ColumnColors(i) = Core.ColorUtil.ColorToCOMRGBInteger(l_LineCurve.Color)
				Else
					p_ColumnColors(i) = Core.ColorUtil.ColorToCOMRGBInteger(l_LineCurve.InfoPanelYHeaderColor)
				End If
				p_AssociatedCurves(i) = l_LineCurve.Index
				i += 1
			End If
		Next
		Return m_NumColumns
	End Function

	Public Overrides Function GetGridRowHeaders(ByRef p_RowHeaders() As String) As Integer
		' This view has no row headers.
		Return 0
	End Function

	Public Overrides Sub GetGridInteriorData(ByRef p_Values(,) As String)
		Throw New GraphingException("GetGridInteriorData not supported in the InfoPanelView type.")
	End Sub

	''' <summary>
	''' Fills p_Values with a window of rows indexed from zero relative to p_FirstRowIndex. The
	''' column order is the same as in the headers.
	''' </summary>
	Public Overrides Sub FillDataCache(ByRef p_Values(,) As String, ByVal p_FirstRowIndex As Integer, ByVal p_CacheSize As Integer)
		' With no rows, a start beyond the last row, or no columns, the buffer is left untouched.
		If (m_NumRows = 0) Then Return
		If (p_FirstRowIndex > m_NumRows - 1) Then Return
		If (m_NumColumns = 0) Then Return

		Dim l_SourceArray(,) As Double = Nothing
		Dim l_FinalRowToLoad As Integer = p_FirstRowIndex + p_CacheSize - 1
		' The window is clamped to the last row. For example, 100 rows, start 90 and cache 20 load
		' rows 90 to 99, which is 10 rows.
		If (l_FinalRowToLoad > m_NumRows - 1) Then l_FinalRowToLoad = m_NumRows - 1
		Dim l_NumRowsToLoad As Integer = l_FinalRowToLoad - p_FirstRowIndex + 1

		Dim l_ColumnIndex As Integer
		Dim l_Source As LineDataSource
		Dim l_SourceIndex As Integer
		Dim l_SourceLength As Integer
		Dim l_Curve As LineCurve
		Dim l_RowIndex As Integer
		Dim l_XDateScale As Boolean = Me.Graph.XAxis.DateScaling
		Dim l_YDateScale As Boolean = Me.Graph.YAxis.DateScaling
		For Each l_Curve In m_CurvesToDisplay
			l_Source = l_Curve.DataSource
			l_SourceArray = l_Source.DataArray
			' The data array holds x in row 0 and y in row 1. The second dimension is the point
			' count.
			l_SourceLength = l_SourceArray.GetLength(1)
			If (l_Curve.InfoPanelXDataSuppressed = False) Then
				For l_RowIndex = 0 To l_NumRowsToLoad - 1
					' Rows past the end of a shorter source are filled with empty strings.
					If (p_FirstRowIndex + l_RowIndex <= l_SourceLength - 1) Then
						' Each column is formatted in English, with date formatting when its own
						' axis is date-scaled.
						p_Values(l_RowIndex, l_ColumnIndex) = Core.FormatUtil.FormatSimpleValue(l_SourceArray(0, p_FirstRowIndex + l_RowIndex), l_XDateScale, Core.PalLanguageID.English, "")
					Else
						p_Values(l_RowIndex, l_ColumnIndex) = ""
					End If
				Next
				l_ColumnIndex += 1
			End If
			If (l_Curve.InfoPanelYDataSuppressed = False) Then
				For l_RowIndex = 0 To l_NumRowsToLoad - 1
					If (p_FirstRowIndex + l_RowIndex <= l_SourceLength - 1) Then
						p_Values(l_RowIndex, l_ColumnIndex) = Core.FormatUtil.FormatSimpleValue(l_SourceArray(1, p_FirstRowIndex + l_RowIndex), l_YDateScale, Core.PalLanguageID.English, "")
					Else
						p_Values(l_RowIndex, l_ColumnIndex) = ""
					End If
				Next
				l_ColumnIndex += 1
			End If
		Next
	End Sub

	Public Overrides ReadOnly Property GetEnabledState() As Boolean
		Get
			' The view is enabled in every case.
			Return True
		End Get
	End Property

	Public Overrides Function AssociatedCurve(ByVal p_ColIndex As Integer) As GraphCurve
		' Indices outside the cached column map return Nothing instead of throwing.
		If (p_ColIndex < 0) Or (p_ColIndex > m_AssociatedCurves.Length - 1) Then Return Nothing
		Return m_AssociatedCurves(p_ColIndex)
	End Function

	#End Region 'InfoPanelView Overrides

End Class
