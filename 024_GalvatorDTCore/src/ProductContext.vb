''' <summary>
''' Per-product context: language, registry roots, registered user and company, license, localized
''' strings and telemetry. Both constructors are Protected, so instances come from subclasses.
''' Dispose releases only the telemetry object.
''' </summary>
Public Class ProductContext
    Implements IDisposable


#Region "Constants"

    ''' <summary>
    ''' Developer updates are on only when the "Internal User" value equals this number exactly. Any
    ''' other value, including 0, means off.
    ''' </summary>
    Private Const INTERNAL_USER_MAGIC_VALUE As Integer = 4634219 ' Silly extra security, beats re-running an enabler every time

#End Region

#Region "Shared variables"

    ''' <summary>
    ''' These shared fields are read once, when the class is first used, from the root key rather
    ''' than a product key. They apply to every context in the process.
    ''' </summary>
    Friend Shared s_DevelopmentMode As Boolean = RegistryUtil.ReadValue(RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser), "Development Mode", False)
    ''' <summary>
    ''' This is an equality test only. A missing value reads as 0 and so means off.
    ''' </summary>
    Friend Shared s_DeveloperUpdates As Boolean = (RegistryUtil.ReadValue(RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser), "Internal User", 0) = INTERNAL_USER_MAGIC_VALUE)

#End Region

#Region "Private variables"

    Private m_Product As Product
    Private m_Version As ProductVersion
    Private m_DebugLog As DebugLog
    Private m_Telemetry As PrisalinTelemetry
    Private m_ProgramDirectory As String
    Private m_Language As Language

    Private m_RegisteredUser As String
    Private m_RegisteredCompany As String

    ' This is the registry sub-key of the "Galvator" name located both in the
    ' software\Galvator key and the \sofware\classes key. The %rootkey% can have
    ' the format version suffix, or not.
    Private m_RootLocalMachineRegistryKey As String
    Private m_RootCurrentUserRegistryKey As String
    ''' <summary>
    ''' DeleteHKCURegistrySubKey passes this key to Registry.CurrentUser.DeleteSubKeyTree, which
    ''' expects a path relative to HKEY_CURRENT_USER.
    ''' </summary>
    Private m_RootCurrentUserNoHeaderRegistryKey As String
    ''' <summary>
    ''' Stays Nothing until AttachLicense is called. Several properties below return fixed defaults
    ''' while it is Nothing.
    ''' </summary>
    Private m_License As ProductLicense

    Private m_DisplayAlerts As Boolean

    Private m_StringServer As StringServer

#End Region

