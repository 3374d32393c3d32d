Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices

<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public MustInherit Class ProductLicense

#Region "Public properties"

    ''' <summary>
    ''' Returns the license's authorization handle, or 0 for a Lexa31 license.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public MustOverride ReadOnly Property AuthorizationHandle As Integer

    ''' <summary>
    ''' Returns the product edition.
    ''' </summary>
    Public MustOverride ReadOnly Property Edition As ProductEdition

    ''' <summary>
    ''' Returns the product license type.
    ''' </summary>
    Public MustOverride ReadOnly Property LicenseType As ProductLicenseType

    ''' <summary>
    ''' Returns the number of days left until the current evaluation license will expire.
    ''' </summary>
    Public MustOverride ReadOnly Property DaysUntilLicenseExpiration As Integer

    ''' <summary>
    ''' Returns the license's serial number.
    ''' </summary>
    Public MustOverride ReadOnly Property SerialNumber As String

    ''' <summary>
    ''' Returns the customized name, in case we're sending a product with a customized name.
    ''' </summary>
    Public MustOverride ReadOnly Property CustomizedName As String

    ''' <summary>
    ''' Returns True if we're running a preview version that adds watermarks to graphs.
    ''' </summary>
    Public MustOverride ReadOnly Property WatermarkGraphs As Boolean

    ''' <summary>
    ''' Returns True if this license is limited in the size of model it will open (Lightning model size limited license).
    ''' </summary>
    Public MustOverride ReadOnly Property LimitedModelSize As Boolean

    ''' <summary>
    ''' Returns True if we're allowed to add custom pages to Lightning (we're not when running limited-size license).
    ''' </summary>
    Public MustOverride ReadOnly Property CustomApplicationsAllowed As Boolean

    ''' <summary>
    ''' ProductContext.GraphWatermarkText passes this value through. It returns Nothing there while
    ''' no license is attached.
    ''' </summary>
    Public MustOverride ReadOnly Property GraphWatermarkText As String

    ''' <summary>
    ''' Returns True if this is a licence (Concurrent Network or Borrowed Network) that can be borrowed.
    ''' </summary>
    Public MustOverride ReadOnly Property IsBorrowedLicense As Boolean

    ''' <summary>
    ''' Returns True if this is a concurrent network license (possibly borrowed).
    ''' </summary>
    Public MustOverride ReadOnly Property IsConcurrentNetworkLicense As Boolean

    ''' <summary>
    ''' Returns True if this is a suite license.
    ''' </summary>
    Public MustOverride ReadOnly Property ProductIsSuite As Boolean

    ''' <summary>
    ''' Specifies which licensing system was used for this license.
    ''' </summary>
    Public MustOverride ReadOnly Property System As LicenseSystem

#End Region

#Region "Public methods"

    Public MustOverride Sub CheckInLicense()
    ''' <summary>
    ''' Subclasses supply the dialog and its outcome. This class adds no behaviour around the call.
    ''' </summary>
    Public MustOverride Function DisplayAuthorizationDialog() As LicenseDialogReturnStatus
    Public MustOverride Sub ReadLicenseInformation()

#End Region

End Class
