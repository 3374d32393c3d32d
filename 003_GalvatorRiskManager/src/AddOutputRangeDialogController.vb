Option Strict On
Option Explicit On

Imports System.Reflection

Imports Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI

''' <summary>
''' This controller provides a dialog to determine the name of a range of output cells (if not input) and
''' view/update the name and summary information of the outputs in the currently selected cell range
''' </summary>
Friend Class AddOutputRangeDialogController : Inherits DialogController

#Region "Constants"

  ''' <summary>
  ''' This limit is passed to the dialog as the maximum number of cells in an output range.
  ''' </summary>
  Public Const MAX_NUM_CELLS_IN_OUTPUT_RANGE As Integer = 500

#End Region

#Region "Internal classes"

  ' These are the return codes from displaying the Add Output Range dialog
  Friend Enum AddOutputRangeDialogResult
    OK
    RemoveExistingRange
    Cancel
  End Enum

#End Region

#Region "Member variables"

  Private WithEvents m_View As IAddOutputRangeDialog

  Private m_OriginalExcelRange As Range

  ' The excel range or null if the form has not been completed/displayed yet
  Private m_ExcelRange As Range

  Private m_Callback As DisplayOutputPropertiesCallback

  ' Is this cell part of the sra model (has a TaskOutputs worksheet)
  Private m_IsSRACell As Boolean

  ' The range name as it was when an existing range was identified (Nothing for a new range),
  ' the name and per-output settings read back from the view on OK, and the output whose
  ' properties dialog is open
  Private m_IdentifiedOutputRangeName As FlexibleValue
  Private m_OutputRangeName As FlexibleValue
  Private m_OutputsWithNonDefaultSettings As Dictionary(Of String, RiskOutputDefinition)
  Private m_OutputDefinition As RiskOutputDefinition

#End Region

#Region "Construction/initialization"

  ' Constructor is private because the Display method should be used to cause construction
  Private Sub New(ByVal p_Dialog As ModelUI.AddOutputRangeDialog)
    MyBase.New(p_Dialog)
    m_View = p_Dialog
  End Sub

#End Region

#Region "Static member functions"

  ''' <summary>
  ''' Factory method for creating model and view combination for Add Output Range function
  ''' </summary>
  Public Shared Function Display(ByVal p_OutputRangeName As FlexibleValue, ByVal p_ExcelRange As Range, ByVal m_OutputsWithNonDefaultSettings As Dictionary(Of String, RiskOutputDefinition), ByVal p_NewOutputRange As Boolean,
                                 ByVal p_RangeNamesInUse As IEnumerable(Of String),
                                 Optional ByVal p_IsSRAModelCell As Boolean = False) As AddOutputRangeDialogResult

    Dim l_controller As AddOutputRangeDialogController = Nothing
    Dim result As AddOutputRangeDialogResult

    ' The range is selected in Excel before the dialog opens.
    XLRange.SetAsSelection(p_ExcelRange)

    ' Create dialog and controller pair
    Using p_Dialog As New ModelUI.AddOutputRangeDialog(g_Context, p_NewOutputRange, p_RangeNamesInUse, MAX_NUM_CELLS_IN_OUTPUT_RANGE)

      ' Create the controller and wire it up to the model and dialog
      l_controller = New AddOutputRangeDialogController(p_Dialog)

      ' Add view to model and initiate dialog
      result = l_controller.DisplayDialog(p_OutputRangeName, p_ExcelRange, m_OutputsWithNonDefaultSettings, p_NewOutputRange, p_IsSRAModelCell)


    End Using

    ' The outputs are changed only after the Using block has disposed the dialog. This relies on
    ' state copied into the controller before that.
    Select Case result
      Case AddOutputRangeDialogResult.OK
        l_controller.AddOutputRangeToCells()
      Case AddOutputRangeDialogResult.RemoveExistingRange
        l_controller.RemoveOutputsFromCells()
      Case AddOutputRangeDialogResult.Cancel
        ' nop
      Case Else
        Throw New ArgumentOutOfRangeException("AddOutputRangeDialog result")
    End Select

    Return result
  End Function

#End Region

