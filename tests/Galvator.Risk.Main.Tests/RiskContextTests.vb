''' <summary>The product context the Risk manager creates first: preferences, defaults and the workbook and distribution lists.</summary>
''' <remarks>Contexts are not disposed: AddinContext.Dispose releases the Excel objects as COM objects, which the stand-in is not.</remarks>
Public Class RiskContextTests

    <Fact>
    Public Sub NewContextHoldsThePerSessionObjects()
        Dim l_Context As RiskContext = NewRiskContext()
        Assert.NotNull(l_Context.Preferences)
        Assert.NotNull(l_Context.KnownWorkbooks)
        Assert.NotNull(l_Context.PredefinedDistributions)
        Assert.Same(l_Context, FitLib.Context)
    End Sub

End Class
