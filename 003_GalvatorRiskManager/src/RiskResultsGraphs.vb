' Rebuilds simulation result graphs as pictures on worksheets. Update goes through each
' results-graph function reported by the native results, deletes any shape made earlier for that
' function's cell, and calls CreateRiskResultsGraph. That function renders the graph to a
' temporary bitmap at screen-pixel size and inserts it as a picture sized in points. A failure for
' one graph is logged and the loop continues. Creating a graph can activate another sheet, so
' Update reactivates the sheet that was active at the start.
Imports mssForms = Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports System.IO
Imports Galvator.DT.Graphing
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports System.Drawing
Imports ExcelDataTools = Galvator.DT.Simulation.Excel
Imports Galvator.DT.Core

Friend Class RiskResultsGraphs

    Public Shared Sub Update()

        Dim nResultsGraphs As Integer
        Dim ws As Excel.Worksheet
        Dim i As Integer
        Dim rgd As RiskResultsGraphDefinition
        Dim g As Excel.Shape

        '   If there are no simulation results
        '   then quit.

        If g_Context.SimulationResults Is Nothing Then Exit Sub

        ' Each index from 0 to Length - 1 is passed to RiskResultsGraphDefinition to build one
        ' graph.
        nResultsGraphs = g_Context.SimulationResults.NativeResults.RiskResultsGraphFuncs.Length

        g_DebugLog.WriteText("RiskResultsGraphs.Update - Num Graphs Found = " & CStr(nResultsGraphs), False)

        '   Get the start sheet before adding the charts
        ws = g_ExcelApplication.ActiveSheet

        For i = 0 To nResultsGraphs - 1
            Try
                rgd = New RiskResultsGraphDefinition(g_Context, i)

                '   Create the graph for the given range

                '   Delete existing graph
                Dim ci As Excel.Range = rgd.FunctionCell
                Dim cs As Excel.Worksheet
                cs = XLRange.ParentWorksheet(ci)
                Dim shapename As String

                shapename = cs.Name
                ' Names longer than 15 characters keep their first 11 and last 4 characters. For
                ' example, "QuarterlyRevenueModel" becomes "QuarterlyReodel".
                If shapename.Length > 15 Then
                    shapename = Left(shapename, 11) & Right(shapename, 4)
                End If

                ' The absolute R1C1 address makes the name stable. For cell B3 on Sheet1 it gives
                ' "RiskRGSheet1R3C2", so the next Update can find and delete this shape.
                shapename = "RiskRG" & shapename & ci.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlR1C1)

                ' A shape that does not exist yet, such as on the first run, throws here, and the
                ' exception is ignored.
                Try
                    cs.Shapes.Item(shapename).Delete()
                Catch ex As Exception
                End Try

                g = CreateRiskResultsGraph(rgd)
                g.Name = shapename

            Catch ex As Exception
                g_DebugLog.WriteText("RiskResultsGraphs.Update: Error = " _
                         & ex.Message, False)
            End Try
        Next i

        ' Creating a graph may activate the target sheet, so the original active sheet is
        ' restored.
        If Not g_ExcelApplication.ActiveSheet Is ws Then
            ws.Activate()
        End If

    End Sub

    ''' <summary>
    ''' The picture goes at the top-left cell of DestinationRange and matches its size in points.
    ''' Without a DestinationRange, it goes at the function cell at 400 by 300 points.
    ''' </summary>
    Public Shared Function CreateRiskResultsGraph _
                 (p_RiskResultsGraphDefinition As RiskResultsGraphDefinition) _
                            As Excel.Shape
        Dim gd As Graph
        Dim cell As Excel.Range
        Dim ws As Excel.Worksheet
        Dim resultsGraphSize As SizeF
        Dim ct As Excel.Pane
        Dim size As Drawing.Size
        Dim filename As String

        Dim xPointsToScreenPixels As Double
        Dim yPointsToScreenPixels As Double

        gd = p_RiskResultsGraphDefinition.MakeGraph

        If p_RiskResultsGraphDefinition.DestinationRange Is Nothing Then
            cell = p_RiskResultsGraphDefinition.FunctionCell
        Else
            cell = XLRange.Cell(p_RiskResultsGraphDefinition.DestinationRange, 1)
        End If

        ws = XLRange.ParentWorksheet(cell)

        If p_RiskResultsGraphDefinition.DestinationRange Is Nothing Then
            resultsGraphSize = New SizeF(400, 300)
        Else
            resultsGraphSize = New SizeF(CSng(p_RiskResultsGraphDefinition.DestinationRange.Width),
                                         CSng(p_RiskResultsGraphDefinition.DestinationRange.Height))
        End If
        If Not g_ExcelApplication.ActiveSheet Is ws Then
            ws.Activate()
        End If

        ' The pane of the workbook's first window supplies the conversion between points and
        ' screen pixels.
        ct = XLRange.ParentWorkbook(cell).Windows(1).Panes(1)

        ' The scale is measured over 1000 points to limit integer rounding. At 96 DPI and 100%
        ' zoom, 1000 points is about 1333 pixels, so 400 by 300 points renders as about 533 by 400
        ' pixels.
        xPointsToScreenPixels = (ct.PointsToScreenPixelsX(1000) - ct.PointsToScreenPixelsX(0)) / 1000.0
        yPointsToScreenPixels = (ct.PointsToScreenPixelsY(1000) - ct.PointsToScreenPixelsY(0)) / 1000.0

        size = New Drawing.Size _
          (CInt(resultsGraphSize.Width * xPointsToScreenPixels),
           CInt(resultsGraphSize.Height * yPointsToScreenPixels))

        '   Insert the histogram image
        CreateRiskResultsGraph = Nothing
        ' Every graph reuses the same temporary bitmap path, which is deleted after each
        ' insertion.
        filename = System.IO.Path.GetTempPath & "\GalvatorRiskResultGraph" & ".bmp"
        Try
            gd.SaveImageFile(filename,
                             ImageFileFormat.BMP,
                             size.Width, size.Height, False)
            ' The picture is embedded (not linked, saved with the document), so the temporary file
            ' can be deleted right away.
            CreateRiskResultsGraph = ws.Shapes.AddPicture _
                                  (filename, mssForms.MsoTriState.msoFalse,
             mssForms.MsoTriState.msoTrue,
             CSng(cell.Left),
             CSng(cell.Top),
             resultsGraphSize.Width,
             resultsGraphSize.Height)
        Catch ex As Exception
            Throw
        Finally
            ' Runs on both success and failure, so the temporary bitmap does not remain after the
            ' rethrow.
            File.Delete(filename)
        End Try

    End Function


End Class
