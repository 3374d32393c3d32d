Imports Galvator.DT
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports System.Windows.Forms

''' <summary>
''' Controls the Constraint Advanced Options Dialog Box functionality.
''' </summary>
Friend Class OptimizationConstraintAdvancedOptionsDialogController
    Inherits DialogController
#Region "Public Shared Methods"
    ''' <summary>
    ''' Displays the Constraint Advanced Options Dialog box.
    ''' </summary>
    ''' <returns>True if dialog result was OK and if constraint was modified by the user.</returns>
    Public Shared Function Display(ByVal p_Constraint As Evolver.Main.OptConstraint, _
                                   ByVal p_ParentDialog As Evolver.ModelUI.OptimizationConstraintDialog, _
                                   ByVal p_EfficientFrontierConstraint As Boolean) As Boolean
        ' The efficient frontier flag goes to the dialog constructor, so it is fixed before
        ' SetDialogState runs.
        Using dialog As New Evolver.ModelUI.OptimizationConstraintAdvancedOptionsDialog(g_Context, p_EfficientFrontierConstraint)
            Dim controller As New OptimizationConstraintAdvancedOptionsDialogController(dialog)
            Dim somethingChanged As Boolean = controller.DisplayDialog(p_Constraint, _
                                                                       p_ParentDialog)
            ' True whenever the user accepted with OK. The constraint has then already been
            ' edited in place.
            Return somethingChanged
        End Using
    End Function
#End Region
#Region "IDialogController"


#End Region
#Region "View"
    Private WithEvents m_View As Evolver.ModelUI.OptimizationConstraintAdvancedOptionsDialog
#End Region
#Region "Constructor"
    Public Sub New(ByVal p_Dialog As Evolver.ModelUI.OptimizationConstraintAdvancedOptionsDialog)
        MyBase.New(p_Dialog)
        Me.m_View = p_Dialog
    End Sub
#End Region
#Region "Private Methods"
    Private Function DisplayDialog(ByVal p_Constraint As Evolver.Main.OptConstraint, _
                                  ByVal p_ParentDialog As Evolver.ModelUI.OptimizationConstraintDialog) As Boolean
        ' initialize the dialog
        m_View.SetDialogState(p_Constraint)

        ' display the dialog and check the result (return value);
        ' this method invokes the event handlers that get dialog
        ' events while the dialog is active
        Dim dialogResult As DialogResult = g_Context.DisplayModalDialog(Me, p_ParentDialog, Nothing)
        If dialogResult = DialogResult.OK Then
            ' user has accepted the constraint options dialog: update the constraint 
            m_View.GetDialogState(p_Constraint)
            Return True
        End If

        ' dialog was cancelled; return false
        Return False
    End Function

    Private Sub DisplayExcelFunctionDefinition(ByVal p_Args As ExcelUserFormulaEventArgs) _
    Handles m_View.DisplayExcelFunctionSelector
        'The function definition dialog cannot be shown while another modal dialog is visible,
        'so close the optimization constraint advanced options dialog temporarily
        CloseTemporarily(Sub() p_Args.Invoke(Nothing))
    End Sub
#End Region
End Class
