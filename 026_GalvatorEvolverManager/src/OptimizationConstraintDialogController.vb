Imports Galvator.DT
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports System.Windows.Forms
Imports Galvator.Evolver.MainUI

''' <summary>
''' Controls the Optimization Constraint Dialog box functionality.
''' </summary>
Friend Class OptimizationConstraintDialogController
    Inherits DialogController
#Region "Public Shared Methods"
    ''' <summary>
    ''' Displays the Constraint Dialog box.
    ''' </summary>        
    ''' <param name="p_Constraint">Constraint to modify.</param>
    ''' <param name="p_IsEfficientFrontierModel">True if the model is an efficient frontier model.</param>
    ''' <returns>True if dialog result was OK and if constraint was modified by the user.</returns>
    Public Shared Function Display(ByVal p_Constraint As Evolver.Main.OptConstraint, _
                                   ByVal p_IsEfficientFrontierModel As Boolean) As Boolean
        ' The efficient frontier flag goes to the dialog constructor, before the constraint
        ' state is loaded.
        Using dialog As New Evolver.ModelUI.OptimizationConstraintDialog(g_Context, p_IsEfficientFrontierModel)
            Dim controller As New OptimizationConstraintDialogController(dialog)
            Dim somethingChanged As Boolean = controller.DisplayDialog(p_Constraint)
            Return somethingChanged
        End Using
    End Function
#End Region
#Region "IDialogController"


#End Region
#Region "View"
    ''' <summary>
    ''' Held through the interface. The Handles clauses below receive its events while the modal
    ''' dialog is open.
    ''' </summary>
    Private WithEvents m_View As IOptimizationConstraintDialog
#End Region
#Region "Constructor"
    Public Sub New(ByVal p_Dialog As Evolver.ModelUI.OptimizationConstraintDialog)
        MyBase.New(p_Dialog)
        Me.m_View = p_Dialog
    End Sub

#End Region
#Region "Public Methods"
    Public Function DisplayDialog(ByVal p_Constraint As Evolver.Main.OptConstraint) As Boolean
        ' initialize the dialog
        m_View.SetDialogState(p_Constraint)

        ' display the dialog and check the result (return value);
        ' this method invokes the event handlers that get dialog
        ' events while the dialog is active
        Dim dialogResult As DialogResult = g_Context.DisplayModalDialog(Me, Nothing, Nothing)
        If dialogResult = DialogResult.OK Then
            ' user has accepted the constraint options dialog: update the constraint
            m_View.GetDialogState(p_Constraint)
            Return True
        End If

        ' dialog was cancelled; return false
        Return False
    End Function
#End Region
#Region "Private Methods"
    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) _
    Handles m_View.DisplayExcelRangeSelector
        ' Range selection is handled by the base class, which hides this dialog while the
        ' range is picked.
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    Private Sub DisplayExcelFunctionDefinition(ByVal p_Args As ExcelUserFormulaEventArgs) _
    Handles m_View.DisplayExcelFunctionDefinition
        'The function definition dialog cannot be shown while another modal dialog is visible,
        'so close the optimization constraint dialog temporarily
        CloseTemporarily(Sub()
                             ' Errors from the function definition are reported through the
                             ' view instead of propagating out of CloseTemporarily.
                             Try
                                 p_Args.Invoke(Nothing)
                             Catch ex As Exception
                                 m_View.DisplayExcelFunctionDefinitionError(ex)
                             End Try
                         End Sub)
    End Sub

    Private Sub DisplayAdvancedOptions(ByVal p_Constraint As Evolver.Main.OptConstraint, _
                                      ByVal p_EfficientFrontierConstraint As Boolean) _
    Handles m_View.DisplayAdvancedOptionsDialog
        ' Display returns True only on OK, so any other result counts as cancelled. This
        ' dialog is passed as the parent of the advanced options dialog.
        Dim cancelled As Boolean = Not OptimizationConstraintAdvancedOptionsDialogController.Display(p_Constraint, _
                                                                                                     m_View, _
                                                                                                     p_EfficientFrontierConstraint)
        m_View.AdvancedOptionsClosed(cancelled)
    End Sub

    Private Sub DisplayTableValues(ByVal p_Values As List(Of Double)) _
    Handles m_View.DisplayTableOfValuesDialog

        ' A copy is edited so p_Values stays intact. Example: [1, 2] edited to [1, 2, 3] and
        ' then cancelled leaves p_Values as [1, 2]. The view receives both the flag and the
        ' edited list.
        Dim newValues As New List(Of Double)(p_Values)
        Dim cancelled As Boolean = Not OptimizationConstraintTableValuesDialogController.Display(newValues,
                                                                                                 m_View)
        m_View.TableOfValuesClosed(cancelled, newValues)
    End Sub

#End Region
End Class
