' Drives the optimization model dialog for the active workbook. DisplayDialog fills the view from
' the workbook's model when its hidden sheet exists, and otherwise from a new in-memory model
' built with user defaults. On OK it writes the edits into the workbook model, makes the goal cell
' a risk output, and refreshes cell coloring. Display then updates the Excel interface. View
' events close the dialog temporarily to show the range selector, the group settings dialog or the
' constraint dialog, and then report the outcome back to the view.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

''' <summary>
''' The Optimization Dialog controller. There is a single instance of this controller per dialog
''' object, under the condition that said dialog instance will be reused across multiple showings
''' of the dialog (a new instance of this controller will be created each time the dialog is invoked).
''' </summary>
''' <remarks></remarks>
Friend Class OptimizationModelDialogController
    Inherits DialogController

    Private WithEvents m_View As IOptimizationModelDialog

    Public Shared Function Display() As Boolean
        Using Dialog As New OptimizationModelDialog(g_Context())
            Dim controller As New OptimizationModelDialogController(Dialog)
            Dim isOk As Boolean = controller.DisplayDialog()
            ' Excel is refreshed only after a confirmed dialog, because DisplayDialog writes
            ' nothing back on cancel.
            If isOk Then
                g_ExcelInterface.Update(False, True, False)
            End If
            Return isOk
        End Using
    End Function

    Private Sub New(p_Dialog As OptimizationModelDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    Private Function DisplayDialog() As Boolean

        Dim theOptimizationModel As OptModel = Nothing
        ' The workbook-backed model is fetched even when the view is filled from somewhere else,
        ' because on OK the view's state is always written into this object.
        Dim workbook As OptModelInWorkbook = g_Context().KnownWorkbooks.Item(g_Context().ExcelApplication.ActiveWorkbook).OptimizerModel
        If workbook.HiddenSheetExists Then
            theOptimizationModel = workbook
        Else
            ' Without the hidden sheet, a new in-memory model with user defaults fills the view.
            ' It is only read from here and is never stored.
            theOptimizationModel = New OptModelInMemory(g_Context(),
                                                        g_Context().ExcelApplication.ActiveWorkbook,
                                                        True,
                                                        OptimizerDefaultsType.User)

        End If

        m_View.SetDialogState(theOptimizationModel)

        If g_Context().DisplayModalDialog(Me) <> Windows.Forms.DialogResult.OK Then
            Return False
        End If

        m_View.GetDialogState(workbook)

        ' The goal cell must be a risk output. If it is not one yet, it is converted and the color
        ' manager is told, so its highlighting matches the cell's new state.
        If Not FunctionUtilities.CellContainsRiskOutput(g_Context(), workbook.Goal.CellToOptimize) Then
            FunctionUtilities.TurnCellIntoRiskOutput(g_Context(), workbook.Goal.CellToOptimize)
            g_ExcelInterface.ColorCellsManager.HandleWorksheetChange(workbook.Goal.CellToOptimize)
        End If

        ' Recoloring runs after GetDialogState, so it reflects the edited adjustable groups and
        ' the new model definition.
        OptUtilsGeneral.HandleAdjustableCellColoring(workbook)
        g_ExcelInterface.ColorCellsManager.RISKOptimizerModelDefinitionChanged(workbook.ExcelWorkbook)

        Return True
    End Function

    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    Private Sub m_View_DisplayGroupSettingsDialog(p_GroupSettings As OptAdjustableCellGroup) Handles m_View.DisplayGroupSettingsDialog
        ' The lambda runs while this dialog is temporarily closed. The view receives True when the
        ' group dialog did not return OK.
        CloseTemporarily(Sub()
                             Dim groupSettingsError As Boolean = Not OptimizationGroupSettingsDialogController.Display(p_GroupSettings)
                             m_View.GroupSettingsDialogClosed(groupSettingsError)
                         End Sub)
    End Sub

    Private Sub m_View_AddAdjustableGroup() Handles m_View.AddAdjustableGroup
        CloseTemporarily(AddressOf AddAdjustableGroup)
    End Sub

    Private Sub AddAdjustableGroup()
        ' The user selects the first range of the new group. Cancelling yields Nothing, and then
        ' nothing is added.
        Dim groupRange As Microsoft.Office.Interop.Excel.Range = XLRange.QueryUser(g_Context().ExcelApplication,
                                                                                   Localizer.Message("SelectFirstRangeInGroup"),
                                                                                   g_Context().ProductName,
                                                                                   "",
                                                                                   False,
                                                                                   AddressOf GroupRangeSelectorValidator)


        If groupRange IsNot Nothing Then
            ' A new in-memory group is created only for editing. The view receives it with the
            ' range only if the settings dialog returns OK.
            Dim groupSettings As New OptAdjustableCellGroupInMemory(Nothing, -1)
            If OptimizationGroupSettingsDialogController.Display(groupSettings) Then
                m_View.AdjustableGroupAdded(groupSettings, groupRange)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rejects any selection outside the active workbook by showing a localized message and
    ''' returning False.
    ''' </summary>
    Private Function GroupRangeSelectorValidator(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean

        If Not XLRange.IsInWorkbook(p_Range, g_Context().ExcelApplication.ActiveWorkbook) Then
            g_Context().DisplayAppMessage(Localizer.Message("RangeMustBeInActiveWorkbook"))
            Return False
        End If

        Return True

    End Function


    Private Sub DisplayConstraintsDialog(p_Constraint As OptConstraint, p_IsEfficientFrontierModel As Boolean) Handles m_View.DisplayConstraintsDialog
        CloseTemporarily(Sub()
                             ' Same pattern as the group dialog: the view is told True when the
                             ' constraint dialog did not return OK.
                             Dim coneError As Boolean = Not OptimizationConstraintDialogController.Display(p_Constraint, p_IsEfficientFrontierModel)
                             m_View.ConstraintsDialogClosed(coneError)
                         End Sub)
    End Sub

End Class
