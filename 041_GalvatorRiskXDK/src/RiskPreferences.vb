Imports System.Runtime.InteropServices

''' <summary>
''' Provides access to the color cells options and the general options.  
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskPreferences

#Region "Internal state"

    ''' <summary>
    ''' Each sub-object is created once per instance and returned on every get, so changes made
    ''' through one reference are seen through all of them.
    ''' </summary>
    Private m_ColorCellsPreferences As New RiskColorCellsPreferences
    Private m_GeneralPreferences As New RiskGeneralPreferences

#End Region

#Region "Constructors"

    ' A new instance of the RiskPreferences class should only be created internally.
    Friend Sub New()
    End Sub
#End Region

#Region "[Properties]"

    ''' <summary>
    ''' Color Cells Options.  
    ''' </summary>
    Public ReadOnly Property ColorCellsPreferences() As RiskColorCellsPreferences
        Get
            Return m_ColorCellsPreferences
        End Get
    End Property

    ''' <summary>
    ''' Insert Function Options, Fit Stability Options, Workbook Password options, and Prompt To Save Changes Options.  
    ''' </summary>
    Public ReadOnly Property GeneralPreferences() As RiskGeneralPreferences
        Get
            Return m_GeneralPreferences
        End Get
    End Property
    
    ''' <summary>
    ''' Reserved for future use.
    ''' </summary>
    Public Sub Reserved(ByVal param8 As Integer)
        'Reserved.
    End Sub

    ''' <summary>
    ''' Hidden from the AutoDual COM interface and left as Object's behaviour.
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

End Class
