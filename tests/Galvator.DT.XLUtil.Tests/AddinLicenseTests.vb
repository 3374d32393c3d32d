Imports System.Windows.Forms

Public Class AddinLicenseTests

    <Fact>
    Public Sub RefusedCheckoutEndsInTheLicenceManager()
        Dim ctx As New TestAddinContext(NewAddinWorkbook())
        Dim shown As New List(Of String)
        Dim ex As Exception
        ' Closes whatever window comes up (the licence manager), as a user cancelling it would.
        Using closer As New Timer() With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                            shown.Add(f.GetType().Name)
                                            f.Close()
                                        Next
                                    End Sub
            closer.Start()
            ex = Record.Exception(Sub() ctx.CheckOutLicense())
        End Using
        Assert.Null(ctx.License)
        Assert.Equal(ProductLicenseType.Trial, ctx.LicenseType)
        ' Both licence libraries refuse, so the licence manager is opened; closing it cancels the start.
        ' Under Mono the manager stops before its window, in a VB Declare with strings (PalFlexEx).
        If TypeOf ex Is OperationCanceledException Then
            Assert.Contains("LicenseDisplayDialog", shown)
        Else
            Assert.Contains("LicenseDisplayDialogController.Display", ex.StackTrace)
        End If
    End Sub

End Class
