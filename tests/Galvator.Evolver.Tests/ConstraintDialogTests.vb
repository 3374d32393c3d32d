Imports System.Reflection
Imports Microsoft.Office.Interop
Imports Galvator.Evolver.ModelUI

''' <summary>
''' Drives the constraint dialogs through their MainUI state interfaces. Each test pushes a
''' constraint, a model or a list of values in with SetDialogState, works the dialog's buttons or
''' handlers, and then reads the outcome back through GetDialogState or from the model. Every dialog
''' is built on a fresh context from NewContext and disposed at the end of its Using block. The
''' table-values tests reach the private grid view and its handlers by reflection on their names, so
''' renaming those members breaks these tests.
''' </summary>
Public Class ConstraintDialogTests

    <Fact>
    Public Sub TwoSidedConstraintComesBackFromTheDialogAsEntered()
        Dim l_Context = NewContext()
        Dim l_Workbook = NewUserWorkbook(l_Context)
        Dim l_Model As New OptModelInMemory(l_Context, l_Workbook, True)
        ' Only AddNewConstraint is called here, not Constraints.Add, so this constraint serves
        ' purely as a carrier for the dialog's input.
        Dim l_Constraint = CType(l_Model.Constraints, OptConstraintsInMemory).AddNewConstraint()
        l_Constraint.SimpleEntry_ConstrainedRange = CType(l_Workbook.Worksheets(1), Excel.Worksheet).Range("A1")
        ' The left side is inclusive and the right side strict, giving 0 <= A1 < 10, so a swapped
        ' or merged operator would show in the asserts.
        l_Constraint.SimpleEntry_LeftOperator = OptimizerConstraintOperator.LessOrEqual
        l_Constraint.SimpleEntry_LeftValueOrRange_Set(0.0)
        l_Constraint.SimpleEntry_RightOperator = OptimizerConstraintOperator.Less
        l_Constraint.SimpleEntry_RightValueOrRange_Set(10.0)
        Using l_Dialog As New OptimizationConstraintDialog(l_Context, False)
            Dim l_State As MainUI.IOptimizationConstraintDialog = l_Dialog
            ' The state methods are called through the MainUI interface, the same way the main UI
            ' drives the dialog.
            l_State.SetDialogState(l_Constraint)
            ' A second, fresh constraint receives the state, so every asserted field must come
            ' from the dialog's controls and not from the original object.
            Dim l_Back = CType(l_Model.Constraints, OptConstraintsInMemory).AddNewConstraint()
            l_State.GetDialogState(l_Back)
            ' EntryMode is set on neither constraint, so this pins that a simple two-sided entry
            ' comes back in Simple mode.
            Assert.Equal(OptimizerConstraintEntryMode.Simple, l_Back.EntryMode)
            Assert.Equal(OptimizerConstraintOperator.LessOrEqual, l_Back.SimpleEntry_LeftOperator)
            Assert.Equal(0.0, l_Back.SimpleEntry_LeftValue)
            Assert.Equal(OptimizerConstraintOperator.Less, l_Back.SimpleEntry_RightOperator)
            Assert.Equal(10.0, l_Back.SimpleEntry_RightValue)
            ' Range.Address gives the absolute form, so A1 reads back as $A$1.
            Assert.Equal("$A$1", l_Back.SimpleEntry_ConstrainedRange.Address)
        End Using
    End Sub

    <Fact>
    Public Sub ConstraintWhoseDialogWasCancelledIsNotAddedByALaterConfirm()
        Dim l_Context = NewContext()
        ' The model dialog reads the licence's edition, so a Professional test licence is attached
        ' before the dialog is built.
        AddinTestLicense.Attach(l_Context, ProductEdition.Professional)
        Dim l_Workbook = NewUserWorkbook(l_Context)
        Dim l_Model As New OptModelInMemory(l_Context, l_Workbook, True)
        Using l_Dialog As New OptimizationModelDialog(l_Context)
            Dim l_State As MainUI.IOptimizationModelDialog = l_Dialog
            l_State.SetDialogState(l_Model)
            ' Show returns at once, unlike ShowDialog, so the test can click the button and call
            ' the state methods itself.
            l_Dialog.Show()
            l_Dialog.DXButtonAddConstraint.PerformClick()
            ' True reports the new constraint's dialog as cancelled, and the False that follows
            ' reports a confirm.
            l_State.ConstraintsDialogClosed(True)
            ' The dialog of a constraint already in the model is then confirmed.
            l_State.ConstraintsDialogClosed(False)
            ' A count of 1 would mean the cancelled new constraint was added to the model by the
            ' later, unrelated confirm.
            Assert.Equal(0, l_Model.Constraints.Count)
        End Using
    End Sub

    ' Delete rows from the grid menu goes down to two table values, the least the dialog accepts.
    <Fact>
    Public Sub DeleteRowsTakesThreeTableValuesDownToTwo()
        Using l_Dialog As New OptimizationConstraintTableValuesDialog(NewContext())
            Dim l_State As MainUI.IOptimizationConstraintTableValuesDialog = l_Dialog
            l_State.SetDialogState(New List(Of Double) From {1.0, 2.0, 3.0})
            l_Dialog.Show()
            ' DeleteRows is a private handler with the usual (sender, EventArgs) signature, so it
            ' is invoked by reflection with the dialog as sender.
            Dim l_DeleteRows = GetType(OptimizationConstraintTableValuesDialog).GetMethod("DeleteRows", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim l_Grid = CType(GetType(OptimizationConstraintTableValuesDialog).GetProperty("DXGridViewTableValues", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(l_Dialog), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Focusing row 0 makes the first delete remove 1.0, which leaves {2.0, 3.0}.
            l_Grid.FocusedRowHandle = 0
            l_DeleteRows.Invoke(l_Dialog, {l_Dialog, EventArgs.Empty})
            ' On the new-item row, the last value goes, but not below two.
            l_Grid.FocusedRowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle
            l_DeleteRows.Invoke(l_Dialog, {l_Dialog, EventArgs.Empty})
            Dim l_Back As List(Of Double) = Nothing
            l_State.GetDialogState(l_Back)
            ' Traced: {1, 2, 3} loses row 0 to give {2, 3}; the second delete is refused at the
            ' two-value minimum, so {2, 3} remains.
            Assert.Equal({2.0, 3.0}, l_Back)
        End Using
    End Sub

    ' A full table of fifty values can be made smaller from the grid menu: its delete and clear items stay enabled.
    <Fact>
    Public Sub FullTableOfFiftyValuesCanBeMadeSmallerFromTheGridMenu()
        Using l_Dialog As New OptimizationConstraintTableValuesDialog(NewContext())
            Dim l_State As MainUI.IOptimizationConstraintTableValuesDialog = l_Dialog
            ' Values 1.0 to 50.0 fill the table to its fifty-value limit.
            l_State.SetDialogState(Enumerable.Range(1, 50).Select(Function(i) CDbl(i)).ToList())
            l_Dialog.Show()
            Dim l_Grid = CType(GetType(OptimizationConstraintTableValuesDialog).GetProperty("DXGridViewTableValues", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(l_Dialog), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Only the last row is focused and selected; it holds 50.0.
            l_Grid.FocusedRowHandle = 49
            l_Grid.ClearSelection()
            l_Grid.SelectRow(49)
            ' The menu arguments are built by hand with an empty GridViewMenu, no hit info and an
            ' empty point, so the handler must fill in the items itself.
            Dim l_Args As New DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs(DevExpress.XtraGrid.Views.Grid.GridMenuType.Row, New DevExpress.XtraGrid.Views.Grid.GridViewMenu(l_Grid), Nothing, Drawing.Point.Empty)
            GetType(OptimizationConstraintTableValuesDialog).GetMethod("DXGridViewTableValues_PopupMenuShowing", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(l_Dialog, {l_Grid, l_Args})
            Dim l_Items = l_Args.Menu.Items
            ' Add and insert, then delete and clear.
            Assert.False(l_Items(0).Enabled)
            Assert.False(l_Items(1).Enabled)
            Assert.True(l_Items(2).Enabled)
            Assert.True(l_Items(3).Enabled)
            ' Clicking the delete item removes the selected row.
            l_Items(2).GenerateClickEvent()
            Dim l_Back As List(Of Double) = Nothing
            l_State.GetDialogState(l_Back)
            Assert.Equal(49, l_Back.Count)
            ' 49 values remain, and the last is 49.0, so it was the selected value 50.0 that went.
            Assert.Equal(49.0, l_Back.Last())
        End Using
    End Sub

End Class
