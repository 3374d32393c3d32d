Option Explicit On
Option Strict On

Imports System.Drawing

Imports ms = Microsoft.Office.Interop.Excel
Imports mso = Microsoft.Office.Core

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''---------------------------------------------------------------------------------------------------------------
''' <summary>
''' Class for standarizing the control of a 'Report'. A report sent to Excel will be written to a new worksheet. This
''' new worksheet will have standard settings such as header etc.
''' </summary>
''' <remarks>
''' Currently the worksheet will be in white with no grid (default settings of a worksheet with the exception of pulling down a standard
''' font style.
''' </remarks>
''' ''------------------------------------------------------------------------------------------------------------
Public Class ExcelReportWorksheet

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>Default width that will be applied to all columns on a report worksheet.</summary>
    ''' <remarks>If the default report width is altered then corresponding changes may need to be made to the
    ''' SimpleCollapsiblePanel code, see SetCurrentHeaderColumnWidth and ResetHeaderColumnWidths.</remarks>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Const STANDARD_REPORT_COLUMN_WIDTH As Double = 8.45

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Flag stored on each report worksheet's top-level product name, inspected by a variety of code.
    ''' </summary>
    ''' ''------------------------------------------------------------------------------------------------------
    Private Const WORKSHEET_CREATION_TAG_NAME As String = "GalvatorReportWorksheetCreatedBy"

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Height of the Header Logo/Image of the UI controls only on the Workbook.
    ''' </summary>
    ''' ''------------------------------------------------------------------------------------------------------
    Private Const HEADER_LOGO_SIZE_60 As Integer = 60

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Determines whether or not the passed Excel worksheet was created by one of our reports.
    ''' </summary>
    ''' <param name="p_Product">
    ''' If set to a product other than <see cref="Product.Unknown"/>, then this method only returns <c>true</c>
    ''' if the worksheet was created by the specified product.
    ''' </param>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Shared Function WorksheetHasCreationTag(ByVal p_Worksheet As ms.Worksheet, _
                                                   Optional ByVal p_Product As Product = Product.Unknown) _
                                                   As Boolean

        Dim l_Worksheetname As String
        Dim l_CreationTagName As String

        Try
            Dim l_TagValue As Object = p_Worksheet.Evaluate(WORKSHEET_CREATION_TAG_NAME)
            l_CreationTagName = If(TypeOf l_TagValue Is String, CStr(l_TagValue), "")
        Catch
            l_CreationTagName = ""
        End Try

        If l_CreationTagName = "" Then
            'If we didn't find the creation tag, bail immediately
            Return False

        ElseIf p_Product = Product.Unknown Then
            'If the caller isn't asking for a specific answer based on the identity of the
            'owning product, then indicate that yes, this sheet has the creation tag
            Return True

        Else
            'Is the creation tag specific to the desired product?
            l_Worksheetname = UCase(l_CreationTagName)
            Return (l_Worksheetname = UCase(ProductInfo.ProductName(p_Product)))

        End If

    End Function

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>Tags the passed worksheet as belonging to one of our reports.</summary>
    ''' ''------------------------------------------------------------------------------------------------------
    Private Shared Sub AddCreationTagToWorksheet(ByVal p_Worksheet As ms.Worksheet, _
                                                 ByVal p_OwnerIdentifier As String)

        If p_Worksheet Is Nothing Then Throw New ArgumentNullException("Worksheet")
        If String.IsNullOrWhiteSpace(p_OwnerIdentifier) Then Throw New ArgumentException("OwnerIdentifier")

        XLWorksheet.DefinedNameSetStringValue(p_Worksheet, WORKSHEET_CREATION_TAG_NAME, p_OwnerIdentifier.Trim, False)

    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Simple constructor.
    ''' </summary>
    ''' <param name="p_Context">Add-in context.</param>
    ''' <param name="p_ExcelWorksheet">Worksheet on which to build report.</param>
    ''' <param name="p_IsCopiedWorksheet">
    ''' Whether or not the spreadsheet was created by copying an existing worksheet, which also copies any defaults
    ''' previously applied to that worksheet.
    ''' </param>
    ''' ''------------------------------------------------------------------------------------------------------
    Friend Sub New(ByVal p_Context As AddinContext, _
                   ByVal p_ExcelWorksheet As ms.Worksheet, _
                   ByVal p_IsCopiedWorksheet As Boolean)

        If p_ExcelWorksheet Is Nothing Then Throw New ArgumentNullException("ExcelWorksheet")

        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.SourceCode, "ExcelReportWorksheet")

        m_Context = p_Context
        m_ExcelWorksheet = p_ExcelWorksheet

        m_CurrentCell = CType(m_ExcelWorksheet.Cells(1, 1), ms.Range)

        AddCreationTagToWorksheet(m_ExcelWorksheet, m_Context.ProductName)

        If Not p_IsCopiedWorksheet Then
            'Copied worksheets already have certain worksheet characteristics
            ApplyDefaults()
        End If

    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>Add-in context.</summary>
    ''' <value>A AddinContext object.</value>
    ''' ''------------------------------------------------------------------------------------------------------
    Public ReadOnly Property Context() As AddinContext
        Get
            Return m_Context
        End Get
    End Property

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>Workseheet.</summary>
    ''' <value>A ms.worksheet object.</value>
    ''' ''------------------------------------------------------------------------------------------------------
    Public ReadOnly Property ExcelWorksheet() As ms.Worksheet
        Get
            Return m_ExcelWorksheet
        End Get
    End Property

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>Current location to which the next thing should be written.</summary>
    ''' <value>A Microsoft.Office.Interop.Excel.Range object.</value>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Property CurrentCell() As ms.Range
        Get
            Return m_CurrentCell
        End Get
        Set(ByVal Value As ms.Range)
            If Value IsNot Nothing Then
                If Value.Cells.Count > 1 Then
                    Throw New ArgumentException("CurrentCell must be a single cell.")
                End If

                If Not XLWorksheet.Equivalent(XLRange.ParentWorksheet(Value), m_ExcelWorksheet) Then
                    Throw New ArgumentException("CurrentCell must be on the report worksheet.")
                End If
            End If

            m_CurrentCell = Value
        End Set
    End Property

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Moves the current cell a specified number of rows and columns away.
    ''' </summary>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Sub AdvanceCurrentCell(Optional ByVal p_NumRows As Integer = 0, Optional ByVal p_NumColumns As Integer = 0)

        If p_NumRows < 0 Then
            Throw New ArgumentOutOfRangeException("NumRows")
        End If
        If p_NumColumns < 0 Then
            Throw New ArgumentOutOfRangeException("NumColumns")
        End If

        If m_CurrentCell Is Nothing Then
            Throw New NullReferenceException("CurrentCell")
        End If

        'Make sure we have enough room to add these
        CheckAvailableSpace(p_NumRows, p_NumColumns)

        m_CurrentCell = XLRange.Offset(m_CurrentCell, p_NumRows, p_NumColumns)

    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Returns whether or not a given rectangle fits on the current worksheet.
    ''' </summary>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Function HasAvailableSpace(ByVal p_NumRows As Integer, ByVal p_NumColumns As Integer) As Boolean

        If p_NumRows < 0 Then
            Throw New ArgumentOutOfRangeException("NumRows")
        End If

        If p_NumColumns < 0 Then
            Throw New ArgumentOutOfRangeException("NumColumns")
        End If

        If m_CurrentCell Is Nothing Then
            Return False
        End If

        If m_CurrentCell.Row + p_NumRows > m_ExcelWorksheet.Rows.Count Then
            Return False
        End If

        If m_CurrentCell.Column + p_NumColumns > m_ExcelWorksheet.Columns.Count Then
            Return False
        End If

        Return True
    End Function

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Check that there is enough spaces left on report to write a cell.
    ''' </summary>
    ''' <param name="p_NumRows">Number of rows we want to write to.</param>
    ''' <param name="p_NumColumns">Number of columns we want to write to</param>
    ''' ''------------------------------------------------------------------------------------------------------
    Private Sub CheckAvailableSpace(ByVal p_NumRows As Integer, ByVal p_NumColumns As Integer)

        If Not HasAvailableSpace(p_NumRows, p_NumColumns) Then
            Throw New InvalidOperationException("The spreadsheet is not large enough.")
        End If

    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Add blank rows to the current worksheet.
    ''' </summary>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Sub AddSeparatorRows(ByVal p_NumRows As Integer)

        If p_NumRows <= 0 Then
            Throw New ArgumentOutOfRangeException("NumRows")
        End If

        CheckAvailableSpace(p_NumRows, 0)

        AdvanceCurrentCell(p_NumRows, 0)
    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Add the main header to the current worksheet.
    ''' </summary>
    ''' <param name="p_MainTitle">Main Title.</param>
    ''' <param name="p_SVGLogoImage">Logo shown at the left of the header.</param>
    ''' <param name="p_AdditionalHeaderInfo">
    ''' Additional header lines.  Each non-empty argument will add a row. Arguments are expected to hold a
    ''' heading and a value separated by a tab.
    ''' </param>
    ''' <returns>Range of cells occupied by the header.</returns>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Function AddHeaderRange( _
                                    ByVal p_MainTitle As String, _
                                    ByVal p_SVGLogoImage As SVGButtonImage, _
                                    ByVal ParamArray p_AdditionalHeaderInfo() As String) _
                                    As ms.Range

        'Count the additional header lines that were actually passed
        Dim l_AdditionalHeaderLines As Integer = If(p_AdditionalHeaderInfo Is Nothing, 0, _
                                                p_AdditionalHeaderInfo.Count(Function(x) x IsNot Nothing))

        Dim l_ReportRange As ms.Range
        Dim l_ReportHeaderRange As ms.Range

        Dim l_PerformedByLabel As String
        Dim l_DateLabel As String

        Dim l_BannerTextStartPosn As Integer
        Dim p_TempPlacement As Integer
        Dim l_HeaderItemDetailStartPos(l_AdditionalHeaderLines + 1, 1) As Integer

        Dim l_TempFileName As String

        CheckAvailableSpace(1, 1)

        l_ReportRange = XLRange.Resize(CurrentCell.EntireRow, 1, Integer.MinValue)
        l_ReportHeaderRange = l_ReportRange

        ExcelReportThemes.ApplyThemeToRangeBackground(l_ReportRange, ThemeItem.ReportHeader)

        l_ReportHeaderRange.Font.ThemeFont = ms.XlThemeFont.xlThemeFontMinor
        l_ReportHeaderRange.Font.Size = 10

        Dim l_TitleRange As ms.Range = CType(l_ReportHeaderRange.Rows(1), ms.Range)
        l_TitleRange.Font.ThemeFont = ms.XlThemeFont.xlThemeFontMajor
        l_TitleRange.Font.Size = 14
        l_TitleRange.Font.Bold = True

        '
        '
        'BannerTextBox
        '
        Dim l_BannerTextBox As ms.Shape = ExcelWorksheet.Shapes.AddTextbox(mso.MsoTextOrientation.msoTextOrientationHorizontal, 60, 0, 0, 0)

        l_PerformedByLabel = m_StringServer.ResourceString("MiscText_PerformedByLabel")
        l_DateLabel = m_StringServer.ResourceString("MiscText_DateLabel")

        l_BannerTextBox.TextFrame.AutoSize = True
        l_BannerTextBox.Line.Visible = mso.MsoTriState.msoFalse
        l_BannerTextBox.TextFrame.MarginBottom = 0
        l_BannerTextBox.TextFrame.MarginRight = 0
        l_BannerTextBox.TextFrame.MarginTop = 0

        ''Freefloat the Header Text-Box
        Dim xlFreeFloating As ms.XlPlacement = ms.XlPlacement.xlFreeFloating

        l_BannerTextBox.Placement = xlFreeFloating

        '
        'Report Title
        '
        AddHeaderTitlePart(l_BannerTextBox, p_MainTitle, l_BannerTextStartPosn, False)

        '
        'PerformedBy
        '
        AddHeaderTitlePart(l_BannerTextBox, l_PerformedByLabel, l_HeaderItemDetailStartPos(0, 0))
        AddHeaderTitlePart(l_BannerTextBox, m_ExcelWorksheet.Application.UserName, p_TempPlacement, False)
        l_HeaderItemDetailStartPos(0, 1) = l_PerformedByLabel.Length
        '
        'Date
        '
        AddHeaderTitlePart(l_BannerTextBox, l_DateLabel, l_HeaderItemDetailStartPos(1, 0))
        AddHeaderTitlePart(l_BannerTextBox, (Date.Now.ToLongDateString & " " & (Date.Now.ToLongTimeString)), p_TempPlacement, False)
        l_HeaderItemDetailStartPos(1, 1) = l_DateLabel.Length


        If l_AdditionalHeaderLines > 0 Then
            '
            'Any additional items
            'Adds the additional info to the header if passed as a parameter
            Dim l_HeaderDetail() As String = p_AdditionalHeaderInfo.Where(Function(x) x IsNot Nothing).ToArray()

            Dim l_CurrentHeaderItem As String
            Dim l_HeaderItemLabel As String
            For Index As Int32 = 0 To l_AdditionalHeaderLines - 1
                l_CurrentHeaderItem = l_HeaderDetail(Index)
                l_HeaderItemLabel = Trim(StringUtil.GetNextSubString(l_CurrentHeaderItem, vbTab))
                If l_HeaderItemLabel.Contains(":") = False Then
                    l_HeaderItemLabel = l_HeaderItemLabel & ": "
                Else
                    l_HeaderItemLabel = l_HeaderItemLabel & " "
                End If
                AddHeaderTitlePart(l_BannerTextBox, l_HeaderItemLabel & l_CurrentHeaderItem, l_HeaderItemDetailStartPos(2 + Index, 0))
                l_HeaderItemDetailStartPos(2 + Index, 1) = l_HeaderItemLabel.Length
            Next
        End If

        '
        'Set default size
        l_BannerTextBox.TextFrame.Characters().Font.Size = 10
        '
        'and then apply the larger font to the main heading
        ApplyFontPropertiesToTextBox(l_BannerTextBox, l_BannerTextStartPosn, p_MainTitle.Length, 14, True)
        '
        'and then apply normal font to the rest
        For Index As Integer = 0 To l_HeaderItemDetailStartPos.GetLength(0) - 1
            ApplyFontPropertiesToTextBox(l_BannerTextBox, l_HeaderItemDetailStartPos(Index, 0), l_HeaderItemDetailStartPos(Index, 1), 10, True)
        Next

        Dim l_TempPath As String = IO.Path.GetTempPath
        l_TempFileName = IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName)
        l_TempFileName = IO.Path.Combine(l_TempPath, l_TempFileName & ".png")

        SVGImages.SaveAsImage(p_SVGLogoImage, l_TempFileName, New Size(64, 64))

        '
        'Logo - Using Theme SVG Images and this will 'Kill' the temp file
        '
        Dim l_ReportHeaderLogo As ms.Shape = ExcelWorksheet.Shapes.AddPicture(l_TempFileName, mso.MsoTriState.msoFalse, mso.MsoTriState.msoTrue, 10, 0, CSng(HEADER_LOGO_SIZE_60 * 0.75), CSng(HEADER_LOGO_SIZE_60 * 0.75))

        l_ReportHeaderLogo.Placement = xlFreeFloating

        Kill(l_TempFileName)

        Dim l_Height As Single = l_ReportHeaderLogo.Height
        If l_BannerTextBox.Height > l_Height Then
            l_Height = l_BannerTextBox.Height
        End If

        l_Height = l_Height + 20

        DirectCast(l_ReportRange.Rows(1), ms.Range).RowHeight = l_Height

        With l_BannerTextBox
            .Width = .Width * 1.3F
            .Top = l_Height / 2 - l_BannerTextBox.Height / 2 - 5
        End With

        l_ReportHeaderLogo.Top = CSng(l_Height / 2 - l_BannerTextBox.Height / 2)

        AdvanceCurrentCell(l_ReportRange.Rows.Count, 0)

        Return l_ReportRange


    End Function

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Add a Header Title Part.
    ''' </summary>
    ''' <param name="p_HeaderTextBox">Title text.</param>
    ''' <param name="p_CurrentText">Current Text to be Added.</param>
    ''' ''------------------------------------------------------------------------------------------------------
    Private Sub AddHeaderTitlePart(ByVal p_HeaderTextBox As ms.Shape, _
                          ByVal p_CurrentText As String, _
                          Optional ByRef p_StartText As Integer = 0, _
                          Optional ByVal p_NewLine As Boolean = True)

        Dim l_Len As Integer = Len(p_CurrentText)

        If p_NewLine Then
            p_HeaderTextBox.TextFrame2.TextRange.Text &= Environment.NewLine
        End If

        p_StartText = p_HeaderTextBox.TextFrame2.TextRange.Text.Length + 1
        p_HeaderTextBox.TextFrame2.TextRange.Text &= p_CurrentText

    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Apply Font Properties to a Word in a Textbox, i.e. this is to change the properties of a section of 
    ''' Text in a Text Box.
    ''' </summary>
    ''' <param name="p_HeaderTextBox">the ms.Shape representing the Phase Banner Text-Box.</param>
    ''' <param name="p_Position">Start Posicting of the Text to change the Font of.</param>
    ''' <param name="p_TextLength">How long the text to change the Font of.</param>
    ''' <param name="p_FontSize">Size of the Font.</param>
    ''' ''------------------------------------------------------------------------------------------------------
    Private Sub ApplyFontPropertiesToTextBox(ByVal p_HeaderTextBox As ms.Shape, ByVal p_Position As Integer, ByVal p_TextLength As Integer, ByVal p_FontSize As Integer, ByVal p_FontIsBold As Boolean)

        With p_HeaderTextBox.TextFrame2.TextRange.Characters(p_Position, p_TextLength).Font
            .Size = p_FontSize
            If p_FontIsBold Then
                .Bold = mso.MsoTriState.msoTrue
            Else
                .Bold = mso.MsoTriState.msoFalse
            End If
        End With

    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Underline and bold itema at the start of a cell.
    ''' </summary>
    ''' <param name="p_Cell">Cell to write to.</param>
    ''' <param name="p_ItemLeftText">Left string.</param>
    ''' <param name="p_ItemRightText">Right string.</param>
    ''' ''------------------------------------------------------------------------------------------------------
    Private Sub WriteHeaderRangeItem(ByVal p_Cell As ms.Range, _
                                     ByVal p_ItemLeftText As String, _
                                     ByVal p_ItemRightText As String)

        If m_Context.Language = Language.French AndAlso Not p_ItemLeftText.EndsWith(" ") Then
            'French typographical conventions dictate that the label has a space separating it from the ":" whereas
            'English doesn't do this.
            p_ItemLeftText &= " "
        End If

        p_Cell.Value = p_ItemLeftText & ": " & p_ItemRightText
        p_Cell.Characters(1, Len(p_ItemLeftText) + 1).Font.Bold = True

    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Add a spacing column before the main data.
    ''' </summary>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Sub AddSpacingColumn()

        ' Leave a space column at the beginning
        CType(m_ExcelWorksheet.Columns(1), ms.Range).Insert(ms.XlInsertShiftDirection.xlShiftToRight)
        CType(m_ExcelWorksheet.Columns(1), ms.Range).ColumnWidth = 0.17

    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Apply the standard report settings to the worksheet.
    ''' </summary>
    ''' <param name="p_DisplayGridLines">Whether or not grid lines are shown and printed.</param>
    ''' <param name="p_DisplayPageBreaks">Whether or not page breaks are shown.</param>
    ''' <param name="p_UseStandardColumnWidth">Whether or not all columns get the standard report width.</param>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Sub ApplyDefaults(Optional ByVal p_DisplayGridLines As Boolean = False, _
                             Optional ByVal p_DisplayPageBreaks As Boolean = False, _
                             Optional ByVal p_UseStandardColumnWidth As Boolean = True)

        Try
            CType(m_ExcelWorksheet.Parent, ms.Workbook).Windows(1).DisplayGridlines = p_DisplayGridLines
            m_ExcelWorksheet.PageSetup.PrintGridlines = p_DisplayGridLines
        Catch ex As Exception

        End Try

        If p_UseStandardColumnWidth Then
            m_ExcelWorksheet.Cells.ColumnWidth = STANDARD_REPORT_COLUMN_WIDTH
        End If

        m_ExcelWorksheet.DisplayPageBreaks = p_DisplayPageBreaks

    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Apply the standard report font to a range.
    ''' </summary>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Sub ApplyStandardFont(ByVal p_xlRange As ms.Range)

        With p_xlRange
            .Font.Name = "Calibri"
            .Font.Size = 9
            .Font.Color = ColorTranslator.ToOle(Color.Black)
            .Font.Bold = False
        End With

    End Sub

    ''---------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Apply the current defaults to the table that occupies the given range of cells.
    ''' </summary>
    ''' <param name="p_TableRange">
    ''' Range of cells occupied by the table.  Function expects that the whole of any first column will be data with
    ''' all other data cells to its right.
    ''' </param>
    ''' <param name="p_UseThemes">Whether or not to color the table using the Excel theme.</param>
    ''' <param name="p_NumHeaderRows">Number of rows at the top of the table that are header rows.</param>
    ''' <param name="p_NumHeaderColumns">
    ''' Number of columns at the left of the table which are row titles rather than data values.
    ''' </param>
    ''' <param name="p_AllBordersInsideHeaders">
    ''' Whether or not to use both horizontal and vertical lines on the header cells.
    ''' </param>
    Public Sub FormatTable(ByVal p_TableRange As ms.Range, _
                           ByVal p_UseThemes As Boolean, _
                           Optional ByVal p_NumHeaderRows As Integer = 1, _
                           Optional ByVal p_NumHeaderColumns As Integer = 1, _
                           Optional ByVal p_AllBordersInsideHeaders As Boolean = False)

        Dim l_TableWorksheet As ms.Worksheet = p_TableRange.Worksheet

        Dim l_TableHeaderRange As ms.Range = Nothing
        Dim l_TableRowTitlesRange As ms.Range = Nothing
        Dim l_TableDataRange As ms.Range

        If p_NumHeaderRows > 0 Then
            l_TableHeaderRange = XLRange.Resize(p_TableRange, p_NumHeaderRows, Integer.MinValue)
        End If
        If p_NumHeaderColumns > 0 Then
            l_TableRowTitlesRange = l_TableWorksheet.Range( _
                                                XLRange.Cell(p_TableRange, p_NumHeaderRows + 1, 1),
                                                XLRange.Cell(p_TableRange, p_TableRange.Rows.Count, p_NumHeaderColumns))
        End If
        l_TableDataRange = l_TableWorksheet.Range( _
                                            XLRange.Cell(p_TableRange, p_NumHeaderRows + 1, p_NumHeaderColumns + 1),
                                            XLRange.Cell(p_TableRange, p_TableRange.Rows.Count, p_TableRange.Columns.Count))

        ApplyStandardFont(p_TableRange)

        p_TableRange.HorizontalAlignment = ms.XlHAlign.xlHAlignLeft
        l_TableDataRange.HorizontalAlignment = ms.XlHAlign.xlHAlignRight

        'Always put thick lines around the whole of the table
        XLRange.BorderAround(p_TableRange, ms.XlBorderWeight.xlMedium)

        'Always put thin lines for the data area
        l_TableDataRange.Borders(ms.XlBordersIndex.xlInsideVertical).Weight = ms.XlBorderWeight.xlHairline
        l_TableDataRange.Borders(ms.XlBordersIndex.xlInsideHorizontal).Weight = ms.XlBorderWeight.xlHairline

        If p_UseThemes Then
            If l_TableHeaderRange IsNot Nothing Then
                If p_AllBordersInsideHeaders Then
                    ExcelReportThemes.ApplyThemeToTableTopHeader(l_TableHeaderRange, InsideBorderType.HorizontalAndVertical, TableType.Report)
                Else
                    ExcelReportThemes.ApplyThemeToTableTopHeader(l_TableHeaderRange, InsideBorderType.Vertical, TableType.Report)
                End If
            End If

            ExcelReportThemes.ApplyThemeToTableInterior(l_TableDataRange, InsideBorderType.HorizontalAndVertical, TableType.Report)

            If l_TableRowTitlesRange IsNot Nothing Then
                If p_AllBordersInsideHeaders Then
                    ExcelReportThemes.ApplyThemeToTableLeftHeader(l_TableRowTitlesRange, InsideBorderType.HorizontalAndVertical, TableType.Report)
                Else
                    ExcelReportThemes.ApplyThemeToTableLeftHeader(l_TableRowTitlesRange, InsideBorderType.Horizontal, TableType.Report)
                End If
            End If

            ExcelReportThemes.ApplyThemeToTableOutsideBorder(p_TableRange)

        Else

            l_TableDataRange.Interior.Color = ColorTranslator.ToOle(Color.White)

            If l_TableHeaderRange IsNot Nothing Then
                l_TableHeaderRange.Interior.Color = ColorTranslator.ToOle(Color.LightGray)
            End If

            If l_TableRowTitlesRange IsNot Nothing Then
                l_TableRowTitlesRange.Interior.Color = ColorTranslator.ToOle(Color.Beige)
            End If

        End If


    End Sub

    ''----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' On the default report worksheet, depending on the parameters, create a standardized cell comment which will have a background
    ''' with or without our theme settings.
    ''' </summary>
    ''' ''------------------------------------------------------------------------------------------------------
    Public Function AddCellCommentInStandarizedFormat(ByVal p_Cell As ms.Range, _
                                                      ByVal p_HeaderText As String, _
                                                      ByVal p_MainText As String, _
                                                      Optional ByVal p_UseThemes As Boolean = False, _
                                                      Optional ByVal p_CommentColor As Long = 5) As ms.Comment


        Dim l_Comment As ms.Comment = Nothing

        If p_Cell Is Nothing Then
            Throw New ArgumentNullException("p_Cell")
        End If

        p_HeaderText = Trim(p_HeaderText)
        If p_HeaderText = "" Then
            Throw New ArgumentNullException("p_HeaderText")
        End If
        p_MainText = Trim(p_MainText)
        If p_MainText = "" Then
            Throw New ArgumentNullException("p_MainText")
        End If

        Try
            p_Cell.Comment.Delete()
        Catch

        End Try

        Try

            l_Comment = p_Cell.AddComment(p_HeaderText & vbLf & p_MainText)

            With l_Comment.Shape
                .Height = 90
                .Width = 216

                .Fill.BackColor.RGB = TABLE_COMMENT_BACKGROUND_COLOR
                If p_UseThemes = False Then
                    .Line.ForeColor.RGB = TABLE_COMMENT_BORDER_COLOR
                Else
                    .Line.ForeColor.ObjectThemeColor = CType(p_CommentColor, mso.MsoThemeColorIndex)
                End If


                .Line.Weight = 2.5F

                With .TextFrame

                    With .Characters(1, Len(p_HeaderText))
                        .Font.Underline = True
                        .Font.Bold = True
                    End With

                    .AutoMargins = False
                    .MarginLeft = 3.6F
                    .MarginRight = 3.6F
                    .MarginTop = 5.76F
                    .MarginBottom = 5.76F

                End With

            End With

            l_Comment.Visible = False

        Catch ex As Exception

        End Try

        Return l_Comment

    End Function

    Private m_Context As AddinContext
    Private m_ExcelWorksheet As ms.Worksheet
    Private m_CurrentCell As ms.Range
    Private m_StringServer As StringServer

    Public Const TABLE_COMMENT_BACKGROUND_COLOR As Integer = &HFFFFFF
    Public Const TABLE_COMMENT_BORDER_COLOR As Integer = &H800000

End Class
