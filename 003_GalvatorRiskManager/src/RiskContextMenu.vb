' Builds the add-in's cell right-click menu of risk-modelling commands and refreshes it before
' each display. ConstructMenu assembles three top-level submenus (model definition, results
' exploration and SRA) and keeps references to the items whose state changes later. Before each
' display, PrepareForDisplay reads the active cell's formula and the simulation results. It then
' re-enables the items it disabled last time, applies pack-feature licensing and disables items
' again for a locked or exhausted add-in, in that order. m_DisabledForState is the shared record
' that lets the next display undo only the state-based disabling.
Option Explicit On
Option Infer Off


Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.ParseExcelFormula

Friend Class RiskContextMenu
    Inherits Galvator.DT.XLUtil.ContextMenuController

    ''' <summary>
    ''' The item fields stay Nothing until ConstructMenu has run, and the display-time methods
    ''' dereference them without checking, so the menu must be built before PrepareForDisplay is
    ''' called.
    ''' </summary>
    Private m_LockCommand As GeneralizedMenuItem
    Private m_RemoveDistributionCommand As GeneralizedMenuItem
    Private m_RemoveOutput As GeneralizedMenuItem
    Private m_RootResultsMenu As GeneralizedMenuItem

    'sensitivity graphs
    Private m_TornadoGraphMenu As GeneralizedMenuItem
    Private m_OutputScenariosMenu As GeneralizedMenuItem
    Private m_SummaryGraphsMenu As GeneralizedMenuItem

    Private m_ArtistCommand As GeneralizedMenuItem
    Private m_BatchFitCommand As GeneralizedMenuItem
    Private m_TSDefineCommand As GeneralizedMenuItem
    Private m_TSFitCommand As GeneralizedMenuItem
    Private m_TSBatchFitCommand As GeneralizedMenuItem
    Private m_TSRemoveCommand As GeneralizedMenuItem

    Private m_TSDefineCorrelationItem As GeneralizedMenuItem
    Private m_DefineCopulaItem As GeneralizedMenuItem
    Private m_FitCopulaItem As GeneralizedMenuItem

    Private m_SensitivityGraph_RegressionMappedValueItem As GeneralizedMenuItem
    Private m_SensitivityGraph_ContributionToVarianceItem As GeneralizedMenuItem
    Private m_ChangeInOutputStatisticSpiderGraphItem As GeneralizedMenuItem

    Private m_ScenarioGraphItem1 As GeneralizedMenuItem
    Private m_ScenarioGraphItem2 As GeneralizedMenuItem
    Private m_ScenarioGraphItem3 As GeneralizedMenuItem
    Private m_ScatterGraphItem As GeneralizedMenuItem
    Private m_BoxPloxSummaryItem As GeneralizedMenuItem
    Private m_LetterValueSummaryItem As GeneralizedMenuItem

    Private m_RiskMenuSRA As GeneralizedMenuItem


    ''' <summary>
    ''' A click on a menu button runs the add-in workbook's macro, which passes the button's
    ''' parameter (the command name) to RiskApplication.ExecuteContextMenuCommand.
    ''' </summary>
    Public Sub New()
        ' The macro is qualified with the add-in workbook's name in the form Name!Macro, so Excel
        ' runs the add-in's copy whichever workbook is active.
        MyBase.New(g_Context, g_Context.AddinWorkbook.Name & "!RiskEvent_ContextMenuCommand")
    End Sub

    ''' <summary>
    ''' Sets each licence-gated item's Enabled flag from its pack feature, overwriting whatever
    ''' state the item had. Items outside this list keep their state. PrepareForDisplay calls this
    ''' after restoring state-disabled items and before disabling them again, so the licence decides
    ''' first and the lock or expiry check can only narrow it further.
    ''' </summary>
    Private Sub EnableDisableMenuItemsBasedOnLicense()
        ' An exception from any licence query or from a field that is still Nothing is swallowed.
        ' Assignments made before the failure stay in effect, and the menu is still shown.
        Try
            'Getting the license information
            Dim isDistributionFitLicensed As Boolean = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.DistributionFitting)
            Dim isDistributionArtistLicensed As Boolean = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.DistributionArtist)
            Dim isTimeSeriesLicensed As Boolean = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.TimeSeries)
            Dim isCopulaLicensed As Boolean = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.Copulas)
            Dim isScenarioAnalysisLicensed As Boolean = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.RiskScenarioGraph)
            Dim isSRAEditionLicensed As Boolean = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.SRAAdvancedScheduling)

            'Enable / Disable appropriate commands and menus
            m_ArtistCommand.Enabled = isDistributionArtistLicensed

            m_BatchFitCommand.Enabled = isDistributionFitLicensed


            m_TSDefineCommand.Enabled = isTimeSeriesLicensed
            m_TSFitCommand.Enabled = isTimeSeriesLicensed
            m_TSBatchFitCommand.Enabled = isTimeSeriesLicensed
            m_TSRemoveCommand.Enabled = isTimeSeriesLicensed

            m_TSDefineCorrelationItem.Enabled = isTimeSeriesLicensed

            m_DefineCopulaItem.Enabled = isCopulaLicensed
            m_FitCopulaItem.Enabled = isCopulaLicensed

            m_SensitivityGraph_RegressionMappedValueItem.Enabled = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.RiskRegressionMappedValues)
            m_SensitivityGraph_ContributionToVarianceItem.Enabled = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.RiskContributionToVariance)
            m_ChangeInOutputStatisticSpiderGraphItem.Enabled = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.RiskTornadoGraphSpider)

            m_ScenarioGraphItem1.Enabled = isScenarioAnalysisLicensed
            m_ScenarioGraphItem2.Enabled = isScenarioAnalysisLicensed
            m_ScenarioGraphItem3.Enabled = isScenarioAnalysisLicensed

            m_ScatterGraphItem.Enabled = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.ScatterGraph)
            m_BoxPloxSummaryItem.Enabled = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.BoxPlotSummaryGraph)
            m_LetterValueSummaryItem.Enabled = CType(g_Context, Galvator.DT.XLUtil.AddinContext).PackFeatureIsLicensed(PackFeature.LetterValueSummaryGraph)

            'SRA Commands
            m_RiskMenuSRA.Visible = isSRAEditionLicensed
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the whole menu tree in one pass, with captions served from the Ribbon string category
    ''' under "ContextMenu". The three calls add the top-level submenus in display order: Define,
    ''' Explore, then SRA.
    ''' </summary>
    Protected Overrides Function ConstructMenu() As GeneralizedMenu
        Dim result As New GeneralizedMenu(g_Context.CreateStringServer(LocalizedStringCategory.Ribbon, "ContextMenu"))

        CreateCellPopupMenu_Model(result)
        CreateCellPopupMenu_Results(result)
        CreateCellPopupMenu_SRA(result)

        Return result
    End Function

    ''' <summary>
    ''' Each AddLocalizedCommand call takes the command name that is passed back through the click
    ''' macro and the key of its localized caption. Headings only group the commands beneath them.
    ''' The first command under each heading also sets CheckExpired:=True, so it is the one withheld
    ''' when the licence is exhausted.
    ''' </summary>
    Private Sub CreateCellPopupMenu_Model(ByVal p_Menu As GeneralizedMenu)
        Dim theMenu As GeneralizedMenuItem

        ' Top-level submenus are created with Nothing as the parent item. Nested ones instead pass
        ' the submenu they belong to.
        theMenu = p_Menu.AddLocalizedSubMenu(Nothing, "RiskMenuDefine", "RootMenu_Define")
        p_Menu.AddLocalizedHeading(theMenu, "Heading_Distribution")
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_DefineDistributions", "Distribution_Define", CheckExpired:=True, Lockable:=True)
        m_ArtistCommand = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_DistributionArtist", "Distribution_Artist", Lockable:=True)
        m_LockCommand = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_LockDistribution", "Distribution_Lock", Lockable:=True)
        m_RemoveDistributionCommand = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_RemoveDistribution", "Distribution_Remove", Lockable:=True)


        p_Menu.AddLocalizedHeading(theMenu, "Heading_Output")
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_AddOutput", "Output_Define", CheckExpired:=True, Lockable:=True)
        m_RemoveOutput = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_RemoveOutput", "Output_Remove", Lockable:=True)

        p_Menu.AddLocalizedHeading(theMenu, "Heading_Fit")
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_NewStandardDistributionFit", "Fit_StandardFit", CheckExpired:=True, Lockable:=True)
        m_BatchFitCommand = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_NewBatchDistributionFit", "Fit_BatchFit", Lockable:=True)
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_FitManager", "Fit_FitManager", Lockable:=True)

        p_Menu.AddLocalizedHeading(theMenu, "Heading_TimeSeries")
        m_TSDefineCommand = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_TimeSeries_Define", "TimeSeries_Define", CheckExpired:=True, Lockable:=True)
        m_TSFitCommand = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_TimeSeries_Fit", "TimeSeries_StandardFit", Lockable:=True)
        m_TSBatchFitCommand = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_TimeSeries_BatchFit", "TimeSeries_BatchFit", Lockable:=True)
        m_TSRemoveCommand = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_TimeSeries_Remove", "TimeSeries_Remove", Lockable:=True)

        p_Menu.AddLocalizedHeading(theMenu, "Heading_Correlation")
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_DefineCorrelationMatrix", "Correlation_DefineMatrix", CheckExpired:=True, Lockable:=True)
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_DefineRepeatedCorrelation", "Correlation_DefineRepeated", Lockable:=True)
        m_TSDefineCorrelationItem = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_DefineTimeSeriesCorrelation", "Correlation_DefineTimeSeries", Lockable:=True)
        m_DefineCopulaItem = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_DefineCopula", "Correlation_DefineCopula", Lockable:=True)
        m_FitCopulaItem = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_FitCopula", "Correlation_FitCopula", Lockable:=True)
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_RemoveCorrelation", "Correlation_Remove", Lockable:=True)
    End Sub

    ''' <summary>
    ''' Builds the Explore submenu. Its root is stored in m_RootResultsMenu so that
    ''' PrepareForDisplay can hide the whole branch when the active cell has no simulated result.
    ''' </summary>
    Private Sub CreateCellPopupMenu_Results(ByVal p_Menu As GeneralizedMenu)
        Dim theMenu As GeneralizedMenuItem

        theMenu = p_Menu.AddLocalizedSubMenu(Nothing, "RiskContextMenu_Results", "RootMenu_Explore")
        m_RootResultsMenu = theMenu
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_BrowseSimulationResults", "BrowseResults", CheckExpired:=True, Lockable:=True)
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_ShowSimulationSummaryWindow", "SummaryWindow", Lockable:=True)
        p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_DefineFilters", "DefineFilters", Lockable:=True)

        Dim probDensity As GeneralizedMenuItem
        probDensity = p_Menu.AddLocalizedSubMenu(theMenu, "RiskMenu_DistributionGraph", "DistributionGraphs", Nothing, True)
        p_Menu.AddLocalizedCommand(probDensity, "RiskCommand_AutomaticDistributionGraph", "DistributionGraph_Automatic", Lockable:=True)
        p_Menu.AddLocalizedCommand(probDensity, "RiskCommand_ProbabilityDensityGraph", "DistributionGraph_Density", CheckExpired:=True, Lockable:=True)
        p_Menu.AddLocalizedCommand(probDensity, "RiskCommand_RelativeFrequencyGraph", "DistributionGraph_RelativeFrequency", Lockable:=True)
        p_Menu.AddLocalizedCommand(probDensity, "RiskCommand_DiscreteProbabilityGraph", "DistributionGraph_DiscreteProbability", Lockable:=True)
        p_Menu.AddLocalizedCommand(probDensity, "RiskCommand_CumulativeAscendingGraph", "DistributionGraph_CumAscending", CheckExpired:=True, Lockable:=True)
        p_Menu.AddLocalizedCommand(probDensity, "RiskCommand_CumulativeDescendingGraph", "DistributionGraph_CumDescending", Lockable:=True)
        p_Menu.AddLocalizedCommand(probDensity, "RiskCommand_CumulativeOverlayAscendingGraph", "DistributionGraph_AscendingOverlay", CheckExpired:=True, Lockable:=True)
        p_Menu.AddLocalizedCommand(probDensity, "RiskCommand_CumulativeOverlayDescendingGraph", "DistributionGraph_DescendingOverlay", Lockable:=True)

        'sensitivity graphs
        m_TornadoGraphMenu = p_Menu.AddLocalizedSubMenu(theMenu, "RiskMenu_TornadoGraph", "SensitivityGraphs")
        p_Menu.AddLocalizedCommand(m_TornadoGraphMenu, "RiskCommand_ChangeInOutputStatisticTornadoGraph", "SensitivityGraph_ChangeInStatistic", Lockable:=True)
        p_Menu.AddLocalizedCommand(m_TornadoGraphMenu, "RiskCommand_RegressionCoefficientTornadoGraph", "SensitivityGraph_RegressionCoefficient", Lockable:=True)
        m_SensitivityGraph_RegressionMappedValueItem = p_Menu.AddLocalizedCommand(m_TornadoGraphMenu, "RiskCommand_RegressionMappedValuesTornadoGraph", "SensitivityGraph_RegressionMappedValue", Lockable:=True)
        p_Menu.AddLocalizedCommand(m_TornadoGraphMenu, "RiskCommand_CorrelationCoefficientTornadoGraph", "SensitivityGraph_CorrelationCoefficients", Lockable:=True)
        m_SensitivityGraph_ContributionToVarianceItem = p_Menu.AddLocalizedCommand(m_TornadoGraphMenu, "RiskCommand_ContributionToVarianceTornado", "SensitivityGraph_ContributionToVariance", Lockable:=True)
        m_ChangeInOutputStatisticSpiderGraphItem = p_Menu.AddLocalizedCommand(m_TornadoGraphMenu, "RiskCommand_ChangeInOutputStatisticSpiderGraph", "SensitivityGraph_Spider", CheckExpired:=True, Lockable:=True)


        m_OutputScenariosMenu = p_Menu.AddLocalizedSubMenu(theMenu, "RiskMenu_OutputScenarios", "ScenarioGraphs")
        ' All three scenario items send the same command name and differ only in CommandParameter1
        ' ("1", "2" or "3"), which tells the handler which scenario to graph.
        m_ScenarioGraphItem1 = p_Menu.AddLocalizedCommand(m_OutputScenariosMenu, "RiskCommand_ScenarioGraph", "Scenario1", CommandParameter1:="1", Lockable:=True)
        m_ScenarioGraphItem2 = p_Menu.AddLocalizedCommand(m_OutputScenariosMenu, "RiskCommand_ScenarioGraph", "Scenario2", CommandParameter1:="2", Lockable:=True)
        m_ScenarioGraphItem3 = p_Menu.AddLocalizedCommand(m_OutputScenariosMenu, "RiskCommand_ScenarioGraph", "Scenario3", CommandParameter1:="3", Lockable:=True)

        m_ScatterGraphItem = p_Menu.AddLocalizedCommand(theMenu, "RiskCommand_ScatterGraph", "ScatterPlot", CheckExpired:=True, Lockable:=True)

        m_SummaryGraphsMenu = p_Menu.AddLocalizedSubMenu(theMenu, "RiskMenu_SummaryGraphs", "SummaryGraphs")
        m_BoxPloxSummaryItem = p_Menu.AddLocalizedCommand(m_SummaryGraphsMenu, "RiskCommand_SummaryBoxPlot", "SummaryBoxPlot", Lockable:=True)
        p_Menu.AddLocalizedCommand(m_SummaryGraphsMenu, "RiskCommand_SummaryTrendGraph", "SummaryTrend", Lockable:=True)
        m_LetterValueSummaryItem = p_Menu.AddLocalizedCommand(m_SummaryGraphsMenu, "RiskCommand_SummaryLetterValue", "SummaryLetterValue", Lockable:=True)
    End Sub

    ''' <summary>
    ''' The SRA submenu is always built, and only its visibility depends on the SRA licence.
    ''' </summary>
    Private Sub CreateCellPopupMenu_SRA(ByVal p_Menu As GeneralizedMenu)
        m_RiskMenuSRA = p_Menu.AddLocalizedSubMenu(Nothing, "RiskMenuSRA", "RootMenu_SRA")
        p_Menu.AddLocalizedHeading(m_RiskMenuSRA, "Heading_SRAModel")
        p_Menu.AddLocalizedCommand(m_RiskMenuSRA, "RiskCommand_SRA_CopyTasks", "SRAModel_CopyTasks", CheckExpired:=True, Lockable:=True)


        p_Menu.AddLocalizedCommand(m_RiskMenuSRA, "RiskCommand_SRA_CopySpecial", "SRAModel_CopySpecial", Lockable:=True)
        p_Menu.AddLocalizedCommand(m_RiskMenuSRA, "RiskCommand_SRA_PasteTasks", "SRAModel_PasteTasks", Lockable:=True)
    End Sub

    ''' <summary>
    ''' Items built with Lockable:=True are disabled while the add-in is not fully enabled, items
    ''' with CheckExpired:=True while the licence is exhausted; they are enabled again on the next
    ''' display once the state has passed.
    ''' </summary>
    Private ReadOnly m_DisabledForState As New List(Of GeneralizedMenuItem)

    ''' <summary>
    ''' Walks the item tree depth-first, starting from Menu.RootItems. An item is disabled when the
    ''' add-in is not fully enabled and the item carries the "Lockable" style tag, or when the
    ''' licence is exhausted and it carries "CheckExpired". Every command built here passes
    ''' Lockable:=True, so a locked add-in greys out every command whose StyleTags holds that key.
    ''' Each item disabled here is added to m_DisabledForState so the next display can restore it.
    ''' </summary>
    Private Sub DisableItemsForState(ByVal p_Items As IEnumerable(Of GeneralizedMenuItem))
        Dim l_Locked As Boolean = CType(g_Context, Galvator.DT.XLUtil.AddinContext).AppEnabledState <> Galvator.DT.CoreUI.AppEnabledState.FullyEnabled
        Dim l_LicenseType As ProductLicenseType = g_Context.License.LicenseType
        ' Only the two exhausted licence types count as expired. Every other licence type leaves
        ' CheckExpired items alone.
        Dim l_Expired As Boolean = (l_LicenseType = ProductLicenseType.TimeLimited_Exhausted) OrElse (l_LicenseType = ProductLicenseType.UseLimited_Exhausted)
        For Each l_Item As GeneralizedMenuItem In p_Items
            ' Only items that are still enabled are considered. For example, with time series
            ' unlicensed, m_TSDefineCommand is already disabled by the licence step, so it is
            ' never recorded, and the next display cannot re-enable it by mistake.
            If l_Item.Enabled AndAlso ((l_Locked AndAlso l_Item.StyleTags.ContainsKey("Lockable")) OrElse
                                       (l_Expired AndAlso l_Item.StyleTags.ContainsKey("CheckExpired"))) Then
                l_Item.Enabled = False
                m_DisabledForState.Add(l_Item)
            End If
            ' The recursion into children happens whether or not the parent was disabled, so every
            ' command inside a submenu is checked on its own.
            DisableItemsForState(l_Item.ChildItems)
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the menu for the active cell just before it is shown, then hands over to the base
    ''' controller.
    ''' </summary>
    Public Overrides Sub PrepareForDisplay()
        'markers
        Dim formula As String, isLocked As Boolean
        ' The active cell's formula text is parsed to find RISK functions, and the parser is
        ' disposed by the Using block.
        formula = CStr(g_ExcelApplication.ActiveCell.Formula)
        isLocked = False
        Using parsedFormula As New ParsedExcelFormula(g_Context.NativeContext, False, formula)
            If parsedFormula.HasDistributionFunction Then
            End If
            If parsedFormula.HasRiskOutputFunction Then
            End If
            ' The cell counts as locked as soon as any risk function carries a Lock property
            ' function. The first match ends the scan, and the result drives the check mark on the
            ' lock command.
            For Each riskFunction As ParsedExcelFormula.RiskFunction In parsedFormula.RiskFunctions
                If riskFunction.HasPropertyFunction(ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Lock) Then
                    isLocked = True
                    Exit For
                End If
            Next
        End Using

        'check if results is at least one item can be enabled
        Dim result As Boolean = g_Context.SimulationResults IsNot Nothing AndAlso
            Not g_Context.SimulationResults.IsWhatIfAnalysis

        ' AndAlso short-circuits, so SimulatedResultReferenceFromCell runs only when results
        ' exist. The Explore branch is then shown only if the active cell resolves to a simulated
        ' result reference.
        m_RootResultsMenu.Visible = result AndAlso g_Context.SimulationResults.SimulatedResultReferenceFromCell(g_ExcelApplication.ActiveCell, SimulatedResultReferenceType.Auto).HasValue

        m_LockCommand.Checked = isLocked

        ' State-based disabling from the previous display is undone first. For example, if the
        ' add-in was locked and is now fully enabled, a recorded item is re-enabled here, the
        ' licence step sets it from its feature, and the state walk leaves it alone. If the add-in
        ' is still locked, the walk disables and records it again.
        For Each l_Item As GeneralizedMenuItem In m_DisabledForState
            l_Item.Enabled = True
        Next
        m_DisabledForState.Clear()
        ' The licence step must come before the state walk, because the walk skips items that are
        ' already disabled and records only what it changes itself.
        EnableDisableMenuItemsBasedOnLicense()
        DisableItemsForState(Menu.RootItems)

        'ascend
        MyBase.PrepareForDisplay()
    End Sub
End Class
