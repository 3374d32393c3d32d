' How WinFormsProductContext shows its messages.
Public Class WinFormsProductContextTests

    ' Shows a form's error and closes the box once it is up; gives the box's owner, or throws when no box showed.
    Private Shared Function ErrorBoxOwner(p_Context As TestContext, p_OwnerForm As Form, p_OtherForm As Form) As Form
        Dim l_Box As Form = Nothing
        Dim l_Owner As Form = Nothing
        Using l_Timer As New Timer() With {.Interval = 100}
            AddHandler l_Timer.Tick, Sub()
                                         l_Box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot p_OtherForm AndAlso f.Visible)
                                         If l_Box Is Nothing Then Return
                                         l_Timer.Stop()
                                         l_Owner = l_Box.Owner
                                         l_Box.Close()
                                     End Sub
            l_Timer.Start()
            p_Context.DisplayFormError(p_OwnerForm, "The value is not valid.")
        End Using
        Assert.NotNull(l_Box)
        Return l_Owner
    End Function

    <Fact>
    Public Sub AFormsErrorIsOwnedByThatForm()
        Dim ctx As New TestContext()
        Using l_Form As New Form() With {.Text = "Settings"}
            l_Form.Show()
            Assert.Same(l_Form, ErrorBoxOwner(ctx, l_Form, l_Form))
            ' With no form, the box shows on its own.
            Assert.Null(ErrorBoxOwner(ctx, Nothing, l_Form))
        End Using
    End Sub

End Class
