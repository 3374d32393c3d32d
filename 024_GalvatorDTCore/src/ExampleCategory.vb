''' <summary>
''' Groups examples under a named category, read from an XML element. Its "object" children become
''' examples and its "subcategory" children become subcategories, each kept in document order.
''' </summary>
Public Class ExampleCategory

#Region "Member Variables"
    Private m_Name As String
    Private m_Subcategories As New List(Of ExampleSubcategory)
    Private m_Examples As New List(Of Example)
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

    Public ReadOnly Property Subcategories As List(Of ExampleSubcategory)
        Get
            ' ReadOnly only stops the list reference being replaced; callers can still add or
            ' remove entries.
            Return m_Subcategories
        End Get
    End Property

    Public ReadOnly Property Examples As List(Of Example)
        Get
            Return m_Examples
        End Get
    End Property
#End Region

#Region "Public Methods"
    Public Sub New()

    End Sub

    Public Sub New(element As XElement)
        m_Name = element.Attribute("name").Value

        ' Children are matched on local name alone, so any namespace prefix is ignored and other
        ' child elements are skipped.
        m_Examples = (From e In element.Elements Where e.Name.LocalName = ExampleCollection.OBJECT_XML_TYPE Select New Example(e)).ToList()
        m_Subcategories = (From e In element.Elements Where e.Name.LocalName = ExampleCollection.SUBCATEGORY_XML_TYPE Select New ExampleSubcategory(e)).ToList()
    End Sub

#End Region


End Class