#Region "Construction"

    ''' <summary>
    ''' Constructor used before we know what product we're running. Needed by Lightning.
    ''' </summary>
    ''' <param name="p_Language">Language context to run in</param>
    ''' <param name="p_Version"></param>
    ''' <param name="p_DebugLog"></param>
    ''' <param name="p_RegistrySubKeyPath"></param>
    Protected Sub New(ByVal p_Language As Language, Optional ByVal p_Version As ProductVersion = Nothing,
                    Optional ByVal p_DebugLog As DebugLog = Nothing,
                    Optional ByVal p_RegistrySubKeyPath As String = Nothing,
                    Optional ByVal p_ProgramDirectory As String = Nothing)
        m_DisplayAlerts = True 'Default to true so that alerts are displayed unless there
        'is some critical time where the alerts should not be displayed.
        'Declare a new product object.
        m_Product = Product.Unknown

        'Declare a new product version to the passed in version.  If
        'the passed in version was NULL then declare it to the default version.
        m_Version = p_Version

        If m_Version Is Nothing Then
            m_Version = New ProductVersion(0, 0, 0, 0, "")
        End If

        'Declare a new debug log to the passed in debug log.  If
        'the passed in debug log was NULL then declare it to a null device.
        m_DebugLog = p_DebugLog

        If m_DebugLog Is Nothing Then
            m_DebugLog = New DebugLog("DevNull.txt", LogEnabledState.Disabled)
        End If
        ' This is a virtual call from a constructor. A subclass override runs before the
        ' subclass's own field initializers and constructor body, and here also before the
        ' language and registry keys are set.
        m_Telemetry = MakeTelemetryObject()

        'Declare a new program directory to the passed in program directory.
        m_ProgramDirectory = p_ProgramDirectory

        'Save the language
        m_Language = p_Language

        'Determine the root registry keys based on whether the registry path is already specified for this product.
        If p_RegistrySubKeyPath IsNot Nothing Then
            ' The leading backslash is removed because each root below is joined to the sub-key
            ' with its own "\".
            p_RegistrySubKeyPath = StringUtil.RemoveLeadingString(p_RegistrySubKeyPath, "\")
            m_RootCurrentUserRegistryKey = RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser) & "\" & p_RegistrySubKeyPath
            m_RootLocalMachineRegistryKey = RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine) & "\" & p_RegistrySubKeyPath
            m_RootCurrentUserNoHeaderRegistryKey = RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUserNoHeader) & "\" & p_RegistrySubKeyPath
        Else
            ' With empty roots the registered user and company stay empty, and RootRegistryKey
            ' returns "" for every branch.
            m_RootCurrentUserRegistryKey = ""
            m_RootLocalMachineRegistryKey = ""
            m_RootCurrentUserNoHeaderRegistryKey = ""

        End If

        'Read the registered user and registered company information from the registry.
        ReadCustomerInfoFromRootRegistryKey()

        'Initialize the license to nothing.
        m_License = Nothing

        m_DisplayAlerts = True


        ' Create our string server
        m_StringServer = CreateStringServer(LocalizedStringCategory.None, "DT_ProductContext")
    End Sub

    ''' <summary>
    ''' Constructor used when we DO know what product we're running. Needed by everything except Lightning.
    ''' </summary>
    ''' <param name="p_Product"></param>
    ''' <param name="p_Version"></param>
    ''' <param name="p_DebugLog"></param>
    Protected Sub New(ByVal p_Product As Product, ByVal p_Version As ProductVersion, ByVal p_DebugLog As DebugLog,
                    ByVal p_ProgramDirectory As String)
        m_DisplayAlerts = True 'Default to true so that alerts are displayed unless there
        'is some critical time where the alerts should not be displayed.
        If p_DebugLog Is Nothing Then
            ' Unlike the other constructor, this one does not substitute a disabled log. Its
            ' WriteInfoToDebugLog call below needs the log.
            Throw New ArgumentNullException("DebugLog")
        End If

        'Declare a new product object.
        m_Product = p_Product

        'Declare a new product version.
        m_Version = p_Version

        'Declare a new debug log.
        m_DebugLog = p_DebugLog
        m_ProgramDirectory = p_ProgramDirectory

        'Determine the root registry keys.
        m_RootLocalMachineRegistryKey = ProductInfo.RootRegistryKey(p_Product, p_Version.Major, RegistryBranch.LocalMachine)
        ' p_Version must not be Nothing, because its Major is read without a check. The roots are
        ' set before DetermineProductLanguage and ReadCustomerInfoFromRootRegistryKey, which both
        ' read them.
        m_RootCurrentUserRegistryKey = ProductInfo.RootRegistryKey(p_Product, p_Version.Major, RegistryBranch.CurrentUser)
        m_RootCurrentUserNoHeaderRegistryKey = ProductInfo.RootRegistryKey(p_Product, p_Version.Major, RegistryBranch.CurrentUserNoHeader)


        'Determine the application language.
        m_Language = DetermineProductLanguage()

        'Read the registered user and registered company information from the registry.
        ReadCustomerInfoFromRootRegistryKey()

        m_DisplayAlerts = True

        ' The same virtual call as in the other constructor. Here it runs after the product,
        ' language and registry keys are known.
        m_Telemetry = MakeTelemetryObject()

        ' Create our string server
        m_StringServer = CreateStringServer(LocalizedStringCategory.None, "DT_ProductContext")

        'Write info to the debug log.
        WriteInfoToDebugLog(p_DebugLog)
    End Sub

    ''' <summary>
    ''' Get the customer info (company and user) from the root registry key. This gets called in the constructor, and also
    ''' again by RiskSuite (which scheduling additional TBD setup work after InitContext has run).
    ''' </summary>
    Private Sub ReadCustomerInfoFromRootRegistryKey()
        ' An empty root leaves both values as "" rather than Nothing.
        If Not String.IsNullOrEmpty(m_RootLocalMachineRegistryKey) Then
            'Read the registered user and registered company information from the registry.
            m_RegisteredUser = CStr(Microsoft.Win32.Registry.GetValue(m_RootLocalMachineRegistryKey, "Registered Name", ""))
            m_RegisteredCompany = CStr(Microsoft.Win32.Registry.GetValue(m_RootLocalMachineRegistryKey, "Registered Company", ""))
        Else
            m_RegisteredUser = ""
            m_RegisteredCompany = ""
        End If

    End Sub
    'Toolsets that derive from a common base class should override this so that it will do the subclass tasks
    'and then the superclass tasks as well.
    Public Overridable Sub PerformStandardProductChecksAndStartupTasks()

    End Sub
    ''' <summary>
    ''' The base class returns Nothing, so Telemetry is Nothing unless a subclass overrides this.
    ''' Callers must check for Nothing.
    ''' </summary>
    Protected Overridable Function MakeTelemetryObject() As PrisalinTelemetry
        Return Nothing
    End Function

    ''' <summary>
    ''' Releases only the telemetry object. The debug log, string server and license are not
    ''' disposed here. Calls after the first do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_DisposedValue Then
            If disposing Then
                If m_Telemetry IsNot Nothing Then
                    m_Telemetry.Dispose()
                End If
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) no longer releases telemetry.
        Me.m_DisposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Language determination and changing"

    ''' <summary>
    ''' The current-user setting wins over the local-machine setting. A missing or unparseable name
    ''' falls back to English. This method also writes m_Language as a side effect.
    ''' </summary>
    Private Function DetermineProductLanguage() As Language

        'Set the default.
        m_Language = Language.English

        'If the language is not specifically stored in the current user area, then
        'check if it is stored for this computer only.
        Dim languageStr As String = RegistryUtil.ReadValue(m_RootCurrentUserRegistryKey, "Language", CStr(Nothing))
        If languageStr Is Nothing Then languageStr = RegistryUtil.ReadValue(m_RootLocalMachineRegistryKey, "Language", CStr(Nothing))

        'If the language is still not set, then set it to English and return.
        If languageStr Is Nothing Then Return Language.English

        'Otherwise, parse the language.
        Try
            ' Any parse failure, whatever the exception type, is treated as English rather than
            ' stopping startup.
            Return Localization.LanguageFromName(languageStr)
        Catch ex As Exception
            Return Language.English
        End Try

    End Function

    ''' <summary>
    ''' This tells the program that the language of the program should
    ''' be changed the next time that the program boots up.
    ''' </summary>
    ''' <param name="p_NewLanguage"></param>
    ''' <remarks></remarks>
    Public Sub ChangeProductLanguageForNextBootup(ByVal p_NewLanguage As Language)
        ' Written only under the current user, which DetermineProductLanguage reads first, so it
        ' overrides a machine-wide value. m_Language is not changed, so the running session and
        ' its string servers keep their language.
        Dim languageStr As String = Localization.LanguageName(p_NewLanguage)
        RegistryUtil.WriteValue(m_RootCurrentUserRegistryKey, "Language", languageStr)
    End Sub

