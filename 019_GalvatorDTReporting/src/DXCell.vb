Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

''---------------------------------------------------------------------------------------------------------------
''' <summary>
''' Dev Express cells inherit from Dev Express cell objects within a TableCell object. '
''' This is to add functionality and categorise
''' </summary>
''' ''------------------------------------------------------------------------------------------------------------
Public Class DXCell
    Inherits DevExpress.XtraReports.UI.XRTableCell

    'cell can only be one of these types
    Private m_CellType As CellType
    'cell can be only one of these and is related to a cell type
    Private m_CellSubType As CellSubType

    'various colours 
    Private m_HeaderColor As Color = Color.LightGray
    ''' <summary>
    ''' A report table cell whose background colour, font and borders are chosen from the category
    ''' given when it is built, and whose text alignment can be chosen from a subcategory. Both
    ''' constructors first give every cell borders on all sides in dark grey. They then branch on
    ''' the category, so that header, subheader, table and separator cells each get their own colour
    ''' and font. Only the one-argument constructor applies the left and right padding. SetAlignment
    ''' applies the same label/data alignment rule after construction.
    ''' </summary>
    Private m_SubHeaderColor As Color = Color.WhiteSmoke
    Private m_TableColor As Color = Color.Transparent
    Private m_SeperatorColor As Color = Color.Transparent
    Private m_BorderColor As Color = Color.DarkGray
    ''' <summary>
    ''' Point sizes: header and subheader fonts use 8.5, while table and separator fonts use the
    ''' smaller 8.
    ''' </summary>
    Private Const m_FontSize As Single = 8.5F
    Private Const m_FontSizeSmall As Single = 8F

    'various fonts
    Private m_HeaderFont As New System.Drawing.Font("Tahoma", m_FontSize, FontStyle.Italic, GraphicsUnit.Point, CType(0, Byte))
    Private m_SubHeaderFont As New System.Drawing.Font("Tahoma", m_FontSize, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
    Private m_TableFont As New System.Drawing.Font("Tahoma", m_FontSizeSmall, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
    Private m_SeperatorFont As New System.Drawing.Font("Tahoma", m_FontSizeSmall, FontStyle.Italic, GraphicsUnit.Point, CType(0, Byte))

    ''' <summary>
    ''' These become the left and right padding, with top and bottom at 0, so text sits 4 units in
    ''' from each side.
    ''' </summary>
    Private m_PadLeft As Int32 = 4
    Private m_PadRight As Int32 = 4

    Public Sub New(ByVal p_CellType As CellType)

        MyBase.new()
        m_CellType = p_CellType
        MyBase.Borders = BorderSide.All
        MyBase.BorderColor = Me.m_BorderColor
        MyBase.Padding = New DevExpress.XtraPrinting.PaddingInfo(m_PadLeft, m_PadRight, 0, 0)

        ' A CellType value outside these four cases leaves the base cell's default colour and font
        ' in place.
        Select Case m_CellType
            Case CellType.Header
                MyBase.BackColor = Me.m_HeaderColor
                MyBase.Font = Me.m_HeaderFont
            Case CellType.SubHeader
                MyBase.BackColor = Me.m_SubHeaderColor
                MyBase.Font = Me.m_SubHeaderFont
            Case CellType.Table
                MyBase.BackColor = Me.m_TableColor
                MyBase.Font = Me.m_TableFont
                ' Table cells keep their text on one line rather than wrapping it.
                MyBase.Multiline = False
            Case CellType.Separator
                MyBase.BackColor = Me.m_SeperatorColor
                MyBase.Font = Me.m_SeperatorFont
        End Select

    End Sub

    Public Sub New(ByVal p_CellType As CellType, ByVal p_CellSubType As CellSubType)

        MyBase.New()
        m_CellType = p_CellType
        m_CellSubType = p_CellSubType

        MyBase.Borders = BorderSide.All
        MyBase.BorderColor = Me.m_BorderColor

        Select Case m_CellType
            Case CellType.Header
                MyBase.BackColor = Me.m_HeaderColor
                MyBase.Font = Me.m_HeaderFont
            Case CellType.SubHeader
                MyBase.BackColor = Me.m_SubHeaderColor
                MyBase.Font = Me.m_SubHeaderFont
            Case CellType.Table
                MyBase.BackColor = Me.m_TableColor
                MyBase.Font = Me.m_TableFont
                MyBase.Multiline = False

                ' Label text sits middle-left and data middle-right, so figures in a column line
                ' up on their right edge. Any other subtype keeps the base alignment, and only
                ' table cells get this rule in this constructor.
                If p_CellSubType = CellSubType.Label Then
                    MyBase.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
                ElseIf p_CellSubType = CellSubType.Data Then
                    MyBase.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                End If

            Case CellType.Separator
                MyBase.BackColor = Me.m_SeperatorColor
                MyBase.Font = Me.m_SeperatorFont
        End Select

    End Sub

    ''' <summary>
    ''' Unlike the constructor, this sets the alignment for a cell of any category. It does not
    ''' change the subtype stored in m_CellSubType.
    ''' </summary>
    Friend Sub SetAlignment(ByVal p_CellSubType As CellSubType)

        If p_CellSubType = CellSubType.Label Then
            MyBase.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        ElseIf p_CellSubType = CellSubType.Data Then
            MyBase.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        End If

    End Sub

End Class
