Imports Microsoft.Win32

' The rules the update check rests on.
Public Class SoftwareUpdateRuleTests

    ''' <summary>
    ''' Registry.SetValue creates this key under the current user's hive if it is absent, so each
    ''' Postponed call can write there before reading back.
    ''' </summary>
    Private Const KEY As String = "HKEY_CURRENT_USER\Software\Galvator\CoreUITests"

    ''' <summary>
    ''' Writes p_Value as the postpone value, then returns IsPostponed's answer for that same key
    ''' and value name.
    ''' </summary>
    Private Shared Function Postponed(p_Value As String) As Boolean
        Registry.SetValue(KEY, SoftwareUpdateUtil.POSTPONE_REGISTRY_KEY, p_Value)
        Return SoftwareUpdateUtil.IsPostponed(KEY, SoftwareUpdateUtil.POSTPONE_REGISTRY_KEY)
    End Function

    <Fact>
    Public Sub PostponeHoldsOnlyWhileTheStoredDateIsAWholeDayAhead()
        ' A date DAYS_TO_POSTPONE days ahead, as an invariant OLE Automation number with text
        ' after a bar, postpones; twelve hours ahead, three days past and an empty value do not.
        Assert.True(Postponed(Now.AddDays(SoftwareUpdateUtil.DAYS_TO_POSTPONE).ToOADate().ToString(Globalization.CultureInfo.InvariantCulture) & "|x"))
        Assert.False(Postponed(Now.AddHours(12).ToOADate().ToString(Globalization.CultureInfo.InvariantCulture)))
        Assert.False(Postponed(Now.AddDays(-3).ToOADate().ToString(Globalization.CultureInfo.InvariantCulture)))
        Assert.False(Postponed(""))
    End Sub

    <Fact>
    Public Sub UnreadablePostponeDateIsClearedAndDoesNotPostpone()
        ' A value that reads as no date is rejected and is found reset to the empty string
        ' afterwards.
        Assert.False(Postponed("not a date"))
        Assert.Equal("", Registry.GetValue(KEY, SoftwareUpdateUtil.POSTPONE_REGISTRY_KEY, Nothing))
    End Sub

End Class
