Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports XL = Microsoft.Office.Interop.Excel

''' <summary>
''' Makes a range of cells one named output range. Lists the outputs of its cells; the properties of one output are
''' edited in the output dialog, and the outputs so edited are kept by cell address.
''' </summary>
Public Class AddOutputRangeDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements IAddOutputRangeDialog

    Private m_Context As RiskContext
    ''' <summary>
    ''' The names of other output ranges, compared case-insensitively in ValidateDialog. A null list
    ''' becomes an empty one.
    ''' </summary>
    Private m_RangeNamesInUse As List(Of String)
    ''' <summary>
    ''' The cell limit. It is passed to the range field's configuration, and UpdateOutputList lists
    ''' no more than this many cells.
    ''' </summary>
    Private m_MaxCells As Integer
    ''' <summary>
    ''' The range name as the field showed it on entry. Keeping it, in any letter case, never counts
    ''' as a clash.
    ''' </summary>
    Private m_OriginalName As String
    ''' <summary>
    ''' Outputs with their own settings, keyed by CellKey. It can hold cells that are no longer in
    ''' the range, and GetDialogState filters those out.
    ''' </summary>
    Private m_Outputs As New Dictionary(Of String, RiskOutputDefinition)
    ''' <summary>
    ''' The cells listed, in row order. List view row i is m_Cells(i), which
    ''' DXButtonProperties_Click relies on.
    ''' </summary>
    Private m_Cells As New List(Of XL.Range)

    Public Event DisplayExcelRangeSelector(p_Args As ExcelRangeSelectorEventArgs) Implements IAddOutputRangeDialog.DisplayExcelRangeSelector
    Public Event RemoveOutputRange() Implements IAddOutputRangeDialog.RemoveOutputRange
    Public Event DisplayOutputPropertiesDialog(p_OutputDefinition As RiskOutputDefinition, p_Callback As DisplayOutputPropertiesCallback) Implements IAddOutputRangeDialog.DisplayOutputPropertiesDialog
    Public Event UpdateOutputNamesForSRAModel(p_ExcelRange As XL.Range, ByRef p_OutputNames As Dictionary(Of String, String)) Implements IAddOutputRangeDialog.UpdateOutputNamesForSRAModel

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_NewOutputRange As Boolean, ByVal p_RangeNamesInUse As IEnumerable(Of String), ByVal p_MaxCells As Integer)
        MyBase.New(p_Context)
        m_Context = p_Context
        m_RangeNamesInUse = If(p_RangeNamesInUse, {}).ToList()
        m_MaxCells = p_MaxCells
        InitializeComponent()
        DXButtonRemove.Visible = Not p_NewOutputRange
        ExcelTextRange.Manager.ConfigureForExcelRangeSupport(p_Context, PalTLPLabelRange, True, False, True, False, 1, p_MaxCells)
    End Sub

    ''' <summary>
    ''' Passing True as External gives an absolute address that includes the workbook and sheet.
    ''' Cells with the same address on different sheets therefore get different keys.
    ''' </summary>
    Private Shared Function CellKey(p_Cell As XL.Range) As String
        Return p_Cell.Address(, , XL.XlReferenceStyle.xlA1, True)
    End Function

    ''' <summary>The name and cells of the range, and the outputs whose settings differ from the defaults (by cell address).</summary>
    Public Sub SetDialogState(ByVal p_RangeName As FlexibleValue, ByVal p_Range As XL.Range, ByVal p_OutputsWithNonDefaultSettings As Dictionary(Of String, RiskOutputDefinition))
        ' The range name's formulas are anchored at the first visible cell, or at the whole range
        ' when no cell is visible.
        Dim l_Cell As XL.Range = XLRange.GetFirstVisibleCellInRange(p_Range)
        ExcelTextRangeName.Manager.ConfigureTextField(m_Context, PalTLPLabelRangeName)
        ExcelTextRangeName.Manager.ConfigureForExcelRangeSupport(m_Context, PalTLPLabelRangeName, False, False, True, False, 1, 1)
        ExcelTextRangeName.Manager.ConfigureForExcelFormulaSupport(m_Context, If(l_Cell, p_Range))
        ExcelTextRangeName.Manager.WriteFlexibleValueToControl(p_RangeName)
        ' Read back from the control after the write, so the later comparison uses the text form
        ' the user sees.
        m_OriginalName = ExcelTextRangeName.Text.Trim()
        ' A copy, so the caller's dictionary is untouched until GetDialogState. A null argument
        ' gives an empty dictionary.
        m_Outputs = New Dictionary(Of String, RiskOutputDefinition)(If(p_OutputsWithNonDefaultSettings, New Dictionary(Of String, RiskOutputDefinition)))
        ExcelTextRange.Manager.WriteRangeToControl(p_Range)
        UpdateOutputList(p_Range)
    End Sub

    Public Sub GetDialogState(ByRef p_RangeName As FlexibleValue, ByRef p_Range As XL.Range, ByRef p_OutputsWithNonDefaultSettings As Dictionary(Of String, RiskOutputDefinition))
        p_RangeName = ExcelTextRangeName.Manager.ReadFlexibleValueFromControl()
        p_Range = ExcelTextRange.Manager.ReadRangeFromControl()
        ' The filter uses the cells listed at the last refresh, not p_Range. If the range shrinks
        ' from A1:A5 to A1:A3, the outputs kept for A4 and A5 are dropped.
        Dim l_Keys = New HashSet(Of String)(m_Cells.Select(AddressOf CellKey))
        p_OutputsWithNonDefaultSettings = m_Outputs.Where(Function(p) l_Keys.Contains(p.Key)).ToDictionary(Function(p) p.Key, Function(p) p.Value)
    End Sub

    ''' <summary>Lists the cells of the range with the names of their outputs (SRA model cells are named by the handler).</summary>
    Private Sub UpdateOutputList(p_Range As XL.Range)
        ' Cells beyond m_MaxCells are neither listed nor kept.
        m_Cells = If(p_Range Is Nothing, New List(Of XL.Range), p_Range.Cells.Cast(Of XL.Range).Take(m_MaxCells).ToList())
        If p_Range IsNot Nothing Then
            Dim l_Names As New Dictionary(Of String, String)
            ' The handler may fill l_Names with formulas keyed by CellKey. Because the argument is
            ' ByRef, the handler may also replace the dictionary, even with Nothing.
            RaiseEvent UpdateOutputNamesForSRAModel(p_Range, l_Names)
            For Each l_Cell In m_Cells
                Dim l_Formula As String = Nothing
                ' An output already kept wins over the handler's name. Otherwise the formula loses
                ' its leading "=" and becomes the name anchored at the cell, so "=B2" becomes B2.
                If Not m_Outputs.ContainsKey(CellKey(l_Cell)) AndAlso l_Names IsNot Nothing AndAlso l_Names.TryGetValue(CellKey(l_Cell), l_Formula) Then
                    m_Outputs(CellKey(l_Cell)) = New RiskOutputDefinition(m_Context, l_Cell) With {.Name = New FlexibleValue(m_Context, l_Formula.RemoveLeadingString("="), l_Cell)}
                End If
            Next
        End If
        ListViewOutputs.BeginUpdate()
        ListViewOutputs.Items.Clear()
        For Each l_Cell In m_Cells
            Dim l_Output As RiskOutputDefinition = Nothing
            ' Cells without a kept output, or whose output has no name, show a blank name.
            Dim l_Name = If(m_Outputs.TryGetValue(CellKey(l_Cell), l_Output) AndAlso l_Output.Name IsNot Nothing, l_Output.Name.DefiningText, "")
            ListViewOutputs.Items.Add(New ListViewItem({l_Cell.Address(False, False), l_Name}))
        Next
        ListViewOutputs.EndUpdate()
        ' Selecting the first row lets Properties act at once. With no cells, Properties is
        ' disabled.
        If m_Cells.Count > 0 Then ListViewOutputs.Items(0).Selected = True
        DXButtonProperties.Enabled = m_Cells.Count > 0
    End Sub

    ''' <summary>The range needs a name not used by another output range, and cells no more than the limit.</summary>
    Friend Function ValidateDialog() As Boolean
        If ExcelTextRangeName.Text.Trim() = "" Then
            m_Context.DisplayFormError(Me, Localizer.Message("RangeNameRequired"), ExcelTextRangeName)
            Return False
        End If
        If Not ExcelTextRangeName.Manager.ValidateInteractive() Then Return False
        Dim l_Name = ExcelTextRangeName.Text.Trim()
        ' The in-use check is skipped for the original name, compared case-insensitively. For
        ' example, "PROFIT" is accepted when the range was "Profit", even if "Profit" is in the
        ' list.
        If Not String.Equals(l_Name, m_OriginalName, StringComparison.OrdinalIgnoreCase) AndAlso m_RangeNamesInUse.Contains(l_Name, StringComparer.OrdinalIgnoreCase) Then
            m_Context.DisplayFormError(Me, Localizer.Message("RangeNameInUse", l_Name), ExcelTextRangeName)
            Return False
        End If
        ' The range field is checked last, after the name passes.
        Return ExcelTextRange.Manager.ValidateInteractive()
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Private Sub ExcelTextRange_TextChanged(sender As Object, e As EventArgs) Handles ExcelTextRange.TextChanged
        Dim l_Range As XL.Range = Nothing
        Try
            ' While the text is not a range, l_Range stays Nothing, the list empties and
            ' Properties is disabled.
            l_Range = ExcelTextRange.Manager.ReadRangeFromControl()
        Catch ex As Exception
            ' Text that is not (yet) a range lists no cells.
        End Try
        UpdateOutputList(l_Range)
    End Sub

    Private Sub ExcelText_Click(sender As Object, e As EventArgs) Handles ExcelTextRange.Click, ExcelTextRangeName.Click
        Dim l_Edit = DirectCast(sender, ExcelTextEdit)
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_Context, l_Edit.Manager, m_Context.CommonString(CommonString.RangeSelectorDialogTitle)))
    End Sub

    ''' <summary>The output of the selected cell goes to the output dialog; it comes back through the callback.</summary>
    Private Sub DXButtonProperties_Click(sender As Object, e As EventArgs) Handles DXButtonProperties.Click, ListViewOutputs.DoubleClick
        If ListViewOutputs.SelectedIndices.Count = 0 Then Return
        Dim l_Cell = m_Cells(ListViewOutputs.SelectedIndices(0))
        Dim l_Output As RiskOutputDefinition = Nothing
        ' A cell without a kept output gets a fresh default definition. It is kept only if it
        ' comes back with settings of its own.
        If Not m_Outputs.TryGetValue(CellKey(l_Cell), l_Output) Then l_Output = New RiskOutputDefinition(m_Context, l_Cell)
        ' The handler shows the output dialog and later calls OutputPropertiesReturned with the
        ' result.
        RaiseEvent DisplayOutputPropertiesDialog(l_Output, AddressOf OutputPropertiesReturned)
    End Sub

    ''' <summary>Only outputs with settings of their own are kept; one back at the defaults is dropped.</summary>
    Private Sub OutputPropertiesReturned(p_Output As RiskOutputDefinition)
        If p_Output.ContainsNonDefaultSettings(True) Then m_Outputs(CellKey(p_Output.Cell)) = p_Output Else m_Outputs.Remove(CellKey(p_Output.Cell))
        ' The list is rebuilt from the range text so that a changed name shows in its row.
        UpdateOutputList(ExcelTextRange.Manager.ReadRangeFromControl())
    End Sub

    Private Sub DXButtonRemove_Click(sender As Object, e As EventArgs) Handles DXButtonRemove.Click
        RaiseEvent RemoveOutputRange()
    End Sub

End Class
