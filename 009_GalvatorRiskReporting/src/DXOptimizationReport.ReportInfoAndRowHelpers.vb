Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Schedule

Partial Public Class DXOptimizationReport
    Inherits DXReportObject

    ''' <summary>
    ''' Class use to store Constraints information usefull to report generation
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ConstraintReportInfo
        Public Property ConstraintIndex As Integer
        Public Property ReportAsNumber As Boolean
        Public Property ConstraintType As OptimizerConstraintType
    End Class

    ''' <summary>
    ''' Class use to store adjustable cells information usefull to report generation
    ''' </summary>
    ''' <remarks></remarks>
    Private Class AdjustableCellsSummaryInfo
        Public Property Address As String
        Public Property OriginalValue As Double
        Public Property Formatter As DT.XLUtil.OptimizationNumberFormatter
        Public Property IsHeader As Boolean
        Public Property BestValue As Double
        ''' <summary>
        ''' Always "General".
        ''' </summary>
        Public ReadOnly Property ExcelFormat As String
            Get
                Return "General"
            End Get
        End Property
        Public Property HasEmptyOriginalValue As Boolean
        Public Property HasValidTrials As Boolean
    End Class

#Region "Common code"


    ''' <summary>
    ''' Generic method to create a new row in agiven table manage the vertical centering of the table with combined cells
    ''' </summary>
    ''' <param name="p_ColumnsValue">Array holding the columns values</param>
    ''' <param name="p_ColumnsFormatter">Array holding the columns formatter</param>
    ''' <param name="p_CellsType">Array holding cells type</param>
    ''' <returns>A filled in Table row</returns>
    ''' <remarks>Parameters p_ColumnsValue, p_CellsType and p_ColumnsFormatter MUST have the same size</remarks>
    Private Function GenerateGenericRowVerticalTable(p_ColumnsValue() As Object, p_ColumnsFormatter() As DT.XLUtil.OptimizationNumberFormatter, p_CellsType() As CellType, Optional p_IndentLevel As Integer = 0) As XRTableRow
        Dim currentTable As New XRTableRow

        'manage exception if passed array does not have the same size
        If (p_ColumnsValue.Length = 0 And p_ColumnsFormatter.Length = 0) OrElse p_ColumnsValue.Length <> p_ColumnsFormatter.Length Then
            Throw New ArgumentException($"The parameters should have the same size.", System.Reflection.MethodBase.GetCurrentMethod.GetParameters(0).Name)
        End If

        For i As Integer = 0 To p_ColumnsValue.Length - 1

            Dim cell As New DXCell(p_CellsType(i))

            If p_CellsType(i) = CellType.Label AndAlso p_IndentLevel > 0 Then
                'if cell is a label and indentation is needed we need to use second label in this cell (XRLabel) to create a padding left
                '(required because XRTable seems to limit the padding left and top of a XRTableCell)
                Dim indentedValue As New XRLabel
                cell.Controls.Add(indentedValue)
                With indentedValue
                    .Value = p_ColumnsValue(i) 'set the value that it get formatted later
                    If p_ColumnsFormatter(i) IsNot Nothing Then
                        ' When a formatter is given, the value must convert with CDbl or this
                        ' throws.
                        .Text = p_ColumnsFormatter(i).FormatValue(CDbl(p_ColumnsValue(i)), True, False)
                        .XlsxFormatString = p_ColumnsFormatter(i).ExcelNumberFormatEquivalent(CDbl(p_ColumnsValue(i)))
                    Else
                        .Text = p_ColumnsValue(i).ToString
                        .XlsxFormatString = "General" 'name it if any Number format
                    End If
                    .Borders = BorderSide.Top Or BorderSide.Right Or BorderSide.Bottom 'set cell borders
                    If p_CellsType(i) = CellType.Value Then
                        .TextAlignment = TextAlignment.MiddleRight
                    End If
                End With
                ' The indent level is read back by IndentedLabels_BeforePrint.
                indentedValue.Tag = p_IndentLevel
                AddHandler indentedValue.BeforePrint, AddressOf IndentedLabels_BeforePrint

            Else
                With cell
                    If p_ColumnsFormatter(i) IsNot Nothing Then
                        Dim value As Double
                        ' A value that does not parse as a Double is shown as plain text with the
                        ' "General" format, even when a formatter is given.
                        If Double.TryParse(p_ColumnsValue(i).ToString, value) Then
                            ' For NaN only the text is set; Value and the number format are left
                            ' unset.
                            If Double.IsNaN(value) Then
                                'work around - value=double.Nan is not displayed
                                .Text = Context.CommonString(CommonString.None, Nothing, Nothing, Nothing)
                            Else
                                .Value = p_ColumnsValue(i) 'set the value that it get formatted later
                                .XlsxFormatString = p_ColumnsFormatter(i).ExcelNumberFormatEquivalent(CDbl(p_ColumnsValue(i)))
                            End If
                        Else
                            .Value = p_ColumnsValue(i) 'set the value that it get formatted later
                            .Text = p_ColumnsValue(i).ToString
                            .XlsxFormatString = "General" 'name it if any Number format
                        End If

                    Else
                        .Value = p_ColumnsValue(i) 'set the value that it get formatted later
                        .Text = p_ColumnsValue(i).ToString
                        .XlsxFormatString = "General" 'name it if any Number format
                    End If
                    If p_CellsType(i) = CellType.Value Then
                        .TextAlignment = TextAlignment.MiddleRight
                    End If

                    ' Only note cells reach this with an indent, because indented label cells take
                    ' the XRLabel branch above. Each indent level adds 4 spaces to both Text and
                    ' Value, so level 2 adds 8 spaces.
                    If (p_CellsType(i) = CellType.Label Or p_CellsType(i) = CellType.Label) And p_IndentLevel > 0 Then
                        AddHandler .BeforePrint, Sub(sender As Object, e As PrintEventArgs)
                                                     Dim currentCell As DXCell = DirectCast(sender, DXCell)
                                                     currentCell.Text = StrDup(p_IndentLevel * 4, " ") & currentCell.Text
                                                     DirectCast(currentCell, XRLabel).Value = StrDup(p_IndentLevel * 4, " ") & CStr(DirectCast(currentCell, XRLabel).Value)
                                                 End Sub
                    End If
                End With
            End If

            'add the cell to the row
            currentTable.Cells.AddRange({cell})
        Next
        Return currentTable
    End Function

    ''' <summary>
    ''' Shift label indentation
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub IndentedLabels_BeforePrint(ByVal sender As Object, ByVal e As PrintEventArgs)
        Dim currentLabel As XRLabel = DirectCast(sender, XRLabel)

        ' Tag holds the indent level set when the label was built. Without a Tag, one level is
        ' assumed.
        Dim indentCount As Integer = 1
        If currentLabel.Tag IsNot Nothing Then
            indentCount = CInt(currentLabel.Tag)
        End If

        Dim indentOffset As Integer = indentCount * INDENT_OFFSET 'use same offset as in the REPORT DESIGNER
        ' The label is narrowed and moved right by the same offset, so its right edge stays on the
        ' cell's right edge. At level 2 the offset is 20.
        currentLabel.WidthF = currentLabel.Parent.WidthF - indentOffset
        currentLabel.HeightF = currentLabel.Parent.HeightF
        With currentLabel
            .LeftF += indentOffset
        End With
    End Sub

    ''' <summary>
    ''' Generic method to create a new row in agiven table manage the vertical centering of a picture with combined cells
    ''' </summary>
    ''' <param name="p_PictureBox">XRPictureBox with the graph to display </param>
    ''' <returns>A filled in Table row</returns>
    ''' <remarks></remarks>
    Private Function GenerateGraphTableRow(p_PictureBox As XRPictureBox) As XRTableRow
        Dim curentTable As New XRTableRow
        Dim picTableCell As New XRTableCell

        curentTable.Cells.Add(picTableCell)
        With picTableCell
            .Borders = BorderSide.None
            ' The cell is as wide as the picture plus the cell's left and right padding.
            .WidthF = p_PictureBox.WidthF + .Padding.Left + .Padding.Right

            Dim itemTable As New XRTableCell
            Dim graphTable As New XRTable()
            graphTable.BeginInit()      ' Signal the start of control initializing.
            ' Six stacked rows make up the frame. The first row has a top border and the last a
            ' bottom border, and every row has left and right borders, so together they draw one
            ' box.
            Dim tableRowsCount As Integer = 6
            For i = 0 To tableRowsCount - 1
                Dim currentRow As New XRTableRow()
                graphTable.Rows.Add(currentRow)
                currentRow.CanShrink = False
                currentRow.CanGrow = True
                With currentRow.Cells
                    'add the first cell
                    Dim cell1 As New XRTableCell
                    With cell1
                        .Text = " "
                        .CanGrow = False
                    End With
                    .Add(cell1)
                End With
                'update borders
                If i = 0 Then 'first one
                    currentRow.Borders = BorderSide.Left Or BorderSide.Top Or BorderSide.Right
                ElseIf i = tableRowsCount - 1 Then 'last one
                    currentRow.Borders = BorderSide.Left Or BorderSide.Bottom Or BorderSide.Right
                Else ' inter rows 
                    currentRow.Borders = BorderSide.Left Or BorderSide.Right
                End If


            Next
            itemTable.Controls.Add(graphTable)

            With graphTable
                ' The frame is placed at the picture's location so the two overlap, and the
                ' picture's own border is removed below so only the frame's border shows.
                .LocationFloat = p_PictureBox.LocationFloat
                .WidthF = picTableCell.WidthF
                .Borders = BorderSide.All

            End With
            p_PictureBox.Borders = BorderSide.None
            ' The picture may grow; the frame rows are resized to its final height in the
            ' BeforePrint handler.
            p_PictureBox.CanGrow = True
            p_PictureBox.CanShrink = True

            AddHandler graphTable.BeforePrint, Sub()
                                                   'get row height
                                                   Dim rowHeight As Single = CSng(Math.Ceiling(p_PictureBox.HeightF / tableRowsCount))

                                                   'disable layouts
                                                   graphTable.SuspendLayout()

                                                   'set rows height
                                                   For Each row As XRTableRow In graphTable.Rows
                                                       ' Row heights are set at print time, after the
                                                       ' picture may have grown. Each row gets the picture
                                                       ' height divided by six, rounded up, and the last
                                                       ' row is then set to the remainder so the rows add
                                                       ' up to the picture height. For a height of 100,
                                                       ' five rows of 17 and a last row of 15.
                                                       row.HeightF = rowHeight
                                                   Next

                                                   'the last line should take the difference
                                                   graphTable.Rows.LastRow.HeightF = p_PictureBox.HeightF - (rowHeight * (tableRowsCount - 1))

                                                   'enable layouts
                                                   graphTable.ResumeLayout()
                                               End Sub
            'Signal the end of control initializing.
            graphTable.EndInit()


            ' Add the two controls to this cell.
            Dim tableControlCollection As XRControl() = {graphTable, p_PictureBox}
            .Controls.AddRange(tableControlCollection)
        End With
        Return curentTable
    End Function

    ''' <summary>
    ''' RecoverReportDisplayString from Adjustable cell group
    ''' </summary>
    ''' <param name="p_AdjustableCellRange"></param>
    ''' <param name="p_ParentGroup"></param>
    ''' <returns></returns>
    Private Function GetReportDisplayString(p_AdjustableCellRange As OptAdjustableCellRange, p_ParentGroup As OptAdjustableCellGroup) As String
        Dim dtXLRange As String = ""

        ' Only simulated annealing and genetic search show a bound expression such as "min <=
        ' cells <= max". Other methods show only the address of the adjustable cells.
        If p_ParentGroup.SolvingMethod = OptimizerSolvingMethod.Recipe Or p_ParentGroup.SolvingMethod = OptimizerSolvingMethod.Budget Then
            ' CollectionIndex must be a valid index into the report's adjustable cell number
            ' formats.
            Dim p_NumberFormatter As String = ModelInMemory.Results.ReportInformation.AdjustableCellNumberFormatCol(p_AdjustableCellRange.CollectionIndex)
            ' A fixed minimum is formatted like the adjustable cells. A minimum given as a range
            ' shows the range address instead.
            If p_AdjustableCellRange.MinRange Is Nothing Then
                dtXLRange = dtXLRange & m_OptModel.HiddenSheet(True).FormatNumberLikeRange(p_AdjustableCellRange.MinValue, p_AdjustableCellRange.AdjustableCells, p_NumberFormatter)
            Else
                dtXLRange = dtXLRange & XLRange.GetWorkbookDequalifiedAddress(p_AdjustableCellRange.MinRange, ModelInMemory.ExcelWorkbook, True, False, True)
            End If
            ' An excluded bound is written with a strict "<".
            dtXLRange = dtXLRange & If(p_AdjustableCellRange.ExcludeMinValue, " < ", " <= ")
            dtXLRange = dtXLRange & XLRange.GetWorkbookDequalifiedAddress(p_AdjustableCellRange.AdjustableCells, ModelInMemory.ExcelWorkbook, True, False, True)
            dtXLRange = dtXLRange & If(p_AdjustableCellRange.ExcludeMaxValue, " < ", " <= ")
            If p_AdjustableCellRange.MaxRange Is Nothing Then
                dtXLRange = dtXLRange & m_OptModel.HiddenSheet(True).FormatNumberLikeRange(p_AdjustableCellRange.MaxValue, p_AdjustableCellRange.AdjustableCells, p_NumberFormatter)
            Else
                dtXLRange = dtXLRange & XLRange.GetWorkbookDequalifiedAddress(p_AdjustableCellRange.MaxRange, ModelInMemory.ExcelWorkbook, True, False, True)
            End If
            ' The integer note is appended after the upper bound.
            If p_AdjustableCellRange.IsInteger Then
                dtXLRange = dtXLRange & GetReportLocalizedString("AdjustableCells_Integers")
            End If
        Else
            dtXLRange = XLRange.GetWorkbookDequalifiedAddress(p_AdjustableCellRange.AdjustableCells, ModelInMemory.ExcelWorkbook, True, False, True)
        End If
        Return dtXLRange
    End Function

    ''' <summary>
    ''' Add a standard report header to this report
    ''' </summary>
    ''' <param name="p_ReportName"></param>
    Private Sub AddReportHeader(p_ReportName As String)
        Dim reportPageHeader As New DXPageHeader(m_OptModel.Context)
        With reportPageHeader
            .Initialize(p_ReportName, False)
            .ReportTypeLabel = GetReportLocalizedString("HeaderParameter_Model")
            .ReportTypeValue = m_OptModel.ExcelWorkbook.Name
        End With
        MyBase.Bands.AddRange({reportPageHeader})
    End Sub


    ''' <summary>
    ''' Generic code to add a new bind XRLabel cell to a table row
    ''' </summary>
    ''' <param name="p_TableRow"></param>
    ''' <param name="p_CellType"></param>
    ''' <param name="p_ColumnWidth"></param>
    ''' <param name="p_XlsFormat"></param>
    ''' <param name="p_Placeholder"></param>
    Private Sub AddBindCellToRow(p_TableRow As XRTableRow, p_Celltype As CellType, p_XlsFormat As String, p_ColumnWidth As Single, Optional p_Placeholder As String = Nothing)
        Dim textCell As New DXCell(p_Celltype)
        With textCell
            .XlsxFormatString = p_XlsFormat
            .WidthF = p_ColumnWidth
            ' The cell keeps the given width and does not shrink or grow.
            .CanShrink = False
            .CanGrow = False
            .WordWrap = True
            .TextFitMode = TextFitMode.GrowOnly
            .TextAlignment = TextAlignment.MiddleRight
            .Multiline = True
            ' Without a placeholder the text is left unset.
            If p_Placeholder IsNot Nothing Then
                .Text = p_Placeholder
            End If

        End With
        p_TableRow.Cells.Add(textCell)
    End Sub

    ''' <summary>
    ''' Add a new bind cell to table row
    ''' </summary>
    ''' <param name="p_TableRow"></param>
    ''' <param name="p_BindField"></param>
    ''' <param name="p_Celltype"></param>
    Private Sub AddBindAdjustableCellToRow(p_TableRow As XRTableRow, p_BindField As String, p_Celltype As CellType)
        Dim valueCell As New DXCell(p_Celltype)
        With valueCell

            .CanShrink = True
            .WordWrap = True
            .TextFitMode = TextFitMode.GrowOnly
            .TextAlignment = TextAlignment.MiddleRight
            .Multiline = True
            ' Binds the cell's Value to the named field of the report data source.
            .DataBindings.Add("Value", Nothing, p_BindField)

            'inline coding (only helpful when a CR report is bound)
            'note regarding formatting: Value substitution doesn't set the Text property, while the Text property uses Formatting String;  (Sub = Format)
            'which is different in the CR designer
            AddHandler .BeforePrint, Sub()
                                         ' The current data row must be an
                                         ' AdjustableCellsSummaryInfo. The bound field name must
                                         ' be "OriginalValue" or "BestValue" to get the number
                                         ' format; any other field gets "General".
                                         Dim currentsummaryrow As AdjustableCellsSummaryInfo = Me.GetCurrentRow()
                                         'check if value is a double.NaN to replace it by "?"
                                         Dim value As String = DirectCast(valueCell, XRLabel).Value.ToString
                                         Dim doublevalue As Double
                                         'set number display format for different value
                                         Select Case p_BindField
                                             Case "OriginalValue"
                                                 'replace double with NaN by "" for OriginalValue
                                                 If currentsummaryrow.HasEmptyOriginalValue Then
                                                     .Text = ""
                                                 Else
                                                     ' Formatter must not be Nothing for rows bound on
                                                     ' OriginalValue or BestValue.
                                                     .XlsxFormatString = currentsummaryrow.Formatter.ExcelNumberFormatEquivalent(currentsummaryrow.OriginalValue)
                                                 End If

                                             Case "BestValue"
                                                 'replace double with NaN by "?" for Value
                                                 If currentsummaryrow.HasValidTrials Then
                                                     .XlsxFormatString = currentsummaryrow.Formatter.ExcelNumberFormatEquivalent(currentsummaryrow.BestValue)
                                                 Else
                                                     ' With no valid trials, the value becomes NaN and
                                                     ' the cell shows the localized none word instead of
                                                     ' a number.
                                                     DirectCast(valueCell, XRLabel).Value = Double.NaN
                                                     .Text = Context.CommonString(CommonString.None, Nothing, Nothing, Nothing)
                                                 End If

                                             Case Else
                                                 .XlsxFormatString = "General"
                                         End Select
                                         ' A NaN value in the data source is shown as the
                                         ' localized none word instead.
                                         If Double.TryParse(value, doublevalue) AndAlso Double.IsNaN(doublevalue) Then
                                             DirectCast(valueCell, XRLabel).Value = Context.CommonString(CommonString.None, Nothing, Nothing, Nothing)
                                         End If
                                     End Sub
        End With
        p_TableRow.Cells.Add(valueCell)
    End Sub

    ''' <summary>
    ''' Get a string for to localized string
    ''' </summary>
    ''' <param name="p_Text"></param>
    ''' <param name="p_SubstitutionArg0"></param>
    ''' <param name="p_SubstitutionArg1"></param>
    ''' <param name="p_SubstitutionArg2"></param>
    ''' <param name="p_SubstitutionArg3"></param>
    ''' <returns></returns>
    Private Function GetReportLocalizedString(p_Text As String, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing, Optional p_SubstitutionArg3 As String = Nothing) As String
        ' Keys are looked up with the "OptimizationReports_" prefix, so callers pass only the
        ' suffix. "HeaderParameter_Model" becomes "OptimizationReports_HeaderParameter_Model".
        Return Context.ResourceString(LocalizedStringCategory.ReportSpecific, "OptimizationReports_" & p_Text, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

    ''' <summary>
    ''' Set cell with number format
    ''' </summary>
    ''' <param name="p_Value"></param>
    ''' <param name="p_CellType"></param>
    ''' <param name="p_Formatter"></param>
    Private Function SetRowCellWithFormat(p_Value As Double, p_CellType As CellType, Optional p_Formatter As DT.XLUtil.OptimizationNumberFormatter = Nothing) As DXCell
        Dim numberFormat As String = "General"
        Dim formatedString As String = Nothing
        ' Without a formatter, the cell gets a single-space text and the "General" format.
        If p_Formatter IsNot Nothing Then
            numberFormat = p_Formatter.ExcelNumberFormatEquivalent(p_Value)
            formatedString = p_Formatter.FormatValue(p_Value, True, False)
        End If
        ' The formatted string is typed String, so this call resolves to the overload that takes
        ' the text and the format.
        Return SetRowCellWithFormat(p_Value, p_CellType, formatedString, numberFormat)
    End Function

    Private Function SetRowCellWithFormat(p_Value As Double, p_CellType As CellType, Optional p_FormattedValue As String = Nothing, Optional p_Format As String = "General") As DXCell
        Dim rowCell As New DXCell(p_CellType)
        With rowCell
            .Value = p_Value
            If p_FormattedValue IsNot Nothing Then
                .Text = p_FormattedValue
            Else
                ' A single space is used when no formatted text is given.
                .Text = " "
            End If
            .XlsxFormatString = p_Format
        End With
        Return rowCell
    End Function


#End Region

End Class
