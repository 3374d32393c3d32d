' Carries the startup settings the updater reads through g_Configuration. These are the running
' and offered versions with their build numbers, the release date, the license and maintenance
' status, UI options, the parent window and the language. The constructor copies each argument
' into its property, and ProcessID is the only derived value.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports System.Timers

Public Class SoftwareUpdaterStartupConfiguration

#Region "Public Properties"

    Public Property Product As Product
    Public Property ProductLicenseType As ProductLicenseType
    Public Property CurrentVersion As String
    Public Property CurrentBuildNumber As Integer
    Public Property UpdateVersion As String
    Public Property UpdateBuildNumber As Integer
    Public Property InternalUpdate As Boolean
    Public Property ReleaseDate As Date
    Public Property MaintenanceStatus As MaintenanceStatus
    Public Property UpdateURL As String
    Public Property InstalledProduct As Product
    Public Property UpdateUsesFullUI As Boolean
    Public Property AllowPostpone As Boolean
    Public Property DebugLocalization As Boolean
    ''' <summary>
    ''' Both the update dialog and the quick-info notice anchor their positions to this handle.
    ''' </summary>
    Public Property ParentHwnd As IntPtr
    Public Property Language As Language
    Public Property ProcessID As Integer

#End Region

#Region "Construction"

    Public Sub New(p_Product As Product, p_ProductLicenseType As ProductLicenseType, p_CurrentVersion As String, p_CurrentBuildNumber As Integer, p_UpdateVersion As String, p_UpdateBuildNumber As Integer, p_InternalUpdate As Boolean, p_ReleaseDate As Date, p_MaintenanceStatus As MaintenanceStatus, p_UpdateURL As String, p_InstalledProduct As Product, p_UpdateUsesFullUI As Boolean, p_AllowPostpone As Boolean, p_DebugLocalization As Boolean, p_ParentHwnd As IntPtr, p_Language As Language)

        Product = p_Product
        ProductLicenseType = p_ProductLicenseType
        CurrentVersion = p_CurrentVersion
        CurrentBuildNumber = p_CurrentBuildNumber
        UpdateVersion = p_UpdateVersion
        UpdateBuildNumber = p_UpdateBuildNumber
        InternalUpdate = p_InternalUpdate
        ReleaseDate = p_ReleaseDate
        MaintenanceStatus = p_MaintenanceStatus
        UpdateURL = p_UpdateURL
        InstalledProduct = p_InstalledProduct
        UpdateUsesFullUI = p_UpdateUsesFullUI
        AllowPostpone = p_AllowPostpone
        DebugLocalization = p_DebugLocalization
        ParentHwnd = p_ParentHwnd
        ' ProcessID comes from the parent window handle rather than a parameter, so ParentHwnd
        ' must be assigned before this line. Setting ParentHwnd later does not recompute it.
        ProcessID = WindowAPI.GetProcessID(ParentHwnd)
        Language = p_Language

    End Sub

#End Region

End Class
