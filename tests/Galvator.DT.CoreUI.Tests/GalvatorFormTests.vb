
' What GalvatorForm does to the controls of a form it is the base of.
Public Class GalvatorFormTests

    Private Class KeyedForm
        Inherits GalvatorForm
        Public Sub ApplyKeys()
            ApplyAcceleratorKeys(Me)
        End Sub
    End Class

    ' Applying accelerator keys passes over a hidden panel, which still lays out its docked child afterwards.
    <Fact>
    Public Sub HiddenPanelStillLaysOutAfterAcceleratorKeys()
        Using l_Form As New KeyedForm()
            Dim l_Hidden As New Panel() With {.Visible = False, .Size = New Drawing.Size(100, 50)}
            Dim l_Child As New Panel() With {.Dock = DockStyle.Fill}
            l_Hidden.Controls.Add(l_Child)
            l_Form.Controls.Add(l_Hidden)
            l_Form.Show()
            l_Form.ApplyKeys()
            l_Hidden.Size = New Drawing.Size(200, 120)
            Assert.Equal(New Drawing.Size(200, 120), l_Child.Size)
            l_Form.Close()
        End Using
    End Sub

End Class
