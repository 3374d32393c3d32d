' Stand-in for Excel's cell formatting objects (Font, Interior, Borders, FormatConditions, Validation) and number formats.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Global.Microsoft.Office.Interop.Excel

    ''' <summary>Font, Interior or one Border of a range: each property is kept per cell under "prefix.property".</summary>
    Public Class FormatProxy
        Implements Font, Interior, Border
        Private ReadOnly m_Range As RangeClass, m_Bag As Dictionary(Of String, Object), m_Prefix As String
        Friend Sub New(range As RangeClass, prefix As String)
            m_Range = range : m_Prefix = prefix
        End Sub
        Friend Sub New(bag As Dictionary(Of String, Object), prefix As String)
            m_Bag = bag : m_Prefix = prefix
        End Sub
        Private Shared ReadOnly Defaults As New Dictionary(Of String, Object) From {
            {"Font.Bold", False}, {"Font.Italic", False}, {"Font.Color", 0.0}, {"Font.ColorIndex", CInt(XlColorIndex.xlColorIndexAutomatic)},
            {"Font.Name", "Calibri"}, {"Font.Size", 11.0}, {"Font.Underline", CInt(XlUnderlineStyle.xlUnderlineStyleNone)}, {"Font.Strikethrough", False}, {"Font.Subscript", False}, {"Font.Superscript", False}, {"Font.OutlineFont", False}, {"Font.Shadow", False}, {"Font.Background", CInt(Constants.xlAutomatic)}, {"Font.ThemeFont", CInt(XlThemeFont.xlThemeFontMinor)}, {"Interior.ThemeColor", 0}, {"Interior.TintAndShade", 0.0},
            {"Interior.Color", 16777215.0}, {"Interior.ColorIndex", CInt(XlColorIndex.xlColorIndexNone)}, {"Interior.Pattern", CInt(Constants.xlNone)},
            {"Border.Color", 0.0}, {"Border.ColorIndex", CInt(XlColorIndex.xlColorIndexAutomatic)}, {"Border.LineStyle", CInt(XlLineStyle.xlLineStyleNone)}, {"Border.Weight", CInt(XlBorderWeight.xlThin)}}
        Private Function GetValue(name As String) As Object
            Dim dflt As Object = Nothing
            Defaults.TryGetValue(If(m_Prefix.StartsWith("Border"), "Border", m_Prefix) & "." & name, dflt)
            If m_Bag IsNot Nothing Then
                Dim v As Object = Nothing
                Return If(m_Bag.TryGetValue(m_Prefix & "." & name, v), v, dflt)
            End If
            Return m_Range.GetFormatValue(m_Prefix & "." & name, dflt)
        End Function
        Private Sub SetValue(name As String, value As Object)
            If m_Bag IsNot Nothing Then m_Bag(m_Prefix & "." & name) = value Else m_Range.SetFormat(m_Prefix & "." & name, value)
        End Sub
        Public Property Bold As Object Implements Font.Bold
            Get
                Return GetValue("Bold")
            End Get
            Set(v As Object)
                SetValue("Bold", CBool(v))
            End Set
        End Property
        Public Property Italic As Object Implements Font.Italic
            Get
                Return GetValue("Italic")
            End Get
            Set(v As Object)
                SetValue("Italic", CBool(v))
            End Set
        End Property
        Public Property Color As Object Implements Font.Color, Interior.Color, Border.Color
            Get
                Return GetValue("Color")
            End Get
            Set(v As Object)
                ' COM interop hands Excel a System.Drawing.Color as its OLE colour (BGR number).
                If TypeOf v Is System.Drawing.Color Then v = System.Drawing.ColorTranslator.ToOle(DirectCast(v, System.Drawing.Color))
                SetValue("Color", CDbl(v))
                ' A range of mixed patterns (read as DBNull, as Excel reads it) is made solid throughout.
                If m_Prefix = "Interior" AndAlso {CInt(Constants.xlNone), DBNull.Value}.Contains(GetValue("Pattern")) Then SetValue("Pattern", 1)
            End Set
        End Property
        Public Property ColorIndex As Object Implements Font.ColorIndex, Interior.ColorIndex, Border.ColorIndex
            Get
                Return GetValue("ColorIndex")
            End Get
            Set(v As Object)
                SetValue("ColorIndex", CInt(v))
                If m_Prefix = "Interior" Then SetValue("Pattern", If(CInt(v) = XlColorIndex.xlColorIndexNone, CInt(Constants.xlNone), 1))
            End Set
        End Property
        Public Property Name As Object Implements Font.Name
            Get
                Return GetValue("Name")
            End Get
            Set(v As Object)
                SetValue("Name", CStr(v))
            End Set
        End Property
        Public Property Size As Object Implements Font.Size
            Get
                Return GetValue("Size")
            End Get
            Set(v As Object)
                SetValue("Size", CDbl(v))
            End Set
        End Property
        Public Property Underline As Object Implements Font.Underline
            Get
                Return GetValue("Underline")
            End Get
            Set(v As Object)
                SetValue("Underline", CInt(v))
            End Set
        End Property
        Public Property Subscript As Object Implements Font.Subscript
            Get
                Return GetValue("Subscript")
            End Get
            Set(v As Object)
                SetValue("Subscript", CBool(v))
                If CBool(v) Then SetValue("Superscript", False)
            End Set
        End Property
        Public Property Superscript As Object Implements Font.Superscript
            Get
                Return GetValue("Superscript")
            End Get
            Set(v As Object)
                SetValue("Superscript", CBool(v))
                If CBool(v) Then SetValue("Subscript", False)
            End Set
        End Property
        Public Property OutlineFont As Object Implements Font.OutlineFont
            Get
                Return GetValue("OutlineFont")
            End Get
            Set(v As Object)
                SetValue("OutlineFont", CBool(v))
            End Set
        End Property
        Public Property Shadow As Object Implements Font.Shadow
            Get
                Return GetValue("Shadow")
            End Get
            Set(v As Object)
                SetValue("Shadow", CBool(v))
            End Set
        End Property
        Public Property Background As Object Implements Font.Background
            Get
                Return GetValue("Background")
            End Get
            Set(v As Object)
                SetValue("Background", CInt(v))
            End Set
        End Property
        Public Property Strikethrough As Object Implements Font.Strikethrough
            Get
                Return GetValue("Strikethrough")
            End Get
            Set(v As Object)
                SetValue("Strikethrough", CBool(v))
            End Set
        End Property
        ''' <summary>"Regular", "Bold", "Italic" or "Bold Italic", read from and written to Bold and Italic.</summary>
        Public Property FontStyle As Object Implements Font.FontStyle
            Get
                Dim b = Bold, i = Italic
                If TypeOf b Is DBNull OrElse TypeOf i Is DBNull Then Return DBNull.Value
                Return If(CBool(b), If(CBool(i), "Bold Italic", "Bold"), If(CBool(i), "Italic", "Regular"))
            End Get
            Set(v As Object)
                Dim s = CStr(v)
                Bold = s.IndexOf("Bold", StringComparison.OrdinalIgnoreCase) >= 0
                Italic = s.IndexOf("Italic", StringComparison.OrdinalIgnoreCase) >= 0
            End Set
        End Property
        ''' <summary>The theme font (major: headings, minor: body); setting it sets the Office theme's font name.</summary>
        Public Property ThemeFont As Object Implements Font.ThemeFont
            Get
                Return GetValue("ThemeFont")
            End Get
            Set(v As Object)
                SetValue("ThemeFont", CInt(v))
                ' These names are those of the default Office theme, whatever the workbook's theme
                ' is. Excel takes them from the workbook's own theme fonts.
                Name = If(CInt(v) = XlThemeFont.xlThemeFontMajor, "Calibri Light", "Calibri")
            End Set
        End Property
        Public Property ThemeColor As Object Implements Interior.ThemeColor
            Get
                Return GetValue("ThemeColor")
            End Get
            Set(v As Object)
                SetValue("ThemeColor", CInt(v))
            End Set
        End Property
        Public Property TintAndShade As Object Implements Interior.TintAndShade
            Get
                Return GetValue("TintAndShade")
            End Get
            Set(v As Object)
                SetValue("TintAndShade", CDbl(v))
            End Set
        End Property
        Public Property Pattern As Object Implements Interior.Pattern
            Get
                Return GetValue("Pattern")
            End Get
            Set(v As Object)
                SetValue("Pattern", CInt(v))
            End Set
        End Property
        Public Property LineStyle As Object Implements Border.LineStyle
            Get
                Return GetValue("LineStyle")
            End Get
            Set(v As Object)
                SetValue("LineStyle", CInt(v))
            End Set
        End Property
        Public Property Weight As Object Implements Border.Weight
            Get
                Return GetValue("Weight")
            End Get
            Set(v As Object)
                SetValue("Weight", CInt(v))
            End Set
        End Property
    End Class

    ''' <summary>A range's (or format condition's) borders; setting a property on all of them sets the four edges.</summary>
    Public Class BordersProxy
        Implements Borders
        Private ReadOnly m_Items As Func(Of XlBordersIndex, FormatProxy)
        Private Shared ReadOnly Edges As XlBordersIndex() = {XlBordersIndex.xlEdgeLeft, XlBordersIndex.xlEdgeTop, XlBordersIndex.xlEdgeBottom, XlBordersIndex.xlEdgeRight}
        Friend Sub New(range As RangeClass)
            m_Items = Function(i) New FormatProxy(range, "Border" & CInt(i))
        End Sub
        Friend Sub New(bag As Dictionary(Of String, Object))
            m_Items = Function(i) New FormatProxy(bag, "Border" & CInt(i))
        End Sub
        Public ReadOnly Property Count As Integer Implements Borders.Count
            Get
                Return [Enum].GetValues(GetType(XlBordersIndex)).Length
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As XlBordersIndex) As Border Implements Borders._Default
            Get
                Return m_Items(Index)
            End Get
        End Property
        Public Function Item(Index As XlBordersIndex) As Border Implements Borders.Item
            Return m_Items(Index)
        End Function
        Private Function Edge(pick As Func(Of FormatProxy, Object)) As Object
            Dim values = Edges.Select(Function(e) pick(m_Items(e))).Distinct().ToList()
            Return If(values.Count = 1, values(0), DBNull.Value)
        End Function
        Public Property Color As Object Implements Borders.Color
            Get
                Return Edge(Function(b) b.Color)
            End Get
            Set(v As Object)
                For Each e In Edges : m_Items(e).Color = v : Next
            End Set
        End Property
        Public Property ColorIndex As Object Implements Borders.ColorIndex
            Get
                Return Edge(Function(b) b.ColorIndex)
            End Get
            Set(v As Object)
                For Each e In Edges : m_Items(e).ColorIndex = v : Next
            End Set
        End Property
        Public Property LineStyle As Object Implements Borders.LineStyle
            Get
                Return Edge(Function(b) b.LineStyle)
            End Get
            Set(v As Object)
                For Each e In Edges : m_Items(e).LineStyle = v : Next
            End Set
        End Property
        Public Property Weight As Object Implements Borders.Weight
            Get
                Return Edge(Function(b) b.Weight)
            End Get
            Set(v As Object)
                For Each e In Edges : m_Items(e).Weight = v : Next
            End Set
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return [Enum].GetValues(GetType(XlBordersIndex)).Cast(Of XlBordersIndex).Select(Function(i) m_Items(i)).GetEnumerator()
        End Function
    End Class

    ''' <summary>A conditional format kept on its sheet: the cells it applies to, its rule and its own formats.</summary>
    Public Class FormatConditionClass
        Implements FormatCondition
        Friend ReadOnly Target As RangeClass
        Friend ReadOnly Bag As New Dictionary(Of String, Object)
        Friend Rule As XlFormatConditionType, [Operator] As Integer, Formula1Text As String, Formula2Text As String
        Friend Sub New(target As RangeClass)
            Me.Target = target
        End Sub
        Public ReadOnly Property AppliesTo As Range Implements FormatCondition.AppliesTo
            Get
                Return Target
            End Get
        End Property
        Public ReadOnly Property Borders As Borders Implements FormatCondition.Borders
            Get
                Return New BordersProxy(Bag)
            End Get
        End Property
        Public ReadOnly Property Font As Font Implements FormatCondition.Font
            Get
                Return New FormatProxy(Bag, "Font")
            End Get
        End Property
        Public ReadOnly Property Interior As Interior Implements FormatCondition.Interior
            Get
                Return New FormatProxy(Bag, "Interior")
            End Get
        End Property
        Public ReadOnly Property Formula1 As String Implements FormatCondition.Formula1
            Get
                Return Formula1Text
            End Get
        End Property
        Public ReadOnly Property Type As Integer Implements FormatCondition.Type
            Get
                Return Rule
            End Get
        End Property
        Public Sub Delete() Implements FormatCondition.Delete
            Target.Sheet.Conditions.Remove(Me)
        End Sub
    End Class

    Public Class FormatConditionsCollection
        Implements FormatConditions
        Private ReadOnly m_Range As RangeClass
        Friend Sub New(range As RangeClass)
            m_Range = range
        End Sub
        Private ReadOnly Property List As List(Of FormatConditionClass)
            Get
                Return m_Range.Sheet.Conditions.Where(Function(f) f.Target.IntersectWith(m_Range) IsNot Nothing).ToList()
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements FormatConditions.Count
            Get
                Return List.Count
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As Object) As Object Implements FormatConditions._Default
            Get
                Return Item(Index)
            End Get
        End Property
        Public Function Item(Index As Object) As Object Implements FormatConditions.Item
            ' An index outside the list raises .NET's ArgumentOutOfRangeException in this stub,
            ' not the COMException that Excel raises.
            Return List(CInt(Index) - 1)
        End Function
        Public Function Add(Type As XlFormatConditionType, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing, Optional [String] As Object = Nothing, Optional TextOperator As Object = Nothing, Optional DateOperator As Object = Nothing, Optional ScopeType As Object = Nothing) As Object Implements FormatConditions.Add
            Dim f = New FormatConditionClass(m_Range) With {.Rule = Type, .[Operator] = If(RefParser.Given([Operator]), CInt([Operator]), 0),
                .Formula1Text = If(RefParser.Given(Formula1), CStr(Formula1), Nothing), .Formula2Text = If(RefParser.Given(Formula2), CStr(Formula2), Nothing)}
            m_Range.Sheet.Conditions.Add(f)
            Return f
        End Function
        Public Sub Delete() Implements FormatConditions.Delete
            For Each f In List
                m_Range.Sheet.Conditions.Remove(f)
            Next
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    ''' <summary>Data validation of a range, kept per cell; reading a rule where there is none fails as in Excel.</summary>
    Public Class ValidationClass
        Implements Validation
        Private ReadOnly m_Range As RangeClass
        Friend Sub New(range As RangeClass)
            m_Range = range
        End Sub
        Private Function Rule() As Dictionary(Of String, Object)
            Dim r = TryCast(m_Range.GetFormatValue("Validation", Nothing), Dictionary(Of String, Object))
            If r Is Nothing Then Throw New Global.System.Runtime.InteropServices.COMException("Application-defined or object-defined error", &H800A03EC)
            Return r
        End Function
        Public ReadOnly Property Type As Integer Implements Validation.Type
            Get
                Return CInt(Rule()("Type"))
            End Get
        End Property
        Public ReadOnly Property Formula1 As String Implements Validation.Formula1
            Get
                Return CStr(Rule()("Formula1"))
            End Get
        End Property
        Public Property InCellDropdown As Boolean Implements Validation.InCellDropdown
            Get
                Return CBool(Rule()("InCellDropdown"))
            End Get
            Set(v As Boolean)
                Rule()("InCellDropdown") = v
            End Set
        End Property
        Public Property IgnoreBlank As Boolean Implements Validation.IgnoreBlank
            Get
                Return CBool(Rule()("IgnoreBlank"))
            End Get
            Set(v As Boolean)
                Rule()("IgnoreBlank") = v
            End Set
        End Property
        Public Property ShowError As Boolean Implements Validation.ShowError
            Get
                Return CBool(Rule()("ShowError"))
            End Get
            Set(v As Boolean)
                Rule()("ShowError") = v
            End Set
        End Property
        Public Sub Add(Type As XlDVType, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing) Implements Validation.Add
            If TypeOf m_Range.GetFormatValue("Validation", Nothing) Is Dictionary(Of String, Object) Then
                Throw New Global.System.Runtime.InteropServices.COMException("Application-defined or object-defined error", &H800A03EC)
            End If
            ' The Operator argument is ignored in this stub, so no operator is stored. Excel keeps
            ' the operator with the rule for comparison types such as whole-number limits.
            m_Range.SetFormat("Validation", New Dictionary(Of String, Object) From {{"Type", CInt(Type)}, {"AlertStyle", If(RefParser.Given(AlertStyle), CInt(AlertStyle), 1)},
                {"Formula1", If(RefParser.Given(Formula1), CStr(Formula1), "")}, {"Formula2", If(RefParser.Given(Formula2), CStr(Formula2), "")},
                {"InCellDropdown", True}, {"IgnoreBlank", True}, {"ShowError", True}})
        End Sub
        Public Sub Delete() Implements Validation.Delete
            m_Range.SetFormat("Validation", Nothing)
        End Sub
    End Class

    ''' <summary>Shows values through Excel number formats (General, 0.00, #,##0, %, E+00, dates, text "@").</summary>
    Friend Module NumberFormats
        Public Function IsDate(fmt As String) As Boolean
            If String.IsNullOrEmpty(fmt) OrElse fmt = "General" Then Return False
            Dim plain = Regex.Replace(fmt, "\[[^\]]*\]|""[^""]*""|\\.", "")
            Return Regex.IsMatch(plain, "[dyhs]|m", RegexOptions.IgnoreCase) AndAlso Not plain.Contains("0") AndAlso Not plain.Contains("#")
        End Function

        Public Function Format(value As Object, fmt As String) As String
            If value Is Nothing Then Return ""
            If TypeOf value Is Boolean Then Return If(CBool(value), "TRUE", "FALSE")
            If Formulas.IsErrorValue(value) Then Return Formulas.ErrorText(CInt(value))
            If TypeOf value Is DateTime Then value = CDate(value).ToOADate()
            If Not TypeOf value Is Double Then Return Convert.ToString(value, CultureInfo.CurrentCulture)
            Dim d = CDbl(value)
            If String.IsNullOrEmpty(fmt) OrElse fmt = "General" Then
                ' General is approximated in this stub with fixed limits and ten significant
                ' digits. Excel's General display also depends on the column's width.
                Return If(d <> 0 AndAlso (Math.Abs(d) >= 100000000000.0 OrElse Math.Abs(d) < 0.000000001), d.ToString("0.#####E+00", CultureInfo.CurrentCulture), d.ToString("G10", CultureInfo.CurrentCulture))
            End If
            If fmt = "@" Then Return d.ToString(CultureInfo.CurrentCulture)
            Dim section = fmt.Split(";"c)
            ' Only the first two sections are used in this stub: a zero takes the first section
            ' even when a third is given, and a text section is never applied. Excel uses the
            ' third section for zero.
            If d < 0 AndAlso section.Length > 1 Then fmt = section(1) : d = Math.Abs(d) Else fmt = section(0)
            ' Bracketed colours and conditions, and the _ and * fill codes, are simply dropped in
            ' this stub, so no padding space or repeated fill character appears as it does in
            ' Excel.
            fmt = Regex.Replace(fmt, "\[[^\]]*\]|_.|\*.", "")
            If IsDate(fmt) Then
                Dim net = Regex.Replace(fmt, "m+(?=[^dy]*[s])|(?<=h[^dy]*)m+", Function(m) New String("n"c, m.Length))
                ' Only the AM/PM marker becomes .NET's tt in this stub. Excel's shorter A/P marker
                ' is not converted and so is not shown as a time marker.
                net = net.Replace("m", "M").Replace("n", "m").Replace("AM/PM", "tt")
                If Not net.Contains("tt") Then net = net.Replace("h", "H")
                Return DateTime.FromOADate(d).ToString(net, CultureInfo.CurrentCulture)
            End If
            Return d.ToString(fmt, CultureInfo.CurrentCulture)
        End Function
    End Module
End Namespace
