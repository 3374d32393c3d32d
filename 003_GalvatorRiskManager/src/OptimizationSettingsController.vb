' Drives the optimization settings dialog for the active workbook. DisplayDialog fills the view
' from the workbook's model when its hidden sheet exists, and otherwise from a new in-memory model
' with user defaults. On OK it writes the view's values into the workbook model, and Display then
' refreshes Excel. Reset and save-as-defaults requests build separate in-memory models, so neither
' one changes the workbook model.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

''' <summary>
''' Defines the control that handles the GUI side of an Optimization Settings Dialog. 
''' </summary>
''' <remarks></remarks>
Friend Class OptimizationSettingsController
    Inherits DialogController

    Private WithEvents m_View As IOptimizationSettingsDialog
    ''' <summary>
    ''' Holds the model shown in the view: either the workbook model or the in-memory defaults
    ''' model.
    ''' </summary>
    Private m_OptimizationModel As OptModel

    Public Sub New(p_Dialog As OptimizationSettingsDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Public Overloads Shared Function Display() As Boolean
        Using Dialog As New OptimizationSettingsDialog(g_Context())
            Dim Controller As New OptimizationSettingsController(Dialog)
            Dim isOK As Boolean = Controller.DisplayDialog()
            If isOK Then
                g_ExcelInterface.Update(False, True, False)
            End If
            Return isOK
        End Using
    End Function

    Public Overloads Function DisplayDialog() As Boolean

        Dim workbook As OptModelInWorkbook = g_Context().KnownWorkbooks.Item(g_Context().ExcelApplication.ActiveWorkbook).OptimizerModel
        If workbook.HiddenSheetExists Then
            m_OptimizationModel = workbook
        Else
            m_OptimizationModel = New OptModelInMemory(g_Context(),
                                                       g_Context().ExcelApplication.ActiveWorkbook,
                                                       True,
                                                       OptimizerDefaultsType.User)
        End If

        m_View.SetDialogState(m_OptimizationModel, False)

        If g_Context().DisplayModalDialog(Me) <> Windows.Forms.DialogResult.OK Then
            Return False
        End If

        ' The values go into the workbook model even when the view was filled from the in-memory
        ' model.
        m_View.GetDialogState(workbook)
        Return True
    End Function

    Private Sub ResetToDefaults(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_View.ResetToDefaults
        ' Refills the view from a freshly built user-defaults model. The workbook model stays
        ' unchanged until OK.
        Dim defaults As New OptModelInMemory(g_Context(), g_Context().ExcelApplication.ActiveWorkbook, True, OptimizerDefaultsType.User)
        m_View.SetDialogState(defaults, True)

    End Sub

    Private Sub SaveAsDefaults(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_View.SaveAsDefaults
        Dim newDefaults As New OptModelInMemory(g_Context(), g_Context().ExcelApplication.ActiveWorkbook, True, OptimizerDefaultsType.User)
        ' The current, unconfirmed dialog values are copied into a scratch model and saved as user
        ' defaults, whether or not the dialog is later confirmed.
        m_View.GetDialogState(newDefaults)
        newDefaults.SaveAsUserDefaults()

    End Sub

    Private Sub DefiningExcelUserFormula(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_View.DefineExcelFormula
        ' The arguments must be ExcelUserFormulaEventArgs, since CType throws InvalidCastException
        ' for any other type.
        CType(e, ExcelUserFormulaEventArgs).Invoke(g_Context().ExcelApplication.ActiveSheet)
    End Sub
End Class
