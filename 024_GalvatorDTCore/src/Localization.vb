' Provides the localization and product-information helpers: language codes and names, localized
' string lookup, product and edition names, registry locations and launch-time registry checks.
' Localization is a shared-only facade that forwards string lookups to LocalizationInternal and
' exposes its DebugMode flag. OldStringServer reads the same flag to mark found strings with "!"
' when formatting them. ProductInfo builds names, watermarks and registry key paths from the
' Product, ProductEdition, ProductLicenseType and Language enums. Most of its localized text comes
' from a short-lived StringServer made per call. ChangeProductLanguage writes a language name
' through LanguageName, in the form LanguageFromName accepts back.
Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Shared-only entry point. Every method either maps a Language value directly or forwards to
''' LocalizationInternal with the same arguments.
''' </summary>
Public Class Localization

    ''' <summary>
    ''' DebugMode has no storage of its own; it reads and writes the flag in LocalizationInternal.
    ''' Setting it here also changes how OldStringServer.GetString formats results, because that
    ''' method reads the same flag.
    ''' </summary>
    Public Shared Property DebugMode As Boolean
        Get
            Return LocalizationInternal.DebugMode
        End Get
        Set(value As Boolean)
            LocalizationInternal.DebugMode = value
        End Set
    End Property

    ''' <summary>
    ''' Converts a string to multilingual text
    ''' </summary>
    Public Shared Function UTStr(ByVal p_Text As String) As String
        ' The input is handed back unchanged, so callers get exactly the text they passed in,
        ' including Nothing.
        Return (p_Text)
    End Function
    ''' <summary>
    ''' Returns the two-character language abbreviation for a given language
    ''' </summary>
    Public Shared Function LanguageAbbreviation(ByVal p_Language As Language) As String
        ' These codes become the suffix of OldStringServer's resource base name, so for example
        ' German gives "_DE". Any Language value not listed throws ArgumentException, which also
        ' aborts that constructor.
        Select Case p_Language
            Case Language.Chinese : Return "SC"
            Case Language.German : Return "DE"
            Case Language.English : Return "EN"
            Case Language.French : Return "FR"
            Case Language.Spanish : Return "ES"
            Case Language.Japanese : Return "JP"
            Case Language.Portuguese : Return "PT"
            Case Language.Russian : Return "RU"
            Case Else : Throw New ArgumentException("Language")
        End Select
    End Function
    
    ''' <summary>
    ''' Gets a Language from the full English language name
    ''' </summary>
    Public Shared Function LanguageFromName(ByVal p_Name As String) As Language
        ' Upper-casing with the invariant culture makes the match case-insensitive and independent
        ' of the current culture, so "german" and "German" both give Language.German. A Nothing
        ' name throws NullReferenceException at this call.
        Select Case p_Name.ToUpperInvariant
            Case "CHINESE" : Return Language.Chinese
            Case "GERMAN" : Return Language.German
            Case "ENGLISH" : Return Language.English
            Case "FRENCH" : Return Language.French
            Case "SPANISH" : Return Language.Spanish
            Case "JAPANESE" : Return Language.Japanese
            Case "PORTUGUESE" : Return Language.Portuguese
            Case "RUSSIAN" : Return Language.Russian
            ' Only the eight English names above are accepted. Abbreviations such as "DE" are not
            ' accepted and land here.
            Case Else : Throw New ArgumentOutOfRangeException("LanguageName")
        End Select
    End Function
   ''' <summary>
    ''' Returns the full English name of a language
    ''' </summary>
    Public Shared Function LanguageName(ByVal p_Language As Language) As String
        ' The output is in the form LanguageFromName reads back, so
        ' LanguageFromName(LanguageName(x)) returns x for the eight mapped languages.
        ' ChangeProductLanguage relies on this when it stores the language in the registry.
        Select Case p_Language
            Case Language.Chinese : Return "Chinese"
            Case Language.German : Return "German"
            Case Language.English : Return "English"
            Case Language.French : Return "French"
            Case Language.Spanish : Return "Spanish"
            Case Language.Japanese : Return "Japanese"
            Case Language.Portuguese : Return "Portuguese"
            Case Language.Russian : Return "Russian"
            Case Else : Throw New ArgumentException("Language")
        End Select
    End Function

    ''' <summary>
    ''' Gets a common string used by all applications
    ''' </summary>
    Public Shared Function CommonString(ByVal p_WhichString As CommonString, _
                                        ByVal p_Language As Language, _
                                        Optional ByVal arg0 As String = Nothing, _
                                        Optional ByVal arg1 As String = Nothing, _
                                        Optional ByVal arg2 As String = Nothing) As String
        ' Pure pass-through. The up to three format arguments go to LocalizationInternal in the
        ' same order.
        Return LocalizationInternal.GetCommonString(p_WhichString, p_Language, arg0, arg1, arg2)
    End Function

    ''' <summary>
    ''' Gets a localized resource string
    ''' </summary>
    Public Shared Function ResourceString(ByVal p_Category As LocalizedStringCategory, _
                                          ByVal p_PartialResourceKey As String, _
                                          ByVal p_Language As Language, _
                                          Optional ByVal arg0 As String = Nothing, _
                                          Optional ByVal arg1 As String = Nothing, _
                                          Optional ByVal arg2 As String = Nothing, _
                                          Optional ByVal arg3 As String = Nothing) As String
        ' Pure pass-through. The category, partial key and up to four format arguments go to
        ' LocalizationInternal unchanged.
        Return LocalizationInternal.GetResourceString(p_Category, p_PartialResourceKey, p_Language, arg0, arg1, arg2, arg3)
    End Function

    Public Shared Function EnumString(ByVal p_EnumValue As Object, _
                                  ByVal p_Language As Language, _
                                  ByVal p_IncludeAcceleratorKeysIfAvailable As Boolean, _
                                  Optional ByVal p_ExtraContext As String = Nothing) As String
        ' Only the enum value, language, accelerator flag and extra context are forwarded. The
        ' four trailing parameters of GetEnumString are always given Nothing.
        Return LocalizationInternal.GetEnumString(p_EnumValue, p_Language, p_IncludeAcceleratorKeysIfAvailable, p_ExtraContext, Nothing, Nothing, Nothing, Nothing)
    End Function


End Class

''' <summary>
''' Looks up strings in one embedded .resources set, chosen at construction by language. Before each
''' lookup it substitutes "*" and "^" in the key, then formats the found text with up to four
''' arguments.
''' </summary>
Public Class OldStringServer

    ''' <summary>
    ''' Kept only for reference after construction. The language choice has already gone into the
    ''' ResourceManager's base name.
    ''' </summary>
    Private m_Language As Language
    Private m_ResourceManager As System.Resources.ResourceManager
    ''' <summary>
    ''' Replacement text for every "*" in a requested key. The default "" simply deletes the
    ''' asterisk.
    ''' </summary>
    Private m_AsteriskDefinition As String
    ''' <summary>
    ''' Replacement text for every "^" in a requested key. The default "" simply deletes the caret.
    ''' </summary>
    Private m_CaretDefinition As String
    ''' <summary>
    ''' When True, a missing key yields Nothing instead of the "&lt;key&gt;" placeholder, so callers
    ''' can detect the miss.
    ''' </summary>
    Private m_ReturnNullRefereceForMissingString As Boolean

    Public Sub New(ByVal p_ResourceFileFullyQualifiedName As String, _
                   ByVal p_LanguageID As Language, _
                   ByVal p_Assembly As System.Reflection.Assembly, _
                   Optional ByVal p_AsteriskDefinition As String = "", _
                   Optional ByVal p_CaretDefinition As String = "", _
                   Optional ByVal p_ReturnNullRefereceForMissingString As Boolean = False)

        m_Language = p_LanguageID
        m_AsteriskDefinition = p_AsteriskDefinition
        m_CaretDefinition = p_CaretDefinition
        m_ReturnNullRefereceForMissingString = p_ReturnNullRefereceForMissingString
        ' Builds the language-specific base name. For example "App.Strings" with German becomes
        ' "App.Strings_DE".
        Dim l_BaseName As String = p_ResourceFileFullyQualifiedName & "_" & Localization.LanguageAbbreviation(p_LanguageID)
        ' A language without its own embedded strings falls back to the English ones.
        If p_Assembly.GetManifestResourceInfo(l_BaseName & ".resources") Is Nothing Then l_BaseName = p_ResourceFileFullyQualifiedName & "_EN"
        ' The ResourceManager is bound to whichever base name survived the existence check above,
        ' so later lookups never switch language.
        m_ResourceManager = New System.Resources.ResourceManager(l_BaseName, p_Assembly)
        ' Keys match regardless of case, so "Title" and "TITLE" find the same entry.
        m_ResourceManager.IgnoreCase = True

    End Sub

    Property AsteriskDefinition As String
        Get
            AsteriskDefinition = m_AsteriskDefinition
        End Get
        Set(ByVal Value As String)
            m_AsteriskDefinition = Value
        End Set
    End Property

    Property CaretDefinition As String
        Get
            CaretDefinition = m_CaretDefinition
        End Get
        Set(ByVal Value As String)
            m_CaretDefinition = Value
        End Set
    End Property

    Function GetString(ByVal whichString As String, _
                       Optional ByVal arg0 As Object = Nothing, _
                       Optional ByVal arg1 As Object = Nothing, _
                       Optional ByVal arg2 As Object = Nothing, _
                       Optional ByVal arg3 As Object = Nothing) As String

        ' Substitution happens before lookup. With asterisk definition "Risk", the key "Caption_*"
        ' is looked up as "Caption_Risk", and the placeholder for a miss shows that substituted
        ' key.
        whichString = whichString.Replace("*", m_AsteriskDefinition)
        whichString = whichString.Replace("^", m_CaretDefinition)

        ' InvariantCulture makes the lookup use the neutral resources under the chosen base name,
        ' not a satellite matched to the current UI culture.
        Dim theString As String = m_ResourceManager.GetString(whichString, System.Globalization.CultureInfo.InvariantCulture)
        ' A missing key never throws here. The caller gets either Nothing or the angle-bracketed
        ' key, depending on the constructor flag.
        If theString Is Nothing Then
            If m_ReturnNullRefereceForMissingString Then
                GetString = Nothing
            ElseIf LocalizationInternal.DebugMode Then
                GetString = "<" & whichString & ">"
            Else
                GetString = "<" & whichString & ">"
            End If
        Else

            ' {CR} and {TAB} must be expanded before String.Format. Otherwise String.Format would
            ' treat them as malformed format items and throw FormatException.
            theString = theString.Replace("{CR}", vbCrLf)
            theString = theString.Replace("{TAB}", vbTab)
            ' Placeholders {0} through {3} take arg0 to arg3, and unused placeholders are simply
            ' absent. A literal brace in the resource text must be doubled, or this call throws
            ' FormatException.
            theString = String.Format(theString, arg0, arg1, arg2, arg3)

            ' In debug mode, found strings are wrapped in "!" so strings served from resources
            ' stand out on screen. Missing-key placeholders never get this wrapping.
            If LocalizationInternal.DebugMode Then
                theString = "!" & theString & "!"
            End If

            GetString = theString

        End If

    End Function

End Class


Public Class ProductInfo

    ''' <summary>
    ''' Returns the path to the main Galvator directory (Program Files\Galvator).
    ''' </summary>
    Public Shared ReadOnly Property GalvatorMainDirectory As String
        Get
            ' Reads the main install directory from the registry. A missing key or value ends in
            ' an exception, never an empty string.
            Dim val As String

            ' A 64-bit process reads the Wow6432Node branch, which is the same 32-bit registry
            ' view a 32-bit process sees at Software\Galvator.
            If System.Environment.Is64BitProcess Then
                ' When the key exists but the value does not, Registry.GetValue returns the ""
                ' default. When the key itself is absent it returns Nothing, which the check below
                ' turns into "".
                val = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Wow6432Node\Galvator", "Main Directory", ""))
            Else
                val = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Galvator", "Main Directory", ""))
            End If

            ' Normalises the missing-key case so Trim and the trailing-backslash removal below can
            ' run without a null check.
            If val Is Nothing Then val = ""
            ' The value is trimmed and passed through StringUtil.RemoveTrailingString with "\", so
            ' callers can append "\" plus a file name themselves.
            val = StringUtil.RemoveTrailingString(val.Trim, "\")
            ' An empty result after clean-up is treated the same as an absent entry.
            If val = "" Then Throw New System.IO.DirectoryNotFoundException("Unable to locate Galvator\Main directory")

            Return val

        End Get
    End Property

    ''' <summary>
    ''' Returns the path to the Galvator System directory (Program Files\Galvator\System).
    ''' </summary>
    Public Shared ReadOnly Property GalvatorSystemDirectory As String
        Get
            Dim val As String

            ' Chooses the registry path in the same way as GalvatorMainDirectory, but reads the
            ' "System Directory" value instead.
            If System.Environment.Is64BitProcess Then
                val = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Wow6432Node\Galvator", "System Directory", ""))
            Else
                val = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Galvator", "System Directory", ""))
            End If

            ' Same normalisation and empty-value check as GalvatorMainDirectory, with a message
            ' that names the System directory.
            If val Is Nothing Then val = ""
            val = StringUtil.RemoveTrailingString(val.Trim, "\")
            If val = "" Then Throw New System.IO.DirectoryNotFoundException("Unable to locate Galvator\System directory")

            Return val

        End Get
    End Property


    ''' <summary>
    ''' Converts a Product ID to the full product name
    ''' </summary>
    Public Shared Function ProductName(ByVal p_Product As Product) As String

        ' Unknown maps to the platform name rather than throwing. Enum values not listed throw
        ' ArgumentOutOfRangeException.
        Select Case p_Product
            Case Product.Unknown : Return "@RISK Platform"
            Case Product.DTSuite : Return "DecisionTools Suite"
            Case Product.Risk : Return "@RISK"
            Case Product.TopRank : Return "TopRank"
            Case Product.Evolver : Return "Evolver"
            Case Product.PrecisionTree : Return "PrecisionTree"
            Case Product.StatTools : Return "StatTools"
            Case Product.NeuralTools : Return "NeuralTools"
            Case Product.PCR : Return "DecisionTools Custom Runtime"
            Case Product.BigPicture : Return "BigPicture"
            Case Else : Throw New ArgumentOutOfRangeException("Product")
        End Select

    End Function

    ''' <summary>
    ''' Gets the full localized product name
    ''' </summary>
    Public Shared Function FullProductName(ByVal p_Product As Product, _
                                           ByVal p_Langauge As Language, _
                                           Optional ByVal p_Edition As ProductEdition = ProductEdition.None) As String
        ' With no edition given, the result is the plain unlocalized product name and the language
        ' is ignored.
        If p_Edition = ProductEdition.None Then Return ProductName(p_Product)

        Select Case p_Product
            Case Product.Risk
                ' Only Risk with a repackaged edition (Classic, Enterprise or Industrial2) gets
                ' localized text, keyed by the edition's enum name. For Risk with Standard, and
                ' for every other product, the edition is ignored.
                If IsRepackagedEdition(p_Edition) Then
                    Dim s As New StringServer(LocalizedStringCategory.ProductInfo, "AtRiskFullProductName", p_Langauge)
                    Return s.ResourceString(p_Edition.ToString, Nothing, Nothing, Nothing)
                Else
                    Return ProductName(p_Product)
                End If
            Case Else
                Return ProductName(p_Product)
        End Select

    End Function

    ''' <summary>
    ''' Gets the full localized product description
    ''' </summary>
    Public Shared Function ProductDescription(ByVal p_Product As Product, ByVal p_Langauge As Language) As String
        ' The product's enum name is the key, so renaming an enum member changes which resource
        ' entry is found.
        Dim s As New StringServer(LocalizedStringCategory.ProductInfo, "Description", p_Langauge)
        Return s.ResourceString(p_Product.ToString, Nothing, Nothing, Nothing)
    End Function


    ''' <summary>
    ''' Returns a product from the 4-digit product SKU number.
    ''' </summary>
    Public Shared Function ProductFromSKU(ByVal p_SKU As String) As Product
        ' A Nothing SKU throws NullReferenceException here. An empty or blank SKU yields Unknown.
        p_SKU = p_SKU.Trim()

        If String.IsNullOrWhiteSpace(p_SKU) Then Return Product.Unknown

        ' Only the part before the first "-" is compared. " 1000-ABC " trims to "1000-ABC" and
        ' splits to "1000", giving Risk; "1000" alone matches as well. Unlisted prefixes give
        ' Unknown.
        Select Case p_SKU.Split(New Char() {"-"c})(0)
            Case "1400" : Return Product.DTSuite
            Case "1000" : Return Product.Risk
            Case "1500" : Return Product.Evolver
            Case "2400" : Return Product.NeuralTools
            Case "1600" : Return Product.PrecisionTree
            Case "1900" : Return Product.StatTools
            Case "4400" : Return Product.PCR
            Case "2100" : Return Product.BigPicture
            Case Else : Return Product.Unknown
        End Select

    End Function

    ''' <summary>
    ''' Gets the full edition name
    ''' </summary>
    Public Shared Function EditionName(ByVal p_Edition As ProductEdition, ByVal p_Langauge As Language) As String
        ' The edition's enum name is the resource key, in the same pattern as ProductDescription.
        Dim s As New StringServer(LocalizedStringCategory.ProductInfo, "Edition", p_Langauge)
        Return s.ResourceString(p_Edition.ToString, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns true if the edition is a legacy version, false otherwise.
    ''' </summary>
    Public Shared Function IsLegacyEdition(ByVal p_Edition As ProductEdition) As Boolean
        ' Standard, Professional and Industrial are legacy; every other edition, including None,
        ' is not.
        Select Case p_Edition
            Case ProductEdition.Standard, _
                 ProductEdition.Professional, _
                 ProductEdition.Industrial
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns true if the edition is a repackaged version, false otherwise.
    ''' </summary>
    Public Shared Function IsRepackagedEdition(ByVal p_Edition As ProductEdition) As Boolean
        ' This is the set that FullProductName uses to decide when Risk gets a localized
        ' edition-specific name.
        Select Case p_Edition
            Case ProductEdition.Classic, _
                 ProductEdition.Enterprise, _
                 ProductEdition.Industrial2
                 Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns the full name of a product license type
    ''' </summary>
    Public Shared Function LicenseTypeName(ByVal p_LicenseType As ProductLicenseType, ByVal p_Language As Language) As String
        Dim s As New StringServer(LocalizedStringCategory.ProductInfo, "LicenseTypeName", p_Language)
        Select Case p_LicenseType
            ' The seven listed license types use their own enum name as the key. Any other value,
            ' such as Paid being absent from a resource set or an unlisted type, is looked up
            ' under "Unknown".
            Case ProductLicenseType.Paid, ProductLicenseType.Trial, ProductLicenseType.Beta, ProductLicenseType.Course, ProductLicenseType.Book, ProductLicenseType.Student, ProductLicenseType.Hardlock
                Return s.ResourceString(p_LicenseType.ToString, Nothing, Nothing, Nothing)
            Case Else
                Return s.ResourceString("Unknown", Nothing, Nothing, Nothing)
        End Select
    End Function


    Public Shared Function StandardWatermark(ByVal p_Product As Product, _
                                             ByVal p_LicenseType As ProductLicenseType, _
                                             ByVal p_CustomizedLicenseName As String, _
                                             ByVal p_Language As Language) As String
        Dim s As New StringServer(LocalizedStringCategory.ProductInfo, "Watermark", p_Language)
        ' ProductName throws for unmapped products before any watermark text is chosen.
        Dim p As String = ProductName(p_Product)

        ' The product name is always format argument 0. Paid, Hardlock and any unlisted license
        ' type fall to the "Generic" text.
        Select Case p_LicenseType
            Case ProductLicenseType.Trial : Return s.ResourceString("Trial", p, Nothing, Nothing)
            Case ProductLicenseType.Beta : Return s.ResourceString("Beta", p, Nothing, Nothing)
            ' Course is the only case that passes the customized license name, as the second
            ' format argument.
            Case ProductLicenseType.Course : Return s.ResourceString("Course", p, p_CustomizedLicenseName, Nothing)
            Case ProductLicenseType.Book : Return s.ResourceString("Book", p, Nothing, Nothing)
            Case ProductLicenseType.Student : Return s.ResourceString("Student", p, Nothing, Nothing)
            Case Else : Return s.ResourceString("Generic", p, Nothing, Nothing)
        End Select

    End Function

    Public Shared ReadOnly Property RootRegistryKey(ByVal p_Product As Product, ByVal p_MajorVersion As Integer, ByVal p_RegistryBranch As RegistryBranch) As String
        Get
            ' Starts from the branch-specific root returned by RegistryUtil.GalvatorRootKey, then
            ' appends the product folder and version.
            RootRegistryKey = RegistryUtil.GalvatorRootKey(p_RegistryBranch)
            Dim productKeyName As String

            ' Unknown and BigPicture have no registry folder here and throw. DTSuite and Risk use
            ' folder names that differ from their ProductName text.
            Select Case p_Product
                Case Product.DTSuite : productKeyName = "The DecisionTools Suite"
                Case Product.Risk : productKeyName = "@RISK for Excel"
                Case Product.TopRank : productKeyName = "TopRank"
                Case Product.Evolver : productKeyName = "Evolver"
                Case Product.PrecisionTree : productKeyName = "PrecisionTree"
                Case Product.StatTools : productKeyName = "StatTools"
                Case Product.NeuralTools : productKeyName = "NeuralTools"
                Case Product.PCR : productKeyName = "DecisionTools Custom Runtime"
                Case Else : Throw New ArgumentOutOfRangeException("Product")
            End Select

            ' The major version becomes "N.0". For example, TopRank with version 8 yields root &
            ' "\TopRank\8.0".
            RootRegistryKey = RootRegistryKey & "\" & productKeyName & "\" & p_MajorVersion & ".0"
        End Get
    End Property


    Public Shared Function ProductPermissionName(ByVal p_ProductPermission As ProductPermissions, ByVal p_Language As Language) As String
        ' The permission's enum name is the resource key, in the same pattern as the other
        ' ProductInfo lookups.
        Dim s As New StringServer(LocalizedStringCategory.ProductInfo, "ProductPermission", p_Language)
        Return s.ResourceString(p_ProductPermission.ToString, Nothing, Nothing, Nothing)
    End Function

#Region " Check for NoExtensibilityCustomizationFromDocument "

    Public Shared Sub ChangeProductLanguage(ByVal p_Product As Product, ByVal p_Language As Language, ByVal p_MajorVersion As Integer, ByVal p_ChangeOtherProducts As Boolean)

        ' Fixed-size buffer. Only the first productCount slots are used, and at most seven are
        ' ever filled.
        Dim products(49) As Product
        Dim productCount As Integer

        ' The requested product always goes first, whether or not other products are changed too.
        productCount = 1
        products(0) = p_Product

        ' Adds each of the six listed add-ins except the one already in slot 0. Starting from Risk
        ' gives six entries in total; starting from DTSuite gives seven.
        If p_ChangeOtherProducts Then
            If p_Product <> Product.Risk Then productCount += 1 : products(productCount - 1) = Product.Risk
            If p_Product <> Product.Evolver Then productCount += 1 : products(productCount - 1) = Product.Evolver
            If p_Product <> Product.NeuralTools Then productCount += 1 : products(productCount - 1) = Product.NeuralTools
            If p_Product <> Product.PrecisionTree Then productCount += 1 : products(productCount - 1) = Product.PrecisionTree
            If p_Product <> Product.StatTools Then productCount += 1 : products(productCount - 1) = Product.StatTools
            If p_Product <> Product.TopRank Then productCount += 1 : products(productCount - 1) = Product.TopRank

        End If

        ' Each product gets a "Language" value under its current-user root key, written as the
        ' English name such as "German". RootRegistryKey throws for Unknown or BigPicture and
        ' stops the loop part way.
        For i As Integer = 0 To productCount - 1
            RegistryUtil.WriteValue(ProductInfo.RootRegistryKey(products(i), p_MajorVersion, RegistryBranch.CurrentUser), "Language", Localization.LanguageName(p_Language))
        Next

    End Sub

    ''' <summary>
    ''' Returns a fully qualified checked registry value if the user forbids DT add-ins from automating Excel,
    ''' otherwise returns Nothing.
    ''' </summary>
    Public Shared Function CheckAutomationSecurityRegistrySetting() As String
        ' The policy path is checked before the per-user path, so a value set by policy is the one
        ' reported.
        Dim hkcu_normal As String = "HKEY_CURRENT_USER\software\microsoft\office\common\security"
        Dim hkcu_policy As String = "HKEY_CURRENT_USER\software\policies\microsoft\office\common\security"

        Dim valueName As String = "automationsecurity"
        Dim value_forbidden As Integer = 3

        ' -1 is passed as the fallback for a missing value, so only a stored value of exactly 3
        ' counts as forbidden.
        If RegistryUtil.ReadValue(hkcu_policy, valueName, -1) = value_forbidden Then
            ' The result has the form "path!valueName=3", which ProductLaunchingCheck inserts into
            ' its message.
            Return hkcu_policy & "!" & valueName & "=" & value_forbidden
        ElseIf RegistryUtil.ReadValue(hkcu_normal, valueName, -1) = value_forbidden Then
            Return hkcu_normal & "!" & valueName & "=" & value_forbidden
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns a fully qualified checked registry value is Excel is defined such that users
    ''' this commonly the case when Excel applications are launched from a network drive.
    ''' </summary>
    Public Shared Function CheckNoExtensibilityCustomizationFromDocumentRegistrySetting(ByVal p_ExcelMajorVersion As Integer) As String

        Dim hkcu_normal As String = ""
        Dim hkcu_policy As String = ""
        Dim valueName As String = ""
        ' Here a stored value of 1 is what the code treats as forbidden.
        Dim value_forbidden As Integer = 1
        Dim regValueWithContent As String = Nothing

        ' Any error from this point on jumps to L0. The function then returns whatever had been
        ' set, which is Nothing unless a match was already recorded.
        On Error GoTo L0

        ' The version number is inserted as "N.0". For example, 16 gives
        ' "...\office\16.0\common\toolbars\excel".
        hkcu_policy = "HKEY_CURRENT_USER\software\policies\microsoft\office\" & p_ExcelMajorVersion & ".0\common\toolbars\excel"
        hkcu_normal = "HKEY_CURRENT_USER\software\microsoft\office\" & p_ExcelMajorVersion & ".0\common\toolbars\excel"

        valueName = "NoExtensibilityCustomizationFromDocument"

        ' As in the automation check, the policy location wins over the per-user one, and -1
        ' stands for a missing value.
        If RegistryUtil.ReadValue(hkcu_policy, valueName, -1) = value_forbidden Then
            regValueWithContent = hkcu_policy & "!" & valueName & "=" & value_forbidden
        ElseIf RegistryUtil.ReadValue(hkcu_normal, valueName, -1) = value_forbidden Then
            regValueWithContent = hkcu_normal & "!" & valueName & "=" & value_forbidden
        End If

L0:
        Return regValueWithContent
    End Function

    ''' <summary>
    ''' Checks external dependencies which could interfere with Galvator tools running security warning checks.
    ''' If a configuration that will be flagged by the Excel security sandbox returns true with an error message 
    ''' that can be used to prevent further progress.
    ''' </summary>
    Public Shared Function ProductLaunchingCheck(ByVal p_Product As Product, ByVal p_Language As Language, ByRef p_ErrorMessageToDisplay As String) As Boolean
        Dim val As String
        ' Only the automation-security check is run here; the document-customization check is not
        ' called.
        val = CheckAutomationSecurityRegistrySetting()

        Dim returnValue As Boolean
        ' Any non-empty result from the check means the launch should be blocked.
        returnValue = Not String.IsNullOrEmpty(val)
        ' The message is assigned only when blocking. Otherwise the ByRef argument keeps the value
        ' the caller passed in. The registry location found is format argument 0.
        If returnValue Then p_ErrorMessageToDisplay = LocalizationInternal.GetResourceString(LocalizedStringCategory.None, "DT_AddinContext_Message_BadOfficeSecuritySetting", p_Language, val, Nothing, Nothing, Nothing)

        Return returnValue
    End Function

#End Region

End Class