#End Region


#Region "Licensing"

    ''' <summary>
    ''' Replaces any license already attached. The previous one is neither checked in nor released
    ''' here.
    ''' </summary>
    Public Sub AttachLicense(ByVal p_License As ProductLicense)
        m_License = p_License
    End Sub

    Public Sub DetachLicense()
        m_License = Nothing
    End Sub

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Returns the product.
    ''' </summary>
    Public ReadOnly Property Product() As Product
        Get
            Return m_Product
        End Get
    End Property

    ''' <summary>
    ''' Returns the product version.
    ''' </summary>
    Public ReadOnly Property Version() As ProductVersion
        Get
            Return m_Version
        End Get
    End Property

    ''' <summary>
    ''' Returns the debug log.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property DebugLog() As DebugLog
        Get
            Return m_DebugLog
        End Get
    End Property

    Public ReadOnly Property Telemetry() As PrisalinTelemetry
        Get
            Return m_Telemetry
        End Get
    End Property

    Public ReadOnly Property GalvatorDirectory() As String
        Get
            Return ProductInfo.GalvatorMainDirectory
        End Get
    End Property

    ''' <summary>
    ''' Returns the program specific directory.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property ProgramDirectory() As String
        Get
            Return m_ProgramDirectory
        End Get
    End Property

    Public ReadOnly Property SystemDirectory() As String
        Get
            Return ProductInfo.GalvatorSystemDirectory
        End Get
    End Property

    Public ReadOnly Property DocumentationDirectory(Optional ByVal p_ForceEnglish As Boolean = False) As String
        Get
            ' Concatenated without checking for separators: ProgramDirectory & "\Documentation\" &
            ' the language name. VB's & treats a Nothing ProgramDirectory as "".
            Dim result As String = ProgramDirectory
            result &= "\Documentation\"
            If p_ForceEnglish Then
                result &= Localization.LanguageName(Language.English)
            Else
                result &= Localization.LanguageName(m_Language)
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property ProductName() As String
        Get
            Return ProductInfo.ProductName(m_Product)
        End Get
    End Property

    ' Get it for no edition
    Public ReadOnly Property FullProductName(Optional ByVal p_Edition As ProductEdition = ProductEdition.None) As String
        Get
            Return ProductInfo.FullProductName(m_Product, m_Language, p_Edition)
        End Get
    End Property

    Public ReadOnly Property Language() As Language
        Get
            Return m_Language
        End Get
    End Property

    Public ReadOnly Property RootRegistryKey(Optional ByVal p_RegistryBranch As RegistryBranch = RegistryBranch.CurrentUser) As String
        Get
            ' An unknown branch throws ArgumentOutOfRangeException rather than returning "".
            Select Case p_RegistryBranch
                Case RegistryBranch.LocalMachine : Return m_RootLocalMachineRegistryKey
                Case RegistryBranch.CurrentUser : Return m_RootCurrentUserRegistryKey
                Case RegistryBranch.CurrentUserNoHeader : Return m_RootCurrentUserNoHeaderRegistryKey
                ' Settings shared by all the DecisionTools products (predefined distributions).
                Case RegistryBranch.CurrentUserDecisionTools : Return RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser) & "\DecisionTools"
                Case Else : Throw New ArgumentOutOfRangeException("RegistryBranch")
            End Select
        End Get
    End Property

    Public Sub DeleteHKCURegistrySubKey(ByVal p_SubKeyPath As String)
        ' Passing False means a missing sub-key is silently ignored rather than raising an
        ' exception.
        Dim fullKey As String = m_RootCurrentUserNoHeaderRegistryKey & "\" & p_SubKeyPath
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(fullKey, False)
    End Sub

    Public ReadOnly Property License() As ProductLicense
        Get
            Return m_License
        End Get
    End Property

    'Whether or not alert messages should be displayed
    Public Property DisplayAlerts() As Boolean
        Get
            Return m_DisplayAlerts
        End Get
        Set(value As Boolean)
            m_DisplayAlerts = value
        End Set
    End Property

    Public ReadOnly Property RegisteredUser() As String
        Get
            Return m_RegisteredUser
        End Get
    End Property

    Public ReadOnly Property RegisteredCompany() As String
        Get
            Return m_RegisteredCompany
        End Get
    End Property

    Public ReadOnly Property GraphWatermarkText() As String
        Get
            If m_License Is Nothing Then
                Return Nothing
            Else
                Return m_License.GraphWatermarkText
            End If
        End Get
    End Property

    Public ReadOnly Property WatermarkGraphs() As Boolean
        Get
            If m_License Is Nothing Then
                ' With no license attached, graphs are watermarked.
                Return True
            Else
                Return m_License.WatermarkGraphs
            End If
        End Get
    End Property

    Public ReadOnly Property LicenseType As ProductLicenseType
        Get
            If m_License Is Nothing Then
                ' With no license attached, the type reads as Trial.
                Return ProductLicenseType.Trial
            Else
                Return m_License.LicenseType
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns a set of preferred cdf percentiles when displaying simulation outputs.
    ''' </summary>
    ''' <value></value>
    ''' <returns>A sorted array of doubles with values ranging between 0 and 1.0 (inclusive), or Nothing if the 
    ''' product doesn't express a preference for a set of percentiles.</returns>
    ''' <remarks>A product ProductContext subclass should override this property to specify its preferred percentiles. The array
    ''' should contain at least 4 values.</remarks>
    Public Overridable ReadOnly Property PreferredPercentiles As Double()
        Get
            Return Nothing
        End Get
    End Property


