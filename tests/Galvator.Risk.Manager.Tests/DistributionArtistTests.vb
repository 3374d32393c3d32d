Imports Microsoft.Office.Interop.Excel
Imports Form = System.Windows.Forms.Form

Partial Public Class CommandTests

    ' Runs Distribution Artist on the selected cell. The window first asks for the new curve's options: p_Answer reads
    ' the options dialog, then OK keeps them. Gives the options dialog and the window, left open.
    Private Shared Function OpenedArtist(p_Answer As Action(Of Form)) As Form()
        Dim l_Options As Form = Nothing
        Using l_Timer As New Timer With {.Interval = 200}
            AddHandler l_Timer.Tick, Sub()
                                         Dim f = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.Modal)
                                         If f Is Nothing OrElse l_Options IsNot Nothing Then Return
                                         l_Options = f
                                         f.BeginInvoke(New Action(Sub()
                                                                      If f.GetType().Name <> "DistributionArtistOptionsDialog" Then f.Close() : Return
                                                                      p_Answer(f)
                                                                      f.AcceptButton.PerformClick()
                                                                  End Sub))
                                     End Sub
            l_Timer.Start()
            Command.Execute("RiskCommand_DistributionArtist", CommandSource.Ribbon)
            Dim l_Until = Now.AddSeconds(10)
            While (l_Options Is Nothing OrElse l_Options.Visible) AndAlso Now < l_Until
                System.Windows.Forms.Application.DoEvents()
            End While
        End Using
        Assert.Equal("DistributionArtistOptionsDialog", l_Options?.GetType().Name)
        Return {l_Options, System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Visible AndAlso f.GetType().Name = "DistributionArtistWindow")}
    End Function

    ' The graph's pixels in the blue of the curve's points.
    Private Shared Function BluePixels(p_Graph As Drawing.Bitmap) As Integer
        Dim l_Count = 0
        For x = 0 To p_Graph.Width - 1
            For y = 0 To p_Graph.Height - 1
                If p_Graph.GetPixel(x, y).ToArgb() = Drawing.Color.Blue.ToArgb() Then l_Count += 1
            Next
        Next
        Return l_Count
    End Function

    ' Draws a stroke across the graph with the mouse, as the user draws a curve.
    Private Shared Sub DrawStroke(p_Graph As PictureBox)
        Dim l_Mouse = Sub(p_Event As String, p_X As Integer, p_Y As Integer) GetType(System.Windows.Forms.Control).GetMethod(p_Event, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(p_Graph, {New MouseEventArgs(MouseButtons.Left, 1, p_X, p_Y, 0)})
        l_Mouse("OnMouseDown", p_Graph.Width \ 3, p_Graph.Height \ 2)
        l_Mouse("OnMouseMove", p_Graph.Width \ 2, p_Graph.Height \ 3)
        l_Mouse("OnMouseUp", p_Graph.Width * 2 \ 3, p_Graph.Height \ 2)
    End Sub

    ' On an empty cell the window opens on its empty graph over the options' range (its axes drawn in Excel's stand-in
    ' session); a stroke drawn across the graph becomes the curve, drawn with its points.
    <Fact>
    Public Sub DistributionArtistOpensOnAnEmptyCellAndDrawsTheCurveDrawnOnIt()
        Started()
        g_ExcelApplication.ActiveSheet.Range("C3").Select()
        Dim l_Forms = OpenedArtist(Sub(f) Return)
        Dim l_Graph = CType(Control(l_Forms(1), "BackgroundPictureBox"), PictureBox)
        Assert.Empty(RawKeys(l_Forms(0)).Concat(RawKeys(l_Forms(1))))
        Assert.Equal(0, BluePixels(l_Graph.Image))
        DrawStroke(l_Graph)
        Assert.True(BluePixels(l_Graph.Image) > 0)
        l_Forms(1).Close()
    End Sub

    ' Over a cell with a Risk function the window reads the function through the DTOOLS8 XLL's formula parser, which
    ' its stand-in does not serve; that is taken as no distribution, and the window opens as on an empty cell.
    <Fact>
    Public Sub DistributionArtistOverARiskFunctionOpensAsOnAnEmptyCellWithoutTheFormulaParser()
        Started()
        Dim l_Cell As Range = g_ExcelApplication.ActiveSheet.Range("D4")
        l_Cell.Formula = "=RiskNormal(10,1)"
        l_Cell.Select()
        Assert.IsType(Of EntryPointNotFoundException)(Record(Sub() Galvator.DT.XLUtil.Dtools.ResolveFormulaNet(l_Cell, l_Cell.Formula, True, True, False, False, True)))
        Dim l_Range As String = Nothing
        Dim l_Forms = OpenedArtist(Sub(f) l_Range = Control(f, "PalTextMinimum").Text & ".." & Control(f, "PalTextMaximum").Text)
        Assert.Equal("0..1", l_Range)
        l_Forms(1).Close()
    End Sub

    ' Write to Cell builds the drawn curve's RiskGeneral in FitLib, then asks FitLib for its text through a VB Declare
    ' ByRef String (AnsiBStr), which Mono cannot marshal: the failure is shown and the cell stays empty.
    <Fact>
    Public Sub DistributionArtistWriteToCellStopsAtTheFunctionTextMonoCannotMarshal()
        Started()
        g_ExcelApplication.ActiveSheet.Range("E5").Select()
        Dim l_Forms = OpenedArtist(Sub(f) Return)
        DrawStroke(CType(Control(l_Forms(1), "BackgroundPictureBox"), PictureBox))
        Dim l_Shown = Messages(Sub() CType(Control(l_Forms(1), "DXButtonWriteToCell"), IButtonControl).PerformClick(), l_Forms(1))
        Assert.Contains("marshalling conversion 35", l_Shown.Single())
        Assert.Equal("", g_ExcelApplication.ActiveSheet.Range("E5").Formula)
        l_Forms(1).Close()
    End Sub

    ' A CDF drawn, then a point added or removed: changed to a density curve, all the points it now has are scaled so that
    ' the largest is 1.
    <Fact>
    Public Sub DistributionArtistScalesEveryPointAfterAPointIsAddedOrRemoved()
        Started()
        g_ExcelApplication.ActiveSheet.Range("F6").Select()
        Dim l_Forms = OpenedArtist(Sub(f) Control(f, "PalEnumDistributionFormat").SelectedEnum = CInt(ArtistCurveFormat.Cumul))
        DrawStroke(CType(Control(l_Forms(1), "BackgroundPictureBox"), PictureBox))
        Dim l_Format = CType(l_Forms(1).GetType().GetField("ChangeDistributionFormatEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(l_Forms(1)), [Delegate])
        Dim l_Artist = l_Format.Target
        Dim l_Call = Function(p_Name As String, p_Args As Object()) l_Artist.GetType().GetMethod(p_Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Artist, p_Args)
        Dim l_Points = Function() CType(l_Artist.GetType().GetField("m_DataValues", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(l_Artist), Double(,))
        Dim l_Count = Function() CType(l_Forms(1), Galvator.Risk.MainUI.IDistributionArtistWindow).DialogConfiguration.NumberOfPoints
        For Each l_Edit In New Action() {Sub() l_Call("AddDataPoint", New Object() {(l_Points()(0, 0) + l_Points()(0, 1)) / 2, (l_Points()(1, 0) + l_Points()(1, 1)) / 2}), Sub() l_Call("RemoveDataPoint", New Object() {1})}
            l_Format.DynamicInvoke(ArtistCurveFormat.Cumul)
            l_Edit()
            Dim l_Cumulative = l_Points()
            l_Format.DynamicInvoke(ArtistCurveFormat.General)
            Dim l_Largest = Enumerable.Range(0, l_Count()).Max(Function(i) l_Cumulative(1, i))
            Assert.Equal(Enumerable.Range(0, l_Count()).Select(Function(i) l_Cumulative(1, i) / l_Largest), Enumerable.Range(0, l_Count()).Select(Function(i) l_Points()(1, i)))
        Next
        l_Forms(1).Close()
    End Sub

    ' A CDF's curve starts from its minimum end dot at 0 (a CCDF's at 1): a click on that dot picks the dot, which moves
    ' the bound alone, not the boundary line, which stretches every point with it.
    <Fact>
    Public Sub DistributionArtistClickOnTheMinimumEndDotOfACumulativeCurvePicksTheDot()
        Started()
        g_ExcelApplication.ActiveSheet.Range("G7").Select()
        Dim l_Forms = OpenedArtist(Sub(f) Control(f, "PalEnumDistributionFormat").SelectedEnum = CInt(ArtistCurveFormat.Cumul))
        DrawStroke(CType(Control(l_Forms(1), "BackgroundPictureBox"), PictureBox))
        Dim l_Format = CType(l_Forms(1).GetType().GetField("ChangeDistributionFormatEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(l_Forms(1)), [Delegate])
        Dim l_Artist = l_Format.Target
        Dim l_Call = Function(p_Name As String, p_Args As Object()) l_Artist.GetType().GetMethod(p_Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Artist, p_Args)
        Dim l_Configuration = CType(l_Forms(1), Galvator.Risk.MainUI.IDistributionArtistWindow).DialogConfiguration
        For Each l_Curve In {ArtistCurveFormat.Cumul, ArtistCurveFormat.CumulD}
            l_Format.DynamicInvoke(l_Curve)
            Dim l_Args As Object() = {CSng(l_Call("DataXToDrawingX", {l_Configuration.Minimum})), CSng(l_Call("DataYtoDrawingY", {If(l_Curve = ArtistCurveFormat.CumulD, 1.0, 0.0)})), False, Galvator.Risk.MainUI.DistributionArtistDialogConfiguration.SelectionMode.None, 0, 0}
            l_Call("Selection_Query", l_Args)
            Assert.Equal(Galvator.Risk.MainUI.DistributionArtistDialogConfiguration.SelectionMode.BoundaryPoint, CType(l_Args(3), Galvator.Risk.MainUI.DistributionArtistDialogConfiguration.SelectionMode))
        Next
        l_Forms(1).Close()
    End Sub

End Class
