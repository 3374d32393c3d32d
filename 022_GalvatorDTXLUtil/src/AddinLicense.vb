Imports Galvator.DT.Core
Imports Galvator.DT.Core.PackFeatureUtil
Imports Galvator.DT.CoreUI

''' <summary>
''' Class that encapsulates the current license and methods for checking the license.
''' </summary>
<Global.System.Runtime.InteropServices.ComVisible(True)> _
<Global.System.Runtime.InteropServices.ClassInterface(Global.System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
    Public Class AddinLicense
    Inherits ProductLicense

    Private m_Context As AddinContext
    Private m_AuthorizationHandle As Integer
    Private m_LicenseSystem As LicenseSystem

#Region "Constructor"

    ''' <summary>
    ''' Both native libraries are initialized before any license call. The online update and the
    ''' checkout run inside the paired PrepareForExternalModalDialog calls, and the Finally
    ''' makes sure the closing call runs even when checkout throws. That includes the
    ''' OperationCanceledException raised when the user declines remote access.
    ''' </summary>
    Public Sub New(ByVal p_Context As AddinContext)
        MyBase.New()
        m_Context = p_Context

        p_Context.DebugLog.WriteText("AddinLicense Constructor", True)

        PalFlex.InitializeLibrary(p_Context)
        p_Context.DebugLog.WriteText("PalFlex library initialized")

        PalCrypt.InitializeLibrary(p_Context.Language)
        p_Context.DebugLog.WriteText("PalCrypt library initialized")

        Try
            If m_Context.DisplayLicenseManagerFromCPP Then
                m_Context.PrepareForExternalModalDialog(0)
            End If

            'Try to update local license (by going online) if its already not been tried.
            UpdateLocalLicenseOnline()

            'Load the License that we want to consider for the current product.
            LoadLicenseToUse()
        Finally
            If m_Context.DisplayLicenseManagerFromCPP Then
                m_Context.PrepareForExternalModalDialog(1)
            End If
        End Try

        'Get information about the license to be used.
        ReadLicenseInformation()

        ' Closes the indent opened by the True argument to the first WriteText above.
        p_Context.DebugLog.WriteCloseIndent()
    End Sub

#End Region

    ''' <summary>
    ''' Returns the handle to whichever system issued it. Afterwards the handle is 0 and the
    ''' system is None, so the dialog, telemetry and update members throw
    ''' InvalidOperationException until a new instance checks out a license.
    ''' </summary>
    Public Overrides Sub CheckInLicense()
        Select Case m_LicenseSystem
            Case LicenseSystem.Cryptlex
                PalCrypt.PCT5_CheckInProduct(m_AuthorizationHandle, m_Context.Language)

            Case LicenseSystem.PalFlex
                PalFlex.PFX5_CheckInProduct(m_AuthorizationHandle, m_Context.Language)
        End Select
        ' Both libraries are freed, not only the one that issued the handle, because the
        ' constructor initialized both.
        PalCrypt.FreeLibrary()
        PalFlex.FreeLibrary()

        m_AuthorizationHandle = 0
        m_LicenseSystem = LicenseSystem.None
    End Sub