#Region "Member functions"

  ''' <summary>
  ''' Initialize the dialog and display it
  ''' </summary>
  ''' <param name="p_OutputRangeName">The range name</param>
  Private Function DisplayDialog(ByVal p_OutputRangeName As FlexibleValue, ByVal p_ExcelRange As Range,
                                 ByVal p_OutputsWithNonDefaultSettings As Dictionary(Of String, RiskOutputDefinition),
                                 ByVal p_NewOutputRange As Boolean,
                                 Optional ByVal p_IsSRAModelCell As Boolean = False) As AddOutputRangeDialogResult

    Dim firstSelectedCell As Range = Nothing
    Dim pos As FormPosition = Nothing
    Dim rtn As AddOutputRangeDialogResult

    ' For a new range the identified name stays unset, which turns off the cleanup of dropped
    ' cells when saving.
    If Not p_NewOutputRange Then
      m_IdentifiedOutputRangeName = p_OutputRangeName
    End If

    ' save the original excel range
    m_OriginalExcelRange = p_ExcelRange

    ' Are we updating from the sra model?
    m_IsSRACell = p_IsSRAModelCell

    ' Determine where to display dialog
    firstSelectedCell = XLRange.GetFirstVisibleCellInRange(p_ExcelRange)
    ' With no visible cell, pos stays Nothing and no position is passed for the dialog.
    If firstSelectedCell IsNot Nothing Then
      ' Try to display near the top left of the first selected cell
      pos = XLRange.AutoFormPosition(firstSelectedCell, Form)
    End If

    ' Initialize the view
    DirectCast(Form, ModelUI.AddOutputRangeDialog).SetDialogState(p_OutputRangeName, p_ExcelRange, p_OutputsWithNonDefaultSettings)

    ' Display form
    Select Case g_Context.DisplayModalDialog(Me, Nothing, pos)

      ' The final name, range and settings are read only on OK. Abort and Cancel leave
      ' m_ExcelRange unset, so only the OK path may use it.
      Case DialogResult.OK
        ' Pull info from view - most of info should already be there but we need the name in case they changed the range name
        DirectCast(Form, ModelUI.AddOutputRangeDialog).GetDialogState(m_OutputRangeName, m_ExcelRange, m_OutputsWithNonDefaultSettings)
        rtn = AddOutputRangeDialogResult.OK

      Case DialogResult.Abort
        rtn = AddOutputRangeDialogResult.RemoveExistingRange

      Case DialogResult.Cancel
        rtn = AddOutputRangeDialogResult.Cancel

      ' Any close result other than OK, Abort or Cancel is treated as an error.
      Case Else
        Throw New ArgumentOutOfRangeException("AddOutputRangeReturnMode")
    End Select

    Return rtn
  End Function

  Private Sub AddOutputRangeToCells()
    Dim cellIndex As Integer = 0
    Dim outputDefinition As RiskOutputDefinition = Nothing
    Dim cellAddress As String = Nothing
    Dim savedInterfaceState As InterfaceState = Nothing

    Try
      ' Set interface state on (restored in finally clause)
      savedInterfaceState = XLApplication.SetInterfaceState(g_Context.ExcelApplication, Localizer.Message("UpdatingOutputInformation"), False, True, True, True, Not m_IsSRACell)

      ' Only when an existing range keeps its name but covers different cells: cells that were
      ' dropped lose their output. A new range has no identified name, and a renamed range is
      ' not cleaned up here.
      If m_IdentifiedOutputRangeName IsNot Nothing AndAlso (FlexibleValue.Equivalent(m_IdentifiedOutputRangeName, m_OutputRangeName)) AndAlso (Not XLRange.Equivalent(m_OriginalExcelRange, m_ExcelRange)) Then
        For Each cell As Range In m_OriginalExcelRange.Cells
          If g_Context.ExcelApplication.Intersect(cell, m_ExcelRange) Is Nothing Then
            ' The cell was in the original excel range, but not in the current excel range, we need to delete the output from the cell
            FunctionUtilities.RemoveRiskOutputFromCell(g_Context, cell)
          End If
        Next
      End If

      For Each cell As Range In m_ExcelRange.Cells
        ' Construct cell address (do all cells for uniform updating)

        cellAddress = cell.Address(Missing.Value, Missing.Value, XlReferenceStyle.xlA1, True)
        ' NOTE WELL: the cell address is based on the active workbook
        ' and active sheet.  Not necessarily determined by the location
        ' of the range (if reference substituted for formula in some
        ' other sheet).

        ' Look for changes by the user in the AdvancedOutputs dialog
        If m_OutputsWithNonDefaultSettings.ContainsKey(cellAddress) Then
          ' Settings the user edited in the advanced dialog are kept. Every other cell gets a
          ' fresh definition built from the cell.
          outputDefinition = m_OutputsWithNonDefaultSettings(cellAddress)
        Else
          ' They haven't changed anything using the Advance Settings command
          outputDefinition = New RiskOutputDefinition(g_Context, cell)
        End If

        outputDefinition.RangeName = m_OutputRangeName
        ' RangeIndex is 1-based and follows the cell enumeration order, so the third cell gets
        ' index 3.
        outputDefinition.RangeIndex = New FlexibleValue(g_Context, cellIndex + 1)

        ' Set risk function
        FunctionUtilities.AddRiskOutputToCell(g_Context, outputDefinition)

        cellIndex += 1
      Next
    Finally
      ' Reset Excel interface state
      If savedInterfaceState IsNot Nothing Then savedInterfaceState.Restore(g_Context.ExcelApplication)
      ' Runs even if adding an output fails partway, so cells that were already changed are
      ' recolored.
      g_ExcelInterface.ColorCellsManager.HandleWorksheetChange(m_ExcelRange)
    End Try
  End Sub

  Private Sub RemoveOutputsFromCells()
    Dim savedInterfaceState As InterfaceState = Nothing

    Try
      ' Set interface state on (restored in finally clause)
      savedInterfaceState = XLApplication.SetInterfaceState(g_Context.ExcelApplication, Localizer.Message("UpdatingOutputInformation"), False, True, True, True, Not m_IsSRACell)

      ' Removal always uses the range the dialog was opened with, not any range edited in the
      ' dialog.
      For Each cell As Range In m_OriginalExcelRange.Cells
        FunctionUtilities.RemoveRiskOutputFromCell(g_Context, cell)
      Next
    Finally
      ' Reset Excel interface state
      If savedInterfaceState IsNot Nothing Then savedInterfaceState.Restore(g_Context.ExcelApplication)
    End Try
  End Sub


