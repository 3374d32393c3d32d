Imports Galvator.DT.Core

''' <summary>
''' The licence queries the uninstaller makes: every licence for the product, filtered by
''' expiry, activation ID and deletion.
''' </summary>
Partial Friend Class PalFlexEx
    ''' <summary>
    ''' Adds three filters to the overload that takes three Booleans: expiry, one activation ID, and
    ''' deletion. That overload does the query, and LicenseInfoFilter.Apply trims its result.
    ''' </summary>
    Public Shared Function PFX8_GetAllLicenseInfo2(p_Product As Product, p_VersionInfo As VersionInfo, includeExpiredAndArchived As Boolean,
                                                   specificActivationID As String, includeDeleted As Boolean,
                                                   Optional p_RequiredPermissions As ProductPermissions = 0) As PalFlexServerLicenseInfo()
        Return LicenseInfoFilter.Apply(PFX8_GetAllLicenseInfo2(p_Product, p_VersionInfo, False, True, True, p_RequiredPermissions),
                                       includeExpiredAndArchived, specificActivationID, includeDeleted)
    End Function
End Class

Partial Friend Class PalCryptEx
    Public Shared Function PCT8_GetAllLicenseInfo2(p_Product As Product, p_VersionInfo As VersionInfo, includeExpiredAndArchived As Boolean,
                                                   specificActivationID As String, includeDeleted As Boolean,
                                                   Optional p_RequiredPermissions As ProductPermissions = 0) As PalFlexServerLicenseInfo()
        ' Same filtering as the PalFlexEx version, applied to the PalCryptEx query.
        Return LicenseInfoFilter.Apply(PCT8_GetAllLicenseInfo2(p_Product, p_VersionInfo, False, True, True, p_RequiredPermissions),
                                       includeExpiredAndArchived, specificActivationID, includeDeleted)
    End Function
End Class

Friend Module LicenseInfoFilter
    Public Function Apply(p_Licenses As PalFlexServerLicenseInfo(), p_IncludeExpiredAndArchived As Boolean, p_SpecificActivationID As String,
                          p_IncludeDeleted As Boolean) As PalFlexServerLicenseInfo()
        ' A Nothing result stays Nothing rather than becoming an empty array.
        If p_Licenses Is Nothing Then Return Nothing
        ' Only the LicenseExpired reason is tested for expiry, and LicenseActivationDeleted for
        ' deletion. A Nothing or empty ID keeps every licence; otherwise the IDs must match
        ' ignoring case. With expired excluded and ID "abc", an expired licence "ABC" is dropped,
        ' while an unexpired "ABC" is kept.
        Return p_Licenses.Where(Function(l) (p_IncludeExpiredAndArchived OrElse l.FailureReason <> FailureReason.LicenseExpired) AndAlso
                                            (p_IncludeDeleted OrElse l.FailureReason <> FailureReason.LicenseActivationDeleted) AndAlso
                                            (String.IsNullOrEmpty(p_SpecificActivationID) OrElse
                                             String.Equals(l.ActivationID, p_SpecificActivationID, StringComparison.OrdinalIgnoreCase))).ToArray()
    End Function
End Module
