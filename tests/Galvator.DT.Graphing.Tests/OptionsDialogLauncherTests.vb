''' <summary>
''' Checks that the options dialog a graph shows is disposed once it closes. A graph is hosted in a
''' shown form, and a 300 ms timer finds the open OptionsDialog, keeps a reference to it and cancels
''' it. After ShowOptionsDialog returns Cancel, the kept form must report IsDisposed.
''' </summary>
Public Class OptionsDialogLauncherTests

    <Fact>
    Public Sub OptionsDialogIsDisposedOnceClosed()
        Using g As Graph = NormalGraph(), form As New Form With {.Size = New Size(700, 500)}, control As New GraphControl With {.Dock = DockStyle.Fill}
            form.Controls.Add(control)
            control.Graph = g
            form.Show()
            Application.DoEvents()
            Dim shown As Form = Nothing
            Using closer As New Timer With {.Interval = 300}
                AddHandler closer.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                            If f.GetType().Name = "OptionsDialog" Then
                                closer.Stop()
                                ' The reference outlives the dialog, so its disposed state can be
                                ' checked after ShowOptionsDialog returns.
                                shown = f
                                f.DialogResult = DialogResult.Cancel
                            End If
                        Next
                    End Sub
                closer.Start()
                Assert.Equal(DialogResult.Cancel, g.ShowOptionsDialog())
            End Using
            Assert.NotNull(shown)
            Assert.True(shown.IsDisposed, "the closed options dialog keeps its window and controls")
        End Using
    End Sub

End Class
