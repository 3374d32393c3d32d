' COM-visible value type that carries one license status record across the COM boundary. Strings
' are marshaled as BSTRs, flags as VARIANT_BOOLs, dates and versions as nested DateInfo and
' VersionInfo structures, and the permissions table as an Integer SAFEARRAY. Its one method writes
' each field to the shared debug log under a heading, one line per field.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices

<Runtime.InteropServices.ComVisible(True)>
Public Structure PalFlexServerLicenseInfo
    Public Source As Integer
    Public FailureReason As Integer
    <MarshalAs(UnmanagedType.BStr)> Public FailureReasonExtraInfo As String
    <MarshalAs(UnmanagedType.BStr)> Public Signature As String
    Public LicenseProduct As Integer
    ''' <summary>
    ''' Nested structures are laid out inline, so their Short fields travel inside this record
    ''' rather than as separate references.
    ''' </summary>
    Public LicenseVersion As VersionInfo
    Public Edition As Integer
    Public ProductType As Integer
    <MarshalAs(UnmanagedType.BStr)> Public SerialNumber As String
    Public ActivationStatus As Integer
    ''' <summary>
    ''' VariantBool fields reach COM callers as -1 for True and 0 for False, not as a four-byte
    ''' Win32 BOOL.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public IsBroken As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public IsDisabled As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public CanBeCheckedOut As Boolean
    <MarshalAs(UnmanagedType.BStr)> Public ActivationID As String
    <MarshalAs(UnmanagedType.BStr)> Public FulfillmentID As String
    Public ExpirationDate As DateInfo
    <MarshalAs(UnmanagedType.BStr)> Public CustomLicenseName As String
    <MarshalAs(UnmanagedType.BStr)> Public CertificateFilePath As String
    <MarshalAs(UnmanagedType.BStr)> Public NetworkConnectionName As String
    Public MaxBorrowHours As Integer
    Public EffectiveMaxBorrowDays As Integer
    Public ServerLicenseType As Integer
    Public ServerNumUsers As Integer
    Public MaintenanceExpirationDate As DateInfo
    Public MaintenanceLastAllowedVersion As VersionInfo

    ''' <summary>
    ''' Two-dimensional Integer array passed as a SAFEARRAY of VT_INT elements; it stays Nothing
    ''' until a caller assigns it.
    ''' </summary>
    <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_INT)> Public PermissionsByProduct(,) As Integer

    ''' <summary>
    ''' Writes a heading naming p_Description, then one labeled line per field using each value's
    ''' default string form: Booleans print as True or False, and the nested structures use their
    ''' own ToString.
    ''' </summary>
    Friend Sub WriteToLog(ByVal p_Description As String)
        ' Only the heading passes True, and the block ends with WriteCloseIndent, so any new field
        ' line belongs between them.
        g_DebugLog.WriteText("LicenseInfo for " & p_Description, True)

        g_DebugLog.WriteText("Source = " & Source, False)
        g_DebugLog.WriteText("FailureReason = " & FailureReason, False)
        g_DebugLog.WriteText("FailureReasonExtraInfo = " & FailureReasonExtraInfo, False)
        g_DebugLog.WriteText("Signature = " & Signature, False)
        g_DebugLog.WriteText("LicenseProduct = " & LicenseProduct, False)
        g_DebugLog.WriteText("LicenseVersion = " & LicenseVersion.ToString, False)
        g_DebugLog.WriteText("Edition = " & Edition, False)
        g_DebugLog.WriteText("ProductType = " & ProductType, False)
        g_DebugLog.WriteText("SerialNumber = " & SerialNumber, False)
        g_DebugLog.WriteText("ActivationStatus = " & ActivationStatus, False)
        g_DebugLog.WriteText("IsBroken = " & IsBroken, False)
        g_DebugLog.WriteText("IsDisabled = " & IsDisabled, False)
        g_DebugLog.WriteText("CanBeCheckedOut = " & CanBeCheckedOut, False)
        g_DebugLog.WriteText("ActivationID = " & ActivationID, False)
        g_DebugLog.WriteText("FulfillmentID = " & FulfillmentID, False)
        g_DebugLog.WriteText("ExpirationDate = " & ExpirationDate.ToString, False)
        g_DebugLog.WriteText("CustomLicenseName = " & CustomLicenseName, False)
        g_DebugLog.WriteText("CertificateFilePath = " & CertificateFilePath, False)
        g_DebugLog.WriteText("NetworkConnectionName = " & NetworkConnectionName, False)
        g_DebugLog.WriteText("MaxBorrowHours = " & MaxBorrowHours, False)
        g_DebugLog.WriteText("EffectiveMaxBorrowDays = " & EffectiveMaxBorrowDays, False)
        g_DebugLog.WriteText("ServerLicenseType = " & ServerLicenseType, False)
        g_DebugLog.WriteText("ServerNumUsers = " & ServerNumUsers, False)
        g_DebugLog.WriteText("MaintenanceExpirationDate = " & MaintenanceExpirationDate.ToString, False)
        g_DebugLog.WriteText("MaintenanceLastAllowedVersion = " & MaintenanceLastAllowedVersion.ToString, False)
        g_DebugLog.WriteText("MaintenanceLastAllowedVersion = " & MaintenanceLastAllowedVersion.ToString, False)
        ' Requires PermissionsByProduct to be assigned. Cast flattens the two-dimensional array in
        ' row-major order, so a 2x2 array holding 1,2 in its first row and 3,4 in its second logs
        ' "1,2,3,4".
        g_DebugLog.WriteText("PermissionsByProduct = " & String.Join(",", PermissionsByProduct.Cast(Of Integer)()), False)
        g_DebugLog.WriteCloseIndent()

    End Sub
End Structure
