' Builds the RISK application menu and its resources menu, each as a subclass of a generic menu
' base typed on RiskContext. Each shared ConstructMenu factory creates the menu and then calls the
' section builders in a fixed order, so the sections appear in that order. The development-mode
' section adds its test, schedule risk analysis, what-if, results database, Cydavio and
' feature-code submenus only when the context reports development mode. The notification section
' refreshes the shared notification collection on g_ExcelInterface before deciding whether to show
' anything.
Option Explicit On
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

'////////////////////////////////////////////////////////////////
'//
'//	ResourcesMenu
'//	Customization of ApplicationMenu for RISK Resources
'//
Friend Class RiskResourcesMenu
    Inherits ResourcesMenu(Of Galvator.Risk.Main.RiskContext)

    ''' <summary>
    ''' Help, web links and technical support sections are added in that order, so their order in
    ''' the menu follows these calls.
    ''' </summary>
    Public Shared Function ConstructMenu(p_Context As Galvator.Risk.Main.RiskContext) As RiskResourcesMenu
        Dim ResourcesMenu As RiskResourcesMenu = New RiskResourcesMenu(p_Context)
        ResourcesMenu.ConstructProductHelpSection(True)
        ResourcesMenu.ConstructWebLinksSection()
        ResourcesMenu.ConstructTechnicalSupportSection()
        Return ResourcesMenu
    End Function

    Public Sub New(ByVal p_Context As Galvator.Risk.Main.RiskContext)
        MyBase.New(p_Context)
    End Sub


End Class

'////////////////////////////////////////////////////////////////
'//
'//	RiskMenu
'//	Customization of ApplicationMenu for RISK
'//
Friend Class RiskMenu
    Inherits ApplicationMenu(Of Galvator.Risk.Main.RiskContext)

    ''' <summary>
    ''' Section order here sets menu order: info, development mode, notifications, then management.
    ''' </summary>
    Public Shared Function ConstructMenu(p_Context As Galvator.Risk.Main.RiskContext) As RiskMenu
        Dim Menu As RiskMenu = New RiskMenu(p_Context)
        Menu.ConstructInfoSection()
        Menu.ConstructDevModeSection()
        Menu.ConstructNotificationSection()
        Menu.ConstructManagementSection()
        Return Menu
    End Function

    Public Sub New(ByVal p_Context As Galvator.Risk.Main.RiskContext)
        MyBase.New(p_Context)
    End Sub

    Public Overrides Sub ConstructDevModeSection()
        ' The base check runs before Context.InDevelopmentMode is read, so the test below sees its
        ' result; when the flag is false, the whole section is left out.
        MyBase.CheckIfDevModeEnabled()
        If (Context.InDevelopmentMode = True) Then
            MyBase.ConstructDevModeSection()

            Dim TestMenu As GeneralizedMenuItem
            TestMenu = MyBase.AddSubMenu(Nothing, "RiskMenu_DevModeTests", "Tests")
            MyBase.AddCommand(TestMenu, "RiskCommand_OpenUnitTester", "Open Unit Tester...")
            MyBase.AddCommand(TestMenu, "RiskCommand_OpenSRAUnitTester", "Open SRA Unit Tester...")
            MyBase.AddCommand(TestMenu, "RiskCommand_GenericTest", "Generic Test")
            MyBase.AddCommand(TestMenu, "RiskCommand_RISKOptimizerTester", "RISKOptimizer Tester...")

            Dim SRAMenu As GeneralizedMenuItem
            SRAMenu = MyBase.AddSubMenu(Nothing, "RiskMenu_DevModeSRA", "Schedule Risk Analysis")
            MyBase.AddCommand(SRAMenu, "RiskCommand_SRAUnprotect", "Unprotect SRA Workbooks")
            MyBase.AddCommand(SRAMenu, "RiskCommand_SRA_ScheduleStatistics", "View SRA Project Statistics (for Telemetry) ")
            MyBase.AddCommand(SRAMenu, "RiskCommand_SRARecreateSourceFile", "Recreate SRA Source File")

            Dim WhatIfMenu As GeneralizedMenuItem
            WhatIfMenu = MyBase.AddSubMenu(Nothing, "RiskMenu_DevModeWhatIfAnalysis", "What-If Analysis")
            ' The empty positional arguments skip optional parameters so that the
            ' DebuggingCommands value lands in the later slot.
            MyBase.AddCommand(WhatIfMenu, "RiskCommand_WhatIfAnalysis_EnableSimulationResultsMenu", "Enable Simulation Results Menu", , , , , _
                              DebuggingCommands.EnableSimulationResultsMenuForWhatIfAnalysis)
            MyBase.AddCommand(WhatIfMenu, "RiskCommand_WhatIfAnalysis_OpenTopRankExampleList", "Open TopTank Example List")

            Dim ResultsDBMenu As GeneralizedMenuItem
            ResultsDBMenu = MyBase.AddSubMenu(Nothing, "RiskMenu_ResultsDB", "Results DB")
            MyBase.AddCommand(ResultsDBMenu, "RiskCommand_ResultsDB_Export", "Export Simulation Results to a Database")

            Dim CydavioMenu As GeneralizedMenuItem
            CydavioMenu = MyBase.AddSubMenu(Nothing, "RiskMenu_Cydavio", "Cydavio")
            MyBase.AddCommand(CydavioMenu, "CydavioCommand_AIChatbot", "AI Chatbot")

            Dim FCMenu As GeneralizedMenuItem
            FCMenu = MyBase.AddSubMenu(Nothing, "RiskMenu_FeatureCodes", "Feature Codes")
            ' One command is added for each DTSFeatureCodes member, and all of them share the
            ' command id RiskCommand_SelectFeatureCode; an enum with three members gives three
            ' items.
            For Each eFC In [Enum].GetValues(GetType(DTSFeatureCodes))
                ' GetValues yields boxed values, so the value is converted to the typed enum for
                ' FeatureCodeEnabled and the final argument.
                Dim iFC As DTSFeatureCodes = eFC
                ' The typed code is passed last so that the single shared command can tell which
                ' item was picked, and FeatureCodeEnabled supplies that item's enabled state.
                MyBase.AddCommand(FCMenu, "RiskCommand_SelectFeatureCode", FeatureCodeDisplayString(Context.Product, eFC.ToString), ,
                                  , , , FeatureCodeEnabled(WinFormsProductContext.DTSFeatureCodes, iFC), iFC)
            Next eFC

        End If
    End Sub

    Public Overrides Sub ConstructNotificationSection()
        ' Update runs on every menu build, tagged as a menu display event, so
        ' HasActiveNotifications reflects the current state; with none active, the section is
        ' omitted entirely.
        g_ExcelInterface.Notifications.Update(NotificationCollection.UpdateSource.MenuDisplayEvent)
        If g_ExcelInterface.Notifications.HasActiveNotifications Then
            MyBase.ConstructNotificationSection()
            g_ExcelInterface.Notifications.ConstructMenuItems(Me)
        End If
    End Sub
End Class
