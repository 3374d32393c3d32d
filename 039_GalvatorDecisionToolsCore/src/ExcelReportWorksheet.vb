' Writes report content onto an Excel worksheet by moving a single-cell cursor down and across the
' sheet. Creating an instance marks the sheet with a hidden name that stores an owner identifier.
' WorksheetHasCreationTag later reads that name back. Every write checks the sheet's size limits
' first and then moves the cursor forward, so calls stack downward in the order they are made.
' AddHeaderRange puts a title block at the cursor. AddSpacingColumn pushes all content one narrow
' column to the right.
Imports Microsoft.Office.Interop

Public Class ExcelReportWorksheet
    Implements IDisposable
    ''' <summary>
    ''' Name of the workbook name that holds the owner identifier. It is stored as a formula string
    ''' constant so that Evaluate returns it.
    ''' </summary>
    Private Const WORKSHEET_CREATION_TAG_NAME As String = "GalvatorReportWorksheetCreatedBy"

    Public Const STANDARD_REPORT_COLUMN_WIDTH As Double = 8.45

    ''' <summary>
    ''' Evaluating the tag name returns the stored string when the tag is present. A missing tag
    ''' gives an error value instead, which is not a String, so the result is False. An empty owner
    ''' matches any tag, and a non-empty owner is compared without regard to case.
    ''' </summary>
    Public Shared Function WorksheetHasCreationTag(ByVal p_Worksheet As Excel.Worksheet, _
                                                   Optional ByVal p_OwnerIdentifier As String = "") As Boolean
        If p_Worksheet Is Nothing Then Throw New ArgumentNullException("Worksheet")

        p_OwnerIdentifier = Trim(p_OwnerIdentifier)

        ' Evaluate can raise a COM error. Any error here leaves the identifier empty, so the
        ' answer is "not tagged" rather than an exception.
        On Error Resume Next
        Dim l_Evaluated As Object = p_Worksheet.Evaluate(WORKSHEET_CREATION_TAG_NAME)
        Dim l_CreationID As String = ""
        If TypeOf l_Evaluated Is String Then l_CreationID = CStr(l_Evaluated)
        If Err.Number <> 0 Then l_CreationID = ""
        On Error GoTo 0

        If l_CreationID = "" Then Return False
        If p_OwnerIdentifier = "" Then Return True

        Return UCase(l_CreationID) = UCase(p_OwnerIdentifier)
    End Function

    ''' <summary>
    ''' Defines a hidden name scoped to the sheet through ExcelUtil.WorksheetQualificationPrefix.
    ''' For owner "ABC" the name refers to the formula ="ABC". A blank or all-space owner is
    ''' rejected, because an empty tag could never be read back as present.
    ''' </summary>
    Public Shared Sub AddCreationTagToWorksheet(ByVal p_Worksheet As Excel.Worksheet, ByVal p_OwnerIdentifier As String)
        If p_Worksheet Is Nothing Then Throw New System.ArgumentNullException("Worksheet")
        p_OwnerIdentifier = Trim(p_OwnerIdentifier)
        If p_OwnerIdentifier = "" Then Throw New ArgumentException("OwnerIdentifier")

        CType(p_Worksheet.Parent, Excel.Workbook).Names.Add(ExcelUtil.WorksheetQualificationPrefix(p_Worksheet) & WORKSHEET_CREATION_TAG_NAME, "=""" & p_OwnerIdentifier & """", False)
    End Sub

    ''' <summary>
    ''' Only code in the same assembly creates reports. Each new instance tags the sheet, turns off
    ''' gridlines and page-break display, and sets one uniform column width.
    ''' </summary>
    Friend Sub New(ByVal p_ExcelWorksheet As Excel.Worksheet, _
                   ByVal p_OwnerIdentifier As String, _
                   ByVal p_Language As PalLanguageID)
        If p_ExcelWorksheet Is Nothing Then Throw New ArgumentNullException("ExcelWorksheet")

        m_ExcelWorksheet = p_ExcelWorksheet
        m_OwnerIdentifier = p_OwnerIdentifier
        m_Language = p_Language

        ' The cursor always starts at A1.
        m_CurrentCell = m_ExcelWorksheet.Cells(1, 1)

        AddCreationTagToWorksheet(m_ExcelWorksheet, p_OwnerIdentifier)

        ' Gridline settings are cosmetic, so failures in them, for example when the workbook has
        ' no window, are ignored.
        On Error Resume Next
        CType(m_ExcelWorksheet.Parent, Excel.Workbook).Windows(1).DisplayGridlines = False
        m_ExcelWorksheet.PageSetup.PrintGridlines = False
        On Error GoTo 0

        m_ExcelWorksheet.Cells.ColumnWidth = STANDARD_REPORT_COLUMN_WIDTH
        m_ExcelWorksheet.DisplayPageBreaks = False
    End Sub

    ''' <summary>
    ''' Drops the references to the COM worksheet and cursor. After this, the properties return
    ''' Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            m_ExcelWorksheet = Nothing
            m_CurrentCell = Nothing
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private m_ExcelWorksheet As Excel.Worksheet
    Private m_OwnerIdentifier As String
    Private m_Language As PalLanguageID

    Private m_CurrentCell As Excel.Range
    Private disposedValue As Boolean ' To detect redundant calls

    Public ReadOnly Property ExcelWorksheet As Excel.Worksheet
        Get
            Return m_ExcelWorksheet
        End Get
    End Property

    Public ReadOnly Property OwnerIdentifier As String
        Get
            Return m_OwnerIdentifier
        End Get
    End Property

    Public ReadOnly Property Language As PalLanguageID
        Get
            Return m_Language
        End Get
    End Property

    ''' <summary>
    ''' Nothing is accepted and clears the cursor. Any other value must be exactly one cell on this
    ''' report's worksheet.
    ''' </summary>
    Public Property CurrentCell As Excel.Range
        Get
            Return m_CurrentCell
        End Get

        Set(ByVal value As Excel.Range)
            If value IsNot Nothing Then
                If value.Cells.Count > 1 Then Throw New ArgumentException("CurrentCell must be a single cell.")
                If ExcelUtil.WorksheetsAreTheSame(value.Parent, m_ExcelWorksheet) = False Then Throw New ArgumentException("CurrentCell must be on the report worksheet.")
            End If

            m_CurrentCell = value
        End Set
    End Property

    ''' <summary>
    ''' Offsets must be zero or more, so the cursor never moves up or left. The space check runs
    ''' before the move, so a failed call leaves the cursor where it was.
    ''' </summary>
    Public Sub AdvanceCurrentCell(Optional ByVal p_NumRows As Integer = 0, _
                                  Optional ByVal p_NumColumns As Integer = 0)
        If p_NumRows < 0 Then Throw New ArgumentOutOfRangeException("NumRows")
        If p_NumColumns < 0 Then Throw New ArgumentOutOfRangeException("NumColumns")
        If m_CurrentCell Is Nothing Then Throw New NullReferenceException("CurrentCell")

        CheckAvailableSpace(p_NumRows, p_NumColumns)

        m_CurrentCell = ExcelUtil.RangeOffset(m_CurrentCell, p_NumRows, p_NumColumns)
    End Sub

    ''' <summary>
    ''' Checks that the cell the given offsets would land on is still inside the sheet. For example,
    ''' with the cursor at row 10 and 5 rows asked for, row 15 must not exceed the sheet's row
    ''' count. With no cursor, the answer is False.
    ''' </summary>
    Public Function HasAvailableSpace(ByVal p_NumRows As Integer, _
                                      ByVal p_NumColumns As Integer) As Boolean
        If p_NumRows < 0 Then Throw New ArgumentOutOfRangeException("NumRows")
        If p_NumColumns < 0 Then Throw New ArgumentOutOfRangeException("NumColumns")

        If m_CurrentCell Is Nothing Then
            Return False
        ElseIf m_CurrentCell.Row + p_NumRows > m_ExcelWorksheet.Rows.Count Then
            Return False
        ElseIf m_CurrentCell.Column + p_NumColumns > m_ExcelWorksheet.Columns.Count Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Turns a False from HasAvailableSpace into an exception. Every method that moves the cursor
    ''' uses it.
    ''' </summary>
    Private Sub CheckAvailableSpace(ByVal p_NumRows As Integer, _
                                        ByVal p_NumColumns As Integer)
        If HasAvailableSpace(p_NumRows, p_NumColumns) = False Then Throw New InvalidOperationException("The spreadsheet is not large enough.")
    End Sub

    ''' <summary>
    ''' Moves the cursor down by at least one row and leaves the skipped rows blank.
    ''' </summary>
    Public Sub AddSeparatorRows(ByVal p_NumRows As Integer)
        If Not (p_NumRows > 0) Then Throw New ArgumentOutOfRangeException("NumRows")

        CheckAvailableSpace(p_NumRows, 0)

        AdvanceCurrentCell(p_NumRows, 0)
    End Sub

    ''' <summary>
    ''' Builds a block of 3 + n full-width rows: the title, "performed by" with the Excel user name,
    ''' the date and time, and then one row for each extra item. The block gets a bottom border and
    ''' fill, the cursor ends just below it, and the block is returned.
    ''' </summary>
    Public Function AddHeaderRange(ByVal mainTitle As String, _
                                   ByVal ParamArray p_AdditionalHeaderInfo() As String) As Excel.Range
        ' Reading Length fails when the caller passes Nothing as the array. In that case it counts
        ' as zero extra items.
        On Error Resume Next
        Dim l_NumAdditionalItems As Integer = p_AdditionalHeaderInfo.Length
        If Err.Number <> 0 Then l_NumAdditionalItems = 0
        On Error GoTo 0

        ' Needs room for every header row plus one column.
        CheckAvailableSpace(3 + l_NumAdditionalItems, 1)

        ' Starts from the cursor's whole row and resizes it to the header's row count.
        Dim l_HeaderRange As Excel.Range = ExcelUtil.RangeResize(CurrentCell.EntireRow, 3 + l_NumAdditionalItems, Integer.MinValue)

        Dim l_ItemText As String, l_ItemLeft As String, l_ItemRight As String
        Dim n As Integer

        With l_HeaderRange
            .Interior.Color = 12632256
            .Font.Name = "Tahoma"
            ' Body text is size 10 for Chinese and 8 for other languages. Row 1 is then raised to
            ' 14 bold.
            .Font.Size = IIf(m_Language = PalLanguageID.Chinese, 10, 8)

            With CType(.Rows(1), Excel.Range)
                .Font.Size = 14
                .Font.Bold = True
            End With

            With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                .Weight = Excel.XlBorderWeight.xlThin
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Color = ColorUtil.ColorToCOMRGBInteger(System.Drawing.Color.Black)
            End With

            With CType(.Cells(1, 1), Excel.Range)
                ' The leading apostrophe makes Excel store the title as text, even when it looks
                ' like a number or formula.
                .Value = "'" & mainTitle
                .Font.Bold = True
                .Font.Size = 14
            End With

            WriteHeaderRangeItem(.Cells(2, 1), LocalizationInternal.GetResourceString("ExcelReportWorksheet_HeaderText_PerformedBy", m_Language, Nothing, Nothing, Nothing), m_ExcelWorksheet.Application.UserName)
            WriteHeaderRangeItem(.Cells(3, 1), LocalizationInternal.GetResourceString("ExcelReportWorksheet_HeaderText_Date", m_Language, Nothing, Nothing, Nothing), DateTime.Now.ToLongDateString() & " " & DateTime.Now.ToLongTimeString())

            ' For each extra item, GetNextSubString is called with a tab delimiter to get the bold
            ' label. The value is l_ItemText as it stands after that call. Item n goes in block
            ' row 4 + n.
            For n = 0 To l_NumAdditionalItems - 1
                l_ItemText = p_AdditionalHeaderInfo(n)
                l_ItemLeft = Trim(StringUtil.GetNextSubString(l_ItemText, vbTab))
                l_ItemRight = l_ItemText
                WriteHeaderRangeItem(.Cells(4 + n, 1), l_ItemLeft, l_ItemRight)
            Next
        End With

        ' Moves the cursor to the first row under the header.
        AdvanceCurrentCell(l_HeaderRange.Rows.Count, 0)

        Return l_HeaderRange
    End Function

    ''' <summary>
    ''' Writes "label: value" into one cell and makes the label and colon bold. For "Date", the bold
    ''' part is the first 5 characters, "Date:".
    ''' </summary>
    Private Sub WriteHeaderRangeItem(ByVal p_Cell As Excel.Range, _
                                     ByVal p_ItemLeftText As String, _
                                     ByVal p_ItemRightText As String)
        ' French puts a space before the colon, giving "Date : ...". The appended space is counted
        ' in the bold length.
        If m_Language = PalLanguageID.French Then
            If Not p_ItemLeftText.EndsWith(" ") Then p_ItemLeftText &= " "
        End If

        p_Cell.Value = p_ItemLeftText & ": " & p_ItemRightText
        p_Cell.Characters(1, Len(p_ItemLeftText) + 1).Font.Bold = True
    End Sub

    ''' <summary>
    ''' Inserts a new column A and shifts all existing columns right. The new column is made very
    ''' narrow so it acts as a left margin.
    ''' </summary>
    Public Sub AddSpacingColumn()
        CType(m_ExcelWorksheet.Columns(1), Excel.Range).Insert(Excel.XlInsertShiftDirection.xlShiftToRight)
        CType(m_ExcelWorksheet.Columns(1), Excel.Range).ColumnWidth = 0.17
    End Sub
End Class
