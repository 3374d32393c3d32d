' Edits a list of numeric values for an optimization constraint, shown modally over the constraint
' dialog. The list is loaded into the view, filled back on OK only, and the return value says
' whether OK was chosen. OptimizationConstraintDialogController passes in a copy, so its own list
' is only changed by its view after this returns. Range selection requests are passed to the base
' controller.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports System.Windows.Forms
Imports System.Collections.Generic

Friend Class OptimizationConstraintTableValuesDialogController
    Inherits DialogController

    Private WithEvents m_View As OptimizationConstraintTableValuesDialog

    ''' <summary>
    ''' Creates a new instance of this controller and displays it modally.
    ''' </summary>
    Public Shared Function Display(ByVal p_Values As List(Of Double), ByVal p_ParentDialog As OptimizationConstraintDialog) As Boolean
        Using view As New OptimizationConstraintTableValuesDialog(g_Context)
            Dim controller As New OptimizationConstraintTableValuesDialogController(view)
            Return controller.DisplayDialog(p_Values, p_ParentDialog)
        End Using
    End Function

    ''' <summary>
    ''' Constructor - clients should call the static Display() method to create
    ''' and display a new instance.
    ''' </summary>
    Public Sub New(ByVal p_Dialog As OptimizationConstraintTableValuesDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Public Function DisplayDialog(ByVal p_Values As List(Of Double), ByVal p_ParentDialog As OptimizationConstraintDialog) As Boolean
        m_View.SetDialogState(p_Values)

        ' Any result other than OK returns False, and the list is not touched by GetDialogState.
        If DirectCast(g_Context, AddinContext).DisplayModalDialog(Me, p_ParentDialog, Nothing) <> DialogResult.OK Then
            Return False
        End If

        ' Because p_Values is passed ByVal, the results reach the caller only through changes made
        ' to this same list object.
        m_View.GetDialogState(p_Values)
        Return True
    End Function

    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        MyBase.CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub
End Class
