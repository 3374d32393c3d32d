' Places a Graph in Excel, either as a native Excel chart or as an inserted EMF or BMP picture.
' ChartInExcel unpacks the options into ChartInExcelInternal. That method picks the destination
' workbook, sheet and anchor cell from the placement, sets up global state for the drawing, and in
' its Finally block always disposes that state and forces a collection. A native chart aimed at a
' specific cell with no data range is drawn in a hidden temporary workbook, then moved to the
' target by CutAndPositionExcelGraph. Pictures are rendered to a temp file and inserted by
' InsertImageFromGraphEngine. Any failure is rethrown wrapped in a PalException.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Friend Class PXGCreator

	Public Shared Function ChartInExcel(ByVal p_Context As AddinContext, ByVal p_PGGraph As Graph, ByVal p_ChartInExcelOptions As ChartInExcelOptions) As Object
		' No data location is passed from here, so the internal method always starts with
		' p_DataLocation as Nothing.
		Return ChartInExcelInternal(p_Context, p_PGGraph, p_ChartInExcelOptions.DisplayFormat, p_ChartInExcelOptions.Placement, p_ChartInExcelOptions.CustomLocation)
	End Function

	Private Shared Function ChartInExcelInternal(p_Context As AddinContext, ByVal p_PGGraph As Graph, ByVal p_ChartFormat As ChartInExcelDisplayFormat, ByVal p_ChartPlacement As ChartInExcelPlacement, Optional ByVal p_ChartLocation As Microsoft.Office.Interop.Excel.Range = Nothing, Optional ByVal p_DataLocation As Microsoft.Office.Interop.Excel.Range = Nothing) As Object

		Dim l_ExcelChart As Object = Nothing

		' The tornado flag is set only when the placement is NewWorkbook, so a tornado graph
		' placed anywhere else is handled by InitializeGlobalState like any other graph.
		Dim l_IsTornado As Boolean = (p_PGGraph.GraphType = GraphType.TornadoGraph Or p_PGGraph.GraphType = GraphType.TornadoMultiGraph) And p_ChartPlacement = ChartInExcelPlacement.NewWorkbook
		Dim l_IsNative As Boolean = p_ChartFormat = ChartInExcelDisplayFormat.ExcelNativeChart

		Try

			If p_ChartLocation IsNot Nothing Then
				' A multi-cell range is reduced to its top-left cell, so a range like B2:D5
				' becomes B2.
				p_ChartLocation = XLRange.Cell(p_ChartLocation, 1, 1)
			End If

			' SpecificCell with no cell falls back to a new workbook instead of failing.
			If p_ChartLocation Is Nothing And p_ChartPlacement = ChartInExcelPlacement.SpecificCell Then
				p_ChartPlacement = ChartInExcelPlacement.NewWorkbook
			End If

			InitializeGlobalState(p_Context, Not l_IsTornado, l_IsNative)

			Dim l_DestinationWorkbook As Microsoft.Office.Interop.Excel.Workbook
			Dim l_DestinationWorksheet As Microsoft.Office.Interop.Excel.Worksheet
			' NewWorkbook and ActiveWorkbook both anchor at A1 of a fresh sheet; ActiveWorkbook
			' appends that sheet after the last one. Any other value throws, and the outer Catch
			' then wraps it.
			Select Case p_ChartPlacement
				Case ChartInExcelPlacement.NewWorkbook
					l_DestinationWorkbook = XLWorkbook.Create(p_Context.ExcelApplication)
					l_DestinationWorksheet = l_DestinationWorkbook.Worksheets(1)
					p_ChartLocation = l_DestinationWorksheet.Cells(1, 1)
				Case ChartInExcelPlacement.ActiveWorkbook
					l_DestinationWorkbook = p_Context.ExcelApplication.ActiveWorkbook
					l_DestinationWorksheet = l_DestinationWorkbook.Worksheets.Add(After:=l_DestinationWorkbook.Worksheets(l_DestinationWorkbook.Worksheets.Count))
					p_ChartLocation = l_DestinationWorksheet.Cells(1, 1)
				Case ChartInExcelPlacement.SpecificCell
					l_DestinationWorkbook = XLRange.ParentWorkbook(p_ChartLocation)
					l_DestinationWorksheet = p_ChartLocation.Worksheet
				Case Else
					Throw New ArgumentOutOfRangeException("GraphPlacement")
			End Select

			If p_ChartFormat = ChartInExcelDisplayFormat.ExcelNativeChart Then
				Dim l_HiddenTempWorkbook As Boolean = False
				Dim l_TempWorkbook As Microsoft.Office.Interop.Excel.Workbook
				Dim l_TempWorksheet As Microsoft.Office.Interop.Excel.Worksheet, l_CurrentCellForGraph As Microsoft.Office.Interop.Excel.Range

				If p_ChartPlacement = ChartInExcelPlacement.SpecificCell Then
					If p_DataLocation Is Nothing Then
						' if we don't have a data range defined then we need to create a hidden temp workbook, draw the graph and copy the graph object back
						l_HiddenTempWorkbook = True
						l_TempWorkbook = XLWorkbook.Create(g_ExcelApplication)
						' The destination is reactivated after the temp workbook is created,
						' because CutAndPositionExcelGraph breaks links on whichever workbook is
						' active.
						l_DestinationWorkbook.Activate()
						If g_ExcelMajorVersion >= 15 Then
							l_TempWorkbook.Windows(1).Visible = False
						End If
						l_TempWorksheet = l_TempWorkbook.Worksheets(1)
						l_CurrentCellForGraph = l_TempWorksheet.Cells(1, 1)
					Else
						l_TempWorkbook = l_DestinationWorkbook
						l_TempWorksheet = l_DestinationWorksheet
						l_CurrentCellForGraph = p_ChartLocation
					End If
				Else
					l_TempWorkbook = l_DestinationWorkbook
					l_TempWorksheet = l_DestinationWorksheet
					l_CurrentCellForGraph = p_ChartLocation
				End If

				' The data defaults to A1 of the drawing sheet, so in the hidden case it stays in
				' the temp workbook, which is closed without saving.
				If p_DataLocation Is Nothing Then p_DataLocation = l_TempWorksheet.Cells(1, 1)
				Try
					l_ExcelChart = Risk_5_Entry.GraphInExcel(p_PGGraph, l_CurrentCellForGraph, p_DataLocation)
				Catch l_DrawException As Exception When l_HiddenTempWorkbook
					l_TempWorkbook.Close(False)
					Throw
				End Try
				If l_HiddenTempWorkbook Then
					' p_ChartLocation is set here, because the hidden path is reached only with
					' SpecificCell, which needs a cell.
					l_ExcelChart = CutAndPositionExcelGraph(l_TempWorkbook, p_ChartLocation.Cells(1, 1))
				End If
			Else
				' MetafilePicture selects EMF; every other non-native format produces a BMP.
				l_ExcelChart = InsertImageFromGraphEngine(p_PGGraph, p_ChartLocation.Cells(1, 1), p_ChartFormat = ChartInExcelDisplayFormat.MetafilePicture)
			End If

			XLRange.SetAsSelection(p_ChartLocation.Cells(1, 1), False)

		Catch l_Exception As Exception
			' Every failure, including a PalException raised by the helpers, is wrapped again with
			' the same message.
			Throw New PalException(l_Exception.Message, l_Exception)

		Finally
			DisposeGlobalState()
			GCUtil.CollectAndRunFinalizers()
		End Try

		Return l_ExcelChart

	End Function

	Private Shared Function InsertImageFromGraphEngine(p_Graph As Graph, ByVal p_CurrentCellForGraph As Microsoft.Office.Interop.Excel.Range, ByVal p_MetaFile As Boolean) As Object

		Dim result As Microsoft.Office.Interop.Excel.Shape = Nothing

		Dim l_Filename As String = String.Empty

		' Errors are ignored only around Kill, where a missing file is harmless.
		' Every call reuses one file name, so the previous image is deleted first.
		l_Filename = $"{CheckForAndMakeTempSubDirectory()}\GraphImageTemp{IIf(p_MetaFile, ".emf", ".bmp")}"
		On Error Resume Next
		Kill(l_Filename)
		On Error GoTo 0

		' The width and height are kept in pixels for rendering, then converted to points when the
		' picture is sized.
		Dim l_Width As Integer = p_Graph.LayoutRect.Width
		Dim l_Height As Integer = p_Graph.LayoutRect.Height

		p_Graph.SaveImageFile(l_Filename, If(p_MetaFile, ImageFileFormat.EMF, ImageFileFormat.BMP), l_Width, l_Height, False)

		' oh the puzzlement...why are these not the same?
		Dim POINTS_PER_INCH As Double = WindowAPI.LogicalPixelsPerInch(g_Context.ExcelHwnd).Width / 72
		Dim POINTS_PER_INCH_VERT As Double = WindowAPI.LogicalPixelsPerInch(g_Context.ExcelHwnd).Height / 72

		' The picture is embedded rather than linked (LinkToFile false, SaveWithDocument true), so
		' overwriting the temp file on the next call does not affect it.
		result = p_CurrentCellForGraph.Worksheet.Shapes.AddPicture(l_Filename, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, p_CurrentCellForGraph.Left, p_CurrentCellForGraph.Top, l_Width / POINTS_PER_INCH, l_Height / POINTS_PER_INCH_VERT)
		With result
			.Line.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
			.Line.Weight = 1.5
		End With

		On Error GoTo 0

		Return result

	End Function

	''' <summary>
	''' Returns a PXGraph folder under the system temp path and creates it if it is missing.
	''' </summary>
	Private Shared Function CheckForAndMakeTempSubDirectory() As String
		Dim l_Dir As String = String.Empty

		' Any error while building the path or creating the folder jumps to l_Exit, where a
		' nonzero Err.Number becomes a PalException.
		On Error GoTo l_Exit

		l_Dir = $"{System.IO.Path.GetTempPath}\PXGraph"
		If System.IO.Directory.Exists(l_Dir) = False Then
			MkDir(l_Dir)
		End If
l_Exit:
		If Err.Number <> 0 Then
			Throw New PalException("Could not find or create graphing temp directory")
		End If

		Return l_Dir
	End Function

	Private Shared Function CutAndPositionExcelGraph(ByVal p_SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_DestinationCell As Microsoft.Office.Interop.Excel.Range) As Object
		Dim result As Microsoft.Office.Interop.Excel.ChartObject = Nothing

		Dim l_DestinationWorksheet As Microsoft.Office.Interop.Excel.Worksheet = p_DestinationCell.Worksheet
		' cut and paste graph from temp workbook to actual workbook
		CType(CType(p_SourceWorkbook.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet).ChartObjects(1), Microsoft.Office.Interop.Excel.ChartObject).Cut()
		' Worksheet.Paste pastes at the current selection, so selecting the cell first sets where
		' the chart lands.
		XLRange.SetAsSelection(p_DestinationCell, False)
		l_DestinationWorksheet.Paste()

		' The pasted chart is taken to be the last entry in the sheet's ChartObjects collection.
		result = CType(l_DestinationWorksheet.ChartObjects(CType(l_DestinationWorksheet.ChartObjects, Microsoft.Office.Interop.Excel.ChartObjects).Count), Microsoft.Office.Interop.Excel.ChartObject)
		result.Placement = Microsoft.Office.Interop.Excel.XlPlacement.xlMove

		' Alerts are turned off so that BreakLink and Close run without prompts, then restored to
		' their earlier setting.
		Dim l_DisplayAlerts As Boolean = g_ExcelApplication.DisplayAlerts
		g_ExcelApplication.DisplayAlerts = False
		Try
			' the cut and paste operation may introduce external links so check and break them
			g_ExcelApplication.ActiveWorkbook.BreakLink(p_SourceWorkbook.Name, Microsoft.Office.Interop.Excel.XlLinkType.xlLinkTypeExcelLinks)
		Catch
			' happens if no links broken due to cut and paste
		End Try
		p_SourceWorkbook.Close(False)
		g_ExcelApplication.DisplayAlerts = l_DisplayAlerts

		Return result.Chart
	End Function

End Class