#Region "Product help, example, and tutorial directories"

    Public ReadOnly Property ExamplesDirectory As String
        Get
            ' Only a known product has examples. The constructor that takes no product leaves
            ' Product as Unknown, so this returns Nothing.
            If Me.Product <> Product.Unknown Then
                Return ProgramDirectory & "\Examples\" & Localization.LanguageName(Me.Language)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ExampleDefinitionFile As String
        Get
            If String.IsNullOrEmpty(ExamplesDirectory) Then
                Return Nothing
            Else
                Dim file As String = ExamplesDirectory & "\ExampleList.xml"
                ' When the directory is known but the list file is missing, this throws rather
                ' than returning Nothing. Reading Examples raises the same exception.
                If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Unable to find example definition file.", file)
                Return file
            End If
        End Get
    End Property

    Public ReadOnly Property Examples As ExampleCollection
        Get
            ' A Static local in an instance property keeps one cache per instance. Only a
            ' non-Nothing result is cached, so a Nothing result is worked out again on every read.
            Static cachedResult As ExampleCollection = Nothing
            If cachedResult IsNot Nothing Then Return cachedResult
            If String.IsNullOrEmpty(ExampleDefinitionFile) Then
                Return Nothing
            Else
                cachedResult = New ExampleCollection(ExampleDefinitionFile)
                Return cachedResult
            End If
        End Get
    End Property

