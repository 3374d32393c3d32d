' Drives the add-in's ribbon. The base constructor gets the global context, the add-in workbook's
' folder and fixed ribbon and initializer names. GetState sets the plain and notification variants
' of the main menu in opposite ways, depending on whether notifications are active. GetDynamicMenu
' builds a new menu object each time the ribbon asks for one by name. NotificationBadgeVisible
' reads back the last state returned for the notification variant.
Imports Microsoft.Office.Core
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main

Imports Galvator.DT.CoreUI.Interop.MSOffice
Imports Galvator.DT.CoreUI.Interop.MSOffice.ContextMenu
Imports Galvator.DT.Core.Interop.MSOffice

Friend Class EvolverRibbon
    Inherits Galvator.DT.XLUtil.RibbonController

    Public Sub New()
        MyBase.New(g_Context, g_Context.AddinWorkbook.Path, "EvolverRibbon", "EvolverInitializeRibbonController", False)
    End Sub

    Protected Overrides Function GetState() As RibbonState
        Dim l_State As RibbonState = New RibbonState
        Dim l_HasActiveNotifications As Boolean = g_ExcelInterface.Notifications.HasActiveNotifications

        ' The fourth argument takes opposite values for these two controls. With active
        ' notifications, the plain menu gets False and the notification variant gets True.
        l_State.Add("EvolverMenu_Evolver", True, False, Not l_HasActiveNotifications, "")
        l_State.Add("EvolverMenu_Evolver_Notifications", True, False, l_HasActiveNotifications, "")
        l_State.Add("EvolverMenu_Preferences", True, False, True, "")
        l_State.Add("EvolverMenu_Examples", True, False, True, "")

        ' Ideally, this would be something like "IsSupportContactNeeded" 
        l_State.Add("CydavioGroup", True, False, MyBase.NewsButton.Visible, "")
        l_State.Add(MyBase.NewsButton)

        Return l_State
    End Function

    Protected Overrides Function GetDynamicMenu(ByVal p_MenuName As String) As GeneralizedMenu
        Select Case p_MenuName
            ' Both main-menu variants open the same menu, so they differ only in the ribbon
            ' control.
            Case "EvolverMenu_Evolver", "EvolverMenu_Evolver_Notifications"
                Return EvolverMenu.ConstructMenu(g_Context)
            Case "EvolverMenu_Resources"
                Return EvolverResourcesMenu.ConstructMenu(g_Context)
            Case "EvolverMenu_Examples"
                Return ExamplesMenu.ConstructMenu()
            Case Else
                Return Nothing
        End Select
    End Function

#Region " Properties "
    Public ReadOnly Property NotificationBadgeVisible() As Boolean
        Get
            Return g_ExcelInterface.Ribbon.ControlLastVisibleStateReturned("EvolverMenu_Evolver_Notifications")
        End Get
    End Property
#End Region


End Class
