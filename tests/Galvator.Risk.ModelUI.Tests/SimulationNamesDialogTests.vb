Imports System.Reflection

''' <summary>The simulation names window's grid menu.</summary>
Public Class SimulationNamesDialogTests

    ' Delete rows picked on the empty new-item row keeps every stored name.
    <Fact>
    Public Sub DeleteOnTheNewItemRowKeepsTheNames()
        ' The dialog is built on a fresh Risk context, and Using disposes it, so its window and
        ' grid do not outlive the test.
        Using l_Dialog As New SimulationNamesDialog(NewRiskContext())
            ' The interface view gives the test the DialogConfiguration and the
            ' SetDialogState/GetDialogState pair that the controller works through.
            Dim l_State As MainUI.ISimulationNamesDialog = l_Dialog
            ' The grid's columns, as the window's controller defines them.
            l_State.DialogConfiguration.Fields = New RiskFieldInfoCollection(l_Dialog.Name, l_Dialog.Text)
            ' The columns are defined before SetDialogState so the names have a grid to load into.
            ' Index is fixed and cannot take focus, which leaves Name as the only editable column.
            l_State.DialogConfiguration.Fields.Add(New RiskFieldInfo("Index", "Sim#", -1) With {.IsFixed = True, .AllowFocus = False})
            l_State.DialogConfiguration.Fields.Add(New RiskFieldInfo("Name", "Name", -1) With {.AllowEdit = True})
            l_State.SetDialogState(New MainUI.SimulationNamesSettings({"Low", "Mid", "High"}, 1))
            l_Dialog.Show()
            ' Focusing the new-item row is the edge case here, because a delete there has no
            ' stored row under it.
            l_Dialog.DXGridViewSimNames.FocusedRowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle
            Assert.True(l_Dialog.DXGridViewSimNames.IsNewItemRow(l_Dialog.DXGridViewSimNames.FocusedRowHandle))
            ' DeleteRows is not public, so the test invokes it by reflection and passes the dialog
            ' itself as the sender.
            GetType(SimulationNamesDialog).GetMethod("DeleteRows", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(l_Dialog, {l_Dialog, EventArgs.Empty})
            Dim l_Back As New MainUI.SimulationNamesSettings(Nothing, 1)
            l_State.GetDialogState(l_Back)
            ' All three names coming back in their first order shows that no stored row was
            ' removed.
            Assert.Equal({"Low", "Mid", "High"}, l_Back.SimulationNames)
        End Using
    End Sub

End Class
