''' <summary>
''' Describes a named group of examples nested inside a category, read from one XML element, with an
''' optional description, group-start flag and licence feature. Its examples come only from "object"
''' children. Nested "subcategory" elements are not read, so no deeper grouping exists below a
''' subcategory.
''' </summary>
Public Class ExampleSubcategory

#Region "Member Variables"
    Private m_Name As String
    Private m_BeginGroup As Boolean = False
    Private m_Description As String
    Private m_Examples As New List(Of Example)
    Private m_PackFeature As PackFeature = PackFeature.None
#End Region

#Region "Properties"
    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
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

    Public ReadOnly Property Examples As List(Of Example)
        Get
            Return m_Examples
        End Get
    End Property

    Public Property Description As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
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

#Region "Public Methods"
    Public Sub New(element As XElement)
        ' A missing name attribute throws a NullReferenceException; beginGroup counts only for the
        ' exact text "true".
        m_Name = element.Attribute("name").Value
        If element.Attribute("beginGroup") IsNot Nothing Then
            m_BeginGroup = (element.Attribute("beginGroup").Value = "true")
        End If
        If element.Attribute("description") IsNot Nothing Then
            m_Description = element.Attribute("description").Value
        End If
        If element.Attribute("packFeature") IsNot Nothing Then
            ' A value TryParse cannot match leaves the enum's zero value instead of raising an
            ' error.
            System.Enum.TryParse(element.Attribute("packFeature").Value, m_PackFeature)
        End If


        m_Examples = (From e In element.Elements Where e.Name.LocalName = ExampleCollection.OBJECT_XML_TYPE Select New Example(e)).ToList()
    End Sub
#End Region

End Class