#End Region

#End Region


#Region "Opening web locations and e-mailing support"

    Public Sub OpenWebLocation(ByVal p_WhichHTTP As GalvatorHTTP, Optional ByVal p_UseTestVersion As Boolean = False)
        WebUtil.OpenWebLocation(p_WhichHTTP, m_Language, p_UseTestVersion)
    End Sub

#End Region

#Region "Developer mode"

    Public Property InDevelopmentMode As Boolean
        Get
            Return s_DevelopmentMode
        End Get
        Set(value As Boolean)
            ' Changes the shared flag for every context in the process and saves it under the
            ' current-user root key.
            s_DevelopmentMode = value
            RegistryUtil.WriteValue(RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser), "Development Mode", s_DevelopmentMode)
        End Set
    End Property

    ''' <summary>
    ''' Shared accessor for code that has no context instance. It reads the same field as
    ''' InDevelopmentMode.
    ''' </summary>
    Public Shared ReadOnly Property InDevelopmentModeStatic As Boolean
        Get
            Return s_DevelopmentMode
        End Get
    End Property

    Public Property DeveloperUpdates As Boolean
        Get
            Return s_DeveloperUpdates
        End Get
        Set(value As Boolean)
            s_DeveloperUpdates = value
            ' Writes the exact constant when on and 0 when off, matching the equality test made at
            ' startup.
            If value Then
                RegistryUtil.WriteValue(RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser), "Internal User", INTERNAL_USER_MAGIC_VALUE)
            Else
                RegistryUtil.WriteValue(RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser), "Internal User", 0)
            End If
        End Set
    End Property

#End Region

