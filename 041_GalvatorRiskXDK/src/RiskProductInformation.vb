Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Manager

''' <summary>
''' 
''' Represents an @RISK Product Information object.
'''
''' </summary>
'''
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskProductInformation

#Region "Constructors"
    ''' <summary>
    ''' Friend keeps COM and outside callers from constructing this object, so instances can only be
    ''' created within this assembly.
    ''' </summary>
    Friend Sub New()
    End Sub
#End Region

#Region "[Properties]"
    ''' <summary>
    ''' Reserved for future use.
    ''' </summary>
    Public Sub Reserved(ByVal param8 As Integer)
        'Reserved.
    End Sub

    ''' <summary>
    ''' Hidden from COM and deferring to Object's reference-based hash, which keeps it consistent
    ''' with Equals below.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

#End Region

#Region "[Methods]" 
Public Sub DisplayAboutDialog()
    RiskMenuCommands.DisplayAboutDialog()
End Sub
#End Region

#Region "[Product Properties]"
    Public ReadOnly Property Copyright() As String
        Get
            ' DirectCast does no conversion: it throws InvalidCastException if the global context
            ' is not a WinFormsProductContext.
            Return DirectCast(Globals.g_Context, WinFormsProductContext).Copyright
        End Get
    End Property

    Public ReadOnly Property CustomAppsAllowed() As Boolean
        Get
            ' Every licensing getter below casts the context to AddinContext, so all of them need
            ' the context to be an AddinContext.
            Return DirectCast(Globals.g_Context, AddinContext).License.CustomApplicationsAllowed
        End Get
    End Property

    Public ReadOnly Property DaysUntilExpiration() As Integer
        Get
            Return DirectCast(Globals.g_Context, AddinContext).License.DaysUntilLicenseExpiration
        End Get
    End Property

    Public ReadOnly Property Edition() As RiskEdition
        Get
            Return DirectCast(Globals.g_Context, AddinContext).License.Edition
        End Get
    End Property

    Public ReadOnly Property Language() As RiskLanguage
        Get
            ' Language, registration and version need only the broader ProductContext cast.
            Return DirectCast(Globals.g_Context, ProductContext).Language
        End Get
    End Property

    Public ReadOnly Property LimitedModelSize() As Boolean
        Get
            Return DirectCast(Globals.g_Context, AddinContext).License.LimitedModelSize
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            ' A fixed string that is not read from the context.
            Return "@RISK for Excel"
        End Get
    End Property

    Public ReadOnly Property ProductType() As RiskProductType
        Get
            Return DirectCast(Globals.g_Context, AddinContext).License.LicenseType
        End Get
    End Property

    Public ReadOnly Property RegisteredCompany() As String
        Get
            Return DirectCast(Globals.g_Context, ProductContext).RegisteredCompany
        End Get
    End Property

    Public ReadOnly Property RegisteredSerialNumber() As String
        Get
            Return DirectCast(Globals.g_Context, AddinContext).License.SerialNumber
        End Get
    End Property

    Public ReadOnly Property RegisteredUser() As String
        Get
            Return DirectCast(Globals.g_Context, ProductContext).RegisteredUser
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return DirectCast(Globals.g_Context, ProductContext).Version.VersionString(False)
        End Get
    End Property

    Public ReadOnly Property WatermarkedGraphs() As Boolean
        Get
            Return DirectCast(Globals.g_Context, AddinContext).License.WatermarkGraphs
        End Get
    End Property
#End Region
End Class
