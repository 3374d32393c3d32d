' Helpers for the report setup screens and report generation. They combine rendered DevExpress
' reports into one output report and, for Excel output, record sheet entries from each report's
' parameters. They turn report sub-type enums and sample-collection modes into localized strings,
' trim the percentile list and check selected Excel ranges against a per-report-type cell limit.
' They also build the tile galleries used to pick a report type and select a tile by its enum Tag.
' UpdateReportReferences fills the setup's input and output references, either for everything or
' for the chosen Excel ranges.
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.Risk.Main

Partial Public Class Utilities
    ''' <summary>
    ''' Call this once per generated report, passing the same startedReportsMerge variable each time
    ''' and starting it at False. The first call makes that report the merged output, and later
    ''' calls append their pages to it. p_DXOutputReport is ByRef because the first call replaces it
    ''' with p_DXReport.
    ''' </summary>
    Private Shared Sub AddReportToMainReport(ByRef p_DXOutputReport As DXOutputReport, ByVal p_ReportSetup As ReportSetup, ByVal p_DXReport As DXOutputReport, ByRef startedReportsMerge As Boolean)
        If (Not startedReportsMerge) Then
            ' The first report becomes the container itself, so its pages are not copied. Later
            ' reports are appended to this object through ModifyDocument.
            p_DXOutputReport = p_DXReport
            startedReportsMerge = True

            ' A report whose pages were already merged into it is not rendered again. Otherwise
            ' CreateDocument builds its pages so there is something to count and merge.
            If (Not p_DXReport.HasMergedPages) Then
                p_DXReport.CreateDocument()
            End If
        Else
            ' The incoming report must have its Pages built before they can be handed to AddPages
            ' below. Without this call an unrendered report would contribute no pages.
            If (Not p_DXReport.HasMergedPages) Then
                p_DXReport.CreateDocument()
            End If

            ' ModifyDocument lets the already-rendered output document take the new pages in
            ' place. On the first call this branch is skipped, so the output starts with the first
            ' report's own pages.
            Call p_DXOutputReport.ModifyDocument(Sub(module1) module1.AddPages(p_DXReport.Pages))
        End If

        ' Excel output needs an ExcelPages entry for each page of this report, so sheet metadata
        ' is read from the report's own parameters. Every report passed here must define all five
        ' of these parameters.
        If p_ReportSetup.ReportDestination = ReportDestinationType.Excel Then
            ' The sheet name parameter may hold several names separated by '|', one for each page
            ' position.
            Dim pagesIdentifier As String = p_DXReport.Parameters("ReportSheetName").Value.ToString()

            Dim landscape = CBool(p_DXReport.Parameters("ReportSheetOrientation").Value)
            Dim postDevEXUpdate = CBool(p_DXReport.Parameters("ReportRequiresPostDevExUpdate").Value)
            Dim simulationIdx = CInt(p_DXReport.Parameters("ReportSheetSimulationIndex").Value)
            Dim isOutputReport = CBool(p_DXReport.Parameters("IsOutputReport").Value)

            Dim excelPage As New ReportSetup.ExcelPage
            Dim excelPageIdx = 0
            ' With "Summary|Details" the array is {"Summary", "Details"}. A name without '|' gives
            ' a one-element array.
            Dim arrPagesIdentifier() = pagesIdentifier.Split("|"c)
            For Each pages As Object In p_DXReport.Pages
                ' With several names, the name is chosen by page position: for "A|B", pass 0 uses
                ' "A" and pass 1 uses "B". The report must not have more pages than names in this
                ' case. A single name is used on every pass.
                If arrPagesIdentifier.Count > 1 Then
                    excelPage.ExcelSheetName = arrPagesIdentifier(excelPageIdx)
                Else
                    excelPage.ExcelSheetName = arrPagesIdentifier(0)
                End If

                excelPage.ExcelSheetIsLandscape = landscape
                excelPage.RequirePostDevExUpdate = postDevEXUpdate
                excelPage.SimulationIndex = simulationIdx
                excelPage.IsOutputReport = isOutputReport
                ' These four fields are always set to False or -1 for entries added here; only the
                ' parameter-driven fields vary.
                excelPage.IsOptimizationReport = False
                excelPage.OptIsLogReport = False
                excelPage.OptIsEFResult = False
                excelPage.OptIDForEvLogReadRecordVB = -1

                ' p_ReportSetup.ExcelPages gets one Add for each page enumerated in
                ' p_DXReport.Pages.
                p_ReportSetup.ExcelPages.Add(excelPage)
                excelPageIdx += 1
            Next
        End If
    End Sub

