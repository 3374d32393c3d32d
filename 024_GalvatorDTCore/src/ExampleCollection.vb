' Loads an example catalogue from an XML file and turns it into menu entries. The constructor
' validates the file against the embedded schema, builds one category per child of the root, then
' flattens every example into a lookup list. AddItemsToMenu walks the same tree in the same order,
' so the number given to each menu command is the example's index in that list. ExampleFromID can
' therefore map a chosen command back to its Example.
Imports System.Xml
Public Class ExampleCollection

#Region "Constants"
    Friend Const CATEGORY_XML_TYPE As String = "category"
    Friend Const SUBCATEGORY_XML_TYPE As String = "subcategory"
    Friend Const OBJECT_XML_TYPE As String = "object"
#End Region

#Region "Member Variables"
    Private m_Categories As New List(Of ExampleCategory)
    Private m_ExampleLookup As New List(Of Example)
#End Region

#Region "Public Methods"
    Public Sub New(xmlPath As String)
        ' Only a schema warning stops construction here, because it throws; the returned Boolean
        ' is not examined.
        SchemaValidator.ValidateTestFile(xmlPath)

        ' Load the configuration xml.
        Dim xmlDoc As XDocument = XDocument.Load(xmlPath)

        'First we get list of categories
        For Each exampleCategoryElement As XElement In xmlDoc.Elements.First.Elements
            ' Every child of the root element is treated as a category without checking its
            ' element name.
            Dim exampleCategory As New ExampleCategory(exampleCategoryElement)
            m_Categories.Add(exampleCategory)
        Next

        'We need to create list for easy access of examples by their unique id.
        'We must use same approach as menu for creating numbers. In menu we first add examples directly under the category, then the examples grouped by subcategories.
        For Each exampleCategory As ExampleCategory In m_Categories
            ' Numbering example: a first category with two direct examples and one subcategory of
            ' three gets IDs 0–1 and then 2–4. The next category's first direct example gets 5.
            For Each example As Example In exampleCategory.Examples
                m_ExampleLookup.Add(example)
            Next
            For Each exampleSubcategory As ExampleSubcategory In exampleCategory.Subcategories
                For Each example As Example In exampleSubcategory.Examples
                    m_ExampleLookup.Add(example)
                Next
            Next
        Next
    End Sub

    Public Property Categories As List(Of ExampleCategory)
        Get
            Return m_Categories
        End Get
        Set(value As List(Of ExampleCategory))
            ' Replacing the list does not rebuild the lookup filled in the constructor, so
            ' ExampleFromID still resolves against the originally loaded examples.
            m_Categories = value
        End Set
    End Property

    Public Sub AppendToExistingMenu(p_Context As ProductContext, p_CommandName As String, p_Menu As GeneralizedMenu, Optional p_SubMenu As GeneralizedMenuItem = Nothing)
        AddItemsToMenu(p_Context, p_CommandName, p_Menu, p_SubMenu)
    End Sub

#End Region

#Region "Private Methods"
    Private Sub AddItemsToMenu(p_Context As ProductContext, p_CommandName As String, p_Menu As GeneralizedMenu, Optional p_SubMenu As GeneralizedMenuItem = Nothing)
        ' Both counters run across all categories instead of restarting per category. Subcategory
        ' IDs carry the "SC" prefix so they cannot clash with the plain numeric example IDs.
        Dim subCateroryCommandID = 0
        Dim commandID = 0
        For Each exampleCategory As ExampleCategory In m_Categories
            p_Menu.AddHeading(p_SubMenu, exampleCategory.Name, Nothing, False, True)
            For Each example As Example In exampleCategory.Examples
                AddMenuItem(p_Context, p_Menu, p_SubMenu, example, p_CommandName, CStr(commandID))
                commandID += 1
            Next
            For Each exampleSubcategory As ExampleSubcategory In exampleCategory.Subcategories
                Dim subCategoryItem As GeneralizedMenuItem = AddSubMenuItem(p_Context, p_Menu, p_SubMenu, exampleSubcategory, "SC" + CStr(subCateroryCommandID))
                subCateroryCommandID += 1
                For Each example As Example In exampleSubcategory.Examples
                    ' Subcategory examples are parented to the submenu just created, not to
                    ' p_SubMenu.
                    AddMenuItem(p_Context, p_Menu, subCategoryItem, example, p_CommandName, CStr(commandID))
                    commandID += 1
                Next
            Next
        Next
    End Sub

    Public Function ExampleFromID(p_ExampleUnqiueID As Integer) As Example
        ' The ID must be the number held in the command's unique ID; an out-of-range value makes
        ' the list indexer throw ArgumentOutOfRangeException.
        Return m_ExampleLookup(p_ExampleUnqiueID)
    End Function

    Private Function AddMenuItem(p_Context As ProductContext, p_Menu As GeneralizedMenu, p_Parent As GeneralizedMenuItem, p_Example As Example,
                                 p_CommandName As String, p_UniqueID As String) As GeneralizedMenuItem
        Dim name As String = p_Example.Name
        Dim tooltip As String = p_Example.Description
        Dim indent As Boolean = p_Example.BeginGroup
        Dim enabled As Boolean = True

        ' Any feature other than None appends the licence notice to the tooltip. A Nothing
        ' description concatenates as an empty string in Visual Basic.
        Dim feature = p_Example.PackFeature
        If (feature <> PackFeature.None) Then
            tooltip += p_Context.CommonString(CommonString.TooltipNotAvailableInAllLicenses, Nothing, Nothing, Nothing)
        End If

        Return p_Menu.AddCommand(p_Parent, p_CommandName, name, tooltip, indent, enabled, True, False, p_UniqueID, Nothing)
    End Function


    Private Function AddSubMenuItem(p_Context As ProductContext, p_Menu As GeneralizedMenu, p_Parent As GeneralizedMenuItem, p_ExampleSubcategory As ExampleSubcategory,
                                 p_UniqueID As String) As GeneralizedMenuItem
        Dim name As String = p_ExampleSubcategory.Name
        Dim tooltip As String = p_ExampleSubcategory.Description
        Dim indent As Boolean = p_ExampleSubcategory.BeginGroup
        Dim enabled As Boolean = True

        Dim feature = p_ExampleSubcategory.PackFeature
        If (feature <> PackFeature.None) Then
            tooltip += p_Context.CommonString(CommonString.TooltipNotAvailableInAllLicenses, Nothing, Nothing, Nothing)
        End If

        Return p_Menu.AddSubMenu(p_Parent, p_UniqueID, name, tooltip, indent, enabled, True)
    End Function
#End Region

End Class
