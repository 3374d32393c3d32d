Imports Microsoft.Office.Interop

''' <summary>The ribbon's examples menu, built from the examples list in the add-in's program folder.</summary>
Public Class ExamplesMenuTests
    Inherits StartedAddin

    Private ReadOnly m_Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "evolver-examples-" & Guid.NewGuid().ToString("N"))

    <Fact>
    Public Sub AnExampleChosenInTheMenuOpens()
        Try
            Opens()
        Finally
            IO.Directory.Delete(m_Folder, True)
        End Try
    End Sub

    Private Sub Opens()
        Dim l_Examples = IO.Directory.CreateDirectory(IO.Path.Combine(m_Folder, "Examples", "English")).FullName
        IO.File.WriteAllText(IO.Path.Combine(l_Examples, "ExampleList.xml"),
            "<examples xmlns='http://www.example.org/galvator/examplecollection'><category name='Planning'>" &
            "<object name='Budget' filePath='Budget.xlsx'/></category></examples>")
        Dim l_Book = New Excel.ApplicationClass().Workbooks.Add()
        l_Book.SaveAs(IO.Path.Combine(l_Examples, "Budget.xlsx"))
        Dim l_Context = Started(p_AddinFolder:=m_Folder)
        ' The menu item's control id is its command and parameter, as the ribbon gives it back when clicked.
        Dim l_Item = ExamplesMenu.ConstructMenu().RootItems.Single(Function(x) x.ItemType = GeneralizedMenu.MenuItemType.Command AndAlso x.Caption = "Budget")
        Command.Execute(l_Item.InternalName & "." & l_Item.Parameter, CommandSource.Ribbon)
        Assert.Contains(g_ExcelApplication.Workbooks.Cast(Of Excel.Workbook)(), Function(b) b.Name = "Budget.xlsx")
        Assert.DoesNotContain(l_Context.Shown, Function(e) e.Message.StartsWith("Unrecognized Command"))
    End Sub

End Class
