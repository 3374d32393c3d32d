' Builds the ribbon drop-down menus for the add-in and its developer-kit help, and defines the
' notifications listed in the main menu. AtRiskMenu.ConstructMenu refreshes the shared
' notification collection before asking whether any are active, then lets the collection add their
' items. Each Notification subclass decides whether it is active in UpdateState, supplies
' MenuDisplayText, and acts in Invoke. Menu commands pass integer IDs as text parameters
' (products, feature codes) for their handlers to read back. DeveloperKitHelpMenu caches its
' example list for OpenExampleFromCommand, and two notifications throttle their checks with
' Environment.TickCount.
Option Explicit On
Option Strict On
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core

''' <summary>
''' Rebuilds the main drop-down on each call, in a fixed order: version heading, welcome and about
''' items, beta items, development section, active notifications, product management commands,
''' product submenu and unload command.
''' </summary>
Friend Class AtRiskMenu

    Public Shared Function ConstructMenu() As GeneralizedMenu

        ' Holding Alt and Shift while the menu is built toggles development mode. If it is
        ' already on, it turns off with no prompt; otherwise it turns on only when the typed
        ' password matches. Only the password's SHA-256 hash is kept here.
        If My.Computer.Keyboard.AltKeyDown And My.Computer.Keyboard.ShiftKeyDown Then
            If g_Context.InDevelopmentMode Then
                g_Context.InDevelopmentMode = False
            ElseIf StringUtil.ComputeHash_SHA256(InputBox("Enter Development Mode Password", "Galvator", "")) = "ccec8c4f2c0a9019ee2b6d0b9ae4a89daf3cec7cf9e4a5cb8154fe3ac69259b1" Then
                g_Context.InDevelopmentMode = True
            End If
        End If

        Dim retVal As New GeneralizedMenu(g_Context.CreateStringServer(LocalizedStringCategory.RibbonMenu, "RibbonMenu_@RISK"))

        'Add a heading that shows the product version
        retVal.AddHeading(Nothing, "@RISK " + g_Context.Version.VersionString + " - " + ProductInfo.EditionName(g_Context.License.Edition, g_Context.Language))

        retVal.AddLocalizedCommand(Nothing, "RiskCommand_ShowWelcomeScreen", "ShowWelcomeScreen_Caption", "ShowWelcomeScreen_ToolTip")
        retVal.AddLocalizedCommand(Nothing, "RiskCommand_ShowAboutDialog", "ShowAboutDialog_Caption", "ShowAboutDialog_ToolTip")

        ' Beta-only items use fixed English text through AddCommand instead of localized resource
        ' keys.
        If g_Context.License.LicenseType = ProductLicenseType.Beta Then
            retVal.AddCommand(Nothing, "RiskCommand_ShowReadme", "Beta Release &Notes...", "Learn more about the @RISK 8.0 beta.", True)
            retVal.AddCommand(Nothing, "RiskCommand_SendPrereleaseFeedback", "&Send Beta Feedback...", "Send feeback to Galvator about this beta.")
        End If

        ' This check runs after the Alt+Shift toggle above, so switching development mode changes
        ' this same menu rather than the next one.
        If g_Context.InDevelopmentMode Then
            ConstructDevModeSection(retVal)
        End If

        ' The collection is refreshed with the menu-display source before HasActiveNotifications
        ' is read, so the heading and items follow the current state rather than the last refresh.
        g_ExcelInterface.Notifications.Update(NotificationCollection.UpdateSource.MenuDisplayEvent)
        If g_ExcelInterface.Notifications.HasActiveNotifications Then
            retVal.AddLocalizedHeading(Nothing, "Notifications")
            g_ExcelInterface.Notifications.ConstructMenuItems(retVal)
        End If

        retVal.AddLocalizedHeading(Nothing, "ProductMangement")
        retVal.AddLocalizedCommand(Nothing, "RiskCommand_LicenseManager", "LicenseManager_Caption", "LicenseManager_ToolTip")
        retVal.AddLocalizedCommand(Nothing, "RiskCommand_CheckForSoftwareUpdates", "CheckForSoftwareUpdates_Caption", "CheckForSoftwareUpdates_ToolTip")
        retVal.AddLocalizedCommand(Nothing, "RiskCommand_UsageReporting", "UsageReporting_Caption", "UsageReporting_ToolTip")

        ' The returned submenu item is the parent for the per-product commands added next.
        Dim dtsMenu = retVal.AddLocalizedSubMenu(Nothing, "RiskMenu_DecisionTools", "DecisionTools_Caption", , True)
        ConstructDecisionToolsSubMenu(retVal, dtsMenu)


        retVal.AddLocalizedCommand(Nothing, "RiskCommand_UnloadAddIn", "UnloadAddIn_Caption", "UnloadAddIn_ToolTip")

        Return retVal
    End Function

    ''' <summary>
    ''' Adds the development-only items: toggles whose checked state mirrors the current context
    ''' settings, registry shortcuts, tools, tests, an optional schedule-analysis submenu, and one
    ''' command per feature code.
    ''' </summary>
    Private Shared Sub ConstructDevModeSection(ByVal p_Menu As GeneralizedMenu)
        Dim subMenu As GeneralizedMenuItem

        p_Menu.AddHeading(Nothing, "Development Mode")

        subMenu = p_Menu.AddSubMenu(Nothing, "RiskMenu_DevModeOptions", "Debugging Options")
        p_Menu.AddCommand(subMenu, "RiskCommand_ToggleDevelopmentMode", "Development Mode", , , , , g_Context.InDevelopmentMode)
        p_Menu.AddCommand(subMenu, "RiskCommand_ToggleDeveloperUpdates", "Developer Updates", , True, , , g_Context.DeveloperUpdates)
        p_Menu.AddCommand(subMenu, "RiskCommand_ToggleUseTestHelp", "Use Test Help", , , , , g_Context.UseTestHelp)
        p_Menu.AddCommand(subMenu, "RiskCommand_ToggleUseTelemetrySandbox", "Use Telemetry Sandbox", , , Not g_Context.IsUnderGalvatorDomain, , g_Context.UseTelemetrySandbox)
        p_Menu.AddCommand(subMenu, "RiskCommand_ToggleLocalizationDebugging", "Use Localization Debugging", , , , , Localization.DebugMode)

        subMenu = p_Menu.AddSubMenu(Nothing, "RiskMenu_DevModeRegistry", "Registry")
        ' Both registry items share one command ID, and the trailing parameter HKCU or HKLM tells
        ' the handler which branch to open.
        p_Menu.AddCommand(subMenu, "RiskCommand_OpenRegEdit", "@RISK - HKCU Branch", , , , , , "HKCU")
        p_Menu.AddCommand(subMenu, "RiskCommand_OpenRegEdit", "@RISK - HKLM Branch", , , , , , "HKLM")

        subMenu = p_Menu.AddSubMenu(Nothing, "RiskMenu_DevModeTools", "Tools")
        p_Menu.AddCommand(subMenu, "RiskCommand_SVGPreviewer", "SVG Previewer...")
        p_Menu.AddCommand(subMenu, "RiskCommand_ShowTelemetryDebugLog", "View Telemetry Debug Log...")
        p_Menu.AddCommand(subMenu, "RiskCommand_StandardizeExampleFileFormatting", "Standarize Example File Formatting...")

        subMenu = p_Menu.AddSubMenu(Nothing, "RiskMenu_DevModeTests", "Tests")
        p_Menu.AddCommand(subMenu, "RiskCommand_OpenUnitTester", "Open Unit Tester...")
        p_Menu.AddCommand(subMenu, "RiskCommand_GenericTest", "Generic Test")

        ' The schedule-analysis submenu appears only when that feature code is enabled in the
        ' context's codes.
        If FeatureCodeUtil.FeatureCodeEnabled(g_Context.FeatureCodes, Main.FeatureCodes.ScheduleRiskAnalysis) Then
            Dim sraMenu = p_Menu.AddSubMenu(Nothing, "RiskMenu_DevModeSRA", "Schedule Risk Analysis")
            p_Menu.AddCommand(sraMenu, "RiskCommand_SRAImport", "Import")
        End If

        Dim featureCodeMenu = p_Menu.AddSubMenu(Nothing, "RiskMenu_FeatureCodes", "Feature Codes")

        Dim i As Main.FeatureCodes
        ' Enum.GetValues returns every defined member, so a new member of Main.FeatureCodes gets
        ' its own item without changes here. An item is checked when its code is enabled, and its
        ' parameter is the member's integer value as text: a member with value 3 gets "3". Its
        ' display text is looked up by the member's name.
        For Each value As Object In System.Enum.GetValues(GetType(Main.FeatureCodes))

            i = CType(value, Main.FeatureCodes)
            p_Menu.AddCommand(featureCodeMenu, "RiskCommand_SelectFeatureCode", FeatureCodeUtil.FeatureCodeDisplayString(g_Context.Product, value.ToString), , , , , FeatureCodeUtil.FeatureCodeEnabled(g_Context.FeatureCodes, i), CStr(CInt(i)))
        Next
    End Sub

    ''' <summary>
    ''' Adds one item per listed product under the given submenu, in this fixed order.
    ''' </summary>
    Private Shared Sub ConstructDecisionToolsSubMenu(p_Menu As GeneralizedMenu, p_SubMenu As GeneralizedMenuItem)
        AddOneDTSItem(p_Menu, p_SubMenu, Product.dt)
        AddOneDTSItem(p_Menu, p_SubMenu, Product.dtWizard)
        AddOneDTSItem(p_Menu, p_SubMenu, Product.dtFit)
        AddOneDTSItem(p_Menu, p_SubMenu, Product.dtPro)
        AddOneDTSItem(p_Menu, p_SubMenu, Product.dtViewer)
        AddOneDTSItem(p_Menu, p_SubMenu, Product.Evolver)
    End Sub

    ''' <summary>
    ''' Gives the item two states: whether the product's launcher file exists on disk and whether
    ''' its add-in is already loaded. It also passes the product's integer value as the parameter,
    ''' so the shared load command knows which product to act on.
    ''' </summary>
    Private Shared Sub AddOneDTSItem(p_Menu As GeneralizedMenu, p_SubMenu As GeneralizedMenuItem, p_Product As Product)
        Dim isInstalled As Boolean = System.IO.File.Exists(g_Context.ProductAddinLauncherPath(p_Product))
        Dim isLoaded As Boolean = g_Context.ProductAddInLoaded(p_Product)
        p_Menu.AddCommand(p_SubMenu, "RiskCommand_LoadAddin", ProductInfo.ProductName(p_Product), ProductInfo.ProductDescription(p_Product, g_Context.Language), , isInstalled, , isLoaded, CStr(CInt(p_Product)))
    End Sub
