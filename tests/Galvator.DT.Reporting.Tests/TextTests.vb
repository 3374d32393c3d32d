Imports System.Windows.Forms

' The report dialogs (placement, Excel destination) show English text: a key the string table lacks would
' show as "<key>".
Public Class TextTests

    <Fact>
    Public Sub ReportDialogsShowNoRawKey()
        Dim ctx As New TestAddinContext()
        Dim l_Raw As New List(Of String)
        For Each l_Dialog As Form In {New ReportPlacementOptionsDialog(ctx), New ExcelReportDestinationQueryDialog(ctx, 2)}
            Using l_Dialog
                l_Dialog.Show()
                Application.DoEvents()
                l_Raw.AddRange(RawKeys(l_Dialog))
                l_Dialog.Close()
            End Using
        Next
        Assert.Empty(l_Raw)
    End Sub

End Class
