Imports System.IO
Imports Galvator.DT.Graphing

''' <summary>
''' A caller of the graph library: builds a distribution graph and a tornado graph from its own
''' numbers through the COM factory and saves each as a PNG file.
''' </summary>
Module Program

    Function Main(ByVal args() As String) As Integer
        Dim outDir As String = If(args.Length > 0, args(0), Environment.CurrentDirectory)
        Directory.CreateDirectory(outDir)

        ' The library loads the distribution library from Galvator's system directory: here.
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\" & If(Environment.Is64BitProcess, "Wow6432Node\", "") & "Galvator",
                                          "System Directory", AppDomain.CurrentDomain.BaseDirectory)
        GraphLibrary.InitializeLibrary()
        Try
            Dim factory As COMSupport.Factory = New GraphLibrary().CreateCOMFactory()

            ' A distribution graph of a normal distribution with mean 100 and standard deviation 15.
            Using dist As Graph = factory.CreateGraph(GraphType.DistributionGraph, GraphUsage.Normal, LanguageID.English, "")
                dist.Curves.Add(CurveType.DistributionCurve, factory.CreateDistributionDataSource_FromString("RiskNormal(100,15)"), "Sales")
                dist.Title.MainText = "Sales"
                dist.SaveImageFile(Path.Combine(outDir, "distribution.png"), ImageFileFormat.PNG, 640, 480, False)
            End Using

            ' A tornado graph: the low and high result for three inputs around a baseline of 100.
            Dim bars() As TornadoBarDefinition = {
                factory.CreateTornadoBarDefinition("Price", 70, 140, "", "", TornadoBarShadingStyle.None),
                factory.CreateTornadoBarDefinition("Volume", 85, 120, "", "", TornadoBarShadingStyle.None),
                factory.CreateTornadoBarDefinition("Cost", 92, 106, "", "", TornadoBarShadingStyle.None)}
            Using tornado As Graph = factory.CreateGraph(GraphType.TornadoGraph, GraphUsage.Normal, LanguageID.English, "")
                ' A tornado graph holds one fixed curve and takes its bars from the graph's data source.
                tornado.GlobalDataSource = factory.CreateTornadoDataSource(bars, False, False)
                CType(tornado.Curves(0), TornadoCurve).BaselineValue = 100
                tornado.SaveImageFile(Path.Combine(outDir, "tornado.png"), ImageFileFormat.PNG, 640, 480, False)
            End Using

            Console.WriteLine("Saved distribution.png and tornado.png to " & outDir)
            Return 0
        Finally
            GraphLibrary.FreeLibrary()
        End Try
    End Function

End Module
