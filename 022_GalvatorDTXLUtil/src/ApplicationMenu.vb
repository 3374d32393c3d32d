' Builds an add-in's application menu on top of GeneralizedMenu. Each Construct... method appends
' a heading and its commands in the order it is called, so the subclass decides which sections
' appear and in what order. Captions come from two string servers: the base gets one for the
' product's own category, and this class keeps a second over the shared AddinMenu category. The
' ...X lookups pass Context.ProductName as well. Commands are told apart by string ids, and p_Key
' separates items that share an id. Development mode state lives in the context and is flipped by
' CheckIfDevModeEnabled.
Imports Galvator.DT.Core
''' <summary>
''' This class is used to contain standard functionality for both @RISK and PrecisionTree.  
''' </summary>
Public MustInherit Class ApplicationMenu(Of T As {AddinContext})
    Inherits GeneralizedMenu

    ''' <summary>
    ''' Typed as T so subclasses reach their own context members without casts; it is set once in
    ''' the constructor and only read after that.
    ''' </summary>
    Private m_Context As T
    ''' <summary>
    ''' Server over LocalizedStringCategory.AddinMenu, separate from the product-category server
    ''' given to the base constructor; only GetResourceString and GetResourceStringX use it.
    ''' </summary>
    Private m_StrServer As StringServer

    Public Sub New(ByVal p_Context As T)
        ' The base server is built from the parameter, not from m_Context, because MyBase.New has
        ' to run before the field is assigned.
        MyBase.New(p_Context.CreateStringServer(Utilities.GetLocalizedStringCategoryByProduct(p_Context.Product),
                                                "RibbonMenu_Application"))
        m_Context = p_Context
        m_StrServer = p_Context.CreateStringServer(LocalizedStringCategory.AddinMenu, "RibbonMenu_Application")
    End Sub

    Public ReadOnly Property Context As T
        Get
            Return m_Context
        End Get
    End Property

    Public Overridable Sub ConstructInfoSection()
        ' The heading is the full product name, a space and the version string; " - " and the
        ' edition name are appended only when IsLegacyEdition is true for the licensed edition, so
        ' a non-legacy edition shows no edition text.
        AddHeading(Nothing, String.Concat(ProductInfo.FullProductName(Context.Product, Context.Language, Context.License.Edition), " ", Context.Version.VersionString(),
                                          If(ProductInfo.IsLegacyEdition(Context.License.Edition), String.Concat(" - ", ProductInfo.EditionName(Context.License.Edition, Context.Language)), "")))
        ' These three commands use the X lookups, so their captions and tooltips can include the
        ' product name.
        AddCommand(Nothing, "ApplicationCommand_ShowWelcomeScreen", GetResourceStringX("ShowWelcomeScreen_Caption"), GetResourceStringX("ShowWelcomeScreen_ToolTip"))
        AddCommand(Nothing, "ApplicationCommand_FeatureRequest", GetResourceStringX("FeatureRequest_Caption"), GetResourceStringX("FeatureRequest_ToolTip"))
        AddCommand(Nothing, "ApplicationCommand_ShowAboutDialog", GetResourceStringX("ShowAboutDialog_Caption"), GetResourceStringX("ShowAboutDialog_ToolTip"))
        ' The beta-only commands use literal English text, not resource strings; the first one
        ' carries a divider line to set the pair apart from the commands above.
        If Context.License.LicenseType = ProductLicenseType.Beta Then
            AddCommand(Nothing, "ApplicationCommand_DisplayPreReleaseNotes", "Beta Release &Notes...", "Learn more about the @RISK 8.0 beta.", p_DisplayDividerLine:=True)
            AddCommand(Nothing, "ApplicationCommand_SendPrereleaseFeedback", "&Send Beta Feedback...", "Send feeback to Galvator about this beta.")
        End If
    End Sub

    Public Overridable Sub ConstructDevModeSection()
        ' Every caption in this section is literal English. Three submenus follow: debugging,
        ' registry and tools.
        AddHeading(Nothing, "Development Mode")

        ' AddSubMenu returns the item that later AddCommand calls use as their parent; a parent of
        ' Nothing puts an item at the top level.
        Dim l_DebuggingMenuItem As GeneralizedMenuItem = AddSubMenu(Nothing, "ApplicationMenu_DevModeOptions", "Debugging Options", Nothing)
        ' Each check state is the context flag's value read at build time, passed as a plain
        ' Boolean.
        AddCommand(l_DebuggingMenuItem,
                   "ApplicationCommand_ToggleDevelopmentMode",
                   "Development Mode",
                   p_IsChecked:=Context.InDevelopmentMode)
        AddCommand(l_DebuggingMenuItem,
                   "ApplicationCommand_ToggleDeveloperUpdates",
                   "Developer Updates",
                   p_DisplayDividerLine:=True,
                   p_IsChecked:=Context.DeveloperUpdates)
        AddCommand(l_DebuggingMenuItem,
                   "ApplicationCommand_ToggleUseTestHelp",
                   "Use Test Help",
                   p_IsChecked:=Context.UseTestHelp)
        AddCommand(l_DebuggingMenuItem,
                   "ApplicationCommand_ToggleUseTestNews",
                   "Use Test News",
                   p_IsChecked:=Context.UseTestNews)
        ' The sandbox toggle is disabled when the context reports IsUnderGalvatorDomain.
        AddCommand(l_DebuggingMenuItem,
                   "ApplicationCommand_ToggleUseTelemetrySandbox",
                   "Use Telemetry Sandbox",
                   p_IsChecked:=Context.UseTelemetrySandbox,
                   p_Enabled:=Not Context.IsUnderGalvatorDomain)
        AddCommand(l_DebuggingMenuItem,
                   "ApplicationCommand_ToggleLocalizationDebugging",
                   "Use Localization Debugging",
                   p_IsChecked:=Galvator.DT.Core.Localization.DebugMode)
        AddCommand(l_DebuggingMenuItem, "ApplicationCommand_ToggleLicenseManagerDisplayMode", "Display License Manager from CPP", p_IsChecked:=Context.DisplayLicenseManagerFromCPP)

        Dim l_RegistryMenuItem As GeneralizedMenuItem = AddSubMenu(Nothing, "ApplicationMenu_DevModeRegistry", "Registry", Nothing)
        ' Both registry commands share one id; only p_Key ("HKCU" or "HKLM") tells them apart.
        AddCommand(l_RegistryMenuItem, "ApplicationCommand_OpenRegEdit", "@RISK - HKCU Branch", p_Key:="HKCU")
        AddCommand(l_RegistryMenuItem, "ApplicationCommand_OpenRegEdit", "@RISK - HKLM Branch", p_Key:="HKLM")

        Dim l_ToolsMenuItem As GeneralizedMenuItem = AddSubMenu(Nothing, "ApplicationMenu_DevModeTools", "Tools", Nothing)
        AddCommand(l_ToolsMenuItem, "ApplicationCommand_SVGPreviewer", "SVG Previewer...")
        AddCommand(l_ToolsMenuItem, "ApplicationCommand_ShowTelemetryDebugLog", "View Telemetry Debug Log...")
        AddCommand(l_ToolsMenuItem, "ApplicationCommand_StandardizeExampleFileFormatting", "Standardize Example File Formatting...")
        ' Test commands for the Cryptlex implementation
        AddCommand(l_ToolsMenuItem, "ApplicationCommand_CheckIfCryptlexTrialValid", "Is Cryptlex trial valid?...")
        AddCommand(l_ToolsMenuItem, "ApplicationCommand_CheckExpiredCryptlexTrial", "Is Cryptlex trial expired?...")
        AddCommand(l_ToolsMenuItem, "ApplicationCommand_ResetCryptlexLocalLicenses", "Reset Cryptlex Local Licenses")
    End Sub


    Public Overridable Sub ConstructNotificationSection()
        ' Adds only the heading; NotificationCollection.ConstructMenuItems can then add the active
        ' notifications as top-level commands of a GeneralizedMenu.
        AddHeading(Nothing, GetResourceString("Notifications"))
    End Sub

    Public Overridable Sub ConstructManagementSection()
        AddHeading(Nothing, GetResourceString("ProductMangement"))
        AddCommand(Nothing, "ApplicationCommand_LicenseManager", GetResourceString("LicenseManager_Caption"), GetResourceString("LicenseManager_ToolTip"))
        AddCommand(Nothing, "ApplicationCommand_CheckForSoftwareUpdates", GetResourceString("CheckForSoftwareUpdates_Caption"), GetResourceString("CheckForSoftwareUpdates_ToolTip"))
        ' Unlike the caption, the UsageReporting tooltip uses the X lookup and so can include the
        ' product name.
        AddCommand(Nothing, "ApplicationCommand_UsageReporting", GetResourceString("UsageReporting_Caption"), GetResourceStringX("UsageReporting_ToolTip"))

        ' The five entries that follow all share the id ApplicationCommand_LoadAddin; the Product
        ' value passed as key separates them, and they appear in the order listed.
        Dim l_DTSMenuItem As GeneralizedMenuItem = AddSubMenu(Nothing, "ApplicationMenu_DecisionTools", GetResourceString("DecisionTools_Caption"), GetResourceString("DecisionTools_ToolTip"), True)
        AddOneDTSItem(Me, l_DTSMenuItem, Product.Risk)
        AddOneDTSItem(Me, l_DTSMenuItem, Product.Evolver)
        AddOneDTSItem(Me, l_DTSMenuItem, Product.NeuralTools)
        AddOneDTSItem(Me, l_DTSMenuItem, Product.PrecisionTree)
        AddOneDTSItem(Me, l_DTSMenuItem, Product.StatTools)
        ' Parent is Nothing, so the unload command sits at the top level below the DecisionTools
        ' submenu rather than inside it.
        AddCommand(Nothing, "ApplicationCommand_UnloadAddIn", GetResourceStringX("UnloadAddIn_Caption"), GetResourceStringX("UnloadAddIn_ToolTip"))
    End Sub

    ''' <summary>
    ''' Adds one "load add-in" command keyed by product. The item is enabled only when that
    ''' product's launcher file exists on disk, and checked according to Context(p_Product). The
    ''' developer-kit suffix is added to the description for every product except Risk.
    ''' </summary>
    Private Sub AddOneDTSItem(p_Menu As GeneralizedMenu, p_SubMenu As GeneralizedMenuItem, p_Product As Product)
        ' File.Exists returns False for an empty or inaccessible path instead of throwing, so a
        ' missing launcher just greys out the entry.
        Dim l_Enabled As Boolean = System.IO.File.Exists(Context.ProductAddinLauncherPath(p_Product))
        ' Uses the context's default indexed property keyed by Product; its Boolean value becomes
        ' the check mark.
        Dim l_IsChecked As Boolean = Context(p_Product)
        ' For Product.Evolver the description is the product description followed by the
        ' developer-kit suffix; for Product.Risk the suffix is "", so the description is left as
        ' it is.
        Dim l_DeveloperKitButtonSuffix = If(p_Product <> Product.Risk, Context.CommonString(CommonString.DeveloperKitButtonSuffix), "")
        AddCommand(p_SubMenu, "ApplicationCommand_LoadAddin",
                    ProductInfo.ProductName(p_Product),
                    p_Description:=String.Concat(
                    ProductInfo.ProductDescription(p_Product, Context.Language),
                    l_DeveloperKitButtonSuffix),
                    p_Enabled:=l_Enabled, p_IsChecked:=l_IsChecked, p_Key:=p_Product)
    End Sub

    ''' <summary>
    ''' Toggles development mode only while Alt and Shift are both held. Leaving development mode
    ''' needs no input. Entering it needs the SHA-256 hash of the InputBox text to match the kept
    ''' hash; a cancelled box returns an empty string and leaves the mode unchanged.
    ''' </summary>
    Protected Sub CheckIfDevModeEnabled()
        ' Nothing happens unless both keys are down at the moment of the call; And evaluates both
        ' key reads, which gives the same result as AndAlso here.
        If My.Computer.Keyboard.AltKeyDown And My.Computer.Keyboard.ShiftKeyDown Then
            If Context.InDevelopmentMode Then
                Context.InDevelopmentMode = False
            ElseIf StringUtil.ComputeHash_SHA256(InputBox("Enter Development Mode Password", "Cydavio", Nothing)) = "fe1f7c90e25c2dd2413d3d8ead2352be1f89486597e3df5f98aa051b9e1afea3" Then
                Context.InDevelopmentMode = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Plain lookup through the AddinMenu server created with "RibbonMenu_Application", with no
    ''' extra argument.
    ''' </summary>
    Private Function GetResourceString(ByVal p_ResourceKey As String) As String
        Return m_StrServer.ResourceString(p_ResourceKey)
    End Function

    ''' <summary>
    ''' Same lookup, but Context.ProductName is also passed, for strings that mention the product.
    ''' </summary>
    Private Function GetResourceStringX(ByVal p_ResourceKey As String) As String
        Return m_StrServer.ResourceString(p_ResourceKey, Context.ProductName)
    End Function


End Class
