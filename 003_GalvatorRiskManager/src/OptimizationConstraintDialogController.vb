' Edits one optimization constraint in a modal dialog that has no parent form. It returns True and
' writes the changes back into the constraint only on OK. While the dialog is open, the view can
' request a range selector, a function definition, the advanced options dialog or the table of
' values dialog. After each child dialog closes, the view is told whether the user cancelled, so
' it can update its own state.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Optimization
Imports Galvator.Risk.ModelUI
Imports System.Windows.Forms
Imports System.Collections.Generic

''' <summary>
''' Controller for the OptimizationConstraintDialog
''' </summary>
Friend Class OptimizationConstraintDialogController
    Inherits DialogController

    Private WithEvents m_View As IOptimizationConstraintDialog

    ''' <summary>
    ''' Creates a new instance of this controller and displays it modally.
    ''' </summary>
    Public Shared Function Display(ByVal p_Constraint As OptConstraint, ByVal p_IsEfficientFrontierModel As Boolean) As Boolean
        Using view As New OptimizationConstraintDialog(g_Context, p_IsEfficientFrontierModel)
            Dim controller As New OptimizationConstraintDialogController(view)
            Return controller.DisplayDialog(p_Constraint)
        End Using
    End Function

    ''' <summary>
    ''' Constructor - clients should call the static Display() method to create
    ''' and display a new instance.
    ''' </summary>
    Public Sub New(ByVal p_Dialog As OptimizationConstraintDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Public Function DisplayDialog(ByVal p_Constraint As OptConstraint) As Boolean
        m_View.SetDialogState(p_Constraint)

        ' Passing Nothing as the parent leaves the owner choice to DisplayModalDialog. Any non-OK
        ' result returns False and leaves the constraint untouched by GetDialogState.
        If DirectCast(g_Context, AddinContext).DisplayModalDialog(Me, Nothing, Nothing) <> DialogResult.OK Then Return False

        m_View.GetDialogState(p_Constraint)
        Return True
    End Function

    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        MyBase.CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub
    Private Sub DisplayExcelFunctionDefinition(ByVal p_Args As ExcelUserFormulaEventArgs) Handles m_View.DisplayExcelFunctionDefinition
        CloseTemporarily(Sub() p_Args.Invoke(Nothing))
    End Sub
    Private Sub DisplayAdvancedOptions(ByVal p_Constraint As OptConstraint, ByVal p_EfficientFrontierConstraint As Boolean) Handles m_View.DisplayAdvancedOptionsDialog
        ' The child dialog needs the concrete form as its parent. The cast holds because the
        ' constructor only ever assigns an OptimizationConstraintDialog to m_View.
        Dim userCancelled As Boolean = Not OptimizationConstraintAdvancedOptionsDialogController.Display(p_Constraint, DirectCast(m_View, OptimizationConstraintDialog), p_EfficientFrontierConstraint)
        m_View.AdvancedOptionsClosed(userCancelled)
    End Sub
    Private Sub DisplayTableValues(ByVal p_Values As List(Of Double)) Handles m_View.DisplayTableOfValuesDialog
        ' The table dialog edits a copy, and the copy goes back through TableOfValuesClosed.
        ' p_Values itself is never changed here, and the view decides what to keep.
        Dim values = New List(Of Double)(p_Values)
        Dim userCancelled As Boolean = Not OptimizationConstraintTableValuesDialogController.Display(values, DirectCast(m_View, OptimizationConstraintDialog))
        m_View.TableOfValuesClosed(userCancelled, values)
    End Sub
End Class