#Region "Report Types"
    ''' <summary>
    ''' Maps an outputs report sub-type to its localized display name. Any value outside the six
    ''' handled cases throws ArgumentException.
    ''' </summary>
    Friend Shared Function ReportOutputsSubTypeToString(p_Context As ProductContext, p_ReportsOutputsSubType As ReportOutputsSubType) As String
        ' A Static local is initialized only on the first call. Every later call reuses this
        ' string server, even when a different p_Context is passed.
        Static stringTable As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_ReportOutputsSubType")

        ReportOutputsSubTypeToString = Nothing

        Select Case p_ReportsOutputsSubType
            Case ReportOutputsSubType.Graphs
                ReportOutputsSubTypeToString = stringTable.ResourceString("Graphs", Nothing, Nothing, Nothing)
            Case ReportOutputsSubType.Sensitivity
                ReportOutputsSubTypeToString = stringTable.ResourceString("Sensitivity", Nothing, Nothing, Nothing)
            Case ReportOutputsSubType.LegacyQR
                ' LegacyQR is shown under the "Compact" resource key, not under its enum name.
                ReportOutputsSubTypeToString = stringTable.ResourceString("Compact", Nothing, Nothing, Nothing)
            Case ReportOutputsSubType.OverlayOutputs
                ReportOutputsSubTypeToString = stringTable.ResourceString("OverlayOutputs", Nothing, Nothing, Nothing)
            Case ReportOutputsSubType.OverlaySimulations
                ReportOutputsSubTypeToString = stringTable.ResourceString("OverlaySimulations", Nothing, Nothing, Nothing)
            Case ReportOutputsSubType.SummaryTables
                ReportOutputsSubTypeToString = stringTable.ResourceString("SummaryTables", Nothing, Nothing, Nothing)
            Case Else
                Throw New ArgumentException("Unsupported report type: " & p_ReportsOutputsSubType, "ReportsOutputsSubType")
        End Select
    End Function

    ''' <summary>
    ''' Maps an inputs report sub-type to its localized name. GraphAndTable uses the "Distribution"
    ''' key, and unhandled values throw ArgumentException.
    ''' </summary>
    Friend Shared Function ReportInputsSubTypeToString(p_Context As ProductContext, p_ReportInputsSubType As ReportInputsSubType) As String
        ' Created once on the first call because the variable is Static; later contexts are
        ' ignored.
        Static stringTable As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_ReportInputsSubType")

        ReportInputsSubTypeToString = Nothing

        Select Case p_ReportInputsSubType
            Case ReportInputsSubType.Graphs
                ReportInputsSubTypeToString = stringTable.ResourceString("Graphs", Nothing, Nothing, Nothing)
            Case ReportInputsSubType.GraphAndTable
                ReportInputsSubTypeToString = stringTable.ResourceString("Distribution", Nothing, Nothing, Nothing)
            Case ReportInputsSubType.OverlayResults
                ReportInputsSubTypeToString = stringTable.ResourceString("OverlayResults", Nothing, Nothing, Nothing)
            Case ReportInputsSubType.OverlaySimulations
                ReportInputsSubTypeToString = stringTable.ResourceString("OverlaySimulations", Nothing, Nothing, Nothing)
            Case ReportInputsSubType.TimeSeries
                ReportInputsSubTypeToString = stringTable.ResourceString("TimeSeries", Nothing, Nothing, Nothing)
            Case Else
                Throw New ArgumentException("Unsupported report type: " & p_ReportInputsSubType, "ReportInputsSubType")
        End Select
    End Function

    ''' <summary>
    ''' Maps a summary sub-type to its localized name. The InputsOutputs values use the
    ''' "OutputsInputs" keys, with the words in the other order.
    ''' </summary>
    Friend Shared Function ReportSummarySubTypeToString(p_Context As ProductContext, p_ReportSummarySubType As ReportSummarySubType) As String
        Static stringTable As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_ReportSummarySubType")

        ReportSummarySubTypeToString = Nothing

        Select Case p_ReportSummarySubType
            Case ReportSummarySubType.InputsOutputs
                ReportSummarySubTypeToString = stringTable.ResourceString("OutputsInputs", Nothing, Nothing, Nothing)
            Case ReportSummarySubType.Outputs
                ReportSummarySubTypeToString = stringTable.ResourceString("Outputs", Nothing, Nothing, Nothing)
            Case ReportSummarySubType.Inputs
                ReportSummarySubTypeToString = stringTable.ResourceString("Inputs", Nothing, Nothing, Nothing)
            Case ReportSummarySubType.InputsOutputsTable
                ReportSummarySubTypeToString = stringTable.ResourceString("OutputsInputsTable", Nothing, Nothing, Nothing)
            Case Else
                Throw New ArgumentException("Unsupported report type: " & p_ReportSummarySubType, "ReportSummarySubType")
        End Select
    End Function

    ''' <summary>
    ''' Same mapping as the summary version but backed by the Reports_ReportDetailsSubType string
    ''' category. The resource keys again put Outputs before Inputs.
    ''' </summary>
    Friend Shared Function ReportDetailsSubTypeToString(p_Context As ProductContext, p_ReportSummarySubTypee As ReportDetailsSubType) As String
        Static stringTable As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_ReportDetailsSubType")

        ReportDetailsSubTypeToString = Nothing

        Select Case p_ReportSummarySubTypee
            Case ReportDetailsSubType.InputsOutputs
                ReportDetailsSubTypeToString = stringTable.ResourceString("OutputsInputs", Nothing, Nothing, Nothing)
            Case ReportDetailsSubType.Outputs
                ReportDetailsSubTypeToString = stringTable.ResourceString("Outputs", Nothing, Nothing, Nothing)
            Case ReportDetailsSubType.Inputs
                ReportDetailsSubTypeToString = stringTable.ResourceString("Inputs", Nothing, Nothing, Nothing)
            Case ReportDetailsSubType.InputsOutputsTable
                ReportDetailsSubTypeToString = stringTable.ResourceString("OutputsInputsTable", Nothing, Nothing, Nothing)
            Case Else
                Throw New ArgumentException("Unsupported report type: " & p_ReportSummarySubTypee, "ReportSummarySubTypee")
        End Select
    End Function

    ''' <summary>
    ''' Maps a sensitivity sub-type to its localized name, with resource keys equal to the enum
    ''' names. Unhandled values throw ArgumentException.
    ''' </summary>
    Friend Shared Function ReportSensitivitySubTypeToString(p_Context As ProductContext, p_ReportSensitivitiesSubTypeType As ReportSensitivitiesSubType) As String
        Static stringTable As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_ReportSensitivitiesSubType")

        ReportSensitivitySubTypeToString = Nothing

        Select Case p_ReportSensitivitiesSubTypeType
            Case ReportSensitivitiesSubType.Sensitivity
                ReportSensitivitySubTypeToString = stringTable.ResourceString("Sensitivity", Nothing, Nothing, Nothing)
            Case ReportSensitivitiesSubType.SensitivityAndGraph
                ReportSensitivitySubTypeToString = stringTable.ResourceString("SensitivityAndGraph", Nothing, Nothing, Nothing)
            Case ReportSensitivitiesSubType.SensitivityScatters
                ReportSensitivitySubTypeToString = stringTable.ResourceString("SensitivityScatters", Nothing, Nothing, Nothing)
            Case ReportSensitivitiesSubType.SensitivityScattersAndGraph
                ReportSensitivitySubTypeToString = stringTable.ResourceString("SensitivityScattersAndGraph", Nothing, Nothing, Nothing)
            Case Else
                Throw New ArgumentException("Unsupported report type: " & p_ReportSensitivitiesSubTypeType, "ReportSensitivitiesSubTypeType")
        End Select
    End Function

    ''' <summary>
    ''' Maps a scenarios sub-type to its localized name, with resource keys equal to the enum names.
    ''' </summary>
    Friend Shared Function ReportScenariosSubTypeToString(p_Context As ProductContext, p_ReportScenariosSubTypeType As ReportScenariosSubType) As String
        Static stringTable As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_ReportScenariosSubType")

        ReportScenariosSubTypeToString = Nothing

        Select Case p_ReportScenariosSubTypeType
            Case ReportScenariosSubType.Scenarios
                ReportScenariosSubTypeToString = stringTable.ResourceString("Scenarios", Nothing, Nothing, Nothing)
            Case ReportScenariosSubType.ScenariosAndGraph
                ReportScenariosSubTypeToString = stringTable.ResourceString("ScenariosAndGraph", Nothing, Nothing, Nothing)
            Case ReportScenariosSubType.ScenariosScatters
                ReportScenariosSubTypeToString = stringTable.ResourceString("ScenariosScatters", Nothing, Nothing, Nothing)
            Case ReportScenariosSubType.ScenariosScattersAndGraph
                ReportScenariosSubTypeToString = stringTable.ResourceString("ScenariosScattersAndGraph", Nothing, Nothing, Nothing)
            Case Else
                Throw New ArgumentException("Unsupported report type: " & p_ReportScenariosSubTypeType, "ReportScenariosSubTypeType")
        End Select
    End Function

    ''' <summary>
    ''' Maps a simulation-data sub-type to its localized name. Unlike the summary and details
    ''' mappings, the key here is "InputsOutputs" in enum order.
    ''' </summary>
    Friend Shared Function ReportSimulationDataSubTypeToString(p_Context As ProductContext, p_ReportSimulationDataSubTypeType As ReportSimulationDataSubType) As String
        Static stringTable As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_ReportSimulationDataSubType")

        ReportSimulationDataSubTypeToString = Nothing

        Select Case p_ReportSimulationDataSubTypeType
            Case ReportSimulationDataSubType.InputsOutputs
                ReportSimulationDataSubTypeToString = stringTable.ResourceString("InputsOutputs", Nothing, Nothing, Nothing)
            Case ReportSimulationDataSubType.Outputs
                ReportSimulationDataSubTypeToString = stringTable.ResourceString("Outputs", Nothing, Nothing, Nothing)
            Case ReportSimulationDataSubType.Inputs
                ReportSimulationDataSubTypeToString = stringTable.ResourceString("Inputs", Nothing, Nothing, Nothing)
            Case Else
                Throw New ArgumentException("Unsupported report type: " & p_ReportSimulationDataSubTypeType, "ReportSimulationDataSubType")
        End Select
    End Function

    ''' <summary>
    ''' Returns the localized label for how input samples are collected. Each handled case returns
    ''' directly, and any other mode throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function CollectionType(ByVal p_Context As RiskContext, ByVal p_Value As SaveInputSamplesMode) As String
        ' Static, so the string server from the first call's context serves all later calls.
        Static stringResource As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_CollectDistributionSamples")

        CollectionType = Nothing
        Select Case p_Value
            Case SaveInputSamplesMode.SaveAllSamples
                Return stringResource.ResourceString("All", Nothing, Nothing, Nothing)
            Case SaveInputSamplesMode.SaveCollectSamples
                Return stringResource.ResourceString("SaveCollect", Nothing, Nothing, Nothing)
            Case SaveInputSamplesMode.SaveNoSamples
                Return stringResource.ResourceString("SaveNone", Nothing, Nothing, Nothing)
            Case Else
                Throw New ArgumentOutOfRangeException("SaveInputSamplesMode")
        End Select
    End Function

    Friend Shared Sub GetReportPercentileList(p_Context As RiskContext, ByRef p_ReportPercentiles As List(Of Double))
        'Get list of percentiles from Preferences, getting percentiles from list
        'This spreads it out if more than 13 points in original list
        Dim currentPercentileList As New List(Of Double)
        ' The preference array is cloned before copying, so the list built here never shares
        ' storage with Preferences.Percentiles.
        currentPercentileList.AddRange(DirectCast(p_Context.Preferences.Percentiles.Clone(), Double()))
        p_ReportPercentiles = New List(Of Double)
        ' Lists longer than 13 are cut to exactly 13 values: the first six, the middle one and the
        ' last six. With 20 percentiles the kept indices are 0 to 5, 10 (20 \ 2) and 14 to 19.
        If (currentPercentileList.Count > 13) Then
            For index = 0 To 5
                p_ReportPercentiles.Add(currentPercentileList(index))
            Next index
            ' Integer division picks the upper middle for even counts. With 14 values this is
            ' index 7, and with 15 it is also index 7.
            Dim interval = currentPercentileList.Count \ 2
            p_ReportPercentiles.Add(currentPercentileList(interval))
            ' Counting down from 6 to 1 adds Count-6 through Count-1 in ascending order, so the
            ' result keeps the preference order.
            For index = 6 To 1 Step -1
                p_ReportPercentiles.Add(currentPercentileList(currentPercentileList.Count - index))
            Next
        Else
            ' Thirteen or fewer values are copied unchanged, including an empty list.
            For index = 0 To currentPercentileList.Count - 1
                p_ReportPercentiles.Add(currentPercentileList(index))
            Next index
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a range is selected and every area in it has between 1 and cellLimit
    ''' cells. On failure it sets Status on the ByRef range object and stops at the first bad area.
    ''' Status is left unchanged when validation passes.
    ''' </summary>
    Friend Shared Function ValidateReasonableRange(ByRef p_RangeObject As ReportRange, p_Context As ProductContext, p_ReportType As ReportType) As Boolean
        Dim cellLimit As Integer = GetInputsOutputsLimitForReportType(p_Context, p_ReportType)

        'If the Input/Output combo has been selected, doubles the cell limit
        'as it is almost same as both are combined into one.
        If p_RangeObject.SelectionType = SelectionInputOutputType.InputOutput Then
            ' An InputOutput selection is checked against twice the per-type limit; for example, a
            ' limit of 50 becomes 100 cells for each area.
            cellLimit *= 2
        End If

        ValidateReasonableRange = True
        ' No selection at all counts as NoCells rather than as a valid empty range.
        If (p_RangeObject.SelectedExcelRange Is Nothing) Then
            p_RangeObject.Status = ReportRangeStatus.NoCells
            ValidateReasonableRange = False
        Else
            For Each excelRange In p_RangeObject.SelectedExcelRange
                ' Each area in the selection is checked on its own, so two areas of 60 cells pass
                ' a limit of 100 even though together they hold 120.
                If (excelRange.Cells.Count > cellLimit) Then
                    p_RangeObject.Status = ReportRangeStatus.TooManyCells
                    ValidateReasonableRange = False

                    Exit For
                ElseIf excelRange.Cells.Count < 1 Then
                    p_RangeObject.Status = ReportRangeStatus.NoCells
                    ValidateReasonableRange = False

                    Exit For
                End If
            Next
        End If
    End Function
#End Region

#Region "SVG tile gallery"
    ''' <summary>
    ''' This function adds a tile to the xtileGallery (that scales better), if an SVG image is 
    ''' used as the Tile icon
    ''' </summary>  
    Friend Shared Sub AddSVGTileItem(p_TileGroup As DevExpress.XtraEditors.TileGroup, p_TileText As String, p_SVGImageName As String, ByRef p_TileTag As Object)
        ' The tile is added to the group and given its Tag before its element is styled. The Tag
        ' is what SelectTileItem later parses back into an enum value.
        Dim TagItem = New DevExpress.XtraEditors.TileItem

        Dim TagItemElement = New DevExpress.XtraEditors.TileItemElement
        TagItem.Elements.Add(TagItemElement)
        p_TileGroup.Items.Add(TagItem)
        ' p_TileTag's ToString must parse as the enum used with SelectTileItem for this group, or
        ' that lookup throws.
        TagItem.Tag = p_TileTag

        ' The resource name is built from the image name, so p_SVGImageName must match an .svg
        ' embedded in this assembly under the Galvator.Risk.Reporting prefix.
        Dim SvgImage As SvgImage = SvgImage.FromResources("Galvator.Risk.Reporting." & p_SVGImageName & ".svg", GetType(Utilities).Assembly)

        ' The SVG is fully colorized so it follows the skin palette, and it is drawn at 32 by 48
        ' above and to the left of centered text.
        With TagItemElement
            .Text = p_TileText
            .ImageOptions.SvgImage = SvgImage
            .ImageOptions.SvgImageSize = New Size(32, 48)
            .ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
            .ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.TopCenter
            .ImageToTextAlignment = DevExpress.XtraEditors.TileControlImageToTextAlignment.Left
            .TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter
            .ImageToTextIndent = 4
        End With

        ' Specify an item size. 
        TagItem.ItemSize = DevExpress.XtraEditors.TileItemSize.Wide

        ' Display the border regardless of a mouse pointer's position. 
        TagItem.BorderVisibility = DevExpress.XtraEditors.TileItemBorderVisibility.Always
    End Sub

    ''' <summary>
    ''' This function adds a tile to the xtileGallery, if a BitMap image is used as the Tile icon
    ''' </summary>  
    Friend Shared Sub AddTileItem(p_TileGroup As DevExpress.XtraEditors.TileGroup, p_TileText As String, p_TileImage As Image, ByRef p_TileTag As Object, p_ImageSize As Size)
        ' Bitmap version of AddSVGTileItem. It takes the image and its display size from the
        ' caller instead of loading an embedded SVG.
        Dim TagItem = New DevExpress.XtraEditors.TileItem

        Dim TagItemElement = New DevExpress.XtraEditors.TileItemElement
        TagItem.Elements.Add(TagItemElement)
        p_TileGroup.Items.Add(TagItem)
        ' Same Tag contract as the SVG tiles: SelectTileItem parses this value's ToString as an
        ' enum.
        TagItem.Tag = p_TileTag

        With TagItemElement
            .Text = p_TileText
            .Image = p_TileImage
            .ImageAlignment = DevExpress.XtraEditors.TileItemContentAlignment.TopCenter
            ' The caller's size is applied to the bitmap, unlike the fixed 32 by 48 used for SVG
            ' tiles.
            .ImageSize = p_ImageSize
            .ImageToTextAlignment = DevExpress.XtraEditors.TileControlImageToTextAlignment.Left
            .TextAlignment = DevExpress.XtraEditors.TileItemContentAlignment.MiddleCenter
            .ImageToTextIndent = 4
        End With

        ' Specify an item size. 
        TagItem.ItemSize = DevExpress.XtraEditors.TileItemSize.Wide

        ' Display the border regardless of a mouse pointer's position. 
        TagItem.BorderVisibility = DevExpress.XtraEditors.TileItemBorderVisibility.Always
    End Sub

    ''' <summary>
    ''' Selects the tileItem with the specified Tag
    ''' </summary>  
    Friend Shared Function SelectTileItem(Of T As Structure)(p_group As DevExpress.XtraEditors.TileGroup, tileType As T) As DevExpress.XtraEditors.TileItem
        'Select the item
        Dim tileItemRtn As DevExpress.XtraEditors.TileItem
        ' Returns the first tile whose Tag, parsed as T and turned back into a name, equals
        ' tileType's name. For example, a Tag of "Graphs" matches tileType Graphs. Parsing
        ' normalizes numeric or differently formatted Tag strings before the comparison.
        For Each tileItem As DevExpress.XtraEditors.TileItem In p_group.Items
            Dim itemTag As Object = tileItem.Tag
            ' Each tile's Tag must be non-null and parse as T, or this line throws before the
            ' remaining tiles are checked.
            If ParseEnumFromString(Of T)(itemTag.ToString()).ToString().CompareTo(tileType.ToString()) = 0 Then
                tileItemRtn = tileItem
                Return tileItemRtn
            End If
        Next tileItem
        ' When nothing matches, the group's first tile is returned. A group with no items throws
        ' here.
        tileItemRtn = p_group.Items(0)
        Return tileItemRtn
    End Function

    ''' <summary>
    ''' Parses an enum value from its string value 
    ''' </summary>  
    Friend Shared Function ParseEnumFromString(Of T As Structure)(ByVal value As String) As T
        ' Enum.Parse is case-sensitive here and also accepts numeric strings or comma-separated
        ' names for flag enums. An unknown name throws ArgumentException.
        Return DirectCast([Enum].Parse(GetType(T), value), T)
    End Function

