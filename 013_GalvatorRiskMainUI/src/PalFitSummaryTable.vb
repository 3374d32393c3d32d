' Shows a collection of distribution fit results as a read-only vertical grid, with one record per
' valid fit and one row per reported quantity, and exports it to the clipboard, Word or Excel.
' InitializeControl stores the context and results, then calls UpdateControl, which sorts the
' results by the ranking statistic and builds the row tree through ApplyCustomizationsToGridView
' on the first call only. The rows hold no data. The CustomUnboundData handler fills each cell on
' demand by decoding the row's field name, and for generated rows its parent category name, back
' into the quantity to show. Row names that start with a pipe character mark group boundaries, and
' the Paint handler passes that same character to DrawRowSeparator.
Imports Galvator
Imports Galvator.Risk.Main
Imports Galvator.DT.Reporting
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraVerticalGrid.Rows
Imports DevExpress.XtraVerticalGrid.Events
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Repository

''' <summary>
''' The standard Galvator Fit Summary Table control
''' </summary>
''' <remarks></remarks>
Public Class PalFitSummaryTable
    Implements IFitSummaryTable

    ''' <summary>
    ''' Supplies the debug log, language, preferences, preferred percentiles and common strings used
    ''' throughout; it is set only in InitializeControl, so every other member depends on that call
    ''' having run first.
    ''' </summary>
    Private m_Context As RiskContext                                    'The risk context
    ''' <summary>
    ''' Shared between UpdateControl, which sorts it in place, and CustomUnboundData, which indexes
    ''' it by grid record; the record order shown is therefore the order left by the most recent
    ''' sort.
    ''' </summary>
    Private m_FitResults As FitResultCollection                         'The FitResult list
    ''' <summary>
    ''' Starts as the collection's default statistic. The binning row count is still taken from that
    ''' default, not from this value, so changing the ranking does not change the number of bin
    ''' rows.
    ''' </summary>
    Private m_FitRankingMethod As FitStatistic                          'The statistic used to rank the fit results
    Private m_PreventEvents As Boolean                                  'Prevent control executing on estuate due to control or property setting
    ''' <summary>
    ''' Created in InitializeControl and used for every caption and rank text, so
    ''' ApplyCustomizationsToGridView and CustomUnboundData need InitializeControl to have run
    ''' first.
    ''' </summary>
    Private m_StringServer As StringServer

    ''' <summary>
    ''' Initialise the control
    ''' </summary>
    ''' <param name="p_Context">The Risk Analysis context</param>
    ''' <param name="p_FitResults">The fit results</param>
    ''' <remarks></remarks>
    Public Sub InitializeControl(p_Context As RiskContext, p_FitResults As FitResultCollection) Implements IFitSummaryTable.InitializeControl
        ' The fields are assigned before UpdateControl is called because UpdateControl and the row
        ' builder read all four of them.
        m_Context = p_Context
        m_FitResults = p_FitResults
        m_FitRankingMethod = p_FitResults.DefaultFitStatistic
        m_StringServer = p_Context.CreateStringServer(DT.Core.LocalizedStringCategory.FittingBatchReport, "Fitting_BatchReport")
        Me.UpdateControl()
        ' Me.ParentForm must already be set at this point, so the control has to be placed on a
        ' form before it is initialised.
        AddHandler Me.ParentForm.Shown, AddressOf ParentFormShown
    End Sub

    ''' <summary>
    ''' Post load initialisation
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ParentFormShown(sender As Object, e As EventArgs)
        ' Detaching inside the handler makes it run once for each subscription made in
        ' InitializeControl.
        RemoveHandler Me.ParentForm.Shown, AddressOf ParentFormShown
    End Sub

    ''' <summary>
    ''' The available fit results
    ''' </summary>
    Public ReadOnly Property FitResults As FitResultCollection Implements IFitSummaryTable.FitResults
        Get
            Return m_FitResults
        End Get
    End Property

    ''' <summary>
    ''' The ranking method used to sort the fit results
    ''' </summary>
    Public Property FitRankingMethod As Main.FitStatistic Implements IFitSummaryTable.FitRankingMethod
        Set(value As Main.FitStatistic)
            ' Setting the same statistic returns early, so the collection is not re-sorted and the
            ' grid is not refreshed for nothing.
            If (value = m_FitRankingMethod) Then
                Exit Property
            End If
            m_FitRankingMethod = value
            ' Only the sort order and record count change here; the rows built on the first update
            ' are reused.
            Me.UpdateControl()
        End Set
        Get
            Return m_FitRankingMethod
        End Get
    End Property

    ''' <summary>
    ''' Generates the standard export menu (to the clipboard and Excel)
    ''' </summary>
    ''' <param name="p_Menu">The menu to add the standard export options to</param>
    ''' <param name="p_FirstItemBeginGroups">Set to true to group the first menu item in the section it is added to</param>
    ''' <remarks></remarks>
    Public Sub ConstructStandardExportMenu(p_Menu As DXPopupMenu, Optional p_FirstItemBeginGroups As Boolean = False)
        ' Five handlers are passed in order: two clipboard copies that differ only in the first
        ' flag given to CopyVGridControl, then Word, Excel HTML and native Excel reports. The
        ' optional p_FirstItemBeginGroups parameter is not forwarded.
        Utilities.ApplyDefaultsToExportMenu(m_Context, p_Menu,
                                            Sub(s As Object, ea As EventArgs)
                                                DXGridUtil.CopyVGridControl(Me.DXVGridControl, False, True)
                                            End Sub,
                                            Sub(s As Object, ea As EventArgs)
                                                DXGridUtil.CopyVGridControl(Me.DXVGridControl, True, True)
                                            End Sub,
                                            Sub(s As Object, ea As EventArgs)
                                                Me.GenerateReport(ReportDestinationType.Word)
                                            End Sub,
                                            Sub(s As Object, ea As EventArgs)
                                                Me.GenerateReport(ReportDestinationType.ExcelHTML)
                                            End Sub,
                                            Sub(s As Object, ea As EventArgs)
                                                Me.GenerateReport(ReportDestinationType.ExcelNative)
                                            End Sub, 2)
    End Sub

    ''' <summary>
    ''' Updates the control based on the current control values
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateControl()
        ' m_PreventEvents is reset to False in the Finally block, so a suppressed call is skipped
        ' once and the next call runs.
        If (m_PreventEvents) Then Exit Sub
        ' Tracks whether BeginDataUpdate has been called without a matching EndDataUpdate, so the
        ' Catch block closes the update only when it is still open.
        Dim l_UpdateBegun As Boolean = False
        Try
            ' Sorting comes first because CustomUnboundData maps grid record i directly to element
            ' i of this collection.
            m_FitResults.Sort(Me.FitRankingMethod, True)
            With Me.DXVGridControl
                .BeginDataUpdate()
                l_UpdateBegun = True
                ' The rows are built only while DataSource is Nothing, which is the first update.
                ' Later updates only re-sort and reset the record count. The next line
                ' dereferences DataSource as an UnboundSource; if it is not one, the Catch
                ' logs the exception.
                If (.DataSource Is Nothing) Then
                    ApplyCustomizationsToGridView(Me.DXVGridControl, m_FitResults)
                End If
                ' Only fits with ValidFit set are counted, so with 7 results of which 5 are valid
                ' the grid shows records 0 to 4 of the sorted collection.
                TryCast(.DataSource, UnboundSource).SetRowCount(m_FitResults.Where(Function(x) x.ValidFit).Count)
                .EndDataUpdate()
                l_UpdateBegun = False
                ' BestFit and RefreshDataSource run after EndDataUpdate, so column widths and cell
                ' values are computed against the finished row count.
                .BestFit()
                .RefreshDataSource()
            End With
        Catch ex As Exception
            ' Balances BeginDataUpdate when the failure happened between the two calls, so the
            ' grid is not left stuck in update mode.
            If (l_UpdateBegun) Then Me.DXVGridControl.EndDataUpdate()
            m_Context.DebugLog.WriteText("PalFitSummaryTable.UpdateControl: " & ex.ToString())
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds a report from the grid and sends it to the chosen destination, using the parent
    ''' form's caption as the report name. For native Excel output the user is first asked for the
    ''' workbook and colour scheme, and cancelling that dialog ends the method without generating
    ''' anything.
    ''' </summary>
    Public Sub GenerateReport(p_ReportType As ReportDestinationType)
        Dim l_Report As New Report(New DXReportObject)
        Dim l_Generate As Boolean = True
        l_Report.DevExReport.ReportOutput = p_ReportType
        l_Report.DevExReport.ReportName = Me.ParentForm.Text
        If (l_Report.DevExReport.ReportOutput = ReportDestinationType.ExcelNative) Then
            ' The dialog's result decides whether generation continues; the report's colour scheme
            ' and target workbook are passed to it.
            l_Generate = ExcelReportDestinationQueryDialog.QueryUser(m_Context, Me.ParentForm, l_Report.DevExReport.ColorScheme, l_Report.DevExReport.ReportWhichExcelWorkbook, True, -1)
        End If
        If (Not l_Generate) Then Exit Sub
        ' The selection is cleared before the grid is handed to GenerateVGridReport.
        Me.DXVGridControl.ClearSelection()
        l_Report.GenerateVGridReport(m_Context, Me.ParentForm, {Me.DXVGridControl})
        l_Report = Nothing
    End Sub

    ''' <summary>
    ''' Apply customizations to the grid view
    ''' </summary>
    ''' <param name="p_Grid">The grid control to customize</param>
    ''' <param name="p_FitResults">The fit results</param>
    ''' <remarks></remarks>
    Private Sub ApplyCustomizationsToGridView(ByRef p_Grid As VGridControl, p_FitResults As FitResultCollection)

        'Construct the dictionaries describing the rows to display
        Dim l_ConfidenceCaption As String = FormatUtil.FormatDistributedValue(p_FitResults.BootstrapConfidenceLevel, 0, NumberFormatCategory.Percentage, m_Context.Language, True, "$", False)
        ' Each tuple pairs a row's internal field name (Item1) with its localised caption (Item2).
        ' CustomUnboundData matches on Item1, so these names must stay in step with its Case
        ' labels.
        Dim l_BasicRowsDictionary() As Tuple(Of String, String) = {Tuple.Create(Of String, String)("Name", m_StringServer.ResourceString($"RowHeader_Name", Nothing, Nothing, Nothing)),
                                                                   Tuple.Create(Of String, String)("Graph", m_StringServer.ResourceString($"RowHeader_Graph", Nothing, Nothing, Nothing)),
                                                                   Tuple.Create(Of String, String)("Function", m_StringServer.ResourceString($"RowHeader_Function", Nothing, Nothing, Nothing)),
                                                                   Tuple.Create(Of String, String)("Method", m_StringServer.ResourceString($"RowHeader_Method", Nothing, Nothing, Nothing))}

        ' After the "Rank" prefix is removed, each name must parse as a FitStatistic member (AIC,
        ' BIC, AvLogL, ChiSq, KolmogorovSmirnov, AndersonDarling), or CustomUnboundData leaves the
        ' cell empty.
        Dim l_RankRowsDictionary() As Tuple(Of String, String) = {Tuple.Create(Of String, String)("RankAIC", m_StringServer.ResourceString($"RowHeader_RankAIC", Nothing, Nothing, Nothing)),
                                                                  Tuple.Create(Of String, String)("RankBIC", m_StringServer.ResourceString($"RowHeader_RankBIC", Nothing, Nothing, Nothing)),
                                                                  Tuple.Create(Of String, String)("RankAvLogL", m_StringServer.ResourceString($"RowHeader_RankAvLogL", Nothing, Nothing, Nothing)),
                                                                  Tuple.Create(Of String, String)("RankChiSq", m_StringServer.ResourceString($"RowHeader_RankChiSq", Nothing, Nothing, Nothing)),
                                                                  Tuple.Create(Of String, String)("RankKolmogorovSmirnov", m_StringServer.ResourceString($"RowHeader_RankKolmogorovSmirnov", Nothing, Nothing, Nothing)),
                                                                  Tuple.Create(Of String, String)("RankAndersonDarling", m_StringServer.ResourceString($"RowHeader_RankAndersonDarling", Nothing, Nothing, Nothing))}

        ' Names with {0} are formatted with the parameter index 1, 2 and so on. Captions fetched
        ' with "{0}" as their argument keep a placeholder that is filled with the same index
        ' later. The CI captions receive the confidence caption instead.
        Dim l_ParamsRowsDictionary() As Tuple(Of String, String) = {Tuple.Create(Of String, String)("NumEstParams", m_StringServer.ResourceString($"RowHeader_NumEstParams", Nothing, Nothing, Nothing)),
                                                                    Tuple.Create(Of String, String)("FittedParam{0}", m_StringServer.ResourceString($"RowHeader_FittedParamX", "{0}", Nothing, Nothing)),
                                                                    Tuple.Create(Of String, String)("FittedValue{0}", m_StringServer.ResourceString($"RowHeader_FittedValue", Nothing, Nothing, Nothing)),
                                                                    Tuple.Create(Of String, String)("CILowerLimit{0}", m_StringServer.ResourceString($"RowHeader_CILowerLimitX", l_ConfidenceCaption, Nothing, Nothing)),
                                                                    Tuple.Create(Of String, String)("CIUpperLimit{0}", m_StringServer.ResourceString($"RowHeader_CIUpperLimitX", l_ConfidenceCaption, Nothing, Nothing)),
                                                                    Tuple.Create(Of String, String)("CIWidth{0}", m_StringServer.ResourceString($"RowHeader_CIWidth", Nothing, Nothing, Nothing))}

        ' The field names must match DistributionStatistic member names, because CustomUnboundData
        ' parses them back with Enum.TryParse.
        Dim l_DistStatisticsDictionary() As Tuple(Of String, String) = {Tuple.Create(Of String, String)("Minimum", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Minimum, False)),
                                                                        Tuple.Create(Of String, String)("Maximum", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Maximum, False)),
                                                                        Tuple.Create(Of String, String)("Mean", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Mean, False)),
                                                                        Tuple.Create(Of String, String)("Mode", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Mode, False)),
                                                                        Tuple.Create(Of String, String)("Median", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Median, False)),
                                                                        Tuple.Create(Of String, String)("StdDeviation", EnumText.DistributionStatistic(m_Context, DistributionStatistic.StdDeviation, False)),
                                                                        Tuple.Create(Of String, String)("Skewness", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Skewness, False)),
                                                                        Tuple.Create(Of String, String)("Kurtosis", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Kurtosis, False))}

        ' Stripping "Criteria" must leave a FitStatistic name (AIC, BIC or AvLogL) for the value
        ' lookup to succeed.
        Dim l_CriteriaRowsDictionary() As Tuple(Of String, String) = {Tuple.Create(Of String, String)("CriteriaAIC", m_StringServer.ResourceString($"RowHeader_CriteriaAIC", Nothing, Nothing, Nothing)),
                                                                      Tuple.Create(Of String, String)("CriteriaBIC", m_StringServer.ResourceString($"RowHeader_CriteriaBIC", Nothing, Nothing, Nothing)),
                                                                      Tuple.Create(Of String, String)("CriteriaAvLogL", m_StringServer.ResourceString($"RowHeader_CriteriaAvLogL", Nothing, Nothing, Nothing))}

        ' Item1 becomes the name of a whole category row and the suffix of its test rows, and it
        ' must parse as a FitStatistic name, because CustomUnboundData reads it back from the
        ' parent row name.
        Dim l_TestTypesDictionary() As Tuple(Of String, String) = {Tuple.Create(Of String, String)("ChiSq", m_StringServer.ResourceString($"SectionHeader_ChiSq", Nothing, Nothing, Nothing)),
                                                                   Tuple.Create(Of String, String)("AndersonDarling", m_StringServer.ResourceString($"SectionHeader_AndersonDarling", Nothing, Nothing, Nothing)),
                                                                   Tuple.Create(Of String, String)("KolmogorovSmirnov", m_StringServer.ResourceString($"SectionHeader_KolmogorovSmirnov", Nothing, Nothing, Nothing))}

        ' Formatted with the test name rather than an index, giving names such as
        ' TestStatisticChiSq and TestPValueAndersonDarling.
        Dim l_TestRowsDictionary() As Tuple(Of String, String) = {Tuple.Create(Of String, String)("TestStatistic{0}", m_StringServer.ResourceString($"RowHeader_TestStatisticX", Nothing, Nothing, Nothing)),
                                                                  Tuple.Create(Of String, String)("TestPValue{0}", m_StringServer.ResourceString($"RowHeader_TestPValueX", Nothing, Nothing, Nothing))}

        ' After the category name "Binning" is removed, the remainder (for example Minimum3) is
        ' decoded by prefix and 1-based bin number in CustomUnboundData.
        Dim l_BinRowsDictionary() As Tuple(Of String, String) = {Tuple.Create(Of String, String)("BinningMinimum{0}", m_StringServer.ResourceString($"RowHeader_BinningMinimumX", "{0}", Nothing, Nothing)),
                                                                 Tuple.Create(Of String, String)("BinningMaximum{0}", m_StringServer.ResourceString($"RowHeader_BinningMaximumX", "{0}", Nothing, Nothing)),
                                                                 Tuple.Create(Of String, String)("BinningInput{0}", m_StringServer.ResourceString($"RowHeader_BinningInputX", "{0}", Nothing, Nothing)),
                                                                 Tuple.Create(Of String, String)("BinningFit{0}", m_StringServer.ResourceString($"RowHeader_BinningFitX", "{0}", Nothing, Nothing))}

        ' Appears only in the Ranking section caption; the record count itself is set in
        ' UpdateControl.
        Dim l_NumResults As Integer = p_FitResults.CountValid
        ' The largest parameter count over all results, so every fit gets the same rows. With
        ' counts 2, 3 and 2, three parameter groups of five rows are built after the single
        ' NumEstParams row.
        Dim l_NumEstParams As Integer = (From x In p_FitResults Select x.Parameters.Count).Max
        ' The bin count comes from the best fit under the default statistic. Fits with fewer bins
        ' get these rows anyway, and the lookup for them fails quietly in CustomUnboundData.
        Dim l_NumBins As Integer = p_FitResults.BestFit(p_FitResults.DefaultFitStatistic).ChiSqNumBins
        ' Percentile rows are listed in ascending order regardless of the order in the
        ' preferences.
        Dim l_PercentilesArray() As Double = (From l_PercentileZ In m_Context.PreferredPercentiles Order By l_PercentileZ).ToArray
        ' Reversing makes the critical value rows run from 0.75 down to 0.001 inside each test
        ' category.
        Dim l_CriticalLevelsArray = {0.001, 0.005, 0.01, 0.025, 0.05, 0.1, 0.15, 0.25, 0.5, 0.75}.Reverse

        'If bootstrapping is not enabled the caption should not refer to the number of resamples.
        Dim l_BootstrapConfidenceCaption As String = If(Not p_FitResults.BootstrapEnabled, m_StringServer.ResourceString($"MiscText_BootstrapDisabledNote", Nothing, Nothing, Nothing), m_StringServer.ResourceString($"MiscText_BootstrapEnabledNote", p_FitResults.BootstrapNumResamples.ToString("N0"), Nothing, Nothing))

        'Now construct the rows
        '#############################################################################################################################################

        'Basic. Must be displayed in a header to prevent a DXVGrid textinfo error.
        Dim l_NewVGridRows As New List(Of DevExpress.XtraVerticalGrid.Rows.EditorRow)
        ' These four rows sit at the top level, outside any category, and are added to the grid
        ' before all category rows.
        For Each l_BasicRowDictionary In l_BasicRowsDictionary
            Dim l_EditorRow As EditorRow = CreateNewEditorRow(l_BasicRowDictionary.Item1, l_BasicRowDictionary.Item2)
            With l_EditorRow
                Select Case l_BasicRowDictionary.Item1
                    Case "Name"
                        ' Pinning the Name row to the top keeps each fit's name visible while the
                        ' rest of the grid scrolls. Its centred text overrides the right alignment
                        ' set by CreateNewEditorRow.
                        .Fixed = FixedStyle.Top
                        With .Appearance
                            .Options.UseTextOptions = True
                            .TextOptions.HAlignment = HorzAlignment.Center
                        End With
                    Case "Graph"
                        .Fixed = FixedStyle.Top
                        ' The height is scaled by the grid's ScaleFactor so the thumbnail keeps
                        ' its size on high-DPI displays. CustomUnboundData renders the image at
                        ' RecordWidth by this height.
                        .Height = CInt(p_Grid.ScaleFactor.Height * 50)
                        ' This overrides the AllowSize = False set by CreateNewEditorRow, so only
                        ' the Graph row can be resized.
                        .OptionsRow.AllowSize = True
                        .Properties.RowEdit = New RepositoryItemPictureEdit
                End Select
            End With
            l_NewVGridRows.Add(l_EditorRow)
        Next

        ' The category caption includes the valid-fit count formatted with N0.
        Dim l_RankingCategoryRow As CategoryRow = CreateNewCategoryRow("Ranking", m_StringServer.ResourceString($"SectionHeader_Ranking", l_NumResults.ToString("N0"), Nothing, Nothing))
        With l_RankingCategoryRow
            For Each l_RankingTest In l_RankRowsDictionary
                Dim l_EditorRow As EditorRow = CreateNewEditorRow(l_RankingTest.Item1, l_RankingTest.Item2)
                .ChildRows.Add(l_EditorRow)
            Next
        End With
        Dim l_ParametersCategoryRow As CategoryRow = CreateNewCategoryRow("Parameters", String.Format("{0} - {1}", m_StringServer.ResourceString($"SectionHeader_Parameters", Nothing, Nothing, Nothing), l_BootstrapConfidenceCaption))
        With l_ParametersCategoryRow
            ' The parameter count row is added once. The loop below skips index 0 of the array and
            ' repeats the remaining five rows for each parameter index.
            Dim l_NumFittedEditorRow As EditorRow = CreateNewEditorRow(l_ParamsRowsDictionary(0).Item1, l_ParamsRowsDictionary(0).Item2)
            .ChildRows.Add(l_NumFittedEditorRow)
            For i As Integer = 1 To l_NumEstParams
                For j As Integer = 1 To l_ParamsRowsDictionary.Length - 1
                    Dim m As Tuple(Of String, String) = l_ParamsRowsDictionary(j)
                    ' Each FittedParam row is prefixed with a pipe, marking the start of a
                    ' parameter group for the separator drawing in the Paint handler.
                    ' CustomUnboundData trims the pipe before matching, so the prefix does not
                    ' affect the value lookup.
                    Dim l_RowName As String = If(m.Item1.StartsWith("FittedParam"), "|" & String.Format(m.Item1, i), String.Format(m.Item1, i))
                    ' For a caption with no {0} placeholder, String.Format returns the text
                    ' unchanged, so the CI captions keep their confidence wording.
                    Dim l_EditorRow As EditorRow = CreateNewEditorRow(l_RowName, String.Format(m.Item2, i))
                    .ChildRows.Add(l_EditorRow)
                Next
            Next
        End With
        Dim l_StatisticsCategoryRow As CategoryRow = CreateNewCategoryRow("Statistics", m_StringServer.ResourceString($"SectionHeader_Statistics", Nothing, Nothing, Nothing))
        With l_StatisticsCategoryRow
            For Each l_StatsRowDictionary In l_DistStatisticsDictionary
                Dim l_EditorRow As EditorRow = CreateNewEditorRow(l_StatsRowDictionary.Item1, l_StatsRowDictionary.Item2)
                .ChildRows.Add(l_EditorRow)
            Next
        End With
        Dim l_PercentilesCategoryRow As CategoryRow = CreateNewCategoryRow("Percentiles", m_StringServer.ResourceString($"SectionHeader_Percentiles", Nothing, Nothing, Nothing))
        With l_PercentilesCategoryRow
            For Each l_Percentile As Double In l_PercentilesArray
                ' The row name is the category name followed by this culture-dependent text, for
                ' example Percentiles0.05. CustomUnboundData removes "Percentiles" and parses the
                ' remainder back to the probability.
                Dim l_NameString As String = l_Percentile.ToString
                Dim l_CaptionString As String = FormatUtil.FormatPercentileLabel(l_Percentile, m_Context.Preferences.CumulativeDescendingPercentiles)
                ' .Name here is the category row's internal name "Percentiles", set by
                ' CreateNewCategoryRow, not its caption.
                Dim l_EditorRow As EditorRow = CreateNewEditorRow(.Name & l_NameString, l_CaptionString)
                .ChildRows.Add(l_EditorRow)
            Next
        End With
        Dim l_CriteriaCategoryRow As CategoryRow = CreateNewCategoryRow("Criteria", m_StringServer.ResourceString($"SectionHeader_Criteria", Nothing, Nothing, Nothing))
        With l_CriteriaCategoryRow
            For Each l_CriteriaRowDictionary In l_CriteriaRowsDictionary
                Dim l_EditorRow As EditorRow = CreateNewEditorRow(l_CriteriaRowDictionary.Item1, l_CriteriaRowDictionary.Item2)
                .ChildRows.Add(l_EditorRow)
            Next
        End With


        Dim l_BinningCategoryRow As CategoryRow = CreateNewCategoryRow("Binning", m_StringServer.ResourceString($"SectionHeader_Binning", Nothing, Nothing, Nothing))
        With l_BinningCategoryRow
            For i As Integer = 1 To l_NumBins
                For Each l_BinsRowDictionary In l_BinRowsDictionary
                    ' Every bin after the first gets a pipe prefix on its Minimum row, so a
                    ' separator is drawn between bins but not above the first one.
                    Dim l_RowName As String = If(i > 1 AndAlso l_BinsRowDictionary.Item1.StartsWith("BinningMinimum"),
                                                 "|" & String.Format(l_BinsRowDictionary.Item1, i), String.Format(l_BinsRowDictionary.Item1, i))
                    Dim l_EditorRow As EditorRow = CreateNewEditorRow(l_RowName, String.Format(l_BinsRowDictionary.Item2, i))
                    .ChildRows.Add(l_EditorRow)
                Next
            Next
        End With
        Dim l_TestCategoryRowList As New List(Of CategoryRow)
        For Each l_TestName In l_TestTypesDictionary
            ' The test name from Item1 becomes the category's internal name, which
            ' CustomUnboundData later reads through ParentRow.Name to tell which test a critical
            ' value row belongs to.
            Dim l_TestCategoryRow As CategoryRow = CreateNewCategoryRow(l_TestName.Item1, String.Format("{0} - {1}", l_TestName.Item2, l_BootstrapConfidenceCaption))
            With l_TestCategoryRow
                For Each l_TestRowDictionary In l_TestRowsDictionary
                    ' Produces names such as TestStatisticChiSq, which match the explicit Case
                    ' labels in CustomUnboundData.
                    Dim l_EditorRow As EditorRow = CreateNewEditorRow(String.Format(l_TestRowDictionary.Item1, l_TestName.Item1), l_TestRowDictionary.Item2)
                    .ChildRows.Add(l_EditorRow)
                Next
                For Each l_CriticalLevel In l_CriticalLevelsArray
                    ' Names such as ChiSq0.1 carry no explicit Case label, so they fall to Case
                    ' Else, where the parent name is removed and the numeric remainder is used as
                    ' the critical level.
                    Dim l_EditorRow As EditorRow = CreateNewEditorRow(.Name & l_CriticalLevel, m_StringServer.ResourceString($"RowHeader_CriticalValueX", l_CriticalLevel.ToString, Nothing, Nothing))
                    .ChildRows.Add(l_EditorRow)
                Next
            End With
            l_TestCategoryRowList.Add(l_TestCategoryRow)
        Next

        'Add the rows to the grid
        With p_Grid
            ' Grid defaults are applied before the grid-specific settings below, so those settings
            ' take precedence.
            Utilities.ApplyVGridControlDefaults(m_Context, p_Grid, False, 0, True, True)
            .Text = "Fit Results"
            ' RecordWidth also sets the width of the thumbnail rendered for the Graph row.
            .RecordWidth = 100
            .OptionsSelectionAndFocus.MultiSelectMode = MultiSelectMode.Row
            .ForceInitialize()
            ' Rows are cleared before the new ones are added, so this method replaces any existing
            ' rows rather than appending to them.
            .Rows.Clear()
            .Rows.AddRange(l_NewVGridRows.ToArray)
            ' The order here is the display order: the basic rows, then these six sections, then
            ' one section for each goodness-of-fit test.
            .Rows.AddRange({l_RankingCategoryRow, l_ParametersCategoryRow, l_StatisticsCategoryRow, l_PercentilesCategoryRow, l_CriteriaCategoryRow, l_BinningCategoryRow})
            .Rows.AddRange(l_TestCategoryRowList.ToArray)
        End With
    End Sub

    ''' <summary>
    ''' Creates a non-category row
    ''' </summary>
    ''' <param name="p_Name">The name of the row</param>
    ''' <param name="p_Caption">The caption to be displayed</param>
    ''' <returns>The newly created row</returns>
    ''' <remarks></remarks>
    Private Function CreateNewEditorRow(p_Name As String, p_Caption As String) As EditorRow
        ' The name passed to the constructor becomes the row's field name, which CustomUnboundData
        ' reads from e.RowProperties.FieldName to pick the value.
        Dim l_EditorRow As New EditorRow(p_Name)
        With l_EditorRow
            .Properties.Caption = p_Caption
            .Properties.AllowEdit = False
            .OptionsRow.AllowSize = False
            .OptionsRow.AllowFocus = True
            ' An unbound Object type lets each cell hold a string, a number or an image, filled by
            ' CustomUnboundData instead of a bound data source.
            .Properties.UnboundType = UnboundColumnType.Object
            .Appearance.Options.UseTextOptions = True
            .Appearance.TextOptions.HAlignment = HorzAlignment.Far
        End With
        Return l_EditorRow
    End Function

    ''' <summary>
    ''' Creates a category row
    ''' </summary>
    ''' <param name="p_Name">The internal name of the row</param>
    ''' <param name="p_Caption">The caption to be displayed</param>
    ''' <returns>The newly created row</returns>
    ''' <remarks></remarks>
    Private Function CreateNewCategoryRow(p_Name As String, p_Caption As String) As CategoryRow
        ' The constructor takes the caption. The internal name is set separately below and serves
        ' as the lookup key for child rows through ParentRow.Name.
        Dim l_CategoryRow As New CategoryRow(p_Caption)
        With l_CategoryRow
            .Name = p_Name
            .Properties.AllowEdit = False
            .OptionsRow.AllowSize = False
            .OptionsRow.AllowFocus = True
        End With
        Return l_CategoryRow
    End Function

    ''' <summary>
    ''' Unbound data has been requested. Get the data.
    ''' </summary>
    ''' <param name="sender">The object raising the event</param>
    ''' <param name="e">The event arguments containing the column information</param>
    ''' <remarks></remarks>
    Private Sub DXVGridControl_CustomUnboundData(sender As Object, e As DevExpress.XtraVerticalGrid.Events.CustomDataEventArgs) Handles DXVGridControl.CustomUnboundData
        Dim l_VGrid As VGridControl = CType(sender, VGridControl)
        ' e.ListSourceRowIndex indexes the collection as last sorted by UpdateControl, so record i
        ' shows the i-th fit in ranking order.
        Dim l_FitResult As FitResult = FitResults.ElementAtOrDefault(e.ListSourceRowIndex)
        Dim l_NumEstParams As Integer = l_FitResult.Parameters.Count
        Dim l_NumFmt As DistributionNumberFormatter = l_FitResult.NumberFormatter
        ' Only value reads are handled; requests to store a value are ignored, which fits with
        ' every row having AllowEdit set to False.
        If (e.IsGetData) Then
            ' The pipe prefix used to mark separator rows is removed so that marked and unmarked
            ' rows match the same Case labels.
            Dim l_RowName As String = e.RowProperties.FieldName.TrimStart("|"c)
            Select Case l_RowName
                Case "Name"
                    e.Value = l_FitResult.FitName
                    Exit Sub
                Case "Graph"
                    ' The thumbnail size follows the current record width and the Graph row's
                    ' height, so resizing the row changes the rendered image.
                    Dim l_TSSize As New Size(l_VGrid.RecordWidth, e.Row.Height)
                    e.Value = l_FitResult.StandardThumbnail(l_TSSize)
                    Exit Sub
                Case "Function"
                    ' For an invalid fit this row shows the reason the fit is invalid instead of
                    ' its function.
                    e.Value = If(l_FitResult.ValidFit, l_FitResult.DisplayFunction, l_FitResult.InvalidFitDescription)
                    Exit Sub
                Case "Method"
                    e.Value = EnumText.FitEstimationMethod(l_FitResult.Context, l_FitResult.EstimationMethod)
                    Exit Sub
                Case "RankAIC", "RankBIC", "RankAvLogL", "RankChiSq", "RankKolmogorovSmirnov", "RankAndersonDarling"
                    Dim l_RankType As FitStatistic = -1
                    Dim l_Tie As Boolean
                    ' For example, RankAIC becomes AIC and is parsed as a FitStatistic. A rank of
                    ' 0 or below, or a name that does not parse, leaves the cell empty.
                    If System.Enum.TryParse(Of FitStatistic)(l_RowName.Replace("Rank", ""), l_RankType) Then
                        Dim l_Rank As Integer = l_FitResult.TestStatisticRank(l_RankType, l_Tie)
                        If (l_Rank > 0) Then
                            e.Value = If(l_Tie, m_StringServer.ResourceString($"MiscText_RankWithTie", l_Rank.ToString("N0"), Nothing, Nothing), m_StringServer.ResourceString($"MiscText_RankWithoutTie", l_Rank.ToString("N0"), Nothing, Nothing))
                            Exit Sub
                        End If
                    End If
                Case "Minimum", "Maximum", "Mean", "Mode", "Median", "StdDeviation", "Skewness", "Kurtosis"
                    Dim l_Statistic As DistributionStatistic
                    If (System.Enum.TryParse(Of DistributionStatistic)(l_RowName, l_Statistic)) Then
                        ' With no number formatter the statistic cannot be formatted, so the
                        ' common "unknown" text is shown instead.
                        If (Not l_NumFmt Is Nothing) Then
                            Dim l_DistStat As DT.Core.FitLib.Statistic
                            l_DistStat = l_FitResult.Statistic(l_Statistic)
                            e.Value = l_NumFmt.FormatStatistic(l_DistStat, l_Statistic)
                        Else
                            e.Value = m_Context.CommonString(CommonString.Unknown, Nothing, Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                Case "NumEstParams"
                    e.Value = l_NumEstParams
                ' Only parameter indices 1 to 4 have explicit labels; rows for higher indices fall
                ' to Case Else, where no branch assigns a value. The index is taken from the last
                ' character, so FittedParam3 gives 2.
                Case "FittedParam1", "FittedParam2", "FittedParam3", "FittedParam4"
                    Dim l_ParamIndex As Integer = Convert.ToInt32(l_RowName.Last.ToString) - 1
                    ' When the index is past this fit's own parameter count, the cell is left
                    ' empty. For example, FittedParam3 on a two-parameter fit shows nothing.
                    If (l_NumEstParams > 0 And l_ParamIndex < l_NumEstParams) Then
                        e.Value = l_FitResult.Parameters.ElementAtOrDefault(l_ParamIndex).Name
                        Exit Sub
                    End If
                Case "FittedValue1", "FittedValue2", "FittedValue3", "FittedValue4"
                    Dim l_ParamIndex As Integer = Convert.ToInt32(l_RowName.Last.ToString) - 1
                    If (l_NumEstParams > 0 And l_ParamIndex < l_NumEstParams) Then
                        Dim l_Value As Double = l_FitResult.Parameters.ElementAtOrDefault(l_ParamIndex).FitValue
                        e.Value = l_NumFmt.FormatDistributedValue(l_Value, False, True)
                        Exit Sub
                    End If
                Case "CILowerLimit1", "CILowerLimit2", "CILowerLimit3", "CILowerLimit4"
                    Dim l_ParamIndex As Integer = Convert.ToInt32(l_RowName.Last.ToString) - 1
                    If (l_NumEstParams > 0 And l_ParamIndex < l_NumEstParams) Then
                        Dim l_Value As Double = l_FitResult.Parameters.ElementAtOrDefault(l_ParamIndex).ConfidenceLowerLimit
                        e.Value = l_NumFmt.FormatDistributedValue(l_Value, False, True)
                        Exit Sub
                    End If
                Case "CIUpperLimit1", "CIUpperLimit2", "CIUpperLimit3", "CIUpperLimit4"
                    Dim l_ParamIndex As Integer = Convert.ToInt32(l_RowName.Last.ToString) - 1
                    If (l_NumEstParams > 0 And l_ParamIndex < l_NumEstParams) Then
                        Dim l_Value As Double = l_FitResult.Parameters.ElementAtOrDefault(l_ParamIndex).ConfidenceUpperLimit
                        e.Value = l_NumFmt.FormatDistributedValue(l_Value, False, True)
                        Exit Sub
                    End If
                Case "CIWidth1", "CIWidth2", "CIWidth3", "CIWidth4"
                    Dim l_ParamIndex As Integer = Convert.ToInt32(l_RowName.Last.ToString) - 1
                    If (l_NumEstParams > 0 And l_ParamIndex < l_NumEstParams) Then
                        Dim l_Value As Double = l_FitResult.Parameters.ElementAtOrDefault(l_ParamIndex).ConfidenceIntervalWidth
                        ' The CI width is formatted the same way as the other parameter values
                        ' except that the first flag passed to FormatDistributedValue is True.
                        e.Value = l_NumFmt.FormatDistributedValue(l_Value, True, True)
                        Exit Sub
                    End If
                Case "CriteriaAIC", "CriteriaBIC", "CriteriaAvLogL"
                    Dim l_FitStatisticType As FitStatistic = -1
                    ' CriteriaAIC becomes AIC. A fit without that test statistic leaves the cell
                    ' empty.
                    If (System.Enum.TryParse(Of FitStatistic)(l_RowName.Replace("Criteria", ""), l_FitStatisticType)) Then
                        Dim l_TestStat As FitTestStatistic = l_FitResult.TestStatistic(l_FitStatisticType)
                        If Not (l_TestStat Is Nothing) Then
                            e.Value = l_NumFmt.FormatDistributedValue(l_TestStat.TestValue, False, True)
                            Exit Sub
                        End If
                    End If
                ' The same lookup as the criteria rows, keyed on the test name after the
                ' TestStatistic prefix; these rows show TestValue, and the next case shows PValue.
                Case "TestStatisticChiSq", "TestStatisticAndersonDarling", "TestStatisticKolmogorovSmirnov"
                    Dim l_FitStatisticType As FitStatistic = -1
                    If (System.Enum.TryParse(Of FitStatistic)(l_RowName.Replace("TestStatistic", ""), l_FitStatisticType)) Then
                        Dim l_TestStat As FitTestStatistic = l_FitResult.TestStatistic(l_FitStatisticType)
                        If Not (l_TestStat Is Nothing) Then
                            e.Value = l_NumFmt.FormatDistributedValue(l_TestStat.TestValue, False, True)
                            Exit Sub
                        End If
                    End If
                Case "TestPValueChiSq", "TestPValueAndersonDarling", "TestPValueKolmogorovSmirnov"
                    Dim l_FitStatisticType As FitStatistic = -1
                    If (System.Enum.TryParse(Of FitStatistic)(l_RowName.Replace("TestPValue", ""), l_FitStatisticType)) Then
                        Dim l_TestStat As FitTestStatistic = l_FitResult.TestStatistic(l_FitStatisticType)
                        If Not (l_TestStat Is Nothing) Then
                            e.Value = l_NumFmt.FormatDistributedValue(l_TestStat.PValue, False, True)
                            Exit Sub
                        End If
                    End If
                Case Else
                    ' Generated rows are decoded here. Removing the parent category's name from
                    ' the row name leaves either a number or a bin field. Percentiles0.05 leaves
                    ' 0.05, ChiSq0.1 leaves 0.1, and BinningInput2 leaves Input2.
                    Dim l_RowType As String = e.RowProperties.Row.ParentRow.Name
                    Dim l_RowValue As String = l_RowName.Replace(l_RowType, "")
                    ' A numeric remainder means a probability, used either as a percentile or as a
                    ' critical level, depending on the parent category.
                    If IsNumeric(l_RowValue) Then
                        Dim l_ZValue As Double = Utilities.GetUnformattedValue(l_RowValue)
                        If Not (Double.IsNaN(l_ZValue)) Then
                            Select Case l_RowType
                                Case "Percentiles"
                                    ' The fitted distribution's inverse CDF. A NaN result is shown
                                    ' as the "unknown" text, not as a formatted number.
                                    Dim l_XValue As Double = l_FitResult.PToX(l_ZValue)
                                    If Double.IsNaN(l_XValue) Then
                                        e.Value = m_Context.CommonString(CommonString.Unknown, Nothing, Nothing, Nothing)
                                    Else
                                        e.Value = l_NumFmt.FormatDistributedValue(l_XValue, False, True)
                                    End If
                                    Exit Sub
                                Case "ChiSq", "AndersonDarling", "KolmogorovSmirnov"
                                    Dim l_FitStatistic As FitStatistic = -1
                                    ' The parent category name is the test name, and the remainder
                                    ' is the critical level passed to CriticalValue.
                                    If (System.Enum.TryParse(Of FitStatistic)(l_RowType, l_FitStatistic)) Then
                                        Dim l_TestStat As FitTestStatistic = l_FitResult.TestStatistic(l_FitStatistic)
                                        If Not (l_TestStat Is Nothing) Then
                                            e.Value = l_NumFmt.FormatDistributedValue(l_TestStat.CriticalValue(l_ZValue), False, True)
                                            Exit Sub
                                        End If
                                    End If
                            End Select
                        End If
                    Else
                        ' Any exception while reading a bin, for example when this fit has fewer
                        ' bins than the best fit used to build the rows, is swallowed, leaving the
                        ' cell without a value.
                        Try
                            ' Bin numbers are 1-based in row names and 0-based in
                            ' ChiSqBinInformation, so Minimum1 reads bin 0.
                            If (l_RowValue.StartsWith("Minimum")) Then
                                Dim l_BinNum As Integer = CInt(l_RowValue.Replace("Minimum", "")) - 1
                                e.Value = l_NumFmt.FormatDistributedValue(l_FitResult.ChiSqBinInformation(l_BinNum).BinMinimum, False, True)
                            ElseIf (l_RowValue.StartsWith("Maximum")) Then
                                Dim l_BinNum As Integer = CInt(l_RowValue.Replace("Maximum", "")) - 1
                                e.Value = l_NumFmt.FormatDistributedValue(l_FitResult.ChiSqBinInformation(l_BinNum).BinMaximum, False, True)
                            ElseIf (l_RowValue.StartsWith("Input")) Then
                                Dim l_BinNum As Integer = CInt(l_RowValue.Replace("Input", "")) - 1
                                e.Value = l_NumFmt.FormatDistributedValue(l_FitResult.ChiSqBinInformation(l_BinNum).InputOccupation, False, True)
                            ElseIf (l_RowValue.StartsWith("Fit")) Then
                                Dim l_BinNum As Integer = CInt(l_RowValue.Replace("Fit", "")) - 1
                                e.Value = l_NumFmt.FormatDistributedValue(l_FitResult.ChiSqBinInformation(l_BinNum).FitOccupation, False, True)
                            End If
                        Catch ex As Exception
                        End Try
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Paints the borders
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DXVGridControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DXVGridControl.Paint
        ' After the grid has painted, DrawRowSeparator receives the same pipe character used to
        ' prefix row names in ApplyCustomizationsToGridView, which ties the group separators to
        ' those prefixed rows.
        Call DXGridUtil.DrawRowSeparator(CType(sender, VGridControl), e.Graphics, "|"c)
    End Sub

End Class