#End Region

#Region "Event handler functions"

  ''' <summary>
  ''' Display Range selector - used by Output Range dialog
  ''' </summary>
  ''' <remarks>
  ''' The model wants the view (Add Output Range dialog) to be closed 
  ''' while the controller displays Excel. Then continue processing.
  ''' </remarks>
  Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
    CloseTemporarilyToDisplayRangeSelector(p_Args)
  End Sub

  Private Sub m_View_DisplayOutputPropertiesDialog(ByVal p_OutputDefinition As RiskOutputDefinition, ByVal p_Callback As DisplayOutputPropertiesCallback) Handles m_View.DisplayOutputPropertiesDialog
    m_OutputDefinition = p_OutputDefinition
    m_Callback = p_Callback
    ' The dialog is hidden while the advanced dialog runs. The callback then receives the same
    ' definition object, possibly modified.
    Me.CloseTemporarily(AddressOf DisplayOutputPropertiesDialog)
  End Sub

  Private Sub DisplayOutputPropertiesDialog()
    AddOutputAdvancedDialogController.Display(m_OutputDefinition, False)
    m_Callback.Invoke(m_OutputDefinition)
  End Sub

  Private Sub m_View_RemoveOutputRange() Handles m_View.RemoveOutputRange
    ' Abort is the signal that Display maps to RemoveExistingRange.
    Form.DialogResult = DialogResult.Abort
    Form.Close()
  End Sub


  ' Update the output names for the sra model
  Private Sub m_View_UpdateOutputNamesForSRAModel(ByVal p_ExcelRange As Range, ByRef p_OutputNames As Dictionary(Of String, String)) Handles m_View.UpdateOutputNamesForSRAModel
    If m_IsSRACell Then
      For Each cell As Range In p_ExcelRange.Cells
        Dim cellAddress As String = cell.Address(Missing.Value, Missing.Value, XlReferenceStyle.xlA1, True)
        ' Names already in the dictionary are never overwritten. A cell on a sheet without a
        ' TaskName column gets no entry.
        If Not p_OutputNames.ContainsKey(cellAddress) Then
          Dim outputsWorksheet As Worksheet = cell.Worksheet

          Dim taskNameCol As Range = g_SRAMain.GetRangeByColumnName(outputsWorksheet, "TaskName")

          If taskNameCol IsNot Nothing Then

            Dim taskNameCell As Range = XLRange.Cell(outputsWorksheet, cell.Row, taskNameCol.Column)
            ' Row-relative task cell plus header-row cell, joined with the locale list
            ' separator. For cell C5 with TaskName in column A and a comma separator, this gives
            ' "=$A5,C$1".
            Dim outputNameFormula As String = "=" & taskNameCell.Address(False, True, XlReferenceStyle.xlA1) & g_Context.ExcelLocalization.ListSeparator & XLRange.Cell(outputsWorksheet, 1, cell.Column).Address(True, False, XlReferenceStyle.xlA1)
            p_OutputNames.Add(cellAddress, outputNameFormula)
          End If
        End If
      Next
    End If
  End Sub

#End Region

End Class
