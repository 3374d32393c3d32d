' Builds the ribbon dropdown that chooses what is shown automatically after a simulation: a
' heading followed by four commands (output graph, summary window, demo mode, none). The current
' setting is read once from g_Simulation.Settings. Each command gets a flag that is True only when
' its mode equals that setting. Caption and tooltip keys are private constants, passed alongside
' the localized string server the menu is created with.
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Public Class AutomaticResultsMenu

  Shared Function ConstructMenu() As GeneralizedMenu

    Dim p_Menu = New GeneralizedMenu(g_Context.CreateStringServer(LocalizedStringCategory.RiskRibbonMenus, "RibbonMenu_AutomaticResults"))
    ' Read once, so all four comparisons below test the same value and at most one of them yields
    ' True.
    Dim p_Mode As AutomaticResultsDisplay = g_Simulation.Settings.AutomaticResultsDisplay

    p_Menu.AddLocalizedHeading(Nothing, "Heading", False, True)
    p_Menu.AddLocalizedCommand(Nothing, "RiskCommand_AutomaticallyShowOutputGraph", OutputGraphKey, OutputGraphTipKey,
                          False, True, True, p_Mode = AutomaticResultsDisplay.OutputGraph,
                          "AutomaticallyShowOutputGraph", "AutomaticallyShowOutputGraph", "")
    p_Menu.AddLocalizedCommand(Nothing, "RiskCommand_AutomaticallyShowSummary", SummaryWindowKey, SummaryWindowTipKey,
                          False, True, True, p_Mode = AutomaticResultsDisplay.SummaryWindow,
                          "ShowSummaryWindowAfterSimulation", "ShowSummaryWindowAfterSimulation", "")
    p_Menu.AddLocalizedCommand(Nothing, "RiskCommand_DemoMode", DemoModeKey, DemoModeTipKey,
                          False, True, True, p_Mode = AutomaticResultsDisplay.DemoMode, "DemoMode", "DemoMode", "")
    p_Menu.AddLocalizedCommand(Nothing, "RiskCommand_AutomaticallyShowNone", NoneKey, NoneTipKey,
                          False, True, True, p_Mode = AutomaticResultsDisplay.None, "AutoDisplayNone", "AutoDisplayNone", "")

    Return p_Menu

  End Function

  ''' <summary>
  ''' Short caption and tooltip keys; each pair is passed with its matching command in
  ''' ConstructMenu.
  ''' </summary>
  Private Const NoneKey As String = "None_Caption"
  Private Const NoneTipKey As String = "None_ToolTip"
  Private Const DemoModeKey As String = "DemoMode_Caption"
  Private Const DemoModeTipKey As String = "DemoMode_ToolTip"
  Private Const OutputGraphKey As String = "OutputGraph_Caption"
  Private Const OutputGraphTipKey As String = "OutputGraph_ToolTip"
  Private Const SummaryWindowKey As String = "SummaryWindow_Caption"
  Private Const SummaryWindowTipKey As String = "SummaryWindow_ToolTip"

End Class
