Option Strict On
Option Explicit On
Option Infer Off


''' <summary>
''' DO NOT use the following code in other projects.  It is ONLY intended
''' for use in Galvator.DT.Core projects.
''' </summary>
Friend Module LocalizationInternal

    ''' <summary>
    ''' Starts False and is read and written only through the DebugMode property.
    ''' </summary>
    Private s_DebugMode As Boolean = False

#Region "Functions for Retrieving Language-Sensitive Strings"

    ''' <summary>
    ''' Turns the CommonString member's name into the key, so a member named Foo is looked up as
    ''' "CommonString_Foo" through the Common category prefix. Only three format arguments are
    ''' forwarded, so the fourth slot of GetResourceString stays Nothing.
    ''' </summary>
    Public Function GetCommonString(ByVal p_WhichString As CommonString, ByVal p_Language As Language, _
                      Optional ByVal arg0 As Object = Nothing, Optional ByVal arg1 As Object = Nothing, _
                      Optional ByVal arg2 As Object = Nothing) As String
        Return GetResourceString(LocalizedStringCategory.Common, p_WhichString.ToString, _
            p_Language, arg0, arg1, arg2)
    End Function

    ''' <summary>
    ''' Builds a key from the enum's type and value name, looks it up under the "EnumText" prefix
    ''' and can strip accelerator markers. Type.GetEnumName throws ArgumentException when
    ''' p_EnumValue is not an enum. It returns Nothing for a value that matches no member, which
    ''' leaves the key ending in "_".
    ''' </summary>
    Public Function GetEnumString(ByVal p_EnumValue As Object, ByVal p_Language As Language, _
            ByVal p_IncludeAcceleratorKeysIfAvailable As Boolean, _
            Optional ByVal p_ExtraContext As String = Nothing, Optional ByVal arg0 As Object = Nothing, _
            Optional ByVal arg1 As Object = Nothing, Optional ByVal arg2 As Object = Nothing, _
            Optional ByVal arg3 As Object = Nothing) As String

        Dim l_EnumType As Type = p_EnumValue.GetType()

        ' The key is the enum's full type name without a leading "Galvator.", with nested-type "+"
        ' turned into ".", then "_" and the value name. For example, Galvator.DT.Core.Outer+Inner
        ' with value Item gives "DT.Core.Outer.Inner_Item". A Nothing value throws on GetType.
        Dim l_EnumValueKey As String = _
            Replace(StringUtil.RemoveLeadingString(l_EnumType.ToString(), "Galvator."), "+", ".") _
            & "_" & l_EnumType.GetEnumName(p_EnumValue)

        ' Lets one enum value have several texts. With p_ExtraContext "Tip",
        ' "DT.Core.Outer.Inner_Item" becomes "DT.Core.Outer.Inner_Item_Tip". Nothing and "" both
        ' leave the key unchanged.
        If Not String.IsNullOrEmpty(p_ExtraContext) Then
            l_EnumValueKey &= "_" & p_ExtraContext
        End If

        ' The full key looked up here is "EnumText_" plus the key built above, for example
        ' "EnumText_DT.Core.Outer.Inner_Item". All four format arguments pass through.
        Dim l_Str As String = GetResourceString(LocalizedStringCategory.EnumText, l_EnumValueKey, p_Language, arg0, arg1, arg2, arg3)
        ' When the caller wants accelerators, the text is returned exactly as the resource holds
        ' it, markers included.
        If Not p_IncludeAcceleratorKeysIfAvailable Then
            ' "&&" is a literal ampersand. It is parked as ChrW(7) while single "&" markers are
            ' removed, so "&Save && Exit" becomes "Save & Exit". Resource text must not contain
            ' ChrW(7).
            l_Str = Replace(l_Str, "&&", ChrW(7))
            l_Str = Replace(l_Str, "&", "")
            ' Restoring has to come after stripping. If the order were reversed, the restored
            ' literal ampersands would be deleted along with the markers.
            l_Str = Replace(l_Str, ChrW(7), "&")
        End If

        ' When stripping was requested, each single "&" is gone from the result, and each "&&" is
        ' reduced to one "&".
        Return l_Str

    End Function

    ''' <summary>
    ''' Resolves a key in three steps. It prepends the category prefix, looks the key up in the
    ''' cached server for the requested language and, for Spanish in development mode only, may copy
    ''' the English accelerator into the Spanish text. It is also the lookup behind GetCommonString
    ''' and GetEnumString.
    ''' </summary>
    Public Function GetResourceString(ByVal p_Category As LocalizedStringCategory, ByVal p_Key As String, _
            ByVal p_Language As Language, Optional ByVal arg0 As Object = Nothing, _
            Optional ByVal arg1 As Object = Nothing, _
            Optional ByVal arg2 As Object = Nothing, Optional ByVal arg3 As Object = Nothing) As String

        Dim l_StringServer As OldStringServer

        ' Runs before any server is fetched, so an unlisted category throws before any string
        ' server is created.
        Dim l_CategoryPrefix As String = LocalizedStringCategoryKeyPrefix(p_Category)

        ' With no prefix (category None) the key is used unchanged; otherwise it becomes
        ' "Prefix_Key".
        Dim l_KeyWithCategoryPrefix As String = If(l_CategoryPrefix Is Nothing, p_Key, _
                l_CategoryPrefix & "_" & p_Key)

        ' Throws ArgumentException for any language other than English or Spanish. On the first
        ' call for a language, it creates and caches that language's server.
        l_StringServer = GetCoreLibraryStringServerForLanguage(p_Language)

        Dim l_PrimaryResult As String = l_StringServer.GetString(l_KeyWithCategoryPrefix, arg0, arg1, arg2, arg3)

        ' In development mode only, Spanish text lacking an accelerator borrows the English one:
        ' the first case-insensitive match of the English key character is wrapped in "&" on both
        ' sides. With no English accelerator or no match, the Spanish text is returned unchanged.
        If p_Language = Language.Spanish AndAlso ProductContext.s_DevelopmentMode Then
            Dim l_Result As String = l_PrimaryResult
            ' A negative position is taken to mean that the Spanish text has no accelerator. Only
            ' then is an English accelerator borrowed.
            Dim l_AcceleratorKeyPosition As Integer = StringUtil.GetAcceleratorKeyPosition(l_Result, 0)
            If l_AcceleratorKeyPosition < 0 Then
                ' Takes the same arguments as the Spanish lookup, so both texts are formatted
                ' alike.
                Dim l_English As String = GetCoreLibraryStringServerForLanguage(Language.English).GetString(l_KeyWithCategoryPrefix, arg0, arg1, arg2, arg3)
                ' The English text is fetched only on this path. Its position is used to read the
                ' key character directly, so it points at the character itself and not at the "&"
                ' before it.
                Dim l_EnglishKey As Integer = StringUtil.GetAcceleratorKeyPosition(l_English, 0)
                If l_EnglishKey >= 0 Then
                    Dim l_KeyChar As Char = l_English.Chars(l_EnglishKey)
                    ' OrdinalIgnoreCase finds the first occurrence whatever its case. With English
                    ' "&Cancel" the key is 'C', and it is found at index 0 of Spanish "cancelar".
                    Dim l_KeyIx As Integer = l_Result.IndexOf(l_KeyChar.ToString, System.StringComparison.OrdinalIgnoreCase)
                    If l_KeyIx >= 0 Then
                        ' Takes the character from the Spanish text so that its own case is kept.
                        ' "cancelar" keeps its lowercase 'c'.
                        Dim l_NewChar As Char = l_Result.Chars(l_KeyIx)
                        Dim l_Replace As String = "&" & l_NewChar & "&"
                        ' Remove then Insert replaces one character with three, making the text
                        ' two characters longer: "cancelar" becomes "&c&ancelar". This returns
                        ' early, so the unmodified primary result is not used on this path.
                        Return l_Result.Remove(l_KeyIx, 1).Insert(l_KeyIx, l_Replace)
                    End If
                End If
            End If
        End If

        ' Reached for English, when development mode is off, and whenever a borrowing step above
        ' finds nothing to copy.
        Return l_PrimaryResult

    End Function

    ''' <summary>
    ''' Maps a category to the prefix that GetResourceString joins to keys with "_". Returning
    ''' Nothing makes the key be used bare. Most prefixes are written out, but many come from
    ''' ToString, so they equal the enum member's name.
    ''' </summary>
    Friend Function LocalizedStringCategoryKeyPrefix(ByVal p_Category As LocalizedStringCategory) As String
        ' Every category needs a case here; an unlisted value throws ArgumentOutOfRangeException.
        Select Case p_Category
            ' Legacy keys are written in full ("DT_WinFormsProductContext_...").
            Case LocalizedStringCategory.None, LocalizedStringCategory.Legacy
                ' Nothing is returned rather than "", because GetResourceString tests only for
                ' Nothing. An empty prefix would still produce a key with a leading "_".
                Return Nothing
            Case LocalizedStringCategory.EnumText
                Return "EnumText"
            Case LocalizedStringCategory.Common
                ' This prefix differs from the member name, so Common keys read
                ' "CommonString_<name>", not "Common_<name>".
                Return "CommonString"
            Case LocalizedStringCategory.NumberFormatting
                Return "NumberFormatting"
            Case LocalizedStringCategory.InvalidValueDescription
                Return "InvalidValueDescription"
            Case LocalizedStringCategory.DisplayTextManager
                Return "DisplayTextManager"
            Case LocalizedStringCategory.ProductInfo
                Return "ProductInfo"
            Case LocalizedStringCategory.XLUtil
                Return "XLUtil"
            Case LocalizedStringCategory.Reporting
                Return "Reporting"
            Case LocalizedStringCategory.DevExpress
                Return "DevExpress"
            Case LocalizedStringCategory.SoftwareUpdater
                Return "SoftwareUpdater"
            Case LocalizedStringCategory.Risk
                Return "Risk"
            Case LocalizedStringCategory.Launcher
                Return "Launcher"
            Case LocalizedStringCategory.Evolver, LocalizedStringCategory.EvolverApplication
                ' The EvolverApplication keys carry "EvolverApplication_" already; their texts stand under "Evolver_".
                Return "Evolver"
            Case LocalizedStringCategory.Forms
                Return "Forms"
            Case LocalizedStringCategory.UIText, LocalizedStringCategory.TaskDialogContent, LocalizedStringCategory.Text
                ' These keys carry their part's own prefix ("DT.CoreUI.") already.
                Return Nothing
            Case LocalizedStringCategory.SoftwareUpdate
                ' SoftwareUpdate and SoftwareUpdater share this prefix, so both categories read
                ' the same keys.
                Return "SoftwareUpdater"
            Case LocalizedStringCategory.WinForms
                Return "WinForms"
            Case LocalizedStringCategory.Message
                Return "Message"
            Case LocalizedStringCategory.MessageBox
                Return "MessageBox"
            Case LocalizedStringCategory.PRODUCT
                ' Written out so the prefix is "Product", whereas ToString on this member would
                ' give "PRODUCT".
                Return "Product"
            Case LocalizedStringCategory.Licensing, LocalizedStringCategory.Licensing_Uninstaller, LocalizedStringCategory.Interface,
                 LocalizedStringCategory.Library, LocalizedStringCategory.General,
                 LocalizedStringCategory.SourceCode, LocalizedStringCategory.CoreUI, LocalizedStringCategory.Utilities,
                 LocalizedStringCategory.AddinMenu
                ' ToString on an enum member gives its name, so renaming a member here changes
                ' every key it looks up, for example Licensing gives "Licensing_<key>".
                Return p_Category.ToString()
            ' The Risk add-in's own string groups: the keys are prefixed with the category name.
            Case LocalizedStringCategory.AdvSensitivityAnalysis, LocalizedStringCategory.AdvancedTools, LocalizedStringCategory.Analysis,
                 LocalizedStringCategory.Application, LocalizedStringCategory.ApplicationMessage, LocalizedStringCategory.Base,
                 LocalizedStringCategory.Charting, LocalizedStringCategory.Components, LocalizedStringCategory.Correlation,
                 LocalizedStringCategory.Dialogs, LocalizedStringCategory.DockableWindows, LocalizedStringCategory.DomainClasses,
                 LocalizedStringCategory.FitDefinition, LocalizedStringCategory.FittingAndBootstrap, LocalizedStringCategory.Formulas,
                 LocalizedStringCategory.Frequency_Graph, LocalizedStringCategory.GeneralContext, LocalizedStringCategory.GoalSeek,
                 LocalizedStringCategory.Graphing, LocalizedStringCategory.GraphingComponents, LocalizedStringCategory.GraphingWinForms,
                 LocalizedStringCategory.GuiText, LocalizedStringCategory.InputsOrOutputs, LocalizedStringCategory.Main,
                 LocalizedStringCategory.MainMiscText, LocalizedStringCategory.ModelDocumentInsights, LocalizedStringCategory.Optimization,
                 LocalizedStringCategory.RISKOptimizer, LocalizedStringCategory.ReportsGlobalObjects, LocalizedStringCategory.Results,
                 LocalizedStringCategory.RiskApp, LocalizedStringCategory.RiskGraph, LocalizedStringCategory.RiskMain,
                 LocalizedStringCategory.RiskResult, LocalizedStringCategory.RiskUI, LocalizedStringCategory.Risk_Queries,
                 LocalizedStringCategory.SIM, LocalizedStringCategory.SimulationResults, LocalizedStringCategory.Specific,
                 LocalizedStringCategory.StressAnalysis, LocalizedStringCategory.Table, LocalizedStringCategory.TimeSeries,
                 LocalizedStringCategory.TwoDSimulatedResult, LocalizedStringCategory.WarningMessage, LocalizedStringCategory.XL,
                 LocalizedStringCategory.StringDefinitionReports, LocalizedStringCategory.OptimizationReports,
                 LocalizedStringCategory.ResultsDatabase,
                 LocalizedStringCategory.UI, LocalizedStringCategory.Reports, LocalizedStringCategory.Reports_Message,
                 LocalizedStringCategory.ReportSpecific, LocalizedStringCategory.StringCategoryReporting,
                 LocalizedStringCategory.WPFUI_SchedulingSRAMainUI,
                 LocalizedStringCategory.InfoMessage, LocalizedStringCategory.EnumDescription, LocalizedStringCategory.MiscText,
                 LocalizedStringCategory.DTMisc, LocalizedStringCategory.DialogsM, LocalizedStringCategory.ErrorMessage,
                 LocalizedStringCategory.Excel, LocalizedStringCategory.Failures, LocalizedStringCategory.GalvatorCommon,
                 LocalizedStringCategory.GoalSeekAnalysis, LocalizedStringCategory.LinkedFit, LocalizedStringCategory.LocMes,
                 LocalizedStringCategory.MainUI, LocalizedStringCategory.Menu_commands, LocalizedStringCategory.MessageString,
                 LocalizedStringCategory.ModelSelection, LocalizedStringCategory.Ribbon, LocalizedStringCategory.RibbonMenu,
                 LocalizedStringCategory.RiskManager, LocalizedStringCategory.RiskManagerCustomString,
                 LocalizedStringCategory.RiskNotification, LocalizedStringCategory.RiskRibbonMenus, LocalizedStringCategory.SimRunner,
                 LocalizedStringCategory.Tooltip, LocalizedStringCategory.XLGeneral,
                 LocalizedStringCategory.kLocalizedStringCategoryUserDialogMessage, LocalizedStringCategory.wdGeneratedMessages,
                 LocalizedStringCategory.CommonDialog, LocalizedStringCategory.FittingBatchReport, LocalizedStringCategory.OptWatcher,
                 LocalizedStringCategory.Optimizer, LocalizedStringCategory.ResultsUI, LocalizedStringCategory.ValidateDate,
                 LocalizedStringCategory.Error, LocalizedStringCategory.String,
                 LocalizedStringCategory.RiskReference,
                 LocalizedStringCategory.AllOther, LocalizedStringCategory.ExceptionStringTable, LocalizedStringCategory.Macro,
                 LocalizedStringCategory.OptimizationExceptions, LocalizedStringCategory.RiskOptimizerText,
                 LocalizedStringCategory.Ver9Msg, LocalizedStringCategory.xlRiskOptimize, LocalizedStringCategory.eCore_User
                ' The same rule applies: the prefix is the member name, so a member such as XL
                ' reads keys "XL_<key>".
                Return p_Category.ToString()
            ' The Evolver add-in's own string groups, prefixed the same way.
            Case LocalizedStringCategory.System, LocalizedStringCategory.UserString, LocalizedStringCategory.UserMessage,
                 LocalizedStringCategory.RibbonControlText, LocalizedStringCategory.ErrMessage, LocalizedStringCategory.Manager,
                 LocalizedStringCategory.EvolverApplicationError, LocalizedStringCategory.EvolverStrings,
                 LocalizedStringCategory.StringCategoryEvolver, LocalizedStringCategory.Manual2, LocalizedStringCategory.UserErrorMessage,
                 LocalizedStringCategory.UIMessagesExceptionString, LocalizedStringCategory.MessageBoxDialog, LocalizedStringCategory.EvLibError,
                 LocalizedStringCategory.TextStrings, LocalizedStringCategory.OptQuestReference
                ' The same name-as-prefix rule applies to this group.
                Return p_Category.ToString()
            Case Else
                Throw New System.ArgumentOutOfRangeException("Category")
        End Select
    End Function

    ''' <summary>
    ''' Holds one lazily created server per supported language: index 0 for English and 1 for
    ''' Spanish.
    ''' </summary>
    Private s_StringServers(1) As OldStringServer

    ''' <summary>
    ''' Returns the cached string server for English or Spanish, creating it on first use. All
    ''' cached servers read the resource base "Galvator.DT.Core.StringResources" from the assembly
    ''' that defines OldStringServer.
    ''' </summary>
    Private Function GetCoreLibraryStringServerForLanguage(ByVal p_Language As Language) As OldStringServer

        Dim l_SSIndex As Integer
        Dim l_StringServer As OldStringServer

        ' Only English and Spanish have a slot; any other language throws ArgumentException.
        Select Case p_Language
            Case Language.English
                l_SSIndex = 0
            Case Language.Spanish
                l_SSIndex = 1
            Case Else
                Throw New System.ArgumentException("Language")
        End Select

        ' The slot is Nothing until this language is first requested.
        l_StringServer = s_StringServers(l_SSIndex)
        If l_StringServer Is Nothing Then
            ' Created at most once per language in single-threaded use. Later calls reuse the
            ' instance held in s_StringServers.
            l_StringServer = New OldStringServer("Galvator.DT.Core.StringResources", p_Language, _
                                              GetType(OldStringServer).Assembly, "", "", False)
            s_StringServers(l_SSIndex) = l_StringServer
        End If
        Return l_StringServer

    End Function

#End Region

    ''' <summary>
    ''' Only reads and writes s_DebugMode; none of the lookups in this module consult it.
    ''' </summary>
    Public Property DebugMode() As Boolean
        Get
            Return s_DebugMode
        End Get
        Set(ByVal Value As Boolean)
            s_DebugMode = Value
        End Set
    End Property


End Module