#Region "Product functionality control"

    ''' <summary>
    ''' Displays a message informing the user the feature has not yet been implemented.
    ''' </summary>
    ''' <param name="p_Message">The text of the message to be displayed. If ommitted, some standard text is used instead.</param>
    ''' <param name="p_DontBlockIfInDevelopmentMode">If true, and if the driver is running in development mode, then the
    ''' message is not displayed and no block performed. In this case, it's the caller's responsibility to avoid running
    ''' the unimplemented feature. This override could be used to skip the block message, but still prevent a user
    ''' from running buggy half-written code on a real machine.</param>
    Public Sub BlockUnimplementedFeature(Optional ByVal p_Message As String = Nothing, Optional ByVal p_DontBlockIfInDevelopmentMode As Boolean = False)
        ' Returns only when the caller opted in and development mode is on. In every other case
        ' this throws, so code after the call does not run.
        If p_DontBlockIfInDevelopmentMode AndAlso InDevelopmentMode Then Return
        If p_Message Is Nothing Then p_Message = m_StringServer.ResourceString("Message_FeatureNotImplemented")
        Throw New Galvator.DT.Core.PalDisplayableException(p_Message)
    End Sub

    ''' <summary>
    ''' Returns true if the specified feature is unlocked. Override to add product-specific
    ''' feature checks past the base class.
    ''' </summary>
    ''' <param name="p_Feature">The feature to check.</param>
    Public Overridable Function PackFeatureIsLicensed(ByVal p_Feature As PackFeature) As Boolean
        ' Base rule: any attached license unlocks every feature, and p_Feature is not looked at.
        Return License IsNot Nothing
    End Function

#End Region

#Region "Common help"

    ''' <summary>
    ''' Overrides that return True must also override DisplayCommonHelp, because the base version
    ''' always throws.
    ''' </summary>
    Public Overridable ReadOnly Property CommonHelpSupported(ByVal p_Context As CommonHelpContext) As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Displays common help or tutorials or contact to support.
    ''' </summary>
    ''' <param name="p_Context">Context from which common help is being requested</param>
    Public Overridable Sub DisplayCommonHelp(ByVal p_Context As CommonHelpContext)
        Throw New InvalidOperationException("Common help not supported in this context.")
    End Sub

    ''' <summary>
    ''' Launches the product's e-mail client and creates a new message aimed at our support team, picking 
    ''' different subjects depending on whether the product is in beta, being evaluated, or licensed.
    ''' </summary>
    Public Overridable Sub ContactSupport()

        Dim subject As String

        ' Without a license, LicenseType reads as Trial and not Beta, so the Else branch is taken.
        ' That branch, like SupportInformation, reads License directly and needs a license
        ' attached.
        If (LicenseType = ProductLicenseType.Beta) Then
            subject = m_StringServer.ResourceString("MiscText_SubjectBetaFeedback", ProductName)
        Else
            Select Case License.LicenseType
                Case ProductLicenseType.Trial
                    subject = m_StringServer.ResourceString("MiscText_SubjectTechnicalSupportRequestTrial", ProductName)
                Case Else
                    If (License.System = LicenseSystem.Cryptlex) Then
                        subject = m_StringServer.ResourceString("MiscText_SubjectTechnicalSupportRequestLicensedCryptlex", ProductName, License.SerialNumber)
                    Else
                        subject = m_StringServer.ResourceString("MiscText_SubjectTechnicalSupportRequestLicensed", ProductName, License.SerialNumber)
                    End If
            End Select
        End If

        Dim body As String
        If (LicenseType = ProductLicenseType.Beta) Then
            body = m_StringServer.ResourceString("MiscText_BodyTextBetaFeedback", ProductName, If(m_Version Is Nothing, "Unspecified", m_Version(True)), RegisteredCompany)
        Else
            body = m_StringServer.ResourceString("MiscText_BodyTextTechnicalSupportIssue")
        End If

        ' Appended after a blank line, and only when the override returns text that is not blank.
        Dim supportInfo As String = SupportInformation()
        If Not String.IsNullOrWhiteSpace(supportInfo) Then
            body = body & ControlChars.CrLf & ControlChars.CrLf & supportInfo
        End If

        Dim url As String
        ' Don't use mailto on the machine if mailto is not an available shell
        Dim mailtoCmd As String = RegistryUtil.ReadValue("HKEY_CLASSES_ROOT\mailto\shell\open\command", "", String.Empty)
        If (String.IsNullOrEmpty(mailtoCmd)) Then
            url = WebUtil.GetHTTP(GalvatorHTTP.SupportRequest, m_Language, False)
        Else
            url = WebUtil.GetMAILTO(If(LicenseType = ProductLicenseType.Beta, GalvatorMAILTO.BetaFeedback, GalvatorMAILTO.SupportRequest), m_Language, subject, body)
        End If
        ' On .NET Framework, Process.Start with a URL or mailto string hands it to the shell's
        ' registered handler.
        Process.Start(url)
    End Sub

    ''' <summary>
    ''' Template method that is meant to be overridden by subclasses to add product-specific
    ''' support information at the end of support e-mail.
    ''' </summary>
    ''' <returns>String to be added to support e-mail. The e-mail body will end with two CrLfs before this specific text.
    ''' The writer of this part must include two preceding and two trailing CrLfs if needed.</returns>
    Protected Overridable Function SupportInformation() As String
        ' Needs an attached license. The serial number, OS name and current culture name are
        ' substituted into the text.
        If (License.System = LicenseSystem.Cryptlex) Then
            Return m_StringServer.ResourceString("MiscText_SupportInformationCryptlex", License.SerialNumber,
                                             My.Computer.Info.OSFullName, Globalization.CultureInfo.CurrentCulture.ToString())
        End If
        Return m_StringServer.ResourceString("MiscText_SupportInformation", License.SerialNumber,
                                             My.Computer.Info.OSFullName, Globalization.CultureInfo.CurrentCulture.ToString())
    End Function

#End Region

#Region "Localization"

    Public Function CommonString(ByVal p_CommonString As CommonString, Optional ByVal p_SubstitutionArg0 As String = Nothing,
                Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing) _
                As String
        ' Uses the context's language. The Ex variants below take the language as an argument.
        Return LocalizationInternal.GetCommonString(p_CommonString, m_Language, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Function

    Public Function ResourceString(ByVal p_Category As LocalizedStringCategory, ByVal p_PartialResourceKey As String, Optional ByVal p_SubstitutionArg0 As String = Nothing,
                Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing,
                Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
        Return LocalizationInternal.GetResourceString(p_Category, p_PartialResourceKey, m_Language, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

    Public Function EnumString(ByVal p_EnumValue As Object, Optional ByVal p_IncludeAcceleratorKeysIfAvailable As Boolean = False,
                Optional ByVal p_ExtraContext As String = Nothing, Optional ByVal p_SubstitutionArg0 As String = Nothing,
                Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing,
                Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
        Return LocalizationInternal.GetEnumString(p_EnumValue, m_Language, p_IncludeAcceleratorKeysIfAvailable, p_ExtraContext, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

    Public Function CreateStringServer(ByVal p_Category As LocalizedStringCategory, ByVal p_SubcategoryPrefix As String) As StringServer
        ' The server keeps the language it was created with. m_Language does not change during the
        ' session, so these servers stay consistent with it.
        Return New StringServer(p_Category, p_SubcategoryPrefix, m_Language)
    End Function

    Public Function CommonStringEx(ByVal p_Language As Language, p_CommonString As CommonString, Optional ByVal p_SubstitutionArg0 As String = Nothing,
                Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing) _
                As String
        Return LocalizationInternal.GetCommonString(p_CommonString, p_Language, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2)
    End Function

    Public Function ResourceStringEx(ByVal p_Language As Language, ByVal p_Category As LocalizedStringCategory, ByVal p_PartialResourceKey As String,
                Optional ByVal p_SubstitutionArg0 As String = Nothing,
                Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing,
                Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
        Return LocalizationInternal.GetResourceString(p_Category, p_PartialResourceKey, p_Language, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

    Public Function EnumStringEx(ByVal p_Language As Language, ByVal p_EnumValue As Object, ByVal p_IncludeAcceleratorKeysIfAvailable As Boolean,
                Optional ByVal p_ExtraContext As String = Nothing, Optional ByVal p_SubstitutionArg0 As String = Nothing,
                Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing,
                Optional ByVal p_SubstitutionArg3 As String = Nothing) As String

        Return LocalizationInternal.GetEnumString(p_EnumValue, p_Language, p_IncludeAcceleratorKeysIfAvailable, p_ExtraContext, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

#End Region

#Region "Debug logging"

    Private Sub WriteInfoToDebugLog(ByVal p_Log As DebugLog)
        ' Only the constructor that takes a product calls this. Nothing is written when the log is
        ' disabled, and the registered user and company do go into an enabled log.
        If Not p_Log.Enabled Then Return
        p_Log.WriteText("Version = " & If(m_Version Is Nothing, "Unspecified", m_Version(True)), False)
        p_Log.WriteText("Language = " & Localization.LanguageName(m_Language), False)
        p_Log.WriteText("Registered User = " & m_RegisteredUser, False)
        p_Log.WriteText("Registered Company = " & m_RegisteredCompany, False)

    End Sub

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set by Dispose(Boolean), so repeated Dispose calls release telemetry only once.
    ''' </summary>
    Private m_DisposedValue As Boolean ' To detect redundant calls:

#End Region

End Class
