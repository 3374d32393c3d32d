Imports Microsoft.Office.Interop

' The contexts are not disposed: Dispose releases the Excel objects through
' Marshal.ReleaseComObject, which takes only real COM objects, not the Excel stand-in's.
Public Class AddinContextTests

    <Fact>
    Public Sub StartupChecksPassAndForceA1OnAnAddinWorkbook()
        Dim wb = NewAddinWorkbook()
        wb.Application.ReferenceStyle = Excel.XlReferenceStyle.xlR1C1
        Dim ctx As New TestAddinContext(wb)
        ctx.PerformStandardProductChecksAndStartupTasks()
        Assert.Equal(Excel.XlReferenceStyle.xlA1, wb.Application.ReferenceStyle)
        Assert.Same(wb, ctx.AddinWorkbook)
    End Sub

    <Fact>
    Public Sub AddinWorkbookWithoutFormula2TestCellIsRefused()
        Dim wb = NewAddinWorkbook(False)
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New TestAddinContext(wb))
        Assert.Contains("Formula2TestCell", ex.Message)
    End Sub

End Class