#End Region

#Region "Reports Generation"
    ''' <summary>
    ''' Update reference values
    ''' </summary>  
    Public Shared Sub UpdateReportReferences(p_ReportSetup As ReportSetup, p_SelectionMode As ReportSelectionMode, p_RangeReference() As Microsoft.Office.Interop.Excel.Range, p_RiskContext As RiskContext, ByVal p_ReportType As ReportType)
        ' The same per-report-type limit used by ValidateReasonableRange is passed on, so the
        ' reference lists are built under the cap that validation enforces.
        Dim inputsOutputsLimit As Integer = GetInputsOutputsLimitForReportType(p_RiskContext, p_ReportType)

        ' In All mode the supplied ranges are ignored and the setup is filled from everything
        ' available, subject to the limit.
        If p_SelectionMode = ReportSelectionMode.All Then
            ' assert that everything is selected 
            Call SetListIfAllSelectedByVal(p_ReportSetup, inputsOutputsLimit, p_RiskContext)
        Else
            ' Range mode passes the setup's output and input reference lists and their counts into
            ' GetOutputsAndInputsForRange. These are built from the selected ranges against the
            ' current simulation results.
            Call GetOutputsAndInputsForRange(
                p_RangeReference,
                p_RiskContext.SimulationResults,
                p_ReportSetup.OutputResultsRef,
                p_ReportSetup.InputResultsRef,
                p_ReportSetup.NumberOfOutputs,
                p_ReportSetup.NumberOfInputs,
                inputsOutputsLimit,
                Nothing)
        End If
    End Sub

#End Region

End Class