End Class

Public Class DeveloperKitHelpMenu
    ''' <summary>
    ''' Loaded on the first menu build and kept for the life of the process. OpenExampleFromCommand
    ''' reads it, so it depends on ConstructMenu having run first.
    ''' </summary>
    Private Shared s_XDKExamples As ExampleCollection

    Public Shared Function ConstructMenu() As GeneralizedMenu
        ' Prefers the list for the current language abbreviation and falls back to the generic
        ' ExampleList.xml. If neither exists it throws FileNotFoundException naming the generic
        ' path, and because the field stays Nothing, the next menu build tries again.
        If s_XDKExamples Is Nothing Then
            Dim examplesFileName = g_Context.ProgramDirectory & "\XDK\Examples\ExampleList_" & Localization.LanguageAbbreviation(g_Context.Language) & ".xml"
            If Not System.IO.File.Exists(examplesFileName) Then
                examplesFileName = g_Context.ProgramDirectory & "\XDK\Examples\ExampleList.xml"
                If Not System.IO.File.Exists(examplesFileName) Then
                    Throw New System.IO.FileNotFoundException(examplesFileName)
                End If
            End If
            s_XDKExamples = New ExampleCollection(examplesFileName)
        End If

        Dim retVal As New GeneralizedMenu(g_Context.CreateStringServer(LocalizedStringCategory.RibbonMenu, "RibbonMenu_XDKHelp"))

        retVal.AddLocalizedHeading(Nothing, "Heading_XDKDocumentation")

        retVal.AddLocalizedCommand(Nothing, "RiskCommand_ShowAutomationGuide", "ShowAutomationGuide_Caption", "ShowAutomationGuide_ToolTip")
        retVal.AddLocalizedCommand(Nothing, "RiskCommand_ShowDeveloperKitHelp", "ShowDeveloperKitHelp_Caption", "ShowDeveloperKitHelp_ToolTip", True)
        retVal.AddLocalizedCommand(Nothing, "RiskCommand_ShowRISKOptimizerDeveloperKitHelp", "ShowRISKOptimizerDeveloperKitHelp_Caption", "ShowRISKOptimizerDeveloperKitHelp_ToolTip")

        If s_XDKExamples IsNot Nothing Then s_XDKExamples.AppendToExistingMenu(g_Context, "RiskCommand_OpenXDKExampleFile", retVal)

        Return retVal
    End Function

    ''' <summary>
    ''' The parameter must be an integer ID in text form, or CInt throws. The example's file name is
    ''' resolved under the XDK examples folder of the program directory and opened in the host Excel
    ''' instance, and then the open is recorded in telemetry.
    ''' </summary>
    Public Shared Sub OpenExampleFromCommand(p_CommandParameter As String)
        Dim example = s_XDKExamples.ExampleFromID(CInt(p_CommandParameter))

        Dim exampleFileName = g_Context.ProgramDirectory & "\XDK\Examples\" & example.FileName

        g_ExcelApplication.Workbooks.Open(exampleFileName)

        g_Context.Telemetry.RecordEvent_Examples_OpenLocal(example.FileName)
    End Sub
End Class

''' <summary>
''' Shows an alert when the remote welcome-content version differs from the one stored under the
''' current user's registry key. Checks run at most once a day and the download is asynchronous, so
''' the result arrives through EvaluateContentVersion and shows up on a later update.
''' </summary>
Friend Class WelcomeScreenContentNotification
    Inherits Notification

    ''' <summary>
    ''' Compared against elapsed Environment.TickCount values, which count milliseconds.
    ''' </summary>
    Const MINIMUM_RECHECK_TIME As Long = 86400000 '24 hours in milliseconds

    Private m_NewContentAvailable As Boolean
    Private m_DownloadInProgress As Boolean
    ''' <summary>
    ''' Zero means no check has run yet, which lets the first update check at once.
    ''' </summary>
    Private m_LastCheckTime As Integer = 0
    Private m_ContentVersion As String = String.Empty

    Public Sub New()
        Me.ImagePath = "AlertBell"
    End Sub

    Friend Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
        ' While a download is pending, this reports inactive and starts no second request.
        If m_DownloadInProgress Then Return False

        ' Once new content is flagged, no more downloads happen. Each update only rereads the
        ' registry, and the alert clears as soon as the stored version equals the downloaded one.
        If m_NewContentAvailable Then
            If m_ContentVersion = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Welcome Screen Content Version", String.Empty) Then
                m_NewContentAvailable = False
                Return False
            End If
            Return True
        End If

        Dim now = Environment.TickCount
        ' TickCount is 32-bit and wraps to negative after about 24.9 days, so elapsed time is
        ' taken modulo 2^32. Example: last = 2147483000 and, after a wrap, now = -2147483000. Then
        ' now - last = -4294966000, and adding 4294967296 gives 1296 ms, which is under a day, so
        ' no check runs.
        If (CLng(now) - m_LastCheckTime + 4294967296L) Mod 4294967296L < MINIMUM_RECHECK_TIME And m_LastCheckTime <> 0 Then Return False
        m_LastCheckTime = now
        ' Set before the request starts so that overlapping updates see the download as in
        ' progress; the callback's Finally block clears it.
        m_DownloadInProgress = True

        WebUtil.TryGetWebContentAsync(
            String.Format(
                WebUtil.GetHTTP(GalvatorHTTP.WelcomeNewsVersion,
                                g_Context.Language, False),
                g_Context.Product.ToString.ToLower(),
                g_Context.Version.Major()), AddressOf EvaluateContentVersion)

        ' Returns the flag as it stands now, because the downloaded answer is only applied when
        ' the callback runs.
        Return m_NewContentAvailable
    End Function

    ''' <summary>
    ''' Callback for the asynchronous download. A failed request or any exception leaves the alert
    ''' off, and the Finally block clears the in-progress flag so a later update can check again
    ''' once the interval has passed.
    ''' </summary>
    Private Sub EvaluateContentVersion(p_status As Boolean, p_XMLContent As String)
        Try
            m_DownloadInProgress = True
            If p_status Then
                ' The remote version comes from the FileVersion element and is kept, so
                ' UpdateState can compare it with the registry later without downloading again.
                m_ContentVersion = XMLUtil.GetElement(p_XMLContent, "FileVersion")

                If m_ContentVersion <> RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "Welcome Screen Content Version", String.Empty) Then
                    m_NewContentAvailable = True
                Else
                    m_NewContentAvailable = False
                End If
            Else
                m_NewContentAvailable = False
            End If
        Catch ex As Exception
            m_NewContentAvailable = False
        Finally
            m_DownloadInProgress = False
        End Try
    End Sub

    Public Overrides ReadOnly Property MenuDisplayText As String
        Get
            Return g_Context.ResourceString(LocalizedStringCategory.RibbonMenu, "Notification_MenuItem_WelcomeScreen")
        End Get
    End Property

    Public Overrides Sub Invoke()
        RiskMenuCommands.DisplayWelcomeScreen()
    End Sub
End Class

''' <summary>
''' Warns about an expiring subscription license, with a menu notification within 90 days and a
''' yes/no prompt at startup within 30 days. Borrowed licenses are excluded from both.
''' </summary>
Friend Class LicenseExpirationNotification
    Inherits Notification

    Const DISPLAY_NOTIFICATION_THRESHOLD = 90
    Const DISPLAY_BOOTUP_DIALOG_THRESHOLD = 30

    ''' <summary>
    ''' Returns without a message unless the license exists, is a subscription, expires within 30
    ''' days and is not borrowed. Example: with 12 days left the N-days text gets "12", and
    ''' answering Yes opens the license manager.
    ''' </summary>
    Public Shared Sub DisplayMessageAtBootupIfAppropriate()
        Dim licenseInfo = g_Context.License

        If licenseInfo Is Nothing Then Return
        If licenseInfo.LicenseType <> ProductLicenseType.Subscription Then Return
        If licenseInfo.DaysUntilLicenseExpiration > DISPLAY_BOOTUP_DIALOG_THRESHOLD Then Return
        If licenseInfo.IsBorrowedLicense Then Return

        Dim stringServer = g_Context.CreateStringServer(LocalizedStringCategory.RibbonMenu, "Notification_LicenseExpiration")

        Dim messageText As String
        Select Case g_Context.License.DaysUntilLicenseExpiration
            Case 0 : messageText = stringServer.ResourceString("SubscriptionExpiresToday")
            Case 1 : messageText = stringServer.ResourceString("SubscriptionLicenseWillExpireInOneDay")
            Case Else : messageText = stringServer.ResourceString("SubscriptionLicenseWillExpireInNDays", g_Context.License.DaysUntilLicenseExpiration.ToString)
        End Select

        ' Concurrent network users get a contact-the-administrator sentence and are offered the
        ' license manager only to review their license. Everyone else is offered it to renew.
        If licenseInfo.IsConcurrentNetworkLicense Then
            messageText = messageText & " " & stringServer.ResourceString("ContactAdministratorToRenewYourLicense") & vbCrLf & vbCrLf & stringServer.ResourceString("WouldYouLikeToGoToLicenseManagerToReviewLicenseInformation")
        Else
            messageText = messageText & vbCrLf & vbCrLf & stringServer.ResourceString("WouldYouLikeToGoToLicenseManagerToRenewLicense")
        End If

        If g_Context.DisplayAppYesNoQuery(messageText) Then
            RiskMenuCommands.DisplayLicenseManager()
        End If
    End Sub

    ''' <summary>
    ''' Active for non-borrowed subscriptions with 90 or fewer days left. AndAlso stops at the first
    ''' false test, so License is read only for subscriptions.
    ''' </summary>
    Friend Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
        Return g_Context.LicenseType = ProductLicenseType.Subscription AndAlso
               g_Context.License.DaysUntilLicenseExpiration <= DISPLAY_NOTIFICATION_THRESHOLD AndAlso
               Not g_Context.License.IsBorrowedLicense
    End Function

    Public Overrides ReadOnly Property MenuDisplayText As String
        Get
            ' Counts of 0 and 1 have their own wording; any other count is passed as text into the
            ' N-days string.
            Select Case g_Context.License.DaysUntilLicenseExpiration
                Case 0 : Return g_Context.ResourceString(LocalizedStringCategory.RibbonMenu, "Notification_MenuItem_SubscriptionExpiresToday")
                Case 1 : Return g_Context.ResourceString(LocalizedStringCategory.RibbonMenu, "Notification_MenuItem_SubscriptionExpiresInOneDay")
                Case Else : Return g_Context.ResourceString(LocalizedStringCategory.RibbonMenu, "Notification_MenuItem_SubscriptionExpiresInNDays",
                                g_Context.License.DaysUntilLicenseExpiration.ToString)
            End Select
        End Get
    End Property

    Public Overrides Sub Invoke()
        RiskMenuCommands.DisplayLicenseManager()
    End Sub

