Public Class GraphMenuComboTests

    ' A form disposes its controls, and the owner may dispose the combo again.
    <Fact>
    Public Sub SecondDisposeDoesNothing()
        Dim combo As New GraphMenuCombo()
        combo.Dispose()
        combo.Dispose()
        Assert.True(combo.IsDisposed)
    End Sub
End Class
