''' <summary>
''' Holds one menu entry read from an XML element: its display name, file path, optional
''' description, image name, group-start flag and licence feature. The XML constructor fills the
''' fields once. After that, every value is a plain read/write property with no validation.
''' </summary>
Public Class Example

#Region "Member Variables"
    Private m_Name As String
    Private m_Description As String
    Private m_ImageName As String
    Private m_FileName As String
    Private m_BeginGroup As Boolean = False
    Private m_PackFeature As PackFeature = PackFeature.None
#End Region

#Region "Public Methods"
    Public Sub New(element As XElement)
        ' The name and filePath attributes are required: a missing attribute yields Nothing, and
        ' reading its Value then throws a NullReferenceException.
        m_Name = element.Attribute("name").Value
        m_FileName = element.Attribute("filePath").Value

        If element.Attribute("beginGroup") IsNot Nothing Then
            ' Only the exact lower-case text "true" sets the flag; "True" or "1" leave it False.
            m_BeginGroup = (element.Attribute("beginGroup").Value = "true")
        End If
        If element.Attribute("description") IsNot Nothing Then
            m_Description = element.Attribute("description").Value
        End If
        If element.Attribute("imageName") IsNot Nothing Then
            m_ImageName = element.Attribute("imageName").Value
        End If
        If element.Attribute("packFeature") IsNot Nothing Then
            ' TryParse here is case-sensitive and also accepts numeric text. An unrecognised value
            ' does not throw but leaves the field holding the enum's zero value.
            System.Enum.TryParse(element.Attribute("packFeature").Value, m_PackFeature)
        End If
    End Sub

    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property


    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property

    Public Property ImageName As String
        Get
            Return m_ImageName
        End Get
        Set(value As String)
            m_ImageName = value
        End Set
    End Property

    Public Property FileName As String
        Get
            Return m_FileName
        End Get
        Set(value As String)
            m_FileName = value
        End Set
    End Property

    Public Property BeginGroup As Boolean
        Get
            Return m_BeginGroup
        End Get
        Set(value As Boolean)
            m_BeginGroup = value
        End Set
    End Property

    Public Property PackFeature As PackFeature
        Get
            Return m_PackFeature
        End Get
        Set(value As PackFeature)
            m_PackFeature = value
        End Set
    End Property
#End Region

End Class