End Class

''' <summary>
''' Menu entry reporting that debug logging is on. UpdateState returns True unconditionally, so the
''' entry is active whenever it is in the collection.
''' </summary>
Friend Class LoggingNotification
    Inherits Notification

    Friend Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property MenuDisplayText As String
        Get
            Return g_Context.ResourceString(LocalizedStringCategory.RibbonMenu, "Notification_MenuItem_DebugLoggingEnabled")
        End Get
    End Property

    Public Overrides Sub Invoke()
        Dim loggingStringServer = g_Context.CreateStringServer(LocalizedStringCategory.RibbonMenu, "Notification_LoggingInformation")

        Dim message = loggingStringServer.ResourceString("LoggingIsEnabled", g_Context.ProductName) & vbCrLf & vbCrLf
        message &= loggingStringServer.ResourceString("Output", g_DebugLog.LogFilePath)

        ' The trigger path and the instruction for turning logging off are shown only when the log
        ' has a trigger file.
        If g_DebugLog.TriggerFilePath IsNot Nothing Then
            message &= vbCrLf & loggingStringServer.ResourceString("Trigger", g_DebugLog.TriggerFilePath) & vbCrLf
            message &= vbCrLf & loggingStringServer.ResourceString("InstructionToTurnOffLogging")
        End If

        g_Context.DisplayAppMessage(message)
    End Sub
