' Edits the advanced options of one optimization constraint, shown modally over the constraint
' dialog. Display builds the view with the efficient-frontier flag and loads the constraint into
' it. On OK it writes the changes back into the same object and returns True, while any other
' result returns False without calling GetDialogState. Function definition requests close the
' dialog temporarily while the callback runs.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Optimization
Imports Galvator.Risk.ModelUI
Imports System.Windows.Forms

''' <summary>
''' Controller for the OptimizationConstraintAdvancedOptionsDialog
''' </summary>
Friend Class OptimizationConstraintAdvancedOptionsDialogController
    Inherits DialogController

    Private WithEvents m_View As OptimizationConstraintAdvancedOptionsDialog

    ''' <summary>
    ''' Creates a new instance of this controller and displays it modally.
    ''' </summary>
    Public Shared Function Display(ByVal p_Constraint As OptConstraint, ByVal p_ParentDialog As OptimizationConstraintDialog, ByVal p_EfficientFrontierConstraint As Boolean) As Boolean
        Using view As New OptimizationConstraintAdvancedOptionsDialog(g_Context, p_EfficientFrontierConstraint)
            Dim controller As New OptimizationConstraintAdvancedOptionsDialogController(view)
            Return controller.DisplayDialog(p_Constraint, p_ParentDialog)
        End Using
    End Function

    ''' <summary>
    ''' Constructor - clients should call the static Display() method to create
    ''' and display a new instance.
    ''' </summary>
    Public Sub New(ByVal p_Dialog As OptimizationConstraintAdvancedOptionsDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Private Function DisplayDialog(ByVal p_Constraint As OptConstraint, ByVal p_ParentDialog As OptimizationConstraintDialog) As Boolean
        m_View.SetDialogState(p_Constraint)

        ' Any result other than OK counts as a cancel here, whereas the sensitivity dialogs throw
        ' on unexpected results.
        If DirectCast(g_Context, AddinContext).DisplayModalDialog(Me, p_ParentDialog, Nothing) <> DialogResult.OK Then Return False

        m_View.GetDialogState(p_Constraint)
        Return True
    End Function

    Private Sub DisplayExcelFunctionDefinition(ByVal p_Args As ExcelUserFormulaEventArgs) Handles m_View.DisplayExcelFunctionSelector
        ' CloseTemporarily runs the callback while this dialog is closed, and the callback
        ' receives Nothing.
        CloseTemporarily(Sub() p_Args.Invoke(Nothing))
    End Sub
End Class
