' Shows the advanced properties dialog for one risk output cell and then applies the user's choice
' to the workbook. Display creates the dialog and its controller. DisplayDialog fills the view
' from the RiskOutputDefinition, shows the dialog modally next to a callout on the cell, and
' converts the Windows Forms result into an OutputPropertiesDialogResult. Display then adds the
' output function, removes it, or opens the simple dialog. The view's remove and show-simple
' events close the form with Abort or Ignore so the two outcomes can be told apart. Cell
' highlighting is kept only when switching to the simple dialog.
Imports Galvator.Excel
Imports Galvator.Risk.MainUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Microsoft.Office.Interop.Excel
Imports Galvator.Risk.ModelUI

Friend Class AddOutputAdvancedDialogController

    Inherits DialogController

    ''' <summary>
    ''' The four outcomes that Display acts on; DisplayDialog maps each one from exactly one
    ''' DialogResult.
    ''' </summary>
    Friend Enum OutputPropertiesDialogResult
        OK
        RemoveExistingFunction
        HideAdvancedProperties
        Cancel
    End Enum
    Private Sub New(ByVal p_Dialog As ModelUI.AddOutputAdvancedDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub

    ''' <summary>
    ''' The same object as the form passed to the base class; it is declared WithEvents so the
    ''' Handles clauses below receive its events.
    ''' </summary>
    Private WithEvents m_View As IAddOutputAdvancedDialog

    Public Shared Function Display(ByVal p_OutputDefinition As RiskOutputDefinition,
                                   ByVal p_OutputExistsAlready As Boolean) As OutputPropertiesDialogResult

        Dim result As OutputPropertiesDialogResult

        Using dialog As New Galvator.Risk.ModelUI.AddOutputAdvancedDialog(Globals.g_Context, p_OutputExistsAlready)
            Dim controller As New AddOutputAdvancedDialogController(dialog)
            ' The Using block disposes the dialog before the Select below runs, so the worksheet
            ' is only changed once the dialog is gone.
            result = controller.DisplayDialog(p_OutputDefinition)
        End Using

        Select Case result
            Case OutputPropertiesDialogResult.OK
                FunctionUtilities.AddRiskOutputToCell(Globals.g_Context, p_OutputDefinition)
                ' Recolours the cell after the output function is written, so its formatting
                ' matches its new content.
                Globals.g_ExcelInterface.ColorCellsManager.HandleWorksheetChange(p_OutputDefinition.Cell)
            Case OutputPropertiesDialogResult.RemoveExistingFunction
                FunctionUtilities.RemoveRiskOutputFromCell(Globals.g_Context, p_OutputDefinition.Cell)
            Case OutputPropertiesDialogResult.HideAdvancedProperties
                ' On Ignore, DisplayDialog has already copied the edited values into p_Definition,
                ' so the simple dialog opens with them; the cell highlighting was also left in
                ' place for it.
                AddOutputSimpleDialogController.Display(p_OutputDefinition, p_OutputExistsAlready, False)
            Case OutputPropertiesDialogResult.Cancel
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(OutputPropertiesDialogResult))
        End Select

        Return result
    End Function

    Private Function DisplayDialog(ByVal p_Definition As RiskOutputDefinition) As OutputPropertiesDialogResult
        ' Highlight the cell on the worksheet
        Dim callout As CellCallout = Nothing
        ' The callout is closed in the Finally block below, whatever way the dialog ends.
        callout = New CellCallout(CType(Globals.g_Context, Galvator.DT.XLUtil.AddinContext), p_Definition.Cell, Me.Form)

        ' Calculate best position for dialog to appear (near cell, but not blocking it)
        Dim position As FormPosition = XLRange.AutoFormPosition(p_Definition.Cell, Me.Form)

        Dim result As DialogResult
        Dim returnValue As OutputPropertiesDialogResult

        Try
            ' If we are adding a new risk output then prompt the user to confirm the automatic name used.
            ' This action will highlight the label cell related to the automatic naming of the risk output.
            Dim outputName As String = Nothing
            ' A Nothing name marks a new output: RiskFindLabel fills outputName and the label and
            ' header cells through its ByRef arguments, and those cells are highlighted so the
            ' user can check the suggested name.
            If p_Definition.Name Is Nothing Then
                Dim nameCell As Microsoft.Office.Interop.Excel.Range = Nothing
                Dim headerCell As Microsoft.Office.Interop.Excel.Range = Nothing
                Dtools.RiskFindLabel(p_Definition.Cell, outputName, nameCell, headerCell)
                Globals.g_ExcelInterface.ColorCellsManager.HighlightCells(XLRange.Union(nameCell, headerCell))
            End If

            ' Set the initial state of the dialog.
            m_View.SetDialogState(p_Definition, outputName)

            ' Display the dialog
            result = CType(Globals.g_Context, Galvator.DT.XLUtil.AddinContext).DisplayModalDialog(Me, Nothing, position)

            ' Interpret the result from this dialog
            Select Case result
                Case DialogResult.OK
                    ' Only OK and Ignore copy the view back into p_Definition; Abort and Cancel
                    ' leave the definition as it was.
                    m_View.GetDialogState(p_Definition)
                    returnValue = OutputPropertiesDialogResult.OK
                Case DialogResult.Abort
                    returnValue = OutputPropertiesDialogResult.RemoveExistingFunction
                Case DialogResult.Ignore
                    m_View.GetDialogState(p_Definition)
                    returnValue = OutputPropertiesDialogResult.HideAdvancedProperties
                Case DialogResult.Cancel
                    returnValue = OutputPropertiesDialogResult.Cancel
                Case Else
                    Throw New ArgumentOutOfRangeException("AddSingleOutputReturnMode")
            End Select

        Finally
            If (callout IsNot Nothing) Then
                callout.Close()
                callout = Nothing
            End If
            ' Only remove cell highlighting when cancelling or submitting the dialog.
            If Not (result = DialogResult.Ignore) Then
                Globals.g_ExcelInterface.ColorCellsManager.RemoveCellHighlighting()
            End If
        End Try
        Return returnValue
    End Function

    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        Me.CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    Private Sub RemoveFunction() Handles m_View.RemoveOutput
        ' Setting DialogResult before Close makes the modal call return Abort, which DisplayDialog
        ' maps to RemoveExistingFunction.
        Me.Form.DialogResult = DialogResult.Abort
        Me.Form.Close()
    End Sub

    Private Sub m_View_HideAdvancedProperties() Handles m_View.ShowSimpleDialog
        ' Ignore is the signal DisplayDialog uses for HideAdvancedProperties; it also keeps the
        ' highlighting in place.
        Me.Form.DialogResult = DialogResult.Ignore
        Me.Form.Close()
    End Sub

    ' Remove Cell Callout and Cell Highlighting when resetting the output name to the automatically-generated labels.
    Private Sub View_AutomaticNameRemoved() Handles m_View.AutomaticNameRemoved
        Globals.g_ExcelInterface.ColorCellsManager.RemoveCellHighlighting()
    End Sub

End Class
