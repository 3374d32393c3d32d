' Builds the add-in's main dropdown on top of the shared ApplicationMenu base. A factory creates
' the menu and fills four sections in a fixed order: info, developer mode, notifications, then
' management. The developer-mode override adds a Tests submenu only when the context reports
' development mode. The notification override first refreshes the shared notification collection,
' then adds its items only if any are active.
Option Explicit On
Option Strict On
Option Infer Off

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core.Interop.MSOffice
Imports Galvator.DT.XLUtil.Interop.MSOffice
Imports Galvator.Evolver.Main

Friend Class EvolverMenu
    Inherits ApplicationMenu(Of EvolverContext)

    Public Sub New(ByVal p_Context As EvolverContext)
        MyBase.New(p_Context)
    End Sub

    Public Shared Function ConstructMenu(ByVal p_Context As EvolverContext) As EvolverMenu
        Dim l_EvolverMenu As EvolverMenu = New EvolverMenu(p_Context)

        l_EvolverMenu.ConstructInfoSection()
        l_EvolverMenu.ConstructDevModeSection()
        l_EvolverMenu.ConstructNotificationSection()
        l_EvolverMenu.ConstructManagementSection()

        Return l_EvolverMenu
    End Function

    Public Overrides Sub ConstructDevModeSection()
        MyBase.CheckIfDevModeEnabled()
        If Context.InDevelopmentMode Then
            MyBase.ConstructDevModeSection()
            Dim l_TestsMenu As GeneralizedMenuItem = MyBase.AddSubMenu(Nothing, "EvolverMenu_DevModeTests", "Tests")
            MyBase.AddCommand(l_TestsMenu, "EvolverCommand_GenericTest", "Generic Test...")
            MyBase.AddCommand(l_TestsMenu, "EvolverCommand_WorkbookTester", "Open Workbooks tester...")
            MyBase.AddCommand(l_TestsMenu, "EvolverCommand_OpenUnitTester", "Open Unit Tester...")
        End If
    End Sub

    Public Overrides Sub ConstructNotificationSection()
        ' The refresh runs on every menu build, before the check, so the next line tests the
        ' collection as it stands for this display.
        g_ExcelInterface.Notifications.Update(DT.XLUtil.NotificationCollection.UpdateSource.MenuDisplayEvent)
        If g_ExcelInterface.Notifications.HasActiveNotifications Then
            MyBase.ConstructNotificationSection()
            g_ExcelInterface.Notifications.ConstructMenuItems(Me)
        End If
    End Sub

End Class
