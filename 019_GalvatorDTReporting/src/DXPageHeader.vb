' Builds a report page-header band, a 75-unit-tall strip with a stretched logo at the left and a
' bold single-line title starting at x=100. Beneath the title sits a two-column table of bold
' captions and regular values for report type, performer and date, plus an extra row on request.
' Construction only obtains a localized string source. Initialize must then be called to create
' the layout and fill the caption texts from that source. The text properties wrap the label
' controls directly, so values set before Initialize are overwritten by it, while values set
' afterwards appear in the printed header.
Imports System.ComponentModel
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Drawing

Public Class DXPageHeader
    Inherits DevExpress.XtraReports.UI.PageHeaderBand

    ''' <summary>
    ''' Label controls exist from construction but get their font, size, text and place in the band
    ''' only when Initialize runs; captions use bold 9-point Tahoma and values regular, each 15
    ''' high.
    ''' </summary>
    Private m_Title As New DevExpress.XtraReports.UI.XRLabel
    Private m_ReportTypeLabel As New DevExpress.XtraReports.UI.XRLabel
    Private m_ReportTypeValue As New DevExpress.XtraReports.UI.XRLabel
    Private m_OptionalLabel As New DevExpress.XtraReports.UI.XRLabel
    Private m_OptionalValue As New DevExpress.XtraReports.UI.XRLabel
    Private m_PerformedByLabel As New DevExpress.XtraReports.UI.XRLabel
    Private m_PerformedByValue As New DevExpress.XtraReports.UI.XRLabel
    Private m_DateLabel As New DevExpress.XtraReports.UI.XRLabel
    Private m_DateValue As New DevExpress.XtraReports.UI.XRLabel
    Private m_ProductType As Core.Product
    Private m_TitleValue As String
    Private m_ReportValue As String
    Private m_UserName As String
    ''' <summary>
    ''' Logo control, exposed through PictureBoxLogo so callers can change what Initialize puts in
    ''' it.
    ''' </summary>
    Private m_LogoPictureBox As New DevExpress.XtraReports.UI.XRPictureBox
    ''' <summary>
    ''' Source of the localized caption texts; the constructor sets it and Initialize reads it, so
    ''' Initialize depends on the context passed at construction.
    ''' </summary>
    Private m_StringServer As Core.StringServer
    ''' <summary>
    ''' Table holding the caption/value rows; it is built in Initialize and placed directly below
    ''' the title.
    ''' </summary>
    Private m_HeaderTable As DXTable

    ''' <summary>
    ''' Horizontal offset of the title and, through it, of the header table; it keeps both clear of
    ''' the 75-wide logo at x=0.
    ''' </summary>
    Private Const c_DescriptionLeft As Single = 100.0F
    Private Const c_ValueLeft As Single = 200.0F

    ''' <summary>
    ''' Only prepares the string server; the band has no child controls until Initialize is called.
    ''' </summary>
    Public Sub New(p_Context As Core.ProductContext)

        m_StringServer = p_Context.CreateStringServer(Core.LocalizedStringCategory.CoreUI, "DXPageHeader")

    End Sub


    ''' <summary>
    ''' Returns the logo control itself, so changes to its image or size affect the printed header
    ''' directly.
    ''' </summary>
    Public ReadOnly Property PictureBoxLogo() As DevExpress.XtraReports.UI.XRPictureBox
        Get
            Return m_LogoPictureBox
        End Get
    End Property


    ''' <summary>
    ''' This and the properties below read and write the Text of their label controls with no
    ''' separate copy; Initialize assigns the defaults, so set these after it to keep custom values.
    ''' </summary>
    Public Property Title() As String
        Get
            Return m_Title.Text
        End Get
        Set(ByVal Value As String)
            m_Title.Text = Value
        End Set
    End Property

    Public Property ReportTypeLabel() As String
        Get
            Return m_ReportTypeLabel.Text
        End Get
        Set(ByVal Value As String)
            m_ReportTypeLabel.Text = Value
        End Set
    End Property

    Public Property ReportTypeValue() As String
        Get
            Return m_ReportTypeValue.Text
        End Get
        Set(ByVal Value As String)
            m_ReportTypeValue.Text = Value
        End Set
    End Property

    Public Property PerformedByLabel() As String
        Get
            Return m_PerformedByLabel.Text
        End Get
        Set(ByVal Value As String)
            m_PerformedByLabel.Text = Value
        End Set
    End Property

    Public Property PerformedByValue() As String
        Get
            Return m_PerformedByValue.Text
        End Get
        Set(ByVal Value As String)
            m_PerformedByValue.Text = Value
        End Set
    End Property

    Public Property DateLabel() As String
        Get
            Return m_DateLabel.Text
        End Get
        Set(ByVal Value As String)
            m_DateLabel.Text = Value
        End Set
    End Property

    Public Property DateValue() As String
        Get
            Return m_DateValue.Text
        End Get
        Set(ByVal Value As String)
            m_DateValue.Text = Value
        End Set
    End Property


    ''' <summary>
    ''' The optional texts only show if Initialize was called with p_HasOptionalLabel True;
    ''' otherwise these labels are never placed in the table.
    ''' </summary>
    Public Property OptionalLabel() As String
        Get
            Return m_OptionalLabel.Text
        End Get
        Set(ByVal Value As String)
            m_OptionalLabel.Text = Value
        End Set
    End Property

    Public Property OptionalValue() As String
        Get
            Return m_OptionalValue.Text
        End Get
        Set(ByVal Value As String)
            m_OptionalValue.Text = Value
        End Set
    End Property


    ''' <summary>
    ''' Lays out the band and fills default texts; p_Title becomes the title text, and
    ''' p_HasOptionalLabel adds a fourth table row for the optional caption and value.
    ''' </summary>
    Public Sub Initialize(ByVal p_Title As String, Optional p_HasOptionalLabel As Boolean = False)


        m_TitleValue = p_Title
        Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.m_LogoPictureBox, Me.m_Title})

        ' Band height matches the 75x75 logo square at the top-left.
        Me.HeightF = 75.0F
        Name = "PageHeader"

        ' The SVG logo is rasterized at 64x64 and then stretched to fill the 75x75 box set below.
        m_LogoPictureBox.Image = CoreUI.SVGImages.ConvertToImage(CoreUI.SVGButtonImage.Galvator, New Size(64, 64))
        m_LogoPictureBox.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        m_LogoPictureBox.Name = "LogoPictureBox"
        m_LogoPictureBox.SizeF = New System.Drawing.SizeF(75.0!, 75.0!)
        m_LogoPictureBox.Sizing = ImageSizeMode.StretchImage

        ' StylePriority.UseFont = False lets this explicit font take effect instead of a style's
        ' font; each label below does the same.
        m_Title.Font = New Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        m_Title.LocationFloat = New DevExpress.Utils.PointFloat(DXPageHeader.c_DescriptionLeft, 0.0!)
        m_Title.Multiline = False 'we never want the title to wrap
        m_Title.Name = "Title"
        m_Title.SizeF = New System.Drawing.SizeF(600.0!, 24.0!)
        m_Title.StylePriority.UseFont = False
        m_Title.Text = m_TitleValue
        m_Title.Multiline = False
        m_Title.WordWrap = False
        ' Over-long titles are handled by shrinking (ShrinkOnly never enlarges the font) and
        ' ellipsis trimming inside the 600-wide box rather than by wrapping.
        m_Title.TextTrimming = StringTrimming.EllipsisPath
        m_Title.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly

        m_ReportTypeLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        m_ReportTypeLabel.Multiline = False
        m_ReportTypeLabel.Name = "ReportTypeLabel"
        m_ReportTypeLabel.SizeF = New System.Drawing.SizeF(140.0!, 15.0!)
        m_ReportTypeLabel.StylePriority.UseFont = False
        ' Caption text is looked up by key in the localized strings, as for the other captions
        ' below.
        m_ReportTypeLabel.Text = m_StringServer.ResourceString("MiscText_ReportLabel", Nothing, Nothing, Nothing)

        m_ReportTypeValue.Font = New System.Drawing.Font("Tahoma", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        m_ReportTypeValue.Multiline = False
        m_ReportTypeValue.Name = "ReportTypeValue"
        m_ReportTypeValue.SizeF = New System.Drawing.SizeF(450.0!, 15.0!)
        m_ReportTypeValue.StylePriority.UseFont = False
        m_ReportTypeValue.Text = m_ReportValue

        m_PerformedByLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        m_PerformedByLabel.Multiline = False
        m_PerformedByLabel.Name = "PerformedByLabel"
        m_PerformedByLabel.SizeF = New System.Drawing.SizeF(140.0!, 15.0!)
        m_PerformedByLabel.StylePriority.UseFont = False
        m_PerformedByLabel.Text = m_StringServer.ResourceString("MiscText_PerformedByLabel", Nothing, Nothing, Nothing)

        m_PerformedByValue.Font = New System.Drawing.Font("Tahoma", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        m_PerformedByValue.Multiline = False
        m_PerformedByValue.Name = "PerformedByValue"
        m_PerformedByValue.SizeF = New System.Drawing.SizeF(450.0!, 15.0!)
        m_PerformedByValue.StylePriority.UseFont = False
        ' Defaults the performer to the operating-system account name of the running process;
        ' PerformedByValue can replace it.
        m_PerformedByValue.Text = System.Environment.UserName

        m_DateLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        m_DateLabel.Multiline = False
        m_DateLabel.Name = "DateLabel"
        m_DateLabel.SizeF = New System.Drawing.SizeF(140.0!, 15.0!)
        m_DateLabel.StylePriority.UseFont = False
        m_DateLabel.Text = m_StringServer.ResourceString("MiscText_DateLabel", Nothing, Nothing, Nothing)

        m_DateValue.Font = New System.Drawing.Font("Tahoma", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        m_DateValue.Multiline = False
        m_DateValue.Name = "DateValue"
        m_DateValue.SizeF = New System.Drawing.SizeF(450.0!, 15.0!)
        m_DateValue.StylePriority.UseFont = False
        ' The date is taken when Initialize runs, in the current culture's long date format, not
        ' at print time.
        m_DateValue.Text = DateTime.Now.ToLongDateString

        m_OptionalLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        m_OptionalLabel.Multiline = False
        m_OptionalLabel.Name = "OptionalLabel"
        m_OptionalLabel.SizeF = New System.Drawing.SizeF(140.0!, 15.0!)
        m_OptionalLabel.StylePriority.UseFont = False
        ' Optional texts start empty, so an added fourth row prints blank until OptionalLabel and
        ' OptionalValue are set.
        m_OptionalLabel.Text = ""

        m_OptionalValue.Font = New System.Drawing.Font("Tahoma", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        m_OptionalValue.Multiline = False
        m_OptionalValue.Name = "OptionalValue"
        m_OptionalValue.SizeF = New System.Drawing.SizeF(450.0!, 15.0!)
        m_OptionalValue.StylePriority.UseFont = False
        m_OptionalValue.Text = ""

        m_HeaderTable = New DXTable(False)
        Dim cell As XRTableCell
        Dim row As XRTableRow
        ' Upper bound of the row loop, not a count: 2 builds rows 0 to 2 (report type, performer,
        ' date), and 3 adds row 3 for the optional pair.
        Dim nrrows As Integer = 2
        If p_HasOptionalLabel Then nrrows = 3

        For i As Integer = 0 To nrrows
            row = New XRTableRow
            m_HeaderTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {row})
            ' Only j = 0 and 1 add cells, so each row gets exactly a caption cell and a value
            ' cell; j = 2 and 3 pass through without effect.
            For j As Integer = 0 To 3
                Select Case i
                    Case 0
                        Select Case j
                            Case 0
                                cell = New XRTableCell
                                cell.Controls.AddRange(New XRControl() {m_ReportTypeLabel})

                                row.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {cell})
                            Case 1
                                cell = New XRTableCell
                                cell.Controls.AddRange(New XRControl() {m_ReportTypeValue})

                                row.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {cell})
                        End Select
                    Case 1
                        Select Case j
                            Case 0
                                cell = New XRTableCell
                                cell.Controls.AddRange(New XRControl() {m_PerformedByLabel})

                                row.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {cell})
                            Case 1
                                cell = New XRTableCell
                                cell.Controls.AddRange(New XRControl() {m_PerformedByValue})

                                row.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {cell})
                        End Select
                    Case 2
                        Select Case j
                            Case 0
                                cell = New XRTableCell
                                cell.Controls.AddRange(New XRControl() {m_DateLabel})

                                row.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {cell})
                            Case 1
                                cell = New XRTableCell
                                cell.Controls.AddRange(New XRControl() {m_DateValue})

                                row.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {cell})
                        End Select
                    Case 3
                        Select Case j
                            Case 0
                                cell = New XRTableCell
                                cell.Controls.AddRange(New XRControl() {m_OptionalLabel})

                                row.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {cell})
                            Case 1
                                cell = New XRTableCell
                                cell.Controls.AddRange(New XRControl() {m_OptionalValue})

                                row.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {cell})
                        End Select
                End Select
                ' Sets the width of the first caption cell of the first row once it exists; no
                ' other cell width is set here.
                If i = 0 And j = 0 Then row.Cells(0).WidthF = 30.0!
            Next
        Next

        ' Aligns the table with the title: same 600 width, left edge at 100, and top at 24, just
        ' under the 24-high title.
        With m_HeaderTable
            .WidthF = m_Title.WidthF
            .LeftF = m_Title.LeftF
            .TopF = m_Title.TopF + m_Title.HeightF
        End With
        ' The table joins the band only after all its rows are filled.
        Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.m_HeaderTable})

    End Sub

End Class
