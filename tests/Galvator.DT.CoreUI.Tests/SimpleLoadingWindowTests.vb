' The loading window the add-ins show while they wait on a service.
Public Class SimpleLoadingWindowTests

    <Fact>
    Public Sub ClosingACancelableLoadingWindowGivesTheApplicationBackItsState()
        Dim ctx As New TestContext()
        Dim loading As ISimpleLoadingWindow = ctx.ShowSimpleLoadingWindow("Loading", "Please wait", Nothing, Nothing, Nothing, True)
        Application.DoEvents()
        ' While it shows, the rest of the application is disabled so only Cancel can be clicked.
        Assert.Equal(AppEnabledState.FullyDisabled, ctx.AppEnabledState)
        loading.Close()
        Assert.Equal(AppEnabledState.FullyEnabled, ctx.AppEnabledState)
    End Sub

End Class