#Region "License Discovery"

    ''' <summary>
    ''' The flag is Shared, so only the first AddinLicense in the process tries the online
    ''' update; later instances skip it. It is set after success or after a timeout. Any other
    ''' failure leaves it False, so the next construction tries again.
    ''' </summary>
    Private Shared s_IsUpdateLocalLicenseSyncStarted As Boolean
    Private Sub UpdateLocalLicenseOnline()
        If Not s_IsUpdateLocalLicenseSyncStarted Then
            Try
                m_Context.DebugLog.WriteText("PalCrypt.PCT8_UpdateLocalLicense")
                PalCrypt.PCT8_UpdateLocalLicense(m_Context.Language, 60)
                s_IsUpdateLocalLicenseSyncStarted = True
                m_Context.DebugLog.WriteText("PalCrypt.PCT8_UpdateLocalLicense --> Local license updated and periodic sync started")
            Catch ex As Exception
                If TypeOf ex Is PalLicenseUpdateTimeOutException Then
                    'This error is thrown when the time out happens, 
                    'but even in that case we have to update the Flag value
                    'to avoid multiple attempts to get the license
                    s_IsUpdateLocalLicenseSyncStarted = True
                End If
                m_Context.DebugLog.WriteText($"PalCrypt.PCT8_UpdateLocalLicense --> Failed due to error = {ex.Message}")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' PalCrypt is always tried first. PalFlex is reached only when PalCrypt fails with the
    ''' "license is not a Cryptlex license" marker, or returns a zero handle without throwing.
    ''' Declining remote access ends checkout with OperationCanceledException; any other
    ''' PalCrypt error propagates unchanged.
    ''' </summary>
    Private Sub LoadLicenseToUse()

        Try
            'Call CryptLic to get license and handle for the "A" product that we're working with:

            m_Context.DebugLog.WriteText("PalCrypt.PCT8_CheckOutProduct2")
            m_AuthorizationHandle = PalCrypt.PCT8_CheckOutProduct2(m_Context.ExcelHwnd, m_Context.ProductName, m_Context.Version.VersionString, PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(m_Context.Product), m_Context.Language)
            m_LicenseSystem = LicenseSystem.Cryptlex
            m_Context.DebugLog.WriteText($"PalCrypt.PCT8_CheckOutProduct2 --> AuthorizationHandle = {m_AuthorizationHandle}")
        Catch ex As Exception
            m_Context.DebugLog.WriteText($"PalCrypt.PCT8_CheckOutProduct2 --> Failed due to error = {ex.Message}")

            ' Ask the User if he would like to use a floating license on the network
            If ex.InnerException.Message = "PalCryptlexRemoteAccessNotAllowed" AndAlso Not m_Context.DisplayAppYesNoQuery(m_Context.ResourceString(LocalizedStringCategory.Message, "AddinLicense_Message_ConfirmRemoteAccess", m_Context.ProductName)) Then
                Throw New OperationCanceledException()
            End If

            'When the license to use is not a Cryptlex license, a Palflex license may be available.
            If ex.InnerException.Message <> "PalCryptlexLicenseToUseIsNotCryptlexLicense" Then
                Throw
            End If
        End Try

        'If we did not get a handle from CryptLic then check PalFlex (ART)
        If m_AuthorizationHandle = 0 Then

            ' Get license for this product:
            ' at this point, we know there is an ART license and there are days on it because either constructor does
            ' this for us anyway every time, so we can just go ahead and try to CheckOutProduct:

            Try
                m_Context.DebugLog.WriteText("PalFlex.PFX8_CheckOutProduct2")
                m_AuthorizationHandle = PalFlex.PFX8_CheckOutProduct2(m_Context.ExcelHwnd, m_Context.ProductName, m_Context.Version.VersionString, PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(m_Context.Product), m_Context.Language)
                ' A zero handle without an exception leaves m_LicenseSystem as it was, so the
                ' PalFlex reader reads nothing.
                If m_AuthorizationHandle <> 0 Then
                    m_LicenseSystem = LicenseSystem.PalFlex
                End If

                m_Context.DebugLog.WriteText($"PalFlex.PFX8_CheckOutProduct2 --> AuthorizationHandle = {m_AuthorizationHandle}")
            Catch ex As Exception
                m_Context.DebugLog.WriteText($"PalFlex.PFX8_CheckOutProduct2 --> Failed due to error = {ex.Message}")

                ' Ask the User if he would like to use a floating license on the network
                If ex.InnerException.Message = "PalFLEXnetRemoteAccessNotAllowed" AndAlso Not m_Context.DisplayAppYesNoQuery(m_Context.ResourceString(LocalizedStringCategory.Message, "AddinLicense_Message_ConfirmRemoteAccess", m_Context.ProductName)) Then
                    Throw New OperationCanceledException()
                End If

                ' There is no further fallback; every PalFlex failure leaves the constructor
                ' as an exception.
                Throw
            End Try
        End If
    End Sub

#End Region

#Region "Licensing Information"

    Private m_LicenseType As ProductLicenseType
    Private m_IsBorrowedLicense As Boolean
    Private m_IsConcurrentNetworkLicense As Boolean
    Private m_Edition As ProductEdition
    Private m_DaysUntilLicenseExpiration As Integer
    Private m_SerialNumber As String
    Private m_CustomizedName As String = ""
    Private m_WatermarkGraphs As Boolean
    Private m_LimitedModelSize As Boolean
    Private m_CustomApplicationsAllowed As Boolean
    Private m_GraphWatermarkText As String = ""
    Private m_ProductPermissions As ProductPermissions
    Private m_ProductIsSuite As Boolean

    ''' <summary>
    ''' Each reader acts only for its own license system, so at most one of them fills the
    ''' fields. With None, the fields keep their previous values. This is also called after the
    ''' authorization dialog reports an unlock, to refresh the fields from the same handle.
    ''' </summary>
    Public Overrides Sub ReadLicenseInformation()
        ReadLicenseInformation_PalCrypt()
        ReadLicenseInformation_PalFlex()

        ' Log to the Debug file:
        If m_AuthorizationHandle <> 0 Then
            With m_Context.DebugLog
                ' The True argument opens an indent that IndentSubtract below closes.
                .WriteText("License Information:", True)
                .WriteText("LicenseType = " + m_LicenseType.ToString)
                .WriteText("Borrowed = " & m_IsBorrowedLicense)
                .WriteText("Concurrent Network = " & m_IsConcurrentNetworkLicense)
                .WriteText("Edition = " + ProductInfo.EditionName(m_Edition, Language.English))
                .WriteText("DaysUntilLicenseExpiration = " & m_DaysUntilLicenseExpiration)
                .WriteText("SerialNumber = " + m_SerialNumber)
                .WriteText("CustomizedName = " + m_CustomizedName)
                ' For a combined flags value ToString gives comma-separated names; replacing
                ' the commas keeps the log value free of commas. For example "WatermarkGraphs,
                ' LimitedModelSize" is logged as "WatermarkGraphs  LimitedModelSize".
                .WriteText("ProductPermissions = " + m_ProductPermissions.ToString().Replace(",", " "))
                .IndentSubtract()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Keep this reader in step with ReadLicenseInformation_PalCrypt; the two fill the same
    ''' fields in the same order.
    ''' </summary>
    Private Sub ReadLicenseInformation_PalFlex()
        If m_LicenseSystem = LicenseSystem.PalFlex Then

            m_Context.DebugLog.WriteText("ReadLicenseInformation_PalFlex")

            'Read properties from license
            m_LicenseType = PalFlex.PFX5_GetProductType(m_AuthorizationHandle)
            m_IsBorrowedLicense = PalFlex.PFX8_GetProductIsBorrowedLicense(m_AuthorizationHandle)
            m_IsConcurrentNetworkLicense = PalFlex.PFX5_GetProductIsConcurrentNetworkLicense(m_AuthorizationHandle)
            m_Edition = PalFlex.PFX5_GetProductEdition(m_AuthorizationHandle)

            Dim longSerialNum As Integer
            longSerialNum = PalFlex.PFX5_GetProductSerialNumber(m_AuthorizationHandle)
            ' A serial number of 0 means none, and it is stored as "" rather than "0" to match
            ' the SerialNumber contract.
            If longSerialNum = 0 Then
                m_SerialNumber = ""
            Else
                m_SerialNumber = CStr(longSerialNum)
            End If

            m_ProductPermissions = PalFlex.PFX5_GetProductLimitations(m_AuthorizationHandle)
            ' The license's own watermark flag is read first. For Free licenses the override
            ' below replaces it completely.
            m_WatermarkGraphs = m_ProductPermissions.HasFlag(ProductPermissions.WatermarkGraphs)
            m_LimitedModelSize = m_ProductPermissions.HasFlag(ProductPermissions.LimitedModelSize) 'remains for backcompatibility
            m_CustomApplicationsAllowed = m_ProductPermissions.HasFlag(ProductPermissions.CustomApplicationsAllowed)

            'Determine graph watermark setting for free licenses.
            'NOTE: EXTREMELY IMPORTANT: There may be internal or testing builds of our products that use "FREE"
            '      licenses but do not behave in "Graph Watermark" mode. This check should be overloaded by
            '      those projects as appropriate.
            If Me.LicenseType = ProductLicenseType.Free Then
                ' Free licenses are watermarked unless the add-in is in development mode or
                ' the HKCU value SuppressWatermark equals exactly 111. A missing value reads
                ' as the default 0, which leaves watermarking on.
                m_WatermarkGraphs = (Not m_Context.InDevelopmentMode) AndAlso (RegistryUtil.ReadValue(m_Context.RootRegistryKey(RegistryBranch.CurrentUser), "SuppressWatermark", 0) <> 111)
            End If

            'Read name based on license type
            m_DaysUntilLicenseExpiration = PalFlex.PFX5_DaysUntilExpiration(m_AuthorizationHandle)

            ' Only Book and Course licenses set a name. Other types leave the field as it was,
            ' which is "" on the first read.
            If m_LicenseType = ProductLicenseType.Book Then
                m_CustomizedName = PalFlex.PFX5_GetProductBookName(m_AuthorizationHandle)
            ElseIf m_LicenseType = ProductLicenseType.Course Then
                m_CustomizedName = PalFlex.PFX5_GetProductCourseName(m_AuthorizationHandle)
            End If

            'Get watermark string for books and courses (or trial license)
            If m_WatermarkGraphs Then
                ' This must run after the Free override and the name lookup, because the text
                ' depends on both the final watermark flag and m_CustomizedName.
                m_GraphWatermarkText = ProductInfo.StandardWatermark(m_Context.Product, m_LicenseType, m_CustomizedName, m_Context.Language)
            Else
                m_GraphWatermarkText = ""
            End If
            m_ProductIsSuite = PalFlex.PFX8_GetProductIsSuite(m_AuthorizationHandle)

        End If
    End Sub

    ''' <summary>
    ''' Mirrors ReadLicenseInformation_PalFlex except for the serial number. Changes to one
    ''' reader usually belong in the other.
    ''' </summary>
    Private Sub ReadLicenseInformation_PalCrypt()
        If m_LicenseSystem = LicenseSystem.Cryptlex Then

            m_Context.DebugLog.WriteText("ReadLicenseInformation_PalCrypt")

            'Read properties from license
            m_LicenseType = PalCrypt.PCT5_GetProductType(m_AuthorizationHandle)
            m_IsBorrowedLicense = PalCrypt.PCT8_GetProductIsBorrowedLicense(m_AuthorizationHandle)
            m_IsConcurrentNetworkLicense = PalCrypt.PCT5_GetProductIsConcurrentNetworkLicense(m_AuthorizationHandle)
            m_Edition = PalCrypt.PCT5_GetProductEdition(m_AuthorizationHandle)

            ' PalCrypt supplies the entitlement ID string directly; there is no mapping from 0
            ' to "" as in the PalFlex reader.
            m_SerialNumber = PalCrypt.PCT8_GetProductEntitlementId(m_AuthorizationHandle)
            m_ProductPermissions = PalCrypt.PCT5_GetProductLimitations(m_AuthorizationHandle)
            m_WatermarkGraphs = m_ProductPermissions.HasFlag(ProductPermissions.WatermarkGraphs)
            m_LimitedModelSize = m_ProductPermissions.HasFlag(ProductPermissions.LimitedModelSize) 'remains for backcompatibility
            m_CustomApplicationsAllowed = m_ProductPermissions.HasFlag(ProductPermissions.CustomApplicationsAllowed)

            'Determine graph watermark setting for free licenses.
            'NOTE: EXTREMELY IMPORTANT: There may be internal or testing builds of our products that use "FREE"
            '      licenses but do not behave in "Graph Watermark" mode. This check should be overloaded by
            '      those projects as appropriate.
            If Me.LicenseType = ProductLicenseType.Free Then
                m_WatermarkGraphs = (Not m_Context.InDevelopmentMode) AndAlso (RegistryUtil.ReadValue(m_Context.RootRegistryKey(RegistryBranch.CurrentUser), "SuppressWatermark", 0) <> 111)
            End If

            'Read name based on license type
            m_DaysUntilLicenseExpiration = PalCrypt.PCT5_DaysUntilExpiration(m_AuthorizationHandle)

            If m_LicenseType = ProductLicenseType.Book Then
                m_CustomizedName = PalCrypt.PCT5_GetProductBookName(m_AuthorizationHandle)
            ElseIf m_LicenseType = ProductLicenseType.Course Then
                m_CustomizedName = PalCrypt.PCT5_GetProductCourseName(m_AuthorizationHandle)
            End If

            'Get watermark string for books and courses (or trial license)
            If m_WatermarkGraphs Then
                m_GraphWatermarkText = ProductInfo.StandardWatermark(m_Context.Product, m_LicenseType, m_CustomizedName, m_Context.Language)
            Else
                m_GraphWatermarkText = ""
            End If
            m_ProductIsSuite = PalCrypt.PCT8_GetProductIsSuite(m_AuthorizationHandle)

        End If
    End Sub

    ''' <summary>
    ''' Returns an integer produced by a call to CheckOutProduct.
    ''' This integer uniquely identifies the current product that
    ''' is licensed (for example, Risk Simulator for Excel
    ''' versus Evolver for Excel).
    ''' </summary>
    ''' <remarks>
    ''' You should use this authorization handle in subsequent calls to
    ''' FlexLM or APPROUTINES.
    ''' </remarks>
    Public Overrides ReadOnly Property AuthorizationHandle As Integer
        Get
            ' 0 when no license was checked out or after CheckInLicense.
            Return m_AuthorizationHandle
        End Get
    End Property

    ''' <summary>
    ''' Defines or constant representing the licensing type of the current license.
    ''' For example, lt_VALUE0_TRIAL, lt_VALUE1_ART, or lt_VALUE8_SUBSCRIPTION.
    ''' </summary>
    Public Overrides ReadOnly Property LicenseType As ProductLicenseType
        Get
            Return m_LicenseType
        End Get
    End Property

    ''' <summary>
    ''' Return TRUE if this is a Borrowed license; false otherwise
    ''' </summary>
    Public Overrides ReadOnly Property IsBorrowedLicense As Boolean
        Get
            Return m_IsBorrowedLicense
        End Get
    End Property

    ''' <summary>
    ''' Return TRUE if this is a Concurrent Network license; false otherwise
    ''' </summary>
    Public Overrides ReadOnly Property IsConcurrentNetworkLicense As Boolean
        Get
            Return m_IsConcurrentNetworkLicense
        End Get
    End Property

    ''' <summary>
    ''' Returns the edition of the license. Editions define a set of
    ''' capabilities provided in the license. Examples are "Pro"
    ''' or "Standard" editions.
    ''' </summary>
    Public Overrides ReadOnly Property Edition As ProductEdition
        Get
            Return m_Edition
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of days left in the current license (either
    ''' a "Try" (Trial) license or an "Art" (Rental) license. You can
    ''' use this value to display the number of days until license
    ''' expiration.
    ''' </summary>
    Public Overrides ReadOnly Property DaysUntilLicenseExpiration As Integer
        Get
            Return m_DaysUntilLicenseExpiration
        End Get
    End Property

    ''' <summary>
    ''' Returns the Serial Number from a PERMANENT LicensePack
    ''' (Commercial version, lt_VALUE3_PERMANENT).
    ''' </summary>
    ''' <remarks>
    ''' If no serial number is available (i.e., the license was not
    ''' installed on the system or the installed release didn't contain
    ''' this information), a blank string is returned.
    ''' </remarks>
    Public Overrides ReadOnly Property SerialNumber As String
        Get
            Return m_SerialNumber
        End Get
    End Property

    ''' <summary>
    ''' Returns the customized name of a Book or course license.
    ''' </summary>
    ''' <remarks>
    ''' If no name is available (i.e., the license type is not
    ''' Book or Course), a blank string is returned.
    ''' </remarks>
    Public Overrides ReadOnly Property CustomizedName As String
        Get
            'Assigned above.
            Return m_CustomizedName
        End Get
    End Property

    ''' <summary>
    ''' Returns a boolean value (True or False), which indicates
    ''' whether Graph Watermarking is enabled in the license (or
    ''' by the installed Trial License).
    ''' </summary>
    Public Overrides ReadOnly Property WatermarkGraphs As Boolean
        Get
            Return m_WatermarkGraphs
        End Get
    End Property

    ''' <summary>
    ''' Returns a boolean value (True or False), which indicates
    ''' whether the license has a limitation of the number
    ''' of sensitivity chart points allowed in the simulation.
    ''' </summary>
    Public Overrides ReadOnly Property LimitedModelSize As Boolean
        Get
            Return m_LimitedModelSize
        End Get
    End Property

    ''' <summary>
    ''' Returns a boolean value (True or False), which indicates
    ''' whether the license has custom applications allowed
    ''' (CEAs). Most Student licenses limit the user to specific
    ''' Student applications, and CEAs are not allowed.
    ''' </summary>
    Public Overrides ReadOnly Property CustomApplicationsAllowed As Boolean
        Get
            Return m_CustomApplicationsAllowed
        End Get
    End Property

    ''' <summary>
    ''' Returns the text watermark that applied to graphs when in Graph
    ''' WatermarkGraphs mode (Trial, Book, Course). This string contains
    ''' the appropriate license type, customized name (if any), and/or
    ''' (C) Copyright Galvator claim. In all other modes, this string is
    ''' empty.
    ''' </summary>
    Public Overrides ReadOnly Property GraphWatermarkText As String
        Get
            'This is the licensing type for the trial version and the string
            'that appears in the copy of what you write to the license during normal
            'installation time.

            Return m_GraphWatermarkText
        End Get
    End Property

    ''' <summary>
    ''' Returns the product Permissions values from the current license file.
    ''' </summary>
    Public ReadOnly Property ProductPermissions As ProductPermissions
        Get
            Return m_ProductPermissions
        End Get
    End Property

    ''' <summary>
    ''' Returns TRUE (true), if the product is a Galvator Suite, false otherwise.
    ''' </summary>
    Public Overrides ReadOnly Property ProductIsSuite As Boolean
        Get
            Return m_ProductIsSuite
        End Get
    End Property

    ''' <summary>
    ''' Returns the licensing system that provided the current license.
    ''' </summary>
    Public Overrides ReadOnly Property System As LicenseSystem
        Get
            ' None after CheckInLicense, and then every member that dispatches on it throws.
            Return m_LicenseSystem
        End Get
    End Property

#End Region

#Region "License Management UI"

    ''' <summary>
    ''' Dispatches on the system that issued the handle. It throws once CheckInLicense has reset
    ''' the system to None.
    ''' </summary>
    Public Overrides Function DisplayAuthorizationDialog() As LicenseDialogReturnStatus
        Select Case m_LicenseSystem
            Case LicenseSystem.Cryptlex
                Return DisplayAuthorizationDialog_PalCrypt()
            Case LicenseSystem.PalFlex
                Return DisplayAuthorizationDialog_PalFlex()
            Case Else
                Throw New InvalidOperationException("There is no license authorization handle.")
        End Select
    End Function

    Private Function DisplayAuthorizationDialog_PalFlex() As LicenseDialogReturnStatus
        'Display license dialog
        Dim l_DoNotForceRefresh As Integer = 0    'Flag to prevent force refresh.
        Dim l_Status As Integer = 0               'Flag that indicates success or failure of dialog.
        Try
            ' The paired calls bracket the native modal dialog. The Finally restores the host
            ' even if the dialog throws.
            m_Context.PrepareForExternalModalDialog(0)

            l_Status = PalFlex.PFX8_DisplayAuthorizationDialogBoxByHandle(m_Context.ExcelHwnd, m_AuthorizationHandle, 0, ProductPermissions.None, l_DoNotForceRefresh)
        Finally
            m_Context.PrepareForExternalModalDialog(1)
        End Try

        ' A nonzero refresh flag takes priority over the status. Excel must be reloaded and
        ' the license fields are not re-read.
        If l_DoNotForceRefresh <> 0 Then
            Return LicenseDialogReturnStatus.ExcelReloadRequired
        Else
            If l_Status = 137 Then ' UNLOCKED Status

                ' If UNlocked we should just re-check out the product
                ' to make sure we have the appropriate handles so
                ' the user can go directly into a mode without re-starting Excel.
                ReadLicenseInformation()

                Return LicenseDialogReturnStatus.Success
            Else
                Return LicenseDialogReturnStatus.Cancel
            End If
        End If
    End Function

    Private Function DisplayAuthorizationDialog_PalCrypt() As LicenseDialogReturnStatus
        'Display license dialog
        Dim l_DoNotForceRefresh As Integer = 0    'Flag to prevent force refresh.
        Dim l_Status As Integer = 0               'Flag that indicates success or failure of dialog.
        Try
            ' Same bracketing as the PalFlex dialog; the host is restored in the Finally.
            m_Context.PrepareForExternalModalDialog(0)

            l_Status = PalCrypt.PCT8_DisplayAuthorizationDialogBoxByHandle(m_Context.ExcelHwnd, m_AuthorizationHandle, 0, ProductPermissions.None, l_DoNotForceRefresh)
        Finally
            m_Context.PrepareForExternalModalDialog(1)
        End Try

        ' Same priority as the PalFlex dialog: a nonzero refresh flag means reload, whatever
        ' the status.
        If l_DoNotForceRefresh <> 0 Then
            Return LicenseDialogReturnStatus.ExcelReloadRequired
        Else
            If l_Status = 137 Then ' UNLOCKED Status

                ' If UNlocked we should just re-check out the product
                ' to make sure we have the appropriate handles so
                ' the user can go directly into a mode without re-starting Excel.
                ReadLicenseInformation()

                Return LicenseDialogReturnStatus.Success
            Else
                Return LicenseDialogReturnStatus.Cancel
            End If
        End If
    End Function

#End Region

#Region "Legacy Telemetry Support"

    ''' <summary>
    ''' Usage counts go to whichever system issued the handle. With no license it throws rather
    ''' than dropping the count.
    ''' </summary>
    Public Overloads Sub LegacyTelemetry_IncrementUsageCount(ByVal p_FeatureName As String, Optional p_Increment As Integer = 1)

        Select Case m_LicenseSystem
            Case LicenseSystem.Cryptlex
                PalCrypt.PCT7_IncrementUsageCount(m_AuthorizationHandle, p_FeatureName, p_Increment)

            Case LicenseSystem.PalFlex
                PalFlex.PFX7_IncrementUsageCount(m_AuthorizationHandle, p_FeatureName, p_Increment)
            Case Else
                Throw New InvalidOperationException("There is no license authorization handle.")
        End Select
    End Sub

    ''' <summary>
    ''' The state is read from the issuing system's handle; with no license it throws.
    ''' </summary>
    Public Function LegacyTelemetry_GetSendUsageInfoState() As Integer
        Select Case m_LicenseSystem
            Case LicenseSystem.Cryptlex
                Return PalCrypt.PCT7_GetSendUsageInfoState(m_AuthorizationHandle)

            Case LicenseSystem.PalFlex
                Return PalFlex.PFX7_GetSendUsageInfoState(m_AuthorizationHandle)
            Case Else
                Throw New InvalidOperationException("There is no license authorization handle.")
        End Select
    End Function

    Public Sub LegacyTelemetry_SetSendUsageInfoState(p_State As Integer)
        Select Case m_LicenseSystem
            Case LicenseSystem.Cryptlex
                PalCrypt.PCT7_SetSendUsageInfoState(m_AuthorizationHandle, p_State)

            Case LicenseSystem.PalFlex
                PalFlex.PFX7_SetSendUsageInfoState(m_AuthorizationHandle, p_State)

            Case Else
                Throw New InvalidOperationException("There is no license authorization handle.")
        End Select
    End Sub

#End Region

#Region " Legacy Update Support"

    ''' <summary>
    ''' All results come back through the ByRef parameters. They are assigned only after the
    ''' update information is read, so on an exception they keep whatever the caller passed in.
    ''' </summary>
    Public Sub LegacyUpdate_ReadUpdateInfo(p_ExplicitCallingMode As Boolean, ByRef p_Product As Integer, ByRef p_InstalledProduct As Integer, ByRef p_ProductType As Integer, ByRef p_IsNetworkVersion As Integer, ByRef p_CurrentVersion As String, ByRef p_CurrentBuildNumber As Integer, ByRef p_Result As Integer, ByRef p_UpdateVersion As String, ByRef p_InternalUpdate As Integer, ByRef p_UpdateBuildNUmber As Integer, ByRef p_ReleaseDate As Date, ByRef p_MaintenanceStatus As Integer, ByRef p_UpdateURL As String, ByRef p_UpdateUsesFullUI As Integer)

        Try
            m_Context.DebugLog.WriteText("LegacyUpdate_ReadUpdateInfo - Entered")

            Dim l_Info As CoreUI.SoftwareUpdateUtil.ProductUpdateInformation
            Select Case m_LicenseSystem
                Case LicenseSystem.PalFlex
                    l_Info = CoreUI.SoftwareUpdateUtil.CheckForSoftwareUpdates_ReadUpdateInfo_PalFlex(m_Context, p_ExplicitCallingMode)
                Case LicenseSystem.Cryptlex
                    l_Info = CoreUI.SoftwareUpdateUtil.CheckForSoftwareUpdates_ReadUpdateInfo_PalCrypt(m_Context, p_ExplicitCallingMode)
                Case Else
                    ' This throw is inside the Try, so the Catch logs it before it propagates.
                    Throw New InvalidOperationException("There is no license authorization handle.")
            End Select

            p_Product = l_Info.Product
            p_InstalledProduct = l_Info.InstalledProduct
            p_ProductType = l_Info.ProductType
            p_IsNetworkVersion = CInt(l_Info.IsNetworkVersion)
            p_CurrentVersion = l_Info.CurrentVersion
            p_CurrentBuildNumber = l_Info.CurrentBuildNumber
            p_Result = l_Info.Result
            p_UpdateVersion = l_Info.UpdateVersion
            p_InternalUpdate = CInt(l_Info.InternalUpdate)
            p_UpdateBuildNUmber = l_Info.UpdateBuildNumber
            p_ReleaseDate = l_Info.ReleaseDate
            p_MaintenanceStatus = l_Info.MaintenanceStatus
            p_UpdateURL = l_Info.UpdateUrL
            p_UpdateUsesFullUI = CInt(l_Info.UpdateUsesFullUI)

        Catch ex As Exception
            m_Context.DebugLog.WriteText($"LegacyUpdate_ReadUpdateInfo - Exception: {ex.Message}")
            Throw
        Finally
            ' Logged on both the success and the exception path, so every "Entered" line has a
            ' matching "Exited".
            m_Context.DebugLog.WriteText("LegacyUpdate_ReadUpdateInfo - Exited")
        End Try
    End Sub

#End Region

End Class
