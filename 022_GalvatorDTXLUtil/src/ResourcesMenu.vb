' Builds an add-in's resources menu: product help, web links and technical support. Each
' Construct... method appends a heading and its commands in the order it is called. As in the
' application menu, the base receives a server for the product's string category, while this class
' keeps one over the shared AddinMenu category, and the X lookups also pass the product name. The
' help section nests a developer-kit submenu: its entries carry a common suffix, and the context's
' example files are added to it when present.
Imports Galvator.DT.Core

''' <summary>
''' This class is used to contain standard functionality for both @RISK and PrecisionTree.  
''' </summary>
Public MustInherit Class ResourcesMenu(Of T As {AddinContext})
    Inherits GeneralizedMenu

    ''' <summary>
    ''' Typed as T so subclasses use their own context type; it is set once in the constructor.
    ''' </summary>
    Private m_Context As T
    Private m_StrServer As StringServer

    Public Sub New(ByVal p_Context As T)
        ' Built from the parameter, because m_Context is not yet assigned when MyBase.New runs.
        MyBase.New(p_Context.CreateStringServer(Utilities.GetLocalizedStringCategoryByProduct(p_Context.Product), "RibbonMenu_Resources"))
        m_Context = p_Context
        m_StrServer = p_Context.CreateStringServer(LocalizedStringCategory.AddinMenu, "RibbonMenu_Resources")
    End Sub

    Public ReadOnly Property Context As T
        Get
            Return m_Context
        End Get
    End Property

    ''' <summary>
    ''' The optional flag lets a product leave out the getting-started guide; every other command in
    ''' this section is always added.
    ''' </summary>
    Public Overridable Sub ConstructProductHelpSection(Optional p_IncludeGettingStartedGuideOption As Boolean = True)
        AddHeading(Nothing, GetResourceString("ProductHelp"))
        ' Only the Help and Knowledgebase commands name an image, and both defer loading it.
        AddCommand(Nothing, "ResourcesCommand_ShowHelp", GetResourceStringX("ShowHelp_Caption"), GetResourceStringX("ShowHelp_ToolTip"), p_DeferImage:=True, p_ImageName:="Help")
        If p_IncludeGettingStartedGuideOption Then
            AddCommand(Nothing, "ResourcesCommand_ShowGettingStartedGuide", GetResourceString("ShowGettingStartedGuide_Caption"), GetResourceStringX("ShowGettingStartedGuide_ToolTip"), True)
        End If
        AddCommand(Nothing, "ResourcesCommand_InstallationGuide", GetResourceString("InstallationGuide_Caption"), GetResourceString("InstallationGuide_ToolTip"))
        ' Called between the installation guide and the EULA, so the developer-kit submenu appears
        ' at that position.
        ConstructXDKSubMenu()
        AddCommand(Nothing, "ResourcesCommand_ShowEULA", GetResourceString("ShowEULA_Caption"), GetResourceString("ShowEULA_ToolTip"), True)
        AddCommand(Nothing, "ResourcesCommand_ShowReadme", GetResourceString("ShowReadme_Caption"), GetResourceStringX("ShowReadme_ToolTip"))
    End Sub

    Public Overridable Sub ConstructWebLinksSection()
        AddHeading(Nothing, GetResourceString("WebLinks"))
        AddCommand(Nothing, "ResourcesCommand_HomePage", GetResourceString("HomePage_Caption"), GetResourceString("HomePage_ToolTip"))
        AddCommand(Nothing, "ResourcesCommand_CustomerCaseStudies", GetResourceString("CustomerCaseStudies_Caption"), GetResourceString("CustomerCaseStudies_ToolTip"))
        AddCommand(Nothing, "ResourcesCommand_TrainingAndEvents", GetResourceString("TrainingAndEvents_Caption"), GetResourceString("TrainingAndEvents_ToolTip"))
        AddCommand(Nothing, "ResourcesCommand_OnDemandWebinars", GetResourceString("OnDemandWebinars_Caption"), GetResourceString("OnDemandWebinars_ToolTip"))
        AddCommand(Nothing, "ResourcesCommand_VideoLibrary", GetResourceString("VideoLibrary_Caption"), GetResourceString("VideoLibrary_ToolTip"))
    End Sub

    Public Overridable Sub ConstructTechnicalSupportSection()
        AddHeading(Nothing, GetResourceString("TechnicalSupport"))
        AddCommand(Nothing, "ResourcesCommand_KnowledgeBase", GetResourceString("KnowledgeBase_Caption"), GetResourceString("KnowledgeBase_ToolTip"), p_DeferImage:=True, p_ImageName:="Knowledgebase")
        AddCommand(Nothing, "ResourcesCommand_ContactSupport", GetResourceString("ContactSupport_Caption"), GetResourceString("ContactSupport_ToolTip"))
        AddCommand(Nothing, "ResourcesCommand_Diagnostics", GetResourceString("Diagnostics_Caption"), GetResourceString("Diagnostics_ToolTip"))
    End Sub

    Private Sub ConstructXDKSubMenu()
        ' The suffix is fetched once and appended to the submenu tooltip and to both documentation
        ' tooltips.
        Dim l_DeveloperKitButtonSuffix As String = Context.CommonString(CommonString.DeveloperKitButtonSuffix)
        Dim l_SubMenu As GeneralizedMenuItem = AddSubMenu(Nothing, "ResourcesMenu_DeveloperKitHelp", GetResourceStringX("DeveloperKitHelp_Caption"), String.Concat(GetResourceStringX("DeveloperKitHelp_ToolTip"), l_DeveloperKitButtonSuffix))
        ' Set to True and never changed, so both documentation commands are always enabled.
        Dim l_Enabled As Boolean = True
        AddHeading(l_SubMenu, GetResourceString("XDKDocumentation"))
        AddCommand(l_SubMenu, "ResourcesCommand_ShowAutomationGuide",
                   p_Caption:=GetResourceString("ShowAutomationGuide_Caption"),
                   p_Description:=String.Concat(GetResourceString("ShowAutomationGuide_ToolTip"), l_DeveloperKitButtonSuffix), p_Enabled:=l_Enabled)
        AddCommand(l_SubMenu, "ResourcesCommand_ShowDeveloperKitHelp",
                   p_Caption:=GetResourceStringX("ShowDeveloperKitHelp_Caption"),
                   p_Description:=String.Concat(GetResourceStringX("ShowDeveloperKitHelp_ToolTip"), l_DeveloperKitButtonSuffix), p_Enabled:=l_Enabled)

        ' When XDKExamples is Nothing, the submenu holds only the heading and the two
        ' documentation commands. Otherwise the example files are added to this same submenu under
        ' the id ResourcesCommand_OpenXDKExampleFile.
        If Context.XDKExamples IsNot Nothing Then
            Context.XDKExamples.AppendToExistingMenu(Context, "ResourcesCommand_OpenXDKExampleFile", Me, l_SubMenu)
        End If
    End Sub

    ''' <summary>
    ''' Plain lookup through the AddinMenu server created with "RibbonMenu_Resources".
    ''' </summary>
    Private Function GetResourceString(ByVal p_ResourceKey As String) As String
        Return m_StrServer.ResourceString(p_ResourceKey)
    End Function

    ''' <summary>
    ''' Same lookup, also passing Context.ProductName, for strings that mention the product.
    ''' </summary>
    Private Function GetResourceStringX(ByVal p_ResourceKey As String) As String
        Return m_StrServer.ResourceString(p_ResourceKey, Context.ProductName)
    End Function

End Class
