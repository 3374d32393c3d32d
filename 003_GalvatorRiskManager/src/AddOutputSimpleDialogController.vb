' Shows a compact dialog for defining a simulation output on a worksheet cell, then applies the
' user's choice to that cell. The shared Display builds the view and controller and runs
' DisplayDialog. It then acts on the returned enum: it writes the output function, removes it, or
' hands off to the advanced dialog. DisplayDialog fills in a default name, highlights related
' cells, shows the modal form and maps the form's DialogResult to the enum. View events close the
' form with Abort or Ignore, which DisplayDialog turns into RemoveExistingFunction or
' ShowAdvancedOptions.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

Friend Class AddOutputSimpleDialogController
    Inherits DialogController

    ''' <summary>
    ''' Outcome of the simple dialog; DisplayDialog derives it from the form's DialogResult and
    ''' Display acts on it.
    ''' </summary>
    Friend Enum AddSingleOutputDialogResult
        OK
        RemoveExistingFunction
        ShowAdvancedOptions
        Cancel
    End Enum
    Private WithEvents m_View As IAddOutputSimpleDialog
    ''' <summary>
    ''' Set just before the dialog is shown, so the Ignore path can read the view's state into it
    ''' before the advanced dialog opens.
    ''' </summary>
    Private m_OutputDefinition As RiskOutputDefinition
    Private Sub New(p_Dialog As AddOutputSimpleDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog

    End Sub

    Public Overloads Shared Function Display(p_OutputDefinition As RiskOutputDefinition, p_OutputExistsAlready As Boolean, Optional ByVal p_IsSRAModelCell As Boolean = False) As AddOutputSimpleDialogController.AddSingleOutputDialogResult

        Dim result As AddSingleOutputDialogResult
        ' The view is disposed when the Using block ends, before the result is acted on, so the
        ' cell changes below happen with no dialog open.
        Using view = New AddOutputSimpleDialog(g_Context, p_OutputExistsAlready)

            Dim controller As New AddOutputSimpleDialogController(view)
            result = controller.DisplayDialog(p_OutputDefinition, p_IsSRAModelCell)
        End Using
        Select Case result
            Case AddSingleOutputDialogResult.OK
                FunctionUtilities.AddRiskOutputToCell(g_Context, p_OutputDefinition)

                ' Lets the color manager treat the cell as changed now that it holds the output
                ' function.
                g_ExcelInterface.ColorCellsManager.HandleWorksheetChange(p_OutputDefinition.Cell)
            Case AddSingleOutputDialogResult.RemoveExistingFunction
                FunctionUtilities.RemoveRiskOutputFromCell(g_Context, p_OutputDefinition.Cell)
            Case AddSingleOutputDialogResult.ShowAdvancedOptions
                ' The definition already holds what was entered in the simple dialog, so the
                ' advanced dialog starts from it; any advanced outcome other than OK is reported
                ' as Cancel.
                Dim advancedResult = AddOutputAdvancedDialogController.Display(p_OutputDefinition, p_OutputExistsAlready)
                Select Case advancedResult
                    Case AddSingleOutputDialogResult.OK
                        result = AddSingleOutputDialogResult.OK
                    Case Else
                        result = AddSingleOutputDialogResult.Cancel
                End Select
            Case AddSingleOutputDialogResult.Cancel
            Case Else
                Throw New ArgumentOutOfRangeException("AddSingleOutputDialogResult")
        End Select
        Return result
    End Function

    ''' <summary>
    ''' show the dialog
    ''' </summary>
    Private Function DisplayDialog(p_Definition As RiskOutputDefinition, Optional ByVal p_IsSRAModelCell As Boolean = False) As AddSingleOutputDialogResult
        ' Declared outside Try so Finally can close the callout even when building the name or
        ' showing the dialog throws.
        Dim cc As CellCallout = Nothing
        Dim dr As DialogResult
        Try
            Dim rng As Microsoft.Office.Interop.Excel.Range = p_Definition.Cell

            cc = New CellCallout(g_Context, rng, Form)
            ' Computed from the cell before the dialog is shown, then passed to DisplayModalDialog
            ' to place the form.
            Dim formPos As FormPosition = XLRange.AutoFormPosition(rng, Form, True, 100, 25, Nothing)

            'Set default name
            If p_Definition.Name Is Nothing AndAlso p_IsSRAModelCell Then
                Dim wks As Microsoft.Office.Interop.Excel.Worksheet = rng.Worksheet
                Dim taskNameRange As Microsoft.Office.Interop.Excel.Range = g_SRAMain.GetRangeByColumnName(wks, "TaskName")

                If Not taskNameRange Is Nothing Then
                    Dim taskNamerngValueRow As Integer = rng.Row
                    Dim taskNamerngValueColumn As Integer = taskNameRange.Column

                    Dim taskNameCell As Microsoft.Office.Interop.Excel.Range = XLRange.Cell(wks, taskNamerngValueRow, taskNamerngValueColumn)
                    Dim headerRow As Microsoft.Office.Interop.Excel.Range = XLRange.Cell(wks, 1, rng.Column)
                    Dim IDRange As Microsoft.Office.Interop.Excel.Range = XLRange.Union(taskNameCell, headerRow)

                    'refer to taskname cell as row, header as column
                    Dim idString As String = taskNameCell.Address(False, True, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, Reflection.Missing.Value, Reflection.Missing.Value) & Context.ExcelLocalization.ListSeparator &
                                                 headerRow.Address(True, False, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, Reflection.Missing.Value, Reflection.Missing.Value)
                    p_Definition.Name = New FlexibleValue(g_Context, IDRange, idString, rng, False)
                End If
            End If

            'Get label outside parentheses
            Dim inside As String = Nothing
            ' If there is still no name, the label is looked up on the sheet; inside and the two
            ' ranges come back from RiskFindLabel, and the label and function cells are
            ' highlighted together.
            If p_Definition.Name Is Nothing Then
                Dim labelNameCell As Microsoft.Office.Interop.Excel.Range = Nothing
                Dim funcLoc As Microsoft.Office.Interop.Excel.Range = Nothing
                Dtools.RiskFindLabel(rng, inside, labelNameCell, funcLoc)

                Dim labelRange As Microsoft.Office.Interop.Excel.Range = XLRange.Union(labelNameCell, funcLoc)
                g_ExcelInterface.ColorCellsManager.HighlightCells(labelRange)
            ElseIf p_Definition.Name.Source = FlexibleValueSource.Range Then
                Dim names As Microsoft.Office.Interop.Excel.Range = p_Definition.Name.ValueAsRange
                ' Highlights only a two-cell name made of two separate areas, the shape produced
                ' by the TaskName/header union above.
                If names.Cells.Count = 2 AndAlso names.Areas.Count = 2 Then g_ExcelInterface.ColorCellsManager.HighlightCells(names)
            End If

            m_OutputDefinition = p_Definition

            ' inside stays Nothing unless the label lookup ran.
            m_View.SetDialogState(p_Definition, inside)

            dr = g_Context.DisplayModalDialog(Me, Nothing, formPos)

            Select Case dr
                Case DialogResult.OK
                    ' The definition is updated only on OK or Ignore; Abort and Cancel leave it as
                    ' it was.
                    m_View.GetDialogState(p_Definition)
                    Return AddSingleOutputDialogResult.OK
                Case DialogResult.Abort
                    Return AddSingleOutputDialogResult.RemoveExistingFunction
                Case DialogResult.Ignore
                    m_View.GetDialogState(m_OutputDefinition)
                    Return AddSingleOutputDialogResult.ShowAdvancedOptions
                Case DialogResult.Cancel
                    Return AddSingleOutputDialogResult.Cancel
                Case Else
                    Throw New ArgumentOutOfRangeException("AddSingleOutputReturnMode")
            End Select
        Finally
            If Not cc Is Nothing Then
                cc.Close()
                cc = Nothing
            End If
            ' Highlighting is left in place on the Ignore path for the advanced dialog. On every
            ' other result, including an exception before the dialog returns, dr is not Ignore and
            ' the highlighting is removed.
            If dr <> DialogResult.Ignore Then g_ExcelInterface.ColorCellsManager.RemoveCellHighlighting()
        End Try
    End Function

    Private Sub View_DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    Private Sub View_RemoveFunction() Handles m_View.RemoveOutput
        ' DisplayDialog maps Abort to RemoveExistingFunction.
        Form.DialogResult = DialogResult.Abort
        Form.Close()
    End Sub

    Private Sub View_DisplayAdvancedDialog() Handles m_View.DisplayAdvancedDialog
        ' DisplayDialog maps Ignore to ShowAdvancedOptions, and the cell highlighting stays on.
        Form.DialogResult = DialogResult.Ignore
        Form.Close()
    End Sub

    Private Sub View_AutomaticNameRemoved() Handles m_View.AutomaticNameRemoved
        ' Once the automatically assigned name is cleared, the cells highlighted for it no longer
        ' apply.
        g_ExcelInterface.ColorCellsManager.RemoveCellHighlighting()
    End Sub
End Class
