' Stand-in for Excel's drawing layer (Shapes, text boxes, pictures, lines and their fill/line/text formats), kept in memory.
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel

    Public Interface ColorFormat
        Property RGB As Integer
        Property ObjectThemeColor As Core.MsoThemeColorIndex
        Property SchemeColor As Integer
    End Interface
    Public Interface FillFormat
        ReadOnly Property ForeColor As ColorFormat
        ReadOnly Property BackColor As ColorFormat
        Property Visible As Core.MsoTriState
        Property Transparency As Single
        Sub Patterned(Pattern As Core.MsoPatternType)
        Sub OneColorGradient(Style As Core.MsoGradientStyle, [Variant] As Integer, Degree As Single)
        Sub UserPicture(PictureFile As String)
    End Interface
    Public Interface LineFormat
        ReadOnly Property ForeColor As ColorFormat
        Property Visible As Core.MsoTriState
        Property Weight As Single
        Property Transparency As Single
    End Interface
    Public Interface TextFrame
        Property AutoSize As Boolean
        Property MarginTop As Single
        Property MarginBottom As Single
        Property MarginLeft As Single
        Property MarginRight As Single
        Property AutoMargins As Boolean
        Property HorizontalAlignment As XlHAlign
        Property VerticalAlignment As XlVAlign
        Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
    End Interface
    Public Interface TextEffectFormat
        Property Text As String
        Property FontName As String
        Property FontSize As Single
    End Interface

    Friend Enum ShapeKind
        Shape
        TextBox
        Line
        Picture
        Chart
        Comment
    End Enum

    ''' <summary>Fill, line, colour, text frame and text effect of a shape or chart part: what is set is what is read back.</summary>
    Public Class ShapeFormat
        Implements ColorFormat, FillFormat, LineFormat, TextFrame, TextEffectFormat, Characters
        Private m_Fore, m_Back As ShapeFormat
        Public Property RGB As Integer Implements ColorFormat.RGB
        Public Property ObjectThemeColor As Core.MsoThemeColorIndex Implements ColorFormat.ObjectThemeColor
        Public Property SchemeColor As Integer Implements ColorFormat.SchemeColor
        Public Property HorizontalAlignment As XlHAlign = XlHAlign.xlHAlignLeft Implements TextFrame.HorizontalAlignment
        Public Property VerticalAlignment As XlVAlign = XlVAlign.xlVAlignTop Implements TextFrame.VerticalAlignment
        Public ReadOnly Property ForeColor As ColorFormat Implements FillFormat.ForeColor, LineFormat.ForeColor
            Get
                If m_Fore Is Nothing Then m_Fore = New ShapeFormat()
                Return m_Fore
            End Get
        End Property
        Public ReadOnly Property BackColor As ColorFormat Implements FillFormat.BackColor
            Get
                If m_Back Is Nothing Then m_Back = New ShapeFormat()
                Return m_Back
            End Get
        End Property
        Public Property Visible As Core.MsoTriState = Core.MsoTriState.msoTrue Implements FillFormat.Visible, LineFormat.Visible
        Public Property Transparency As Single Implements FillFormat.Transparency, LineFormat.Transparency
        Public Property Weight As Single = 0.75F Implements LineFormat.Weight
        Public Property Pattern As Core.MsoPatternType
        Public Property GradientStyle As Core.MsoGradientStyle
        Public Property PictureFile As String
        Public Sub Patterned(Pattern As Core.MsoPatternType) Implements FillFormat.Patterned
            Me.Pattern = Pattern
            Visible = Core.MsoTriState.msoTrue
        End Sub
        ''' <summary>
        ''' Variant and Degree are dropped in this stub, which records only the style. Excel uses
        ''' both values to shape the gradient.
        ''' </summary>
        Public Sub OneColorGradient(Style As Core.MsoGradientStyle, [Variant] As Integer, Degree As Single) Implements FillFormat.OneColorGradient
            GradientStyle = Style
            Visible = Core.MsoTriState.msoTrue
        End Sub
        Public Sub UserPicture(PictureFile As String) Implements FillFormat.UserPicture
            If Not IO.File.Exists(PictureFile) Then Throw New COMException("The specified file wasn't found.", &H800A03EC)
            Me.PictureFile = PictureFile
        End Sub
        Public Property AutoSize As Boolean Implements TextFrame.AutoSize
        Public Property MarginTop As Single = 3.6F Implements TextFrame.MarginTop
        Public Property MarginBottom As Single = 3.6F Implements TextFrame.MarginBottom
        Public Property MarginLeft As Single = 7.2F Implements TextFrame.MarginLeft
        Public Property MarginRight As Single = 7.2F Implements TextFrame.MarginRight
        Private m_AutoMargins As Boolean
        ''' <summary>True puts Excel's automatic margins back (left and right 7.2 points, top and bottom 3.6).</summary>
        Public Property AutoMargins As Boolean Implements TextFrame.AutoMargins
            Get
                Return m_AutoMargins
            End Get
            Set(value As Boolean)
                m_AutoMargins = value
                If value Then MarginLeft = 7.2F : MarginRight = 7.2F : MarginTop = 3.6F : MarginBottom = 3.6F
            End Set
        End Property
        ''' <summary>
        ''' Start and Length are ignored and the shape's own format object comes back, so any text
        ''' or font set here applies to the whole text. In Excel, this call returns only the run of
        ''' characters that Start and Length mark.
        ''' </summary>
        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters Implements TextFrame.Characters
            Return Me
        End Function
        Public Property Text As String = "" Implements TextEffectFormat.Text, Characters.Text
        Public Property FontName As String = "Calibri" Implements TextEffectFormat.FontName
        Public Property FontSize As Single = 11 Implements TextEffectFormat.FontSize
        Private ReadOnly m_FontBag As New Dictionary(Of String, Object)
        Public ReadOnly Property Font As Font Implements Characters.Font
            Get
                Return New FormatProxy(m_FontBag, "Font")
            End Get
        End Property
    End Class

    Public Interface Shape
        ReadOnly Property TopLeftCell As Range
        ReadOnly Property BottomRightCell As Range
        ReadOnly Property Fill As FillFormat
        ReadOnly Property Line As LineFormat
        ReadOnly Property TextFrame As TextFrame
        ReadOnly Property TextEffect As TextEffectFormat
        ReadOnly Property Chart As Chart
        ReadOnly Property TextFrame2 As Core.TextFrame2
        ReadOnly Property Glow As Core.GlowFormat
        Property Name As String
        Property AlternativeText As String
        Property Left As Single
        Property Top As Single
        Property Width As Single
        Property Height As Single
        Property LockAspectRatio As Core.MsoTriState
        Property Placement As XlPlacement
        Property Visible As Core.MsoTriState
        Sub Delete()
        Sub ScaleHeight(Factor As Single, RelativeToOriginalSize As Core.MsoTriState, Optional Scale As Object = Nothing)
    End Interface

    <DefaultMember("Item")>
    Public Interface Shapes
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Function Item(Index As Object) As Shape
        Function AddTextbox(Orientation As Core.MsoTextOrientation, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
        Function AddPicture(Filename As String, LinkToFile As Core.MsoTriState, SaveWithDocument As Core.MsoTriState, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
        Function AddChart(Optional XlChartType As Object = Nothing, Optional Left As Object = Nothing, Optional Top As Object = Nothing, Optional Width As Object = Nothing, Optional Height As Object = Nothing) As Shape
    End Interface

    Public Class ShapeClass
        Implements Shape
        Friend ReadOnly Sheet As WorksheetClass, Kind As ShapeKind
        Friend ChartValue As ChartClass
        Private ReadOnly m_Format As New ShapeFormat(), m_Line As New ShapeFormat(), m_Text As New ShapeFormat()
        Friend Sub New(sheet As WorksheetClass, kind As ShapeKind, name As String)
            Me.Sheet = sheet : Me.Kind = kind : Me.Name = name
        End Sub
        ''' <summary>The cell under a point, walking the sheet's column widths and row heights.</summary>
        Private Function CellAt(x As Single, y As Single) As Range
            Dim r = 1, c = 1, h = Sheet.RowHeightOf(1), w = Sheet.ColumnWidthPoints(1)
            While h <= y : r += 1 : h += Sheet.RowHeightOf(r) : End While
            While w <= x : c += 1 : w += Sheet.ColumnWidthPoints(c) : End While
            Return New RangeClass(Sheet, New Rect(r, c, r, c))
        End Function
        Public ReadOnly Property TopLeftCell As Range Implements Shape.TopLeftCell
            Get
                Return CellAt(Left, Top)
            End Get
        End Property
        Public ReadOnly Property BottomRightCell As Range Implements Shape.BottomRightCell
            Get
                Return CellAt(Left + Width, Top + Height)
            End Get
        End Property
        Public ReadOnly Property Fill As FillFormat Implements Shape.Fill
            Get
                Return m_Format
            End Get
        End Property
        Public ReadOnly Property Line As LineFormat Implements Shape.Line
            Get
                Return m_Line
            End Get
        End Property
        Public ReadOnly Property TextFrame As TextFrame Implements Shape.TextFrame
            Get
                Return m_Text
            End Get
        End Property
        Public ReadOnly Property TextEffect As TextEffectFormat Implements Shape.TextEffect
            Get
                Return m_Text
            End Get
        End Property
        Public ReadOnly Property Chart As Chart Implements Shape.Chart
            Get
                If ChartValue Is Nothing Then Throw New COMException("This member can only be accessed for a chart object.", &H800A03EC)
                Return ChartValue
            End Get
        End Property
        Private ReadOnly m_Glow As New Core.GlowFormatClass()
        Private m_Frame2 As Core.TextFrame2Class
        Public ReadOnly Property TextFrame2 As Core.TextFrame2 Implements Shape.TextFrame2
            Get
                If m_Frame2 Is Nothing Then m_Frame2 = New Core.TextFrame2Class(Function() m_Text.Text, Sub(t) m_Text.Text = t)
                Return m_Frame2
            End Get
        End Property
        Public ReadOnly Property Glow As Core.GlowFormat Implements Shape.Glow
            Get
                Return m_Glow
            End Get
        End Property
        Public Property Name As String Implements Shape.Name
        Public Property AlternativeText As String = "" Implements Shape.AlternativeText
        Public Property Left As Single Implements Shape.Left
        Public Property Top As Single Implements Shape.Top
        Public Property Width As Single Implements Shape.Width
        Public Property Height As Single Implements Shape.Height
        Public Property LockAspectRatio As Core.MsoTriState Implements Shape.LockAspectRatio
        Public Property Placement As XlPlacement = XlPlacement.xlMoveAndSize Implements Shape.Placement
        Public Property Visible As Core.MsoTriState = Core.MsoTriState.msoTrue Implements Shape.Visible
        Public Sub Delete() Implements Shape.Delete
            Sheet.ShapeList.Remove(Me)
        End Sub
        ''' <summary>
        ''' Neither RelativeToOriginalSize nor Scale is read in this stub, so Height is always
        ''' scaled from its current value. In Excel, msoTrue scales from the shape's original size
        ''' instead.
        ''' </summary>
        Public Sub ScaleHeight(Factor As Single, RelativeToOriginalSize As Core.MsoTriState, Optional Scale As Object = Nothing) Implements Shape.ScaleHeight
            Dim ratio = If(Height = 0, 1, Width / Height)
            Height *= Factor
            If LockAspectRatio = Core.MsoTriState.msoTrue Then Width = Height * ratio
        End Sub
    End Class

    Public Class ShapesCollection
        Implements Shapes
        Private ReadOnly m_Sheet As WorksheetClass, m_List As List(Of ShapeClass)
        Friend Sub New(sheet As WorksheetClass, Optional list As List(Of ShapeClass) = Nothing)
            m_Sheet = sheet : m_List = list
        End Sub
        Private ReadOnly Property List As List(Of ShapeClass)
            Get
                Return If(m_List, m_Sheet.ShapeList)
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements Shapes.Count
            Get
                Return List.Count
            End Get
        End Property
        Public Function Item(Index As Object) As Shape Implements Shapes.Item
            Dim s = If(TypeOf Index Is String, List.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase)), List.ElementAtOrDefault(CInt(Index) - 1))
            If s Is Nothing Then Throw New COMException("The item with the specified name wasn't found.", &H80070057)
            Return s
        End Function
        Private Function Add(kind As ShapeKind, label As String, left As Single, top As Single, width As Single, height As Single) As ShapeClass
            Dim s = New ShapeClass(m_Sheet, kind, label & " " & (List.Count + 1)) With {.Left = left, .Top = top, .Width = width, .Height = height}
            List.Add(s)
            Return s
        End Function
        ''' <summary>
        ''' Orientation is ignored in this stub, and the text box keeps the default frame settings.
        ''' Excel sets the text direction from it.
        ''' </summary>
        Public Function AddTextbox(Orientation As Core.MsoTextOrientation, Left As Single, Top As Single, Width As Single, Height As Single) As Shape Implements Shapes.AddTextbox
            Return Add(ShapeKind.TextBox, "TextBox", Left, Top, Width, Height)
        End Function
        ''' <summary>Adds a picture; -1 for width or height keeps the picture's own size (in points at 96 dpi).</summary>
        Public Function AddPicture(Filename As String, LinkToFile As Core.MsoTriState, SaveWithDocument As Core.MsoTriState, Left As Single, Top As Single, Width As Single, Height As Single) As Shape Implements Shapes.AddPicture
            If Not IO.File.Exists(Filename) AndAlso Not GdiPlusOpens(Filename) Then Throw New COMException("The specified file wasn't found.", &H800A03EC)
            If Width < 0 OrElse Height < 0 Then
                Using img = System.Drawing.Image.FromFile(Filename)
                    If Width < 0 Then Width = img.Width * 0.75F
                    If Height < 0 Then Height = img.Height * 0.75F
                End Using
            End If
            Dim s = Add(ShapeKind.Picture, "Picture", Left, Top, Width, Height)
            DirectCast(s.Fill, ShapeFormat).PictureFile = Filename
            Return s
        End Function
        ''' <summary>
        ''' Whether GDI+ opens the picture file: under Mono, GDI+ writes and reads a file under the very name it is given
        ''' (backslashes and all), where the file calls mapped by MONO_IOMAP look for another.
        ''' </summary>
        Private Shared Function GdiPlusOpens(Filename As String) As Boolean
            Try
                Using New System.Drawing.Bitmap(Filename)
                End Using
                Return True
            Catch ex As ArgumentException
                Return False
            End Try
        End Function
        Public Function AddChart(Optional XlChartType As Object = Nothing, Optional Left As Object = Nothing, Optional Top As Object = Nothing, Optional Width As Object = Nothing, Optional Height As Object = Nothing) As Shape Implements Shapes.AddChart
            Dim s = Add(ShapeKind.Chart, "Chart", If(RefParser.Given(Left), CSng(Left), 0), If(RefParser.Given(Top), CSng(Top), 0), If(RefParser.Given(Width), CSng(Width), 360), If(RefParser.Given(Height), CSng(Height), 216))
            s.ChartValue = New ChartClass(s)
            If RefParser.Given(XlChartType) Then s.ChartValue.ChartType = CType(CInt(XlChartType), XlChartType)
            Return s
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class
End Namespace
