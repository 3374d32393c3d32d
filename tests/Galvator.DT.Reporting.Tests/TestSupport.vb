Imports Microsoft.Office.Interop

' A plain product context, as a library user without Excel makes one.
Friend Class TestContext
    Inherits ProductContext
    Public Sub New()
        MyBase.New(Language.English)
    End Sub
End Class

' An add-in context over an add-in workbook in the Excel stand-in, as the products build one.
Friend Class TestAddinContext
    Inherits AddinContext
    Public Sub New()
        MyBase.New(NewAddinWorkbook(), Nothing, Product.Risk, New ProductVersion("8.0.0"),
                   New DebugLog(Path.Combine(Path.GetTempPath(), "reporting-tests.log"), LogEnabledState.Disabled))
    End Sub
End Class
