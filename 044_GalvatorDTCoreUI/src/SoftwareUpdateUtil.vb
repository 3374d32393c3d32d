' Decides whether a newer product build is available and, if one is, starts a separate updater
' process with the details on its command line. CheckForUpdates picks one of two readers by
' license system. Each reader queries its licensing library, turns the raw status code and the
' version comparison into a CheckForUpdatesResult inside a ProductUpdateInformation, and logs the
' outcome. Shared state lasts for the whole process: a log that is reset on the first check and
' otherwise created lazily, and a flag that stops later automatic checks once one has finished.
' Explicit checks report every outcome to the user. Automatic checks stay silent and go ahead only
' when the parent window is in the foreground.
Imports Galvator.DT.Core

Public Class SoftwareUpdateUtil
    Public Const DAYS_TO_POSTPONE = 30
    Public Const POSTPONE_REGISTRY_KEY = "SuppressProductUpdateMessages2"
    ''' <summary>
    ''' When a license's authorization handle equals this value, both readers skip the licensing
    ''' library and return fixed sample data that offers an update.
    ''' </summary>
    Public Const DEBUG_AUTHORIZATION_HANDLE As Integer = -1234567890
    Public Const LOG_FILE_NAME As String = "PalUpdateCheck.Log"
    ''' <summary>
    ''' Holds the one log used by every check in the process. The first CheckForUpdates call creates
    ''' it with a reset, and WriteToUCLog creates it lazily if that has not happened or failed.
    ''' </summary>
    Private Shared s_DebugLog As DebugLog

    ''' <summary>
    ''' ResultPending comes from status code 1. Unlike the other three results, it leaves
    ''' s_UpdateNeeded unset, so a later automatic call checks again.
    ''' </summary>
    Public Enum CheckForUpdatesResult
        NoUpdate
        UpdateAvailable
        UnableToCheck
        ResultPending
    End Enum

    ''' <summary>
    ''' Holds what one reader learns about the installed build and the offered build.
    ''' CheckForUpdates copies most of these fields, by position, onto the updater's command line.
    ''' </summary>
    Public Structure ProductUpdateInformation
        Public Product As Product
        Public InstalledProduct As Product
        Public productType As ProductLicenseType
        Public IsNetworkVersion As Boolean
        Public CurrentVersion As String
        Public CurrentBuildNumber As Integer
        Public Result As CheckForUpdatesResult
        Public UpdateVersion As String
        Public InternalUpdate As Boolean
        Public UpdateBuildNumber As Integer
        Public ReleaseDate As Date
        Public MaintenanceStatus As MaintenanceStatus
        Public UpdateURL As String
        Public UpdateUsesFullUI As Boolean
    End Structure

    ' this is used to only check for updates once per session
    Private Shared s_InitializedLogFileAndCheckForUpdates As Boolean
    ''' <summary>
    ''' Set when a check ends with no update, unable to check or an available update. While it is
    ''' set, automatic calls return False without checking.
    ''' </summary>
    Private Shared s_UpdateNeeded As Boolean

    ''' <summary>
    ''' Reads a '|'-separated option string from the registry and treats its first number as a
    ''' reminder date. Returns True only while DateDiff counts more than zero days from now to that
    ''' date. An empty value falls through to the Boolean default of False, and unreadable data is
    ''' erased so later calls also return False.
    ''' </summary>
    Public Shared Function IsPostponed(p_Key As String, p_ItemName As String) As Boolean
        ' retrieve the product version from the registry
        Dim l_String As String = RegistryUtil.ReadValue(p_Key, p_ItemName, "")
        Dim l_ReminderDate As Date
        Dim l_OsrOptions As OptionStringReader

        If l_String <> String.Empty Then
            l_OsrOptions = New OptionStringReader(l_String, "|"c, True)
            Try
                ' GetNextDouble takes the first field. Any failure there or in the date conversion
                ' goes to the Catch below.
                l_ReminderDate = DateUtil.CDoubleToDateString(l_OsrOptions.GetNextDouble)

                Return (DateAndTime.DateDiff(DateInterval.Day, Now, l_ReminderDate) > 0)
            Catch l_E As Exception
                ' Bad data in registry?  Better clear it
                RegistryUtil.WriteValue(p_Key, p_ItemName, "")

                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns True only on the update-available path, by assigning the function name; the other
    ''' result cases return False. Explicit mode shows a message for each outcome and skips both the
    ''' once-per-process guard and the foreground guard; automatic mode shows no message for the
    ''' check result itself.
    ''' </summary>
    Public Shared Function CheckForUpdates(p_ProductContext As WinFormsProductContext, p_ExplicitCallingMode As Boolean, p_AllowPostpone As Boolean, p_ParentHwnd As IntPtr) As Boolean
        Try
            Dim l_StringServer As New Galvator.DT.Core.StringServer(LocalizedStringCategory.SoftwareUpdate, "CheckForUpdates", p_ProductContext.Language)
            ' The log is reset only on the first call in the process, so one log file collects
            ' every check made in this session.
            If s_InitializedLogFileAndCheckForUpdates = False Then
                ClearUCLog()
                s_InitializedLogFileAndCheckForUpdates = True
            End If
            If p_ExplicitCallingMode = False And s_UpdateNeeded = True Then
                'We already got an update today...  Don't bother them again.
                Return False
            End If
            If p_ExplicitCallingMode = False And WindowAPI.GetForegroundWindow() <> p_ParentHwnd Then
                'If this is called right after installation, this prevents the updater popping up over the installer
                Return False
            End If
            Dim l_UpdateResults As ProductUpdateInformation
            ' Both license systems use readers with the same decision rules. Any other system
            ' throws, and the Catch below logs it and shows a message in explicit mode.
            Select Case p_ProductContext.License.System
                Case LicenseSystem.PalFlex
                    l_UpdateResults = CheckForSoftwareUpdates_ReadUpdateInfo_PalFlex(p_ProductContext, p_ExplicitCallingMode)
                Case LicenseSystem.Cryptlex
                    l_UpdateResults = CheckForSoftwareUpdates_ReadUpdateInfo_PalCrypt(p_ProductContext, p_ExplicitCallingMode)
                Case Else
                    Throw New PalDisplayableException("Unsupported licensing system.")
            End Select
            ' Pending and unable-to-check show the same message, but only pending leaves
            ' s_UpdateNeeded unset.
            Select Case l_UpdateResults.Result
                Case CheckForUpdatesResult.ResultPending
                    If p_ExplicitCallingMode Then
                        p_ProductContext.DisplayAppMessage(l_StringServer.ResourceString("UnableToCheckForUpdates", Nothing, Nothing, Nothing), False, Nothing)
                    End If
                    Return False
                Case CheckForUpdatesResult.NoUpdate
                    If p_ExplicitCallingMode Then
                        p_ProductContext.DisplayAppMessage(l_StringServer.ResourceString("SoftwareUpToDate", Nothing, Nothing, Nothing), False, Nothing)
                    End If
                    s_UpdateNeeded = True
                    Return False
                Case CheckForUpdatesResult.UnableToCheck
                    If p_ExplicitCallingMode Then
                        p_ProductContext.DisplayAppMessage(l_StringServer.ResourceString("UnableToCheckForUpdates", Nothing, Nothing, Nothing), False, Nothing)
                    End If
                    s_UpdateNeeded = True
                    Return False
                Case CheckForUpdatesResult.UpdateAvailable
                    s_UpdateNeeded = True
                    ' Assigning the function name sets the return value while execution goes on to
                    ' build and launch the command. TryShelling handles its own launch failures,
                    ' so True stands even if the updater does not start.
                    CheckForUpdates = True
                    ' An upper bound of 15 gives sixteen slots, indices 0 to 15, joined in order
                    ' with single spaces. Each value's meaning comes only from its position, so a
                    ' new argument needs both a larger array and an agreed index.
                    Dim l_CommandLineArgs(15) As String

                    l_CommandLineArgs(0) = CInt(l_UpdateResults.Product).ToString '0 - Product to check
                    l_CommandLineArgs(1) = CInt(l_UpdateResults.productType).ToString   '1 - Product license type
                    l_CommandLineArgs(2) = l_UpdateResults.CurrentVersion '2 - Current Version number
                    l_CommandLineArgs(3) = l_UpdateResults.CurrentBuildNumber  '3 - Current build number
                    l_CommandLineArgs(4) = l_UpdateResults.UpdateVersion   '4 - updated Version number
                    l_CommandLineArgs(5) = l_UpdateResults.UpdateBuildNumber    '5 - Updated build number
                    l_CommandLineArgs(6) = l_UpdateResults.InternalUpdate.ToString 'Boolean value 'internal update' if true
                    ' The custom format drops leading zeros. '/' is the current culture's date
                    ' separator, so the text can differ between locales.
                    l_CommandLineArgs(7) = l_UpdateResults.ReleaseDate.ToString("M/d/yyyy")   '7 - Date of release of update
                    l_CommandLineArgs(8) = CInt(l_UpdateResults.MaintenanceStatus).ToString   '8 - Maintenace Status
                    l_CommandLineArgs(9) = l_UpdateResults.UpdateURL  '9 - base update download URL
                    l_CommandLineArgs(10) = CInt(l_UpdateResults.InstalledProduct).ToString        '10 - Installed Product - Integer
                    l_CommandLineArgs(11) = p_ExplicitCallingMode.ToString    '11 - Explicit Calling Mode
                    l_CommandLineArgs(12) = p_AllowPostpone.ToString  '12 - can we postpone?
                    l_CommandLineArgs(13) = 0 '13 - Active Days to postpone
                    l_CommandLineArgs(14) = CType(p_ParentHwnd, Integer).ToString 'we pass in the hwnd of the parent application since, if this is spawend while running a splash screen with focus, then the updater wont run in topmost.
                    l_CommandLineArgs(15) = CInt(p_ProductContext.Language).ToString

                    ' Quotes around the executable path keep a directory that contains spaces as
                    ' one token. The arguments follow without quotes.
                    TryShelling(p_ProductContext, """" & ProductInfo.GalvatorSystemDirectory & "\Galvator.DT.SoftwareUpdater8.exe"" " & Join(l_CommandLineArgs, " "))
            End Select
        Catch l_E As Exception
            ' The error reaches the user only in explicit mode but is always written to the log.
            If p_ExplicitCallingMode Then
                p_ProductContext.DisplayAppMessage("Error checking for updates: " + l_E.Message, False, Nothing)
            End If
            WriteToUCLog("CheckForUpdates: Error = " & l_E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Starts the command without waiting, so CheckForUpdates returns while the updater runs. A
    ''' launch failure becomes a message to the user, even in automatic mode, and is not rethrown.
    ''' </summary>
    Private Shared Sub TryShelling(p_ProductContext As WinFormsProductContext, p_Arg As String)
        Try
            Call Shell(p_Arg, AppWinStyle.NormalFocus, False)
        Catch l_E As Exception
            'There are cases where the shell call will fail.
            p_ProductContext.DisplayAppMessage("An Error occurred starting Galvator.DT.SoftwareUpdater: " & l_E.Message, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a ProductUpdateInformation from the PalFlex library. Fields get neutral defaults
    ''' first, so an exception or an unrecognized status code leaves Result as UnableToCheck. Every
    ''' path except the debug handle logs the structure under a new heading before returning.
    ''' </summary>
    Public Shared Function CheckForSoftwareUpdates_ReadUpdateInfo_PalFlex(p_Context As ProductContext, p_ExplicitMode As Boolean) As ProductUpdateInformation
        Dim l_UpdateInfo As New ProductUpdateInformation

        Try
            ' With the debug handle, sample values are used with no library call and no log entry.
            ' A negative version comparison still turns the result into NoUpdate.
            If p_Context.License.AuthorizationHandle = DEBUG_AUTHORIZATION_HANDLE Then
                'Fake data for debugging.
                l_UpdateInfo.Product = p_Context.Product
                l_UpdateInfo.InstalledProduct = p_Context.Product
                l_UpdateInfo.productType = ProductLicenseType.Bought
                l_UpdateInfo.IsNetworkVersion = False
                l_UpdateInfo.CurrentVersion = p_Context.Version.VersionString(False)
                l_UpdateInfo.CurrentBuildNumber = 123
                l_UpdateInfo.Result = CheckForUpdatesResult.UpdateAvailable
                l_UpdateInfo.UpdateVersion = "8.6.5"
                l_UpdateInfo.InternalUpdate = False
                l_UpdateInfo.UpdateBuildNumber = 1234
                l_UpdateInfo.ReleaseDate = Date.Today.AddDays(-1)
                l_UpdateInfo.MaintenanceStatus = MaintenanceStatus.Sufficient
                l_UpdateInfo.UpdateURL = "https://downloads.example/updates/Dummy/"
                l_UpdateInfo.UpdateUsesFullUI = False
                'Check version consistency
                Dim l_CompareOtherVersions As Integer = ProductVersion.CompareVersionStringsLax(l_UpdateInfo.UpdateVersion, l_UpdateInfo.CurrentVersion)
                If (l_CompareOtherVersions < 0) Then
                    l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                End If
                Return l_UpdateInfo
            End If
            l_UpdateInfo.Product = p_Context.Product
            l_UpdateInfo.productType = ProductLicenseType.Beta
            l_UpdateInfo.CurrentBuildNumber = 0
            l_UpdateInfo.IsNetworkVersion = False
            l_UpdateInfo.Result = CheckForUpdatesResult.UnableToCheck
            l_UpdateInfo.MaintenanceStatus = MaintenanceStatus.Unknown
            l_UpdateInfo.UpdateURL = ""
            l_UpdateInfo.InternalUpdate = False
            l_UpdateInfo.UpdateVersion = ""
            l_UpdateInfo.UpdateBuildNumber = 0
            l_UpdateInfo.UpdateUsesFullUI = False
            ' The library's values replace the Beta and False placeholders here. The PalFlex
            ' network test accepts either a concurrent license or an enterprise-activation
            ' license.
            l_UpdateInfo.productType = PalFlex.PFX5_GetProductType(p_Context.License.AuthorizationHandle)
            l_UpdateInfo.IsNetworkVersion = IsNetworkVersionFlexnet(p_Context.License.AuthorizationHandle)
            Dim l_Result As Integer
            Dim l_ActivationDate As PalFlex.PActDateInfo
            PalFlex.PFX7_GetProductUpdateAvailability(p_Context.License.AuthorizationHandle, p_ExplicitMode, l_Result, l_UpdateInfo.UpdateVersion, l_UpdateInfo.UpdateBuildNumber, l_ActivationDate,
                                                      l_UpdateInfo.InternalUpdate, l_UpdateInfo.UpdateURL, l_UpdateInfo.MaintenanceStatus, l_UpdateInfo.InstalledProduct, l_UpdateInfo.UpdateUsesFullUI)

            WriteToUCLog("PFX7_GetProductUpdateAvailabilityVB = " & l_Result)
            ' Code 1 means pending and code 2 means unable to check. Code 0 is evaluated below,
            ' and any other code keeps the UnableToCheck default.
            Select Case l_Result
                Case 1
                    l_UpdateInfo.Result = CheckForUpdatesResult.ResultPending
                Case 2
                    l_UpdateInfo.Result = CheckForUpdatesResult.UnableToCheck
                Case 0

                    l_UpdateInfo.CurrentVersion = p_Context.Version.VersionString(False)

                    ' Four tests run in turn, and any of them gives NoUpdate: an empty offered
                    ' version, an older offered version (a negative comparison), the same version
                    ' with a build not above the current one, or an automatic check on a trial or
                    ' network license. Example: with equal versions and current build 1234, an
                    ' offered build of 1234 gives NoUpdate and 1235 goes on.
                    If l_UpdateInfo.UpdateVersion = "" Then
                        l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                    Else
                        Dim l_CompareOtherVersions As Integer = ProductVersion.CompareVersionStringsLax(l_UpdateInfo.UpdateVersion, l_UpdateInfo.CurrentVersion)
                        If l_CompareOtherVersions < 0 Then
                            l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                        Else
                            ' The current build is read only once the offered version is not
                            ' older, so on earlier NoUpdate results CurrentBuildNumber stays 0.
                            l_UpdateInfo.CurrentBuildNumber = p_Context.Version.Build
                            If l_CompareOtherVersions = 0 AndAlso l_UpdateInfo.UpdateBuildNumber <= l_UpdateInfo.CurrentBuildNumber Then
                                l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                            Else
                                ' Trial and network installations are offered updates only when
                                ' the user asks explicitly.
                                If p_ExplicitMode = False And (l_UpdateInfo.productType = ProductLicenseType.Trial Or l_UpdateInfo.IsNetworkVersion) Then
                                    l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                                Else
                                    ' ReleaseDate is set only on this path. For every other result
                                    ' it keeps the Date default from the New structure.
                                    l_UpdateInfo.ReleaseDate = DateSerial(l_ActivationDate.Year, l_ActivationDate.Month, l_ActivationDate.Day)
                                    l_UpdateInfo.Result = CheckForUpdatesResult.UpdateAvailable
                                End If
                            End If
                        End If
                    End If
            End Select
        Catch l_E As Exception
            ' Any exception, including one from the library call, yields UnableToCheck. The
            ' logging below still runs.
            l_UpdateInfo.Result = CheckForUpdatesResult.UnableToCheck
            WriteToUCLog("ReadUpdateInfo_PalFlex: Error = " & l_E.Message)
        End Try

        ' The text contains {0} and {1} placeholders that WriteToUCLog fills with the log's prefix
        ' and suffix.
        WriteToUCLog("ReadUpdateInfo_PalFlex: " & ProductUpdateInformationToString(l_UpdateInfo), True)

        Return l_UpdateInfo
    End Function

    ''' <summary>
    ''' Uses the same sequence, defaults, status codes and decision rules as the PalFlex reader, but
    ''' calls the PalCrypt library. Its network test checks only for a concurrent network license.
    ''' </summary>
    Public Shared Function CheckForSoftwareUpdates_ReadUpdateInfo_PalCrypt(p_Context As ProductContext, p_ExplicitMode As Boolean) As ProductUpdateInformation
        Dim l_UpdateInfo As New ProductUpdateInformation
        Dim l_Result As Integer
        Dim l_ActivationDate As PalCrypt.PActDateInfo

        Try
            If p_Context.License.AuthorizationHandle = DEBUG_AUTHORIZATION_HANDLE Then
                'Fake data for debugging.
                l_UpdateInfo.Product = p_Context.Product
                l_UpdateInfo.InstalledProduct = p_Context.Product
                l_UpdateInfo.productType = ProductLicenseType.Bought
                l_UpdateInfo.IsNetworkVersion = False
                l_UpdateInfo.CurrentVersion = p_Context.Version.VersionString(False)
                l_UpdateInfo.CurrentBuildNumber = 123
                l_UpdateInfo.Result = CheckForUpdatesResult.UpdateAvailable
                l_UpdateInfo.UpdateVersion = "8.6.5"
                l_UpdateInfo.InternalUpdate = False
                l_UpdateInfo.UpdateBuildNumber = 1234
                l_UpdateInfo.ReleaseDate = Date.Today.AddDays(-1)
                l_UpdateInfo.MaintenanceStatus = MaintenanceStatus.Sufficient
                l_UpdateInfo.UpdateURL = "https://downloads.example/updates/Dummy/"
                l_UpdateInfo.UpdateUsesFullUI = False
                'Check version consistency
                Dim l_CompareOtherVersions As Integer = ProductVersion.CompareVersionStringsLax(l_UpdateInfo.UpdateVersion, l_UpdateInfo.CurrentVersion)
                If (l_CompareOtherVersions < 0) Then
                    l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                End If

                Return l_UpdateInfo
            End If
            l_UpdateInfo.Product = p_Context.Product
            l_UpdateInfo.productType = ProductLicenseType.Beta
            l_UpdateInfo.CurrentBuildNumber = 0
            l_UpdateInfo.IsNetworkVersion = False
            l_UpdateInfo.Result = CheckForUpdatesResult.UnableToCheck
            l_UpdateInfo.MaintenanceStatus = MaintenanceStatus.Unknown
            l_UpdateInfo.UpdateURL = ""
            l_UpdateInfo.InternalUpdate = False
            l_UpdateInfo.UpdateVersion = ""
            l_UpdateInfo.UpdateBuildNumber = 0
            l_UpdateInfo.UpdateUsesFullUI = False
            l_UpdateInfo.productType = PalCrypt.PCT5_GetProductType(p_Context.License.AuthorizationHandle)
            l_UpdateInfo.IsNetworkVersion = IsNetworkVersionCryptlex(p_Context.License.AuthorizationHandle)
            PalCrypt.PCT7_GetProductUpdateAvailability(p_Context.License.AuthorizationHandle, p_ExplicitMode, l_Result, l_UpdateInfo.UpdateVersion, l_UpdateInfo.UpdateBuildNumber, l_ActivationDate, l_UpdateInfo.InternalUpdate, l_UpdateInfo.UpdateURL, l_UpdateInfo.MaintenanceStatus, l_UpdateInfo.InstalledProduct, l_UpdateInfo.UpdateUsesFullUI)

            WriteToUCLog("PCT7_GetProductUpdateAvailabilityVB = " & l_Result)
            Select Case l_Result
                Case 1
                    l_UpdateInfo.Result = CheckForUpdatesResult.ResultPending
                Case 2
                    l_UpdateInfo.Result = CheckForUpdatesResult.UnableToCheck
                Case 0
                    l_UpdateInfo.CurrentVersion = p_Context.Version.VersionString(False)
                    If l_UpdateInfo.UpdateVersion = "" Then
                        l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                    Else
                        Dim l_CompareOtherVersions As Integer = ProductVersion.CompareVersionStringsLax(l_UpdateInfo.UpdateVersion, l_UpdateInfo.CurrentVersion)
                        If l_CompareOtherVersions < 0 Then
                            l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                        Else
                            l_UpdateInfo.CurrentBuildNumber = p_Context.Version.Build
                            If l_CompareOtherVersions = 0 AndAlso l_UpdateInfo.UpdateBuildNumber <= l_UpdateInfo.CurrentBuildNumber Then
                                l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                            Else
                                If p_ExplicitMode = False And (l_UpdateInfo.productType = ProductLicenseType.Trial Or l_UpdateInfo.IsNetworkVersion) Then
                                    l_UpdateInfo.Result = CheckForUpdatesResult.NoUpdate
                                Else
                                    l_UpdateInfo.ReleaseDate = DateSerial(l_ActivationDate.Year, l_ActivationDate.Month, l_ActivationDate.Day)
                                    l_UpdateInfo.Result = CheckForUpdatesResult.UpdateAvailable
                                End If
                            End If
                        End If
                    End If
            End Select
        Catch l_E As Exception
            l_UpdateInfo.Result = CheckForUpdatesResult.UnableToCheck
            WriteToUCLog("ReadUpdateInfoFromPalCrypt: Error = " & l_E.Message)
        End Try

        WriteToUCLog("ReadUpdateInfoFromPalCrypt: " & ProductUpdateInformationToString(l_UpdateInfo), True)

        Return l_UpdateInfo
    End Function

    ''' <summary>
    ''' VB's Or does not short-circuit, so both license queries run. The result is True if either
    ''' query reports True, and an exception from either one gives False.
    ''' </summary>
    Private Shared Function IsNetworkVersionFlexnet(authorizationHandle As Integer) As Boolean
        Dim l_IsNetwork As Boolean = False
        Try
            l_IsNetwork = PalFlex.PFX5_GetProductIsConcurrentNetworkLicense(authorizationHandle) Or PalFlex.PFX7_GetProductIsEnterpriseActivationLicenseVB(authorizationHandle)
        Catch l_E As Exception
            l_IsNetwork = False
        End Try
        Return l_IsNetwork
    End Function

    ''' <summary>
    ''' Makes only the concurrent-network query. An exception gives False.
    ''' </summary>
    Private Shared Function IsNetworkVersionCryptlex(authorizationHandle As Integer) As Boolean
        Dim l_IsNetwork As Boolean = False
        Try
            l_IsNetwork = PalCrypt.PCT5_GetProductIsConcurrentNetworkLicense(authorizationHandle)
        Catch l_E As Exception
            l_IsNetwork = False
        End Try
        Return l_IsNetwork
    End Function

    ''' <summary>
    ''' Replaces the shared log with a new one opened in reset mode. If construction fails,
    ''' s_DebugLog keeps its previous value, which may be Nothing.
    ''' </summary>
    Private Shared Sub ClearUCLog()
        Try
            s_DebugLog = New Galvator.DT.Core.DebugLog(LOG_FILE_NAME, LogEnabledState.LogReset)
        Catch l_E As Exception
            'We can't write to the log
        End Try

    End Sub

    ''' <summary>
    ''' Writes one entry, creating the log first if needed. With p_NewHeading, a separator line
    ''' stamped with today's date and the time of day is written first. Any failure, including a log
    ''' that still could not be created, is swallowed so logging never interrupts a check.
    ''' </summary>
    Private Shared Sub WriteToUCLog(p_Text As String, Optional p_NewHeading As Boolean = False)
        Try
            If s_DebugLog Is Nothing Then
                ClearUCLog()
            End If

            If p_NewHeading Then
                s_DebugLog.WriteText("****************  (" & Date.Today & " " & TimeOfDay & ")", False)
            End If

            ' p_Text is used as a format string: {0} becomes the log's prefix and {1} its suffix.
            ' Any other braces in p_Text make Format throw, and the entry is then skipped by the
            ' Catch.
            s_DebugLog.WriteText(String.Format(p_Text, s_DebugLog.PrefixInformation(), s_DebugLog.SuffixInformation()), False)
        Catch l_E As Exception
            'We can't write to the log
        End Try

    End Sub

    ''' <summary>
    ''' Builds multi-line log text that always includes the result and adds product details only
    ''' when an update is available. Enum values without a name fall back to their integer text, and
    ''' an exception returns the text built so far.
    ''' </summary>
    Private Shared Function ProductUpdateInformationToString(p_UpdateInfo As ProductUpdateInformation) As String
        Dim l_Output As String = ""
        Dim l_Result As String = ""
        Dim l_Status As String = ""
        Dim l_ProductType As String = ""

        Try
            Select Case p_UpdateInfo.Result
                Case CheckForUpdatesResult.NoUpdate
                    l_Result = "No Update"
                Case CheckForUpdatesResult.UpdateAvailable
                    l_Result = "Update Available"
                Case CheckForUpdatesResult.UnableToCheck
                    l_Result = "Unable to Check"
                Case CheckForUpdatesResult.ResultPending
                    l_Result = "Result Pending"
                Case Else
                    l_Result = CInt(p_UpdateInfo.Result)
            End Select

            Select Case p_UpdateInfo.MaintenanceStatus
                Case MaintenanceStatus.Unknown
                    l_Status = "Unknown"
                Case MaintenanceStatus.Sufficient
                    l_Status = "Sufficient"
                Case MaintenanceStatus.Insufficient
                    l_Status = "Insufficient"
                Case Else
                    l_Status = CInt(p_UpdateInfo.MaintenanceStatus)
            End Select

            Select Case p_UpdateInfo.productType
                Case ProductLicenseType.Trial
                    l_ProductType = "Trial"
                Case ProductLicenseType.Beta
                    l_ProductType = "Beta"
                Case ProductLicenseType.Bought
                    l_ProductType = "Bought"
                Case ProductLicenseType.Course
                    l_ProductType = "Course"
                Case ProductLicenseType.Book
                    l_ProductType = "Book"
                Case ProductLicenseType.Student
                    l_ProductType = "Student"
                Case ProductLicenseType.Subscription
                    l_ProductType = "Subscription"
                Case Else
                    l_ProductType = CInt(p_UpdateInfo.productType)
            End Select

            ' The first line has no {0} because the caller puts the reader's name before this
            ' text. Later lines start with {0}, so the text is meant to go through WriteToUCLog's
            ' String.Format.
            l_Output = l_Output & "  Result = " & l_Result & "{1}" & vbCrLf
            If p_UpdateInfo.Result = CheckForUpdatesResult.UpdateAvailable Then
                l_Output = l_Output & "{0}  Product = " & ProductInfo.ProductName(p_UpdateInfo.Product) & "{1}" & vbCrLf
                l_Output = l_Output & "{0}  ProductType = " & l_ProductType & "{1}" & vbCrLf
                l_Output = l_Output & "{0}  MaintenanceStatus = " & l_Status & "{1}" & vbCrLf
                l_Output = l_Output & "{0}  UpdateURL = " & p_UpdateInfo.UpdateURL & "{1}" & vbCrLf
                l_Output = l_Output & "{0}  UpdateVersion = " & p_UpdateInfo.UpdateVersion & "{1}" & vbCrLf
                l_Output = l_Output & "{0}  Build Number = " & p_UpdateInfo.UpdateBuildNumber & "{1}" & vbCrLf
                l_Output = l_Output & "{0}  Internal Update = " & p_UpdateInfo.InternalUpdate & "{1}" & vbCrLf
                l_Output = l_Output & "{0}  Installed Product = " & ProductInfo.ProductName(p_UpdateInfo.InstalledProduct) & "{1}" & vbCrLf
                ' The last line ends without {1} or a line break.
                l_Output = l_Output & "{0}  Update Uses Full UI = " & p_UpdateInfo.UpdateUsesFullUI
            End If
        Catch l_E As Exception

        End Try

        Return l_Output
    End Function

End Class
