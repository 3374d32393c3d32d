
' Validation of typed text by DisplayTextManager, unattached (the text is passed) unless a case needs an editor.
Public Class DisplayTextManagerTests

    ' A comparison text replaces the minimum (Greater criteria) or the maximum (Less criteria); "excluding bounds"
    ' makes that replaced bound strict and leaves the other bound as configured.
    <Fact>
    Public Sub ComparisonExcludingBoundsMakesTheReplacedBoundStrict()
        Dim ctx As New TestContext()
        Dim l_Error As String = ""
        Dim l_Rate As New DisplayTextManager()
        l_Rate.ConfigureDoubleField(ctx, "Rate", TextManagerPercentSupport.DisallowPercent, 0.0, 100.0)
        Assert.False(l_Rate.Validate("", l_Error, "5", "5", TextManagerComparisonCriteria.GreaterExcludingBounds))
        Assert.Equal("Rate must be greater than 5.", l_Error)
        Assert.False(l_Rate.Validate("", l_Error, "50", "50", TextManagerComparisonCriteria.LessExcludingBounds))
        Assert.Equal("Rate must be less than 50.", l_Error)
        ' The fixed minimum 0 stays inclusive.
        Assert.True(l_Rate.Validate("", l_Error, "0", "50", TextManagerComparisonCriteria.LessExcludingBounds))
    End Sub

    ' A start date whose linked end date is its maximum: the pair is refused when the two dates span the disallowed
    ' pair, and a range inside it passes.
    <Fact>
    Public Sub DisallowedDatePairIsRefusedFromTheMaximumSideToo()
        Dim ctx As New TestContext()
        Dim l_Error As String = ""
        Dim l_End As New DisplayTextManager()
        l_End.ConfigureDateField(ctx, "End Date")
        Dim l_Start As New DisplayTextManager()
        l_Start.ConfigureDateField(ctx, "Start Date", Nothing, False, l_End, False, New Date(2020, 1, 1), New Date(2020, 12, 31))
        Assert.False(l_Start.Validate("", l_Error, "2019-06-01", p_MaximumFieldText:="2021-06-01"))
        Assert.True(l_Start.Validate("", l_Error, "2020-03-01", p_MaximumFieldText:="2020-06-01"))
    End Sub

    ' A linked minimum field that cannot be read still checks its own bounds afterwards.
    <Fact>
    Public Sub LinkedFieldKeepsItsOwnBoundsAfterAFailedRead()
        Dim ctx As New TestContext()
        Dim l_Error As String = ""
        Dim l_Low As New DisplayTextManager()
        l_Low.ConfigureDoubleField(ctx, "Low", TextManagerPercentSupport.DisallowPercent, 0.0, 10.0)
        Dim l_High As New DisplayTextManager()
        l_High.ConfigureDoubleField(ctx, "High", TextManagerPercentSupport.DisallowPercent, l_Low)
        ' Unattached, the linked field has no control to read, so no lower bound applies.
        Assert.True(l_High.Validate("", l_Error, "5"))
        Assert.False(l_Low.Validate("", l_Error, "50"))
        Assert.Equal("Low must not be greater than 10.", l_Error)
    End Sub

    ' The what-if settings dialog's threshold (0 to 1, both excluded, percents by default) is checked with "0%" as
    ' an inclusive minimum and "-1" as the absolute-value minimum; afterwards the field's own exclusive minimum holds
    ' again, and a minimum text that is no plain number sets no minimum.
    <Fact>
    Public Sub WhatIfAbsoluteValueMinimumHoldsForOneValidationOnly()
        Dim ctx As New TestContext()
        Dim l_Error As String = ""
        Using l_Edit As New PalTextEdit()
            l_Edit.Manager.ConfigureDoubleField(ctx, "Threshold", TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, True, True)
            l_Edit.Text = "0%"
            Assert.True(l_Edit.Manager.ValidateInteractive("", "0%", TextManagerComparisonCriteria.Greater, "-1", Nothing, True))
            Assert.False(l_Edit.Manager.Validate("", l_Error))
            Assert.Equal("Threshold must be greater than 0%.", l_Error)
            l_Edit.Text = "50%"
            Assert.True(l_Edit.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, "-10%", Nothing, True))
        End Using
    End Sub

    ' A refused infinity in a date field names the field by its default validation name, as the other messages do.
    <Fact>
    Public Sub RefusedInfinityInADateFieldNamesTheField()
        Dim ctx As New TestContext()
        Dim l_Error As String = ""
        Dim l_Start As New DisplayTextManager()
        l_Start.ConfigureDateField(ctx, "Start Date")
        Assert.False(l_Start.Validate("", l_Error, "-Infinity"))
        Assert.Equal("Start Date cannot be negative infinity.", l_Error)
    End Sub

End Class
