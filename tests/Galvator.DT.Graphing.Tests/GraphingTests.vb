Imports System.Reflection

''' <summary>The graph library, initialized once for all tests (as a host does at start-up).</summary>
Friend Module Library
    ''' <summary>
    ''' The factory is built once per process, on the first read of Factory, and that first read
    ''' runs all set-up in order: the registry value, then library initialization, then factory
    ''' creation. In a 64-bit process the value is written under Wow6432Node; in a 32-bit process it
    ''' goes directly under Software.
    ''' </summary>
    Private ReadOnly s_Factory As New Lazy(Of COMSupport.Factory)(
        Function()
            ' The distribution library is found in Galvator's system directory: the test folder.
            Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\" & If(Environment.Is64BitProcess, "Wow6432Node\", "") & "Galvator",
                                              "System Directory", AppDomain.CurrentDomain.BaseDirectory)
            ' This runs after the registry value is written, so initialization finds the system
            ' directory that the comment above describes.
            GraphLibrary.InitializeLibrary()
            Return New GraphLibrary().CreateCOMFactory()
        End Function)

    ''' <summary>
    ''' Every helper and test gets graphs through this property. Whichever test reads it first pays
    ''' for the initialization, and later reads reuse the same factory.
    ''' </summary>
    Friend ReadOnly Property Factory As COMSupport.Factory
        Get
            Return s_Factory.Value
        End Get
    End Property

    ''' <summary>
    ''' An empty p_Serialization gives a graph with default settings. The serialization tests pass a
    ''' saved string here to rebuild a graph from it. The single curve is a normal distribution with
    ''' mean 100 and standard deviation 15.
    ''' </summary>
    Friend Function NormalGraph(Optional p_Serialization As String = "") As Graph
        Dim g As Graph = Factory.CreateGraph(GraphType.DistributionGraph, GraphUsage.Normal, LanguageID.English, p_Serialization)
        g.Curves.Add(CurveType.DistributionCurve, Factory.CreateDistributionDataSource_FromString("RiskNormal(100,15)"), "Sales")
        Return g
    End Function

    ''' <summary>
    ''' The two bars, Price (70 to 140) and Cost (92 to 106), are given to the graph as its
    ''' GlobalDataSource, not added as curves.
    ''' </summary>
    Friend Function TornadoGraph() As Graph
        Dim bars() As TornadoBarDefinition = {
            Factory.CreateTornadoBarDefinition("Price", 70, 140, "", "", TornadoBarShadingStyle.None),
            Factory.CreateTornadoBarDefinition("Cost", 92, 106, "", "", TornadoBarShadingStyle.None)}
        Dim g As Graph = Factory.CreateGraph(GraphType.TornadoGraph, GraphUsage.Normal, LanguageID.English, "")
        g.GlobalDataSource = Factory.CreateTornadoDataSource(bars, False, False)
        Return g
    End Function

    ''' <summary>Pixels of the image that are neither white nor grey: the drawn curves and bars.</summary>
    Friend Function ColouredPixels(p_File As String) As Integer
        ' Only every fourth pixel in each direction is sampled, so a 640 by 480 image gives 160 ×
        ' 120 = 19200 samples. The thresholds the tests use (more than 20, 100 or 500) count
        ' samples, not pixels.
        Using bmp As New Bitmap(p_File)
            Dim n As Integer
            For x As Integer = 0 To bmp.Width - 1 Step 4
                For y As Integer = 0 To bmp.Height - 1 Step 4
                    Dim c As Color = bmp.GetPixel(x, y)
                    ' R is converted to Integer so each difference is an Integer and can be
                    ' negative, instead of being a Byte subtraction that would overflow. White and
                    ' greys have R = G = B, so they never count. For example, (255, 0, 0) counts,
                    ' but a pale tint such as (220, 200, 200) does not, because both differences
                    ' are only 20.
                    If Math.Abs(CInt(c.R) - c.G) > 60 OrElse Math.Abs(CInt(c.R) - c.B) > 60 Then n += 1
                Next
            Next
            Return n
        End Using
    End Function
End Module

''' <summary>
''' These tests drive graphs as a host program would: saving images, right-click menus, modal
''' dialogs closed by timers, info panel texts and statistics rows.
''' </summary>
Public Class GraphingJobTests

    <Fact>
    Public Sub CallerSavesDistributionAndTornadoGraphsAsPng()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "graphing-tests")
        Directory.CreateDirectory(dir)
        ' Both graphs are created before the loop starts. Each is then disposed by the Using
        ' inside the loop once its checks are done.
        For Each g As Graph In {NormalGraph(), TornadoGraph()}
            Using g
                ' The file is named after the graph type, so the two graphs write separate images
                ' in the same folder.
                Dim file As String = Path.Combine(dir, g.GraphType.ToString() & ".png")
                g.SaveImageFile(file, ImageFileFormat.PNG, 640, 480, False)
                Assert.Equal("", g.ErrorText)
                Using bmp As New Bitmap(file)
                    Assert.Equal(New Size(640, 480), bmp.Size)
                End Using
                ' The image must have more than 500 coloured samples out of 19200, so a blank or
                ' axes-only image fails.
                Assert.True(ColouredPixels(file) > 500, g.GraphType.ToString() & " draws no curve or bars")
            End Using
        Next
    End Sub

    <Fact>
    Public Sub CallerDrawsScatterGraphWithItsCorrelations()
        ' y = x^3 over 1..20: every rank agrees (rank correlation 1), the values do not lie on a line (Pearson below 1).
        ' The last point has no y and is left out of the statistics.
        Dim data(1, 20) As Double
        ' The array has bounds (1, 20), which gives 21 columns. Columns 0 to 19 hold the points
        ' (1, 1) to (20, 8000), and column 20 is filled separately below.
        For i As Integer = 0 To 19
            data(0, i) = i + 1
            data(1, i) = (i + 1) ^ 3
        Next
        ' The extra point repeats x = 5 with a NaN y. The asserted coefficients hold only if this
        ' point is left out of the statistics.
        data(0, 20) = 5 : data(1, 20) = Double.NaN
        Dim source As ScatterDataSource = Factory.CreateScatterDataSource(data)
        Dim file As String = Path.Combine(Path.GetTempPath(), "graphing-tests", "scatter.png")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Using g As Graph = Factory.CreateGraph(GraphType.ScatterGraph, GraphUsage.Normal, LanguageID.English, "")
            g.Curves.Add(CurveType.ScatterCurve, source, "Sales vs Price")
            g.SaveImageFile(file, ImageFileFormat.PNG, 640, 480, False)
            Assert.Equal("", g.ErrorText)
        End Using
        Assert.True(ColouredPixels(file) > 20, "the scatter graph draws no points")
        ' Precision 5 rounds both values to five decimal places before comparing them.
        Assert.Equal(0.92205, source.PearsonCorrelationCoefficient, 5)
        Assert.Equal(1.0, source.RankCorrelationCoefficient, 9)
    End Sub

    <Fact>
    Public Sub HostControlRightClickMenuOpensOptionsDialog()
        ' The Using block disposes the control, then the form, then the graph. Showing the form
        ' and pumping messages gives the control a window before the simulated click.
        Using g As Graph = NormalGraph(), form As New Form With {.Size = New Size(700, 500)}, control As New GraphControl With {.Dock = DockStyle.Fill}
            form.Controls.Add(control)
            control.Graph = g
            form.Show()
            Application.DoEvents()
            ' A right click on the control asks the graph for its context menu.
            GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(
                control, {New MouseEventArgs(MouseButtons.Right, 1, 100, 100, 0)})
            ' Pumping messages again lets anything the right click posted run before the test
            ' builds its own menu.
            Application.DoEvents()

            ' The item is found by its internal name, GraphOptions, in a freshly built menu. It is
            ' not taken from any menu the click may have shown.
            Dim optionsItem As ContextMenuItem = g.CreateContextMenu(Nothing, False).FindItem("GraphOptions")
            Assert.NotNull(optionsItem)
            Dim tabs As New List(Of String)
            ' InvokeContextMenuCommand blocks inside the dialog's modal loop. That loop still
            ' dispatches WinForms timer ticks, so this timer is what closes the dialog. It stops
            ' itself on the first match so the dialog's tabs are collected only once, and setting
            ' DialogResult ends the modal loop.
            Dim closer As New Timer With {.Interval = 300}
            AddHandler closer.Tick,
                Sub()
                    ' The open forms are copied to a list first, because closing a form changes
                    ' Application.OpenForms during the loop.
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If f.GetType().Name = "OptionsDialog" Then
                            closer.Stop()
                            tabs.AddRange(Descendants(f).OfType(Of DevExpress.XtraTab.XtraTabPage).Select(Function(p) p.Text))
                            f.DialogResult = DialogResult.Cancel
                        End If
                    Next
                End Sub
            closer.Start()
            ' The call returns only after the timer has cancelled the dialog, so tabs is already
            ' filled when the assertions run.
            g.InvokeContextMenuCommand(optionsItem)
            closer.Dispose()
            Assert.Contains("Other", tabs)
            Assert.True(tabs.Count >= 4, String.Join(",", tabs))
        End Using
    End Sub

    <Fact>
    Public Sub TornadoOptionsDialogClosedWithOkAndTheProgramEndsCleanly()
        ' A program of its own (this assembly's Main) shows the dialog; at its end the runtime finalizes what it left,
        ' the dialog's fill style drop-downs among them, which clear their items there.
        Dim l_Exe As String = GetType(GraphingJobTests).Assembly.Location
        ' The test assembly is run under mono as a separate program, with its quoted path and the
        ' single argument that TestProgram.Main recognizes. Both output streams are redirected so
        ' they can be read here.
        Using l_Process As Process = Process.Start(New ProcessStartInfo("mono", """" & l_Exe & """ TornadoOptionsDialog") With {
                                                       .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            ' ReadToEnd on standard output returns only when the child process closes that stream,
            ' which normally happens at its exit.
            Dim l_Output As String = l_Process.StandardOutput.ReadToEnd()
            Dim l_Errors As String = l_Process.StandardError.ReadToEnd()
            ' The process gets up to 60 seconds; WaitForExit returns False if it is still running
            ' after that.
            Assert.True(l_Process.WaitForExit(60000))
            Assert.Equal("OK", l_Output.Trim())
            ' Exit code 0 means Main returned 0 and the process also ended without error. Standard
            ' error is passed as the failure message.
            Assert.True(l_Process.ExitCode = 0, l_Errors)
        End Using
    End Sub

    ''' <summary>A user's visit to the tornado graph's options dialog, closed with OK.</summary>
    Friend Shared Function TornadoOptionsDialogClosedWithOk() As DialogResult
        ' Setup matches the host-control tests, but with the tornado graph, and the timer accepts
        ' the dialog with OK instead of cancelling it.
        Using g As Graph = TornadoGraph(), form As New Form With {.Size = New Size(700, 500)}, control As New GraphControl With {.Dock = DockStyle.Fill}
            form.Controls.Add(control)
            control.Graph = g
            form.Show()
            Application.DoEvents()
            Using closer As New Timer With {.Interval = 300}
                AddHandler closer.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                            If f.GetType().Name = "OptionsDialog" Then
                                closer.Stop()
                                f.DialogResult = DialogResult.OK
                            End If
                        Next
                    End Sub
                closer.Start()
                ' The dialog's result is returned only after both Using blocks have disposed the
                ' timer, the control, the form and the graph.
                Return g.ShowOptionsDialog()
            End Using
        End Using
    End Function

    ''' <summary>The texts of each info panel view as the host control asks them: name, description, headers and cells.</summary>
    Private Shared Function InfoPanelTexts(p_Graph As Graph) As List(Of String)
        Dim l_Texts As New List(Of String)
        ' Each view is made the active view before it is read, and its grid is read in a fixed
        ' order: structure, row headers, column headers, then cells.
        For i As Integer = 0 To p_Graph.Legend.InfoPanelViewCount - 1
            Dim v As InfoPanelView = p_Graph.Legend(i)
            p_Graph.Legend.InfoPanelActiveView = v.InternalName
            v.BeginUpdate()
            Dim l_Rows, l_Columns As Integer, l_RowHeaders() As String = Nothing, l_Headers() As String = Nothing, l_Colors() As Integer = Nothing, l_Curves() As Integer = Nothing
            v.GetGridStructure(l_Rows, l_Columns)
            v.GetGridRowHeaders(l_RowHeaders)
            v.GetGridColumnHeaders(l_Headers, l_Colors, l_Curves)
            ' If the view has no rows, the upper bound is -1 and the array is simply empty. Any
            ' cell the view leaves unfilled stays Nothing.
            Dim l_Cells(l_Rows - 1, l_Columns - 1) As String
            ' Views that support cache filling fill rows 0 to l_Rows - 1 in one call; the others
            ' hand over their whole interior at once.
            If v.SupportsCacheFilling Then v.FillDataCache(l_Cells, 0, l_Rows) Else v.GetGridInteriorData(l_Cells)
            l_Texts.AddRange({v.DisplayName, v.DialogDescription})
            If l_RowHeaders IsNot Nothing Then l_Texts.AddRange(l_RowHeaders)
            If l_Headers IsNot Nothing Then l_Texts.AddRange(l_Headers)
            ' Cast flattens the two-dimensional array row by row, so the cells are added in
            ' reading order.
            l_Texts.AddRange(l_Cells.Cast(Of String)())
        Next
        Return l_Texts
    End Function

    ''' <summary>The captions of the context menu as shown: every item below the root but the dividers.</summary>
    Private Shared Sub AddMenuCaptions(p_Menu As ContextMenuItem, p_Texts As List(Of String))
        ' The menu is walked depth first, each caption before its submenu's captions. A divider is
        ' skipped together with anything below it.
        For Each l_Item As ContextMenuItem In p_Menu
            If l_Item.IsDivider Then Continue For
            p_Texts.Add(l_Item.Caption)
            If l_Item.IsParentMenu Then AddMenuCaptions(l_Item, p_Texts)
        Next
    End Sub

    ' The distribution and scatter graphs' info panel views (statistics, data) and their context menus, which list the views.
    <Fact>
    Public Sub InfoPanelAndContextMenuShowNoRawKeys()
        Dim data(1, 9) As Double
        For i As Integer = 0 To 9
            ' The ten points run from (1, 0) to (10, 18).
            data(0, i) = i + 1 : data(1, i) = 2 * i
        Next
        Dim l_Texts As New List(Of String)
        Using d As Graph = NormalGraph(), s As Graph = Factory.CreateGraph(GraphType.ScatterGraph, GraphUsage.Normal, LanguageID.English, "")
            s.Curves.Add(CurveType.ScatterCurve, Factory.CreateScatterDataSource(data), "Sales vs Price")
            For Each g As Graph In {d, s}
                ' Each graph is rendered once before its views and its menu are read.
                g.ConstructBitmap(New Size(640, 480), False).Dispose()
                l_Texts.AddRange(InfoPanelTexts(g))
                AddMenuCaptions(g.CreateContextMenu(Nothing, False), l_Texts)
            Next
        End Using
        Assert.Contains("Data", l_Texts)
        ' The pattern matches a name of word characters and dots inside angle brackets, such as
        ' "<Stats.Mean>", but not "a < b", because the space breaks it. Distinct keeps the failure
        ' message short when one key repeats. Nothing cells are excluded.
        Assert.Empty(l_Texts.Where(Function(t) t IsNot Nothing AndAlso Text.RegularExpressions.Regex.IsMatch(t, "<[\w\.]+>")).Distinct())
    End Sub

    ' The context menu and the options dialog it opens (caption, tabs, labels), with the value marker dialog that
    ' checking a value marker in the dialog's marker list asks for.
    <Fact>
    Public Sub ContextMenuOptionsAndMarkerDialogsShowNoKeyEchoes()
        Dim l_Texts As New List(Of String), l_Dialogs As New List(Of String)
        Using g As Graph = NormalGraph(), form As New Form With {.Size = New Size(700, 500)}, control As New GraphControl With {.Dock = DockStyle.Fill}
            form.Controls.Add(control)
            control.Graph = g
            form.Show()
            Application.DoEvents()
            Dim l_Menu As ContextMenuItem = g.CreateContextMenu(Nothing, False)
            AddMenuCaptions(l_Menu, l_Texts)
            ' Only menu captions that ShowsKey selects stay in l_Texts. The test passes only if
            ' nothing is left there after the dialogs have added what RawKeys returns.
            l_Texts = l_Texts.Where(AddressOf ShowsKey).ToList()
            ' Each dialog is closed by a timer of its own (a timer's tick does not fire again while it runs).
            Using closer As New Timer With {.Interval = 300}, markerCloser As New Timer With {.Interval = 300}
                ' The marker timer is started only from inside the options timer's tick, just
                ' before the check opens the marker dialog. It then ticks inside that dialog's
                ' modal loop while the options handler is blocked in SetItemChecked.
                AddHandler markerCloser.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "DistributionValueMarkerDefinitionDialog").ToList()
                            markerCloser.Stop()
                            l_Dialogs.Add(f.GetType().Name)
                            l_Texts.AddRange(RawKeys(f))
                            f.DialogResult = DialogResult.Cancel
                        Next
                    End Sub
                AddHandler closer.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "OptionsDialog").ToList()
                            closer.Stop()
                            l_Dialogs.Add(f.GetType().Name)
                            l_Texts.AddRange(RawKeys(f))
                            ' The value marker X1 has no value yet: checking it in the marker list opens its dialog.
                            Dim l_List = Descendants(f).OfType(Of DevExpress.XtraEditors.CheckedListBoxControl).Single(Function(c) c.Name = "MarkerList")
                            ' The X1 item is found by the InternalName of the MarkerDefinition
                            ' each list item holds. FindIndex gives -1 if there is no such item.
                            l_List.SelectedIndex = l_List.Items.Cast(Of DevExpress.XtraEditors.Controls.CheckedListBoxItem).ToList().FindIndex(Function(i) CType(i.Value, MarkerDefinition).InternalName = "X1")
                            markerCloser.Start()
                            ' Checking the item opens the marker dialog modally. This call returns
                            ' only after the marker timer has cancelled that dialog, and then the
                            ' options dialog is cancelled.
                            l_List.SetItemChecked(l_List.SelectedIndex, True)
                            f.DialogResult = DialogResult.Cancel
                        Next
                    End Sub
                closer.Start()
                g.InvokeContextMenuCommand(l_Menu.FindItem("GraphOptions"))
            End Using
        End Using
        ' The order is fixed: the options dialog is recorded before it checks the marker, and the
        ' marker dialog is recorded while that check is still running.
        Assert.Equal({"OptionsDialog", "DistributionValueMarkerDefinitionDialog"}, l_Dialogs)
        Assert.Empty(l_Texts)
    End Sub

    ' Hiding the delimiters takes their six rows (left and right X and P, and the differences) out of the statistics view.
    <Fact>
    Public Sub StatisticsViewDropsDelimiterRowsWhenDelimitersAreHidden()
        Using g As Graph = NormalGraph()
            ' As a host control with an info panel has it.
            g.Legend.InfoPanelEnabled = True
            g.Legend.InfoPanelActiveView = "Statistics"
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            ' The same view object is read before and after the delimiters are hidden.
            Dim v As InfoPanelView = g.Legend(g.Legend.InfoPanelActiveView)
            Dim l_Shown, l_Hidden, l_Columns As Integer
            ' The grid is read in the same sequence each time: render, HostControlUpdate,
            ' BeginUpdate, then GetGridStructure. Only the row count is compared.
            g.Legend.HostControlUpdate(200)
            v.BeginUpdate()
            v.GetGridStructure(l_Shown, l_Columns)
            g.Delimiters.Visible = False
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            g.Legend.HostControlUpdate(200)
            v.BeginUpdate()
            v.GetGridStructure(l_Hidden, l_Columns)
            Assert.Equal(l_Shown - 6, l_Hidden)
        End Using
    End Sub

    ''' <summary>
    ''' Controls are yielded depth first, each before its children. For example, a form holding a
    ''' panel with a button yields the panel, then the button.
    ''' </summary>
    Private Shared Iterator Function Descendants(p_Control As Control) As IEnumerable(Of Control)
        For Each c As Control In p_Control.Controls
            Yield c
            For Each d As Control In Descendants(c)
                Yield d
            Next
        Next
    End Function
