Imports Galvator.Risk.Main
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil

''' <summary>
''' One node of the search tree: a workbook (ParentId -1), or one of its sheets as either the
''' whole sheet or a range on it.
''' </summary>
Public Class WhatIfAnalysisSearchRange
    Implements ICloneable

    'it is possible that this will need to become the name of a more of more complex bit map like structure to allow for multiple categories of searching
    'in which case probably just grab the reference to the ranges tyat are named by the categories and if it exists then search.  Possiblly thin if bitmap continues
    'to have each bit correspond to a given type of search that that type of search should occur in the range defined by the reference.  If bit mask is a number
    'but the contents of the name point to something that is not an actual reference, assume compatibility mode
    Private Const XLNAME_SEARCH_RANGE As String = "RiskSearchRange2"

    Public Property Id As Integer
    Public Property ParentId As Integer
    ''' <summary>
    ''' The setter needs ExcelRange already set, because the text is parsed against its sheet.
    ''' Text that is not a range on that same sheet resets the node to the whole sheet.
    ''' </summary>
    Public Property Name As String
        Get
            Select Case SearchLevel
                Case WhatIfAnalysisSearchType.Workbook
                    Return XLRange.ParentWorkbook(ExcelRange).Name

                Case WhatIfAnalysisSearchType.Worksheet
                    Return XLRange.ParentWorksheet(ExcelRange).Name

                Case WhatIfAnalysisSearchType.Range
                    Return XLRange.GetWorkbookDequalifiedAddress(ExcelRange, XLRange.ParentWorkbook(ExcelRange), True, False, False)

                Case Else
                    Return Nothing

            End Select
        End Get
        Set(value As String)
            Dim newrange As Excel.Range = XLRange.FromLocalString(value, ExcelRange.Worksheet)
            If newrange IsNot Nothing AndAlso XLWorksheet.Equivalent(newrange.Worksheet, ExcelRange.Worksheet) Then
                SearchLevel = WhatIfAnalysisSearchType.Range
                ExcelRange = newrange
            Else
                SearchLevel = WhatIfAnalysisSearchType.Worksheet
                ExcelRange = ExcelRange.Worksheet.Cells
            End If
        End Set
    End Property
    Public Property SearchLevel As WhatIfAnalysisSearchType
    Public Property ExcelRange As Excel.Range
    Public Property [Checked] As Boolean
    ''' <summary>
    ''' Workbook and sheet ids share one sequence, and one id is skipped after each workbook's
    ''' sheets. A workbook with two sheets uses 0, 1 and 2, and the next workbook starts at 4.
    ''' </summary>
    Public Shared Function ReadSearchRanges(p_Context As RiskContext, Optional p_SkipSheet As WhatIfAnalysisSearchRangeSkipSheetCallback = Nothing) As IEnumerable(Of WhatIfAnalysisSearchRange)
        Dim currId As Integer
        Dim nextId As Integer
        Dim workbooks = p_Context.KnownWorkbooks
        Dim result As List(Of WhatIfAnalysisSearchRange) = New List(Of WhatIfAnalysisSearchRange)()
        For Each knownWorkbook As RiskWorkbook In workbooks
            Dim currworkbook As Excel.Workbook = knownWorkbook.Workbook
            ' A workbook node holds its first worksheet's cells; Name reads the workbook back from
            ' that range.
            Dim rangeInfoworkbook As New WhatIfAnalysisSearchRange With {
                .ParentId = -1,
                .Id = currId,
                .SearchLevel = WhatIfAnalysisSearchType.Workbook,
                .ExcelRange = CType(currworkbook.Worksheets(1), Excel.Worksheet).Cells,
                .Checked = True
                }
            result.Add(rangeInfoworkbook)
            nextId = currId + 1
            For Each currsheet As Excel.Worksheet In currworkbook.Worksheets
                If p_SkipSheet IsNot Nothing AndAlso p_SkipSheet(currsheet) Then Continue For
                Dim foundRange = XLWorksheet.DefinedNameGetRange(currsheet, XLNAME_SEARCH_RANGE)
                Dim levelType As WhatIfAnalysisSearchType = If(foundRange IsNot Nothing, WhatIfAnalysisSearchType.Range, WhatIfAnalysisSearchType.Worksheet)
                Dim range As Excel.Range = If(levelType = WhatIfAnalysisSearchType.Range, foundRange, currsheet.Cells)
                ' A sheet is unchecked only when the name exists but holds no range, like the
                ' -1 WriteSearchRanges stores. With no name the whole sheet is searched.
                Dim isChecked As Boolean = (levelType = WhatIfAnalysisSearchType.Range OrElse Not XLWorksheet.DefinedNameExists(currsheet, XLNAME_SEARCH_RANGE, False))
                Dim rangeInfoWorksheet = New WhatIfAnalysisSearchRange With {
                    .ParentId = currId,
                    .Id = nextId,
                    .SearchLevel = levelType,
                    .ExcelRange = range,
                    .Checked = isChecked
                    }
                result.Add(rangeInfoWorksheet)
                ' The workbook stays checked only if every listed sheet is; skipped sheets
                ' don't count.
                If Not isChecked Then rangeInfoworkbook.Checked = False
                nextId += 1
            Next
            currId = nextId + 1
        Next
        Return result
    End Function

    Public Shared Sub WriteSearchRanges(p_Context As RiskContext, p_SearchRanges As IEnumerable(Of WhatIfAnalysisSearchRange))
        ' Workbook nodes fall through unwritten; all state is kept in each sheet's defined
        ' name.
        For Each searchRange As WhatIfAnalysisSearchRange In p_SearchRanges
            Select Case searchRange.SearchLevel
                Case WhatIfAnalysisSearchType.Worksheet
                    ' An absent name is what ReadSearchRanges reads as a checked whole sheet.
                    If searchRange.Checked Then
                        XLWorksheet.DefinedNameDeleteIfExists(searchRange.ExcelRange.Worksheet, XLNAME_SEARCH_RANGE)
                    Else
                        ' -1 keeps the name present but not a range, which reads back as
                        ' unchecked.
                        XLWorksheet.DefinedNameSetNumericValue(searchRange.ExcelRange.Worksheet, XLNAME_SEARCH_RANGE, -1, False)
                    End If
                Case WhatIfAnalysisSearchType.Range
                    If searchRange.Checked Then
                        XLWorksheet.DefinedNameSetRange(searchRange.ExcelRange.Worksheet, XLNAME_SEARCH_RANGE, searchRange.ExcelRange, False, True, True)
                    Else
                        XLWorksheet.DefinedNameSetNumericValue(searchRange.ExcelRange.Worksheet, XLNAME_SEARCH_RANGE, -1, False)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Shallow copy: the clone refers to the same Excel.Range object.
    ''' </summary>
    Public Function Clone() As WhatIfAnalysisSearchRange
        Return CType(Me.MemberwiseClone(), WhatIfAnalysisSearchRange)
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function
End Class

Public Class WhatIfAnalysisSearchRangesDialogConfiguration
    Public Property Fields As RiskFieldInfoCollection
End Class
