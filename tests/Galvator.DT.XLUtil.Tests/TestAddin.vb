Imports Microsoft.Office.Interop

''' <summary>
''' An add-in as the products build one: a context over an add-in workbook in the Excel stand-in.
''' </summary>
Friend Class TestAddinContext
    Inherits AddinContext

    Public Sub New(p_Workbook As Excel.Workbook)
        MyBase.New(p_Workbook, Nothing, Product.Risk, New ProductVersion("8.0.0"),
                   New DebugLog(Path.Combine(Path.GetTempPath(), "xlutil-tests.log"), LogEnabledState.Disabled))
        UseTestFolderAsSystemDirectory()
    End Sub
End Class