End Class

Public Class AxisScalingTests

    ''' <summary>
    ''' The tick counts include both ends. 0 to 40 in steps of 5 gives 9 ticks. An empty range at 50
    ''' becomes 45 to 55 in steps of 1, which gives 11 ticks. -0.37 to 0.42 rounds out to -0.4 to
    ''' 0.5 in steps of 0.1, which gives 10 ticks.
    ''' </summary>
    <Theory>
    <InlineData(3.0, 40.0, 0.0, 40.0, 9)>
    <InlineData(50.0, 50.0, 45.0, 55.0, 11)>
    <InlineData(-0.37, 0.42, -0.4, 0.5, 10)>
    Public Sub NiceTickSpacingRoundsOutToNiceTicks(dataMin As Double, dataMax As Double, chartMin As Double, chartMax As Double, ticks As Integer)
        Dim min, max As Double, n As Integer
        GraphAxis.NiceTickSpacing(dataMin, dataMax, False, False, min, max, n)
        Assert.Equal(chartMin, min, 9)
        Assert.Equal(chartMax, max, 9)
        Assert.Equal(ticks, n)
    End Sub

    <Fact>
    Public Sub NiceTickSpacingRejectsReversedOrInfiniteRange()
        Dim min, max As Double, n As Integer
        ' A minimum above the maximum (5 to 1) and an infinite maximum must each raise
        ' ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() GraphAxis.NiceTickSpacing(5, 1, False, False, min, max, n))
        Assert.Throws(Of ArgumentException)(Sub() GraphAxis.NiceTickSpacing(0, Double.PositiveInfinity, False, False, min, max, n))
    End Sub

    ' A histogram maximum of zero or less cannot be shown on a log axis: the histogram goes back to automatic limits.
    <Fact>
    Public Sub LogScaledDistributionAxisDropsManualHistogramMaximumBelowZero()
        Using g As Graph = NormalGraph()
            Dim d As DistributionGraph = CType(g, DistributionGraph)
            g.XAxis.LogScale = True
            d.HistogramOptions.Maximum = -5
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            Assert.True(d.HistogramOptions.MaximumIsAutomatic)
        End Using
    End Sub

    <Fact>
    Public Sub LogScaledDistributionAxisStartsAtPowerOfTenAboveZero()
        Using g As Graph = NormalGraph()
            g.XAxis.LogScale = True
            g.ConstructBitmap(New Size(640, 480), False).Dispose()
            Assert.Equal("", g.ErrorText)
            ' A minimum that is a power of ten has a whole-number Log10. For example, 10 gives
            ' exactly 1, while 20 gives about 1.301 and fails the 1e-9 tolerance.
            Dim decade As Double = Math.Log10(g.XAxis.Minimum)
            Assert.True(g.XAxis.Minimum > 0 AndAlso Math.Abs(decade - Math.Round(decade)) < 0.000000001, g.XAxis.Minimum.ToString())
            Assert.True(g.XAxis.Maximum >= 100)
        End Using
    End Sub
End Class

Public Class SerializationTests

    <Fact>
    Public Sub SettingsSurviveRoundTrip()
        Dim text As String
        Using g As Graph = NormalGraph()
            g.Title.MainText = "Quarterly sales"
            CType(g, DistributionGraph).DistributionDisplayFormat = DistributionDisplayFormat.CumulativeAscending
            g.XAxis.DisplayGridLines = False
            text = g.SerializeToString()
        End Using
        ' A serialized graph starts with the prefix GF1_.
        Assert.StartsWith("GF1_", text)
        Using copy As Graph = Factory.CreateGraph(GraphType.DistributionGraph, GraphUsage.Normal, LanguageID.English, text)
            Assert.Equal("Quarterly sales", copy.Title.MainText)
            Assert.Equal(DistributionDisplayFormat.CumulativeAscending, CType(copy, DistributionGraph).DistributionDisplayFormat)
            Assert.False(copy.XAxis.DisplayGridLines)
            ' Serializing the rebuilt graph must give back the identical string, so the round trip
            ' neither loses nor adds settings.
            Assert.Equal(text, copy.SerializeToString())
        End Using
    End Sub

    <Fact>
    Public Sub CustomColouredCurveKeepsItsTagAfterRoundTrip()
        Dim text As String
        Using g As Graph = NormalGraph()
            g.Curves(0).Color = Color.Navy
            g.Curves(0).Tag = "Q1"
            text = g.SerializeToString()
        End Using
        Using copy As Graph = Factory.CreateGraph(GraphType.DistributionGraph, GraphUsage.Normal, LanguageID.English, text)
            ' The colours are compared as ARGB values, because Color equality also compares names,
            ' and the named Navy would not equal a colour rebuilt from its value.
            Assert.Equal(Color.Navy.ToArgb(), copy.Curves(0).Color.ToArgb())
            Assert.Equal("Q1", copy.Curves(0).Tag)
        End Using
    End Sub

    <Fact>
    Public Sub OtherGraphTypesStringIsRejected()
        Dim tornadoText As String
        Using t As Graph = TornadoGraph()
            tornadoText = t.SerializeToString()
        End Using
        ' ThrowsAny accepts any exception type: building a distribution graph from a tornado
        ' graph's string must fail in some way.
        Assert.ThrowsAny(Of Exception)(Function() Factory.CreateGraph(GraphType.DistributionGraph, GraphUsage.Normal, LanguageID.English, tornadoText))
    End Sub
End Class

''' <summary>Run as a program (mono Galvator.DT.Graphing.Tests.exe TornadoOptionsDialog) by the test that needs a program's end.</summary>
Friend Module TestProgram
    ''' <summary>
    ''' Main returns 0 only when the single argument TornadoOptionsDialog is given, after printing
    ''' the dialog's result (OK when the timer closes it). Any other arguments return 1.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        If args.Length = 1 AndAlso args(0) = "TornadoOptionsDialog" Then
            Console.WriteLine(GraphingJobTests.TornadoOptionsDialogClosedWithOk().ToString())
            Return 0
        End If
        Return 1
    End Function
End Module
