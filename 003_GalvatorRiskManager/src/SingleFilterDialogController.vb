Option Explicit On
Option Strict On

Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Controller for the dialog that edits the filter of one simulated result. It can switch to the
''' all-filters dialog.
''' </summary>
Friend Class SingleFilterDialogController
    Inherits DialogController

#Region "Shared Methods"

    ''' <summary>
    ''' Display the dialog that allows the user to add or edit simulation filters.
    ''' </summary>
    ''' <param name="p_Parent"></param>
    Public Shared Function Display(p_SimResult As Main.SimulatedResult,
                                   Optional p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
        Using l_Form As New ResultsUI.SingleFilterDialog(Globals.g_Context)
            Dim l_Dialog As New SingleFilterDialogController(l_Form)
            Dim l_Result = l_Dialog.DisplayDialog(p_SimResult, p_Parent)
            If l_Result Then
                ' Telemetry is recorded only when the dialog is accepted with OK.
                Globals.g_Context.Telemetry.RecordEvent_Filters_AddEditSingle()
            End If

            Return l_Result
        End Using
    End Function

#End Region

#Region "Private Constructor"
    ''' <summary>
    ''' The private constructor so that the only way to create a new FilterDialogController is to show
    ''' the dialog, ensuring it gets disposed properly.
    ''' </summary>
    ''' <param name="p_Form">View instance.</param>
    Private Sub New(p_Form As ResultsUI.SingleFilterDialog)

        MyBase.New(p_Form)

        Me.m_View = p_Form

    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Display the dialog that allows the user to edit single simulation filters.
    ''' </summary>
    ''' <param name="p_SimResult">The simulated result whose filter(s) are to be
    ''' manipulated from within the dialog.</param>
    ''' <param name="p_Parent">The parent form.</param>
    ''' <returns>
    ''' <c>True</c> if the dialog was accepted with OK, <c>False</c> otherwise.
    ''' </returns>
    Private Function DisplayDialog(p_SimResult As Main.SimulatedResult,
                                   p_Parent As Windows.Forms.Form) As Boolean

        ' Save for DisplayAllFiltersDialog button.
        Me.m_Parent = p_Parent

        Me.m_View.SetDialogState(p_SimResult)

        If Globals.g_Context.DisplayModalDialog(Me,
                                                p_Parent) <> System.Windows.Forms.DialogResult.OK Then
            Return False
        End If

        ' The filter is written into p_SimResult only after OK. Cancel leaves the result
        ' unchanged.
        Me.m_View.GetDialogState(p_SimResult)

        ' The cleanup is skipped when g_SRAMain is Nothing. It runs before the workbook update.
        Globals.g_SRAMain?.CleanupGanttSimulationData()
        Globals.g_ExcelInterface.Update(True, True)

        Return True
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Closing with Cancel makes DisplayDialog return False, so nothing from this dialog is
    ''' applied. The all-filters dialog then opens under the same parent.
    ''' </summary>
    Public Sub DisplayAllFiltersDialog() Handles m_View.DisplayAllFiltersDialog
        Me.Form.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Form.Close()
        AllFiltersDialogController.Display(Me.m_Parent)
        Exit Sub

    End Sub
#End Region

#Region "Fields"
    ''' <summary>
    ''' Set in DisplayDialog. It stays Nothing when no parent form was given.
    ''' </summary>
    Private m_Parent As Windows.Forms.Form

#End Region

#Region "Properties"

    Private WithEvents m_View As Galvator.Risk.MainUI.ISingleFilterDialog
#End Region


End Class