End Class

''' <summary>
''' Flags an available software update through a late-bound CheckForUpdates call on g_RiskOL, made
''' at most once every 10 seconds. Once the registry postpone setting is seen, the notification
''' stays silent for the rest of the object's life.
''' </summary>
Friend Class SoftwareUpdateAvailableNotification
    Inherits Notification

    Const MINIMUM_RECHECK_TIME = 10000

    Dim m_UpdateAvailable As Boolean
    Dim m_Postponed As Boolean

    ''' <summary>
    ''' Starts at construction time, so the first real check waits at least 10 seconds after the
    ''' notification is created.
    ''' </summary>
    Dim m_LastCheckTime As Long = Environment.TickCount

    Friend Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
        If m_Postponed Then Return False

        ' m_Postponed makes a found postpone stick for this object without rereading the registry.
        If SoftwareUpdateUtil.IsPostponed(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "SuppressProductUpdateMessages2") Then
            m_Postponed = True
            Return False
        End If

        ' A positive result is kept, so the late-bound check is not repeated after it has found an
        ' update.
        If m_UpdateAvailable Then Return True

        Dim now As Long = Environment.TickCount

        ' When TickCount wraps from positive to negative, now would stay below the stored time for
        ' about 24.9 days; resetting the mark restarts the 10-second wait instead. Example: stored
        ' 2147480000 and now -2147483000, so the mark becomes -2147483000 and the next check waits
        ' until now reaches -2147473000.
        If m_LastCheckTime > 0L And now < 0L Then
            m_LastCheckTime = now
        End If

        If now < m_LastCheckTime + MINIMUM_RECHECK_TIME Then Return False
        m_LastCheckTime = now

        ' The call passes False as its first argument here and True in Invoke; its Boolean result
        ' becomes the notification state.
        m_UpdateAvailable = CBool(CallByName(g_RiskOL, "CheckForUpdates", CallType.Method, False, True, g_Context.License.AuthorizationHandle))
        Return m_UpdateAvailable
    End Function

    Public Overrides ReadOnly Property MenuDisplayText As String
        Get
            Return g_Context.ResourceString(LocalizedStringCategory.RibbonMenu, "Notification_MenuItem_SoftwareUpdateAvailable")
        End Get
    End Property

    Public Overrides Sub Invoke()
        CallByName(g_RiskOL, "CheckForUpdates", CallType.Method, True, True, g_Context.License.AuthorizationHandle)
    End Sub
End Class

''' <summary>
''' Warns when a known workbook that has a file path contains a VBA project and Excel's macro
''' setting is not enable-all.
''' </summary>
Friend Class VBAMacroNotification
    Inherits Notification

    Friend Overrides Function UpdateState(p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
        g_DebugLog.WriteText("VBAMacroNotification.UpdateState")

        ' The major version supplies the "NN.0" segment of the Office registry paths below.
        Dim excelMajorVersion As XLMajorVersion = XLApplication.VersionNaive(g_ExcelApplication)

        ' Check the state of the general user macro environment
        ' registry flag.  1 = Enable All Macros
        Dim generalUserMacroEnvironment = RegistryUtil.ReadValue("HKEY_CURRENT_USER\Software\Policies\Microsoft\Office\" & CStr(excelMajorVersion) & ".0\Excel\Security", "VBAWarnings", -1)
        Dim specificUserMacroEnvironment = RegistryUtil.ReadValue("HKEY_CURRENT_USER\Software\Microsoft\Office\" & CStr(excelMajorVersion) & ".0\Excel\Security", "VBAWarnings", -1)

        ' If the user macro environment is 1 = Enable All Macros, then there
        ' is no need for the warning.
        If generalUserMacroEnvironment = 1 OrElse (generalUserMacroEnvironment = -1 AndAlso specificUserMacroEnvironment = 1) Then
            Return False
        Else
            ' Stops at the first problematic workbook; with no known workbooks, no warning is
            ' shown.
            For Each workbook In g_Context.KnownWorkbooks
                If WorkbookIsProblematic(workbook.Workbook) Then Return True
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Workbooks with an empty Path and those without a VBA project are not flagged. An exception
    ''' while reading either property also counts as not problematic.
    ''' </summary>
    Private Function WorkbookIsProblematic(p_Workbook As Excel.Workbook) As Boolean
        Try
            If p_Workbook.Path = "" Then Return False
            If Not p_Workbook.HasVBProject Then Return False
        Catch e As Exception
            Return False
        End Try

        Return True
    End Function

    Public Overrides ReadOnly Property MenuDisplayText As String
        Get
            Return g_Context.ResourceString(LocalizedStringCategory.RibbonMenu, "Notification_MenuItem_VBAMacroWarning")
        End Get
    End Property

    Public Overrides Sub Invoke()
        g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RibbonMenu, "Notification_VBAMacro_WarningWorkbookContainingMacro"))
    End Sub
End Class
