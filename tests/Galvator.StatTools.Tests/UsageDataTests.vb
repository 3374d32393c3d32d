Imports Galvator.StatTools.Main

''' <summary>The usage-data question the add-ins ask (behind the licence check: a checked-out licence is attached).</summary>
Public Class UsageDataTests

    <Fact>
    Public Sub UsageDataQuestionShowsEnglishText()
        Dim l_Library = StartTests.Started()
        AddinTestLicense.Attach(g_Context, ProductEdition.Professional)
        Dim l_Messages As New List(Of String)
        ' The question is a message box; under Mono its text is the box form's msgbox_text.
        Using l_Answer As New Timer With {.Interval = 200}
            AddHandler l_Answer.Tick, Sub()
                                          For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                              l_Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)))
                                              f.Close()
                                          Next
                                      End Sub
            l_Answer.Start()
            l_Library.DisplayTelemetryDialog()
        End Using
        Assert.Contains(l_Messages, Function(m) m IsNot Nothing AndAlso m.StartsWith("StatTools can send anonymous usage data"))
        Assert.DoesNotContain(l_Messages, Function(m) m Is Nothing OrElse Text.RegularExpressions.Regex.IsMatch(m, "<[\w\.]+>"))
    End Sub

End Class
