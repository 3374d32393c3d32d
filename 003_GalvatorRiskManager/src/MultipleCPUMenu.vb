' Builds the ribbon dropdown for the multiple-CPU setting: a heading plus Automatic, Enabled and
' Disabled commands. Each command gets a flag that is True only for the mode stored in
' g_Simulation.Settings. Automatic and Enabled take p_Enabled and an extra common string that
' refers to the CPU guide in help. Disabled is given a literal True and an empty string.
Imports Galvator.DT.Core
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Public Class MultipleCPUMenu

  Shared Function ConstructMenu() As GeneralizedMenu

    ' Fixed at True, so all three commands receive the same enabled argument.
    Dim p_Enabled As Boolean = True
    Dim p_Menu = New GeneralizedMenu(g_Context.CreateStringServer(LocalizedStringCategory.RiskRibbonMenus, "RibbonMenu_MultipleCPU"))
    Dim p_Mode As MultipleCPUMode = g_Simulation.Settings.MultipleCPUMode

    p_Menu.AddLocalizedHeading(Nothing, "Heading", False, True)
    p_Menu.AddLocalizedCommand(Nothing, "RiskCommand_MultipleCPU_Automatic", MultipleCPUAutomaticNameKey, MultipleCPUAutomaticTipKey, False, p_Enabled, True, p_Mode = MultipleCPUMode.Automatic, "CPU_Auto", "CPU_Auto", g_Context.CommonString(CommonString.SeeCpuGuideInHelpWithParenthesis, Nothing, Nothing, Nothing))
    p_Menu.AddLocalizedCommand(Nothing, "RiskCommand_MultipleCPU_Enabled", MultipleCPUEnabledNameKey, MultipleCPUEnabledTipKey, False, p_Enabled, True, p_Mode = MultipleCPUMode.Enabled, "CPU_Enabled", "CPU_Enabled", g_Context.CommonString(CommonString.SeeCpuGuideInHelpWithParenthesis, Nothing, Nothing, Nothing))
    ' Passes True directly instead of p_Enabled and no help suffix, unlike the other two commands.
    p_Menu.AddLocalizedCommand(Nothing, "RiskCommand_MultipleCPU_Disabled", MultipleCPUDisabledNameKey, MultipleCPUDisabledTipKey, False, True, True, p_Mode = MultipleCPUMode.Disabled, "CPU_Disabled", "CPU_Disabled", "")

    Return p_Menu

  End Function

  Private Const MultipleCPUAutomaticNameKey As String = "Automatic_Caption"
  Private Const MultipleCPUAutomaticTipKey As String = "Automatic_ToolTip"
  Private Const MultipleCPUEnabledNameKey As String = "Enabled_Caption"
  Private Const MultipleCPUEnabledTipKey As String = "Enabled_ToolTip"
  Private Const MultipleCPUDisabledNameKey As String = "Disabled_Caption"
  Private Const MultipleCPUDisabledTipKey As String = "Disabled_ToolTip"

End Class
