' Stand-in for Excel's Range: one or more rectangular areas of a worksheet's cells, read and written in place.
Imports System.Globalization
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Rectangles of 1-based row and column numbers make up each range's areas. RangeClass reads
    ''' and writes the cells these areas cover through its worksheet's cell map, and calls the
    ''' sheet's RaiseChange after most content writes. Several members below take fewer arguments or
    ''' cases than Excel's Range does, as noted where they occur.
    ''' </summary>
    Friend Structure Rect
        Public R1, C1, R2, C2 As Integer
        Public Sub New(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Me.R1 = Math.Min(r1, r2) : Me.R2 = Math.Max(r1, r2) : Me.C1 = Math.Min(c1, c2) : Me.C2 = Math.Max(c1, c2)
        End Sub
        Public ReadOnly Property Rows As Integer
            Get
                Return R2 - R1 + 1
            End Get
        End Property
        Public ReadOnly Property Cols As Integer
            Get
                Return C2 - C1 + 1
            End Get
        End Property
        Public Function Contains(r As Integer, c As Integer) As Boolean
            Return r >= R1 AndAlso r <= R2 AndAlso c >= C1 AndAlso c <= C2
        End Function
        Public Function Intersect(o As Rect) As Rect?
            Dim a = Math.Max(R1, o.R1), b = Math.Max(C1, o.C1), c = Math.Min(R2, o.R2), d = Math.Min(C2, o.C2)
            If a > c OrElse b > d Then Return Nothing
            Return New Rect(a, b, c, d)
        End Function
    End Structure

    Friend Enum RangeMode
        Cells
        Rows
        Columns
    End Enum

    <ComVisible(True), System.Reflection.DefaultMember("_Default")>
    Public Class RangeClass
        Implements Range

        Friend ReadOnly Sheet As WorksheetClass
        Friend ReadOnly AreaList As List(Of Rect)
        Friend ReadOnly Mode As RangeMode

        Friend Sub New(sheet As WorksheetClass, area As Rect)
            Me.New(sheet, New List(Of Rect) From {area})
        End Sub
        Friend Sub New(sheet As WorksheetClass, areas As List(Of Rect), Optional mode As RangeMode = RangeMode.Cells)
            Me.Sheet = sheet : AreaList = areas : Me.Mode = mode
        End Sub

        Friend ReadOnly Property First As Rect
            Get
                Return AreaList(0)
            End Get
        End Property
        Private ReadOnly Property App As ApplicationClass
            Get
                Return Sheet.Book.App
            End Get
        End Property

        ''' <summary>Every cell position of every area, row by row.</summary>
        Friend Iterator Function CellPositions() As IEnumerable(Of Tuple(Of Integer, Integer))
            For Each a In AreaList
                For r = a.R1 To a.R2
                    For c = a.C1 To a.C2
                        Yield Tuple.Create(r, c)
                    Next
                Next
            Next
        End Function

        ''' <summary>Positions of cells that exist (have content or formats), without walking empty space.</summary>
        Friend Function StoredPositions() As List(Of Tuple(Of Integer, Integer))
            Dim total = AreaList.Sum(Function(a) CLng(a.Rows) * a.Cols)
            If total <= Sheet.CellMap.Count Then Return CellPositions().Where(Function(p) Sheet.GetCell(p.Item1, p.Item2) IsNot Nothing).ToList()
            Dim list As New List(Of Tuple(Of Integer, Integer))
            For Each k In Sheet.CellMap.Keys
                Dim r = CInt(k \ WorksheetClass.MaxColumns) + 1, c = CInt(k Mod WorksheetClass.MaxColumns) + 1
                If AreaList.Any(Function(a) a.Contains(r, c)) Then list.Add(Tuple.Create(r, c))
            Next
            Return list.OrderBy(Function(p) p.Item1).ThenBy(Function(p) p.Item2).ToList()
        End Function

        Private Function CellAt(r As Integer, c As Integer) As RangeClass
            Return New RangeClass(Sheet, New Rect(r, c, r, c))
        End Function

        Friend Function IntersectWith(o As RangeClass) As RangeClass
            Dim list As New List(Of Rect)
            For Each a In AreaList
                For Each b In o.AreaList
                    Dim x = a.Intersect(b)
                    If x.HasValue Then list.Add(x.Value)
                Next
            Next
            Return If(list.Count = 0, Nothing, New RangeClass(Sheet, list))
        End Function

        Public Property _Default(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Object Implements Range._Default
            Get
                If Not RefParser.Given(RowIndex) Then Return Value
                Return ItemAt(RowIndex, ColumnIndex)
            End Get
            Set(value As Object)
                If Not RefParser.Given(RowIndex) Then Me.Value = value Else ItemAt(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        ''' <summary>Cells(row, column) relative to the first area; one index counts across the rows (or picks a row/column).</summary>
        Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object Implements Range.Item
            Get
                Return ItemAt(RowIndex, ColumnIndex)
            End Get
            Set(value As Object)
                ItemAt(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        Friend Function ItemAt(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As RangeClass
            Dim a = First
            If Not RefParser.Given(ColumnIndex) Then
                Dim i = CInt(RowIndex) - 1
                Select Case Mode
                    Case RangeMode.Rows : Return New RangeClass(Sheet, New List(Of Rect) From {New Rect(a.R1 + i, a.C1, a.R1 + i, a.C2)}, RangeMode.Rows)
                    Case RangeMode.Columns : Return New RangeClass(Sheet, New List(Of Rect) From {New Rect(a.R1, a.C1 + i, a.R2, a.C1 + i)}, RangeMode.Columns)
                End Select
                Return CellAt(a.R1 + i \ a.Cols, a.C1 + i Mod a.Cols)
            End If
            Dim col = If(TypeOf ColumnIndex Is String, RefParser.ColumnNumber(CStr(ColumnIndex)), CInt(ColumnIndex))
            Return CellAt(a.R1 + CInt(RowIndex) - 1, a.C1 + col - 1)
        End Function

        Public ReadOnly Property Application As Application Implements Range.Application
            Get
                Return App
            End Get
        End Property
        Public ReadOnly Property Parent As Object Implements Range.Parent
            Get
                Return Sheet
            End Get
        End Property
        Public ReadOnly Property Worksheet As Worksheet Implements Range.Worksheet
            Get
                Return Sheet
            End Get
        End Property

        Public ReadOnly Property Address(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing, Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1, Optional External As Object = Nothing, Optional RelativeTo As Object = Nothing) As String Implements Range.Address
            Get
                Dim rowAbs = Not RefParser.Given(RowAbsolute) OrElse CBool(RowAbsolute)
                Dim colAbs = Not RefParser.Given(ColumnAbsolute) OrElse CBool(ColumnAbsolute)
                Dim rel = TryCast(RelativeTo, RangeClass)
                Dim baseRow = If(rel Is Nothing, 1, rel.First.R1), baseCol = If(rel Is Nothing, 1, rel.First.C1)
                Dim text = String.Join(",", AreaList.Select(Function(a) RefParser.AreaAddress(a, rowAbs, colAbs, ReferenceStyle, baseRow, baseCol)))
                If RefParser.Given(External) AndAlso CBool(External) Then
                    Dim plain = RefParser.QuoteSheet(Sheet.Name) = Sheet.Name AndAlso System.Text.RegularExpressions.Regex.IsMatch(Sheet.Book.Name, "^[A-Za-z0-9_.]+$")
                    text = If(plain, "[" & Sheet.Book.Name & "]" & Sheet.Name, "'[" & Sheet.Book.Name.Replace("'", "''") & "]" & Sheet.Name.Replace("'", "''") & "'") & "!" & text
                End If
                Return text
            End Get
        End Property
        Public ReadOnly Property AddressLocal(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing, Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1, Optional External As Object = Nothing, Optional RelativeTo As Object = Nothing) As String Implements Range.AddressLocal
            Get
                Return Address(RowAbsolute, ColumnAbsolute, ReferenceStyle, External, RelativeTo).Replace(",", CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            End Get
        End Property

        Public ReadOnly Property Areas As Areas Implements Range.Areas
            Get
                Return New AreasCollection(AreaList.Select(Function(a) New RangeClass(Sheet, a)).ToList())
            End Get
        End Property
        Public ReadOnly Property Cells As Range Implements Range.Cells
            Get
                Return New RangeClass(Sheet, AreaList, RangeMode.Cells)
            End Get
        End Property
        Public ReadOnly Property Rows As Range Implements Range.Rows
            Get
                Return New RangeClass(Sheet, AreaList, RangeMode.Rows)
            End Get
        End Property
        Public ReadOnly Property Columns As Range Implements Range.Columns
            Get
                Return New RangeClass(Sheet, AreaList, RangeMode.Columns)
            End Get
        End Property
        Public ReadOnly Property EntireRow As Range Implements Range.EntireRow
            Get
                Return New RangeClass(Sheet, AreaList.Select(Function(a) New Rect(a.R1, 1, a.R2, WorksheetClass.MaxColumns)).ToList(), RangeMode.Rows)
            End Get
        End Property
        Public ReadOnly Property EntireColumn As Range Implements Range.EntireColumn
            Get
                Return New RangeClass(Sheet, AreaList.Select(Function(a) New Rect(1, a.C1, WorksheetClass.MaxRows, a.C2)).ToList(), RangeMode.Columns)
            End Get
        End Property

        ''' <summary>Grows the first area while any cell touching its edge (diagonals too) has content.</summary>
        Public ReadOnly Property CurrentRegion As Range Implements Range.CurrentRegion
            Get
                Dim a = First
                Dim grown = True
                While grown
                    grown = False
                    Dim b = New Rect(Math.Max(1, a.R1 - 1), Math.Max(1, a.C1 - 1), Math.Min(WorksheetClass.MaxRows, a.R2 + 1), Math.Min(WorksheetClass.MaxColumns, a.C2 + 1))
                    For Each p In New RangeClass(Sheet, b).StoredPositions()
                        If a.Contains(p.Item1, p.Item2) OrElse Sheet.GetCell(p.Item1, p.Item2).IsEmpty Then Continue For
                        a = New Rect(Math.Min(a.R1, p.Item1), Math.Min(a.C1, p.Item2), Math.Max(a.R2, p.Item1), Math.Max(a.C2, p.Item2))
                        grown = True
                    Next
                End While
                Return New RangeClass(Sheet, a)
            End Get
        End Property
        Public ReadOnly Property CurrentArray As Range Implements Range.CurrentArray
            Get
                Dim c = Sheet.GetCell(First.R1, First.C1)
                If c Is Nothing OrElse Not c.ArrayArea.HasValue Then Throw New COMException("No cells were found.", &H800A03EC)
                Return New RangeClass(Sheet, c.ArrayArea.Value)
            End Get
        End Property
        Public ReadOnly Property MergeArea As Range Implements Range.MergeArea
            Get
                Dim m = Sheet.Merged.Where(Function(x) x.Contains(First.R1, First.C1)).ToList()
                Return If(m.Count > 0, New RangeClass(Sheet, m(0)), CellAt(First.R1, First.C1))
            End Get
        End Property

        Public ReadOnly Property DirectPrecedents As Range Implements Range.DirectPrecedents
            Get
                Return Found(Formulas.PrecedentsOf(Me, False))
            End Get
        End Property
        Public ReadOnly Property Precedents As Range Implements Range.Precedents
            Get
                Return Found(Formulas.PrecedentsOf(Me, True))
            End Get
        End Property
        Public ReadOnly Property DirectDependents As Range Implements Range.DirectDependents
            Get
                Return Found(Formulas.DependentsOf(Me, False))
            End Get
        End Property
        Public ReadOnly Property Dependents As Range Implements Range.Dependents
            Get
                Return Found(Formulas.DependentsOf(Me, True))
            End Get
        End Property
        Private Function Found(list As List(Of Rect)) As RangeClass
            If list.Count = 0 Then Throw New COMException("No cells were found.", &H800A03EC)
            Return New RangeClass(Sheet, list)
        End Function

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements Range.Range
            Get
                Dim r = DirectCast(RefParser.RangeOf(App, Sheet, Cell1, Cell2), RangeClass)
                Return New RangeClass(Sheet, r.AreaList.Select(Function(a) New Rect(a.R1 + First.R1 - 1, a.C1 + First.C1 - 1, a.R2 + First.R1 - 1, a.C2 + First.C1 - 1)).ToList())
            End Get
        End Property
        Public ReadOnly Property Offset(Optional RowOffset As Object = Nothing, Optional ColumnOffset As Object = Nothing) As Range Implements Range.Offset
            Get
                Dim dr = If(RefParser.Given(RowOffset), CInt(RowOffset), 0), dc = If(RefParser.Given(ColumnOffset), CInt(ColumnOffset), 0)
                Dim list = AreaList.Select(Function(a) New Rect(a.R1 + dr, a.C1 + dc, a.R2 + dr, a.C2 + dc)).ToList()
                If list.Any(Function(a) a.R1 < 1 OrElse a.C1 < 1 OrElse a.R2 > WorksheetClass.MaxRows OrElse a.C2 > WorksheetClass.MaxColumns) Then
                    Throw New COMException("Application-defined or object-defined error", &H800A03EC)
                End If
                Return New RangeClass(Sheet, list, Mode)
            End Get
        End Property
        Public ReadOnly Property Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range Implements Range.Resize
            Get
                Dim a = First
                Dim rows = If(RefParser.Given(RowSize), CInt(RowSize), a.Rows), cols = If(RefParser.Given(ColumnSize), CInt(ColumnSize), a.Cols)
                If rows < 1 OrElse cols < 1 Then Throw New COMException("Application-defined or object-defined error", &H800A03EC)
                Return New RangeClass(Sheet, New Rect(a.R1, a.C1, a.R1 + rows - 1, a.C1 + cols - 1))
            End Get
        End Property
        Public ReadOnly Property Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters Implements Range.Characters
            Get
                Dim cell = CellAt(First.R1, First.C1)
                Return New TextCharacters(Function() CStr(cell.Text), Sub(t) cell.Value = t, cell.Font, If(RefParser.Given(Start), CInt(Start), 1), If(RefParser.Given(Length), CInt(Length), -1))
            End Get
        End Property

        Public ReadOnly Property Row As Integer Implements Range.Row
            Get
                Return First.R1
            End Get
        End Property
        Public ReadOnly Property Column As Integer Implements Range.Column
            Get
                Return First.C1
            End Get
        End Property
        Private Function CountOf() As Long
            Select Case Mode
                Case RangeMode.Rows : Return AreaList.Sum(Function(a) CLng(a.Rows))
                Case RangeMode.Columns : Return AreaList.Sum(Function(a) CLng(a.Cols))
            End Select
            Return AreaList.Sum(Function(a) CLng(a.Rows) * a.Cols)
        End Function
        Public ReadOnly Property Count As Integer Implements Range.Count
            Get
                Dim n = CountOf()
                If n > Integer.MaxValue Then Throw New COMException("Overflow", &H800A0006)
                Return CInt(n)
            End Get
        End Property
        Public ReadOnly Property CountLarge As Object Implements Range.CountLarge
            Get
                Return CountOf()
            End Get
        End Property

        ''' <summary>True or False when every cell agrees, else Null (DBNull), as Excel reports mixed ranges.</summary>
        Private Function Common(Of T)(pick As Func(Of CellData, T)) As Object
            Dim result As Object = Nothing
            Dim firstSeen = False
            For Each a In AreaList
                Dim positions = If(CLng(a.Rows) * a.Cols > 100000, New RangeClass(Sheet, a).StoredPositions(), New RangeClass(Sheet, a).CellPositions().ToList())
                For Each p In positions
                    Dim v As Object = pick(Sheet.GetCell(p.Item1, p.Item2))
                    If Not firstSeen Then
                        result = v : firstSeen = True
                    ElseIf Not Object.Equals(result, v) Then
                        Return DBNull.Value
                    End If
                Next
            Next
            Return result
        End Function
        Public ReadOnly Property HasFormula As Object Implements Range.HasFormula
            Get
                Return Common(Function(c) c IsNot Nothing AndAlso c.Formula IsNot Nothing)
            End Get
        End Property
        Public ReadOnly Property HasArray As Object Implements Range.HasArray
            Get
                Return Common(Function(c) c IsNot Nothing AndAlso c.ArrayArea.HasValue)
            End Get
        End Property
        Public ReadOnly Property MergeCells As Object Implements Range.MergeCells
            Get
                Return CellPositions().Select(Function(p) Sheet.Merged.Any(Function(m) m.Contains(p.Item1, p.Item2))).Distinct().
                    Aggregate(CObj(Nothing), Function(acc, v) If(acc Is Nothing, CObj(v), DBNull.Value))
            End Get
        End Property
        ''' <summary>The first cell's value as its number format shows it.</summary>
        Public ReadOnly Property Text As Object Implements Range.Text
            Get
                ' Only the first cell is read, so a multi-cell range whose cells show different
                ' text still gives that cell's text, where Excel gives Null. The text also never
                ' turns into number signs when the column is too narrow to show it, as Excel's
                ' Text does.
                Dim c = Sheet.GetCell(First.R1, First.C1)
                If c Is Nothing Then Return ""
                Return NumberFormats.Format(ValueOf(c, False), c.NumberFormat)
            End Get
        End Property
        Public ReadOnly Property Left As Object Implements Range.Left
            Get
                Return Enumerable.Range(1, First.C1 - 1).Sum(Function(c) Sheet.ColumnWidthPoints(c))
            End Get
        End Property
        Public ReadOnly Property Top As Object Implements Range.Top
            Get
                Return Enumerable.Range(1, First.R1 - 1).Sum(Function(r) Sheet.RowHeightOf(r))
            End Get
        End Property
        Public ReadOnly Property Width As Object Implements Range.Width
            Get
                Return Enumerable.Range(First.C1, First.Cols).Sum(Function(c) Sheet.ColumnWidthPoints(c))
            End Get
        End Property
        Public ReadOnly Property Height As Object Implements Range.Height
            Get
                Return Enumerable.Range(First.R1, First.Rows).Sum(Function(r) Sheet.RowHeightOf(r))
            End Get
        End Property
        Public ReadOnly Property Font As Font Implements Range.Font
            Get
                Return New FormatProxy(Me, "Font")
            End Get
        End Property
        Public ReadOnly Property Interior As Interior Implements Range.Interior
            Get
                Return New FormatProxy(Me, "Interior")
            End Get
        End Property
        Public ReadOnly Property Borders As Borders Implements Range.Borders
            Get
                Return New BordersProxy(Me)
            End Get
        End Property
        Public ReadOnly Property Comment As Comment Implements Range.Comment
            Get
                Return Sheet.GetCell(First.R1, First.C1)?.Comment
            End Get
        End Property
        Public ReadOnly Property FormatConditions As FormatConditions Implements Range.FormatConditions
            Get
                Return New FormatConditionsCollection(Me)
            End Get
        End Property
        Public ReadOnly Property Validation As Validation Implements Range.Validation
            Get
                Return New ValidationClass(Me)
            End Get
        End Property

        ''' <summary>A cell's value: a formula's result (live in automatic calculation), dates as Date unless raw (Value2).</summary>
        Friend Function ValueOf(c As CellData, raw As Boolean) As Object
            If c Is Nothing Then Return Nothing
            Dim v = c.Value
            If c.Formula IsNot Nothing Then
                If App.Books.Count > 0 AndAlso App.Calculation <> XlCalculation.xlCalculationManual Then c.Cached = Formulas.EvaluateCell(Sheet, c)
                v = c.Cached
            End If
            If Not raw AndAlso TypeOf v Is Double AndAlso NumberFormats.IsDate(c.NumberFormat) Then
                Try
                    Return DateTime.FromOADate(CDbl(v))
                Catch ex As ArgumentException
                End Try
            End If
            Return v
        End Function

        Private Function Grid(pick As Func(Of CellData, Object)) As Object
            Dim a = First
            If a.Rows = 1 AndAlso a.Cols = 1 Then Return pick(Sheet.GetCell(a.R1, a.C1))
            Dim arr = Array.CreateInstance(GetType(Object), New Integer() {a.Rows, a.Cols}, New Integer() {1, 1})
            For r = 1 To a.Rows
                For c = 1 To a.Cols
                    arr.SetValue(pick(Sheet.GetCell(a.R1 + r - 1, a.C1 + c - 1)), r, c)
                Next
            Next
            Return arr
        End Function

        ''' <summary>Writes a value or a 2-D/1-D array over the first area (a single value fills every cell), then raises Change.</summary>
        Private Sub Store(value As Object, put As Action(Of CellData, Object))
            Sheet.CheckUnprotected(Me)
            StoreArea(value, put)
            If Not TypeOf value Is Array Then
                For Each x In AreaList.Skip(1)
                    Dim other = New RangeClass(Sheet, x)
                    other.StoreArea(value, put)
                Next
            End If
            Sheet.RaiseChange(Me)
        End Sub

        Private Sub StoreArea(value As Object, put As Action(Of CellData, Object))
            Dim a = First
            Dim arr = TryCast(value, Array)
            For r = 0 To a.Rows - 1
                For c = 0 To a.Cols - 1
                    Dim v As Object = value
                    If arr IsNot Nothing AndAlso arr.Rank = 2 Then
                        Dim rr = arr.GetLowerBound(0) + r, cc = arr.GetLowerBound(1) + c
                        v = If(rr <= arr.GetUpperBound(0) AndAlso cc <= arr.GetUpperBound(1), arr.GetValue(rr, cc), Formulas.ErrNA)
                    ElseIf arr IsNot Nothing Then
                        Dim i = arr.GetLowerBound(0) + c
                        v = If(i <= arr.GetUpperBound(0), arr.GetValue(i), Formulas.ErrNA)
                    End If
                    put(Sheet.EnsureCell(a.R1 + r, a.C1 + c), v)
                Next
            Next
        End Sub

        Private Shared Sub PutValue(c As CellData, v As Object)
            v = If(TypeOf v Is RangeClass, DirectCast(v, RangeClass).Value2, v)
            If TypeOf v Is String AndAlso CStr(v).StartsWith("'") Then
                ' Excel's prefix character: the rest is kept as text, not read as a formula, number or truth value.
                c.Formula = Nothing
                c.ArrayArea = Nothing
                c.Value = If(CStr(v).Length > 1, CStr(v).Substring(1), Nothing)
                Return
            End If
            If TypeOf v Is String AndAlso CStr(v).StartsWith("=") AndAlso CStr(v).Length > 1 Then
                c.Formula = CStr(v)
                Return
            End If
            c.Formula = Nothing
            c.ArrayArea = Nothing
            If TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "") Then v = Nothing
            If TypeOf v Is DateTime Then
                If c.NumberFormat = "General" Then c.NumberFormat = If(CDate(v).TimeOfDay.Ticks = 0, "m/d/yyyy", "m/d/yyyy h:mm")
                v = CDate(v).ToOADate()
            ElseIf TypeOf v Is String AndAlso c.NumberFormat <> "@" Then
                Dim d As Double
                ' Only plain numbers and TRUE/FALSE are recognized in text. Excel also turns date
                ' and time text into dates, and text with thousands separators, percent signs or
                ' currency symbols into numbers; such text stays text here.
                If Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.CurrentCulture, d) Then v = d
                If String.Equals(CStr(v), "TRUE", StringComparison.OrdinalIgnoreCase) Then v = True
                If String.Equals(CStr(v), "FALSE", StringComparison.OrdinalIgnoreCase) Then v = False
            ElseIf v IsNot Nothing AndAlso Not TypeOf v Is Boolean AndAlso Not TypeOf v Is String AndAlso TypeOf v Is IConvertible Then
                v = Convert.ToDouble(v, CultureInfo.InvariantCulture)
            End If
            c.Value = v
        End Sub

        Private Sub PutFormula(c As CellData, v As Object, style As XlReferenceStyle, r As Integer, col As Integer)
            Dim text = If(v Is Nothing, "", CStr(v))
            If style = XlReferenceStyle.xlR1C1 AndAlso text.StartsWith("=") Then text = RefParser.ConvertFormula(text, XlReferenceStyle.xlR1C1, XlReferenceStyle.xlA1, -1, r, col)
            PutValue(c, text)
            If c.Formula IsNot Nothing Then c.Cached = Formulas.EvaluateCell(Sheet, c)
        End Sub

        ''' <summary>
        ''' RangeValueDataType is ignored. The getter never returns Currency for currency-formatted
        ''' cells, while Excel's Value does; that is what sets Excel's Value apart from Value2. Here
        ''' the only difference from Value2 is that date-formatted numbers become Date.
        ''' </summary>
        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object Implements Range.Value
            Get
                Return Grid(Function(c) ValueOf(c, False))
            End Get
            Set(v As Object)
                Store(v, AddressOf PutValue)
                For Each c In StoredPositions().Select(Function(p) Sheet.GetCell(p.Item1, p.Item2)).Where(Function(x) x.Formula IsNot Nothing)
                    c.Cached = Formulas.EvaluateCell(Sheet, c)
                Next
            End Set
        End Property
        Public Property Value2 As Object Implements Range.Value2
            Get
                Return Grid(Function(c) ValueOf(c, True))
            End Get
            Set(v As Object)
                Value = v
            End Set
        End Property

        Private Function FormulaText(c As CellData, style As XlReferenceStyle, r As Integer, col As Integer) As Object
            If c Is Nothing Then Return ""
            If c.Formula IsNot Nothing Then
                Return If(style = XlReferenceStyle.xlR1C1, RefParser.ConvertFormula(c.Formula, XlReferenceStyle.xlA1, XlReferenceStyle.xlR1C1, -1, r, col), c.Formula)
            End If
            If c.Value Is Nothing Then Return ""
            If TypeOf c.Value Is Boolean Then Return If(CBool(c.Value), "TRUE", "FALSE")
            If TypeOf c.Value Is Double AndAlso NumberFormats.IsDate(c.NumberFormat) Then Return NumberFormats.Format(c.Value, c.NumberFormat)
            Return Convert.ToString(c.Value, CultureInfo.InvariantCulture)
        End Function
        Private Function FormulaGrid(style As XlReferenceStyle) As Object
            Dim a = First
            If a.Rows = 1 AndAlso a.Cols = 1 Then Return FormulaText(Sheet.GetCell(a.R1, a.C1), style, a.R1, a.C1)
            Dim arr = Array.CreateInstance(GetType(Object), New Integer() {a.Rows, a.Cols}, New Integer() {1, 1})
            For r = 1 To a.Rows
                For c = 1 To a.Cols
                    arr.SetValue(FormulaText(Sheet.GetCell(a.R1 + r - 1, a.C1 + c - 1), style, a.R1 + r - 1, a.C1 + c - 1), r, c)
                Next
            Next
            Return arr
        End Function
        Private Sub SetFormulas(v As Object, style As XlReferenceStyle)
            Dim a = First
            Dim arr = TryCast(v, Array)
            If arr Is Nothing AndAlso style = XlReferenceStyle.xlA1 AndAlso TypeOf v Is String AndAlso CStr(v).StartsWith("=") AndAlso (a.Rows > 1 OrElse a.Cols > 1) Then
                ' One A1 formula over many cells: relative references move with each cell, as in Excel.
                Dim r1c1 = RefParser.ConvertFormula(CStr(v), XlReferenceStyle.xlA1, XlReferenceStyle.xlR1C1, -1, a.R1, a.C1)
                SetFormulas(r1c1, XlReferenceStyle.xlR1C1)
                Return
            End If
            Dim pos = 0
            Store(v, Sub(c, x)
                         Dim r = a.R1 + pos \ a.Cols, col = a.C1 + pos Mod a.Cols
                         pos += 1
                         PutFormula(c, x, style, r, col)
                     End Sub)
        End Sub
        Public Property Formula As Object Implements Range.Formula
            Get
                Return FormulaGrid(XlReferenceStyle.xlA1)
            End Get
            Set(v As Object)
                SetFormulas(v, XlReferenceStyle.xlA1)
            End Set
        End Property
        ''' <summary>
        ''' Same as Formula in this stub. Excel's FormulaLocal reads and writes formulas in the
        ''' user's language, with localized function names and separators.
        ''' </summary>
        Public Property FormulaLocal As Object Implements Range.FormulaLocal
            Get
                Return FormulaGrid(XlReferenceStyle.xlA1)
            End Get
            Set(v As Object)
                SetFormulas(v, XlReferenceStyle.xlA1)
            End Set
        End Property
        Public Property FormulaR1C1 As Object Implements Range.FormulaR1C1
            Get
                Return FormulaGrid(XlReferenceStyle.xlR1C1)
            End Get
            Set(v As Object)
                SetFormulas(v, XlReferenceStyle.xlR1C1)
            End Set
        End Property
        ''' <summary>
        ''' Same as FormulaR1C1 in this stub. Excel's FormulaR1C1Local uses the user's language for
        ''' function names, separators and the row and column letters.
        ''' </summary>
        Public Property FormulaR1C1Local As Object Implements Range.FormulaR1C1Local
            Get
                Return FormulaGrid(XlReferenceStyle.xlR1C1)
            End Get
            Set(v As Object)
                SetFormulas(v, XlReferenceStyle.xlR1C1)
            End Set
        End Property
        ''' <summary>An array formula is one formula held by every cell of the block; its value shows in the first cell.</summary>
        Public Property FormulaArray As Object Implements Range.FormulaArray
            Get
                Dim c = Sheet.GetCell(First.R1, First.C1)
                Return If(c IsNot Nothing AndAlso c.ArrayArea.HasValue, c.Formula, FormulaText(c, XlReferenceStyle.xlA1, First.R1, First.C1))
            End Get
            Set(v As Object)
                Dim a = First
                Store(Nothing, Sub(c, x)
                                   c.Formula = CStr(v) : c.Value = Nothing : c.ArrayArea = a
                               End Sub)
                Dim top = Sheet.GetCell(a.R1, a.C1)
                top.Cached = Formulas.EvaluateCell(Sheet, top)
            End Set
        End Property

        Private Function GetFormat(name As String, dflt As Object) As Object
            Return Common(Function(c)
                              Dim v As Object = Nothing
                              If c IsNot Nothing AndAlso c.Formats IsNot Nothing AndAlso c.Formats.TryGetValue(name, v) Then Return v
                              If Sheet.SheetFormats.TryGetValue(name, v) Then Return v
                              Return dflt
                          End Function)
        End Function
        Friend Sub SetFormat(name As String, value As Object)
            ' A format on the whole sheet goes to the sheet and the cells that exist, not to every one of its cells.
            Dim l_WholeSheet = AreaList.Any(Function(a) a.R1 = 1 AndAlso a.C1 = 1 AndAlso a.R2 = WorksheetClass.MaxRows AndAlso a.C2 = WorksheetClass.MaxColumns)
            If l_WholeSheet Then Sheet.SheetFormats(name) = value
            ' Whole columns or rows format only the cells that exist there (a million empty cells are not made).
            Dim l_WholeLines = AreaList.Any(Function(a) a.Rows = WorksheetClass.MaxRows OrElse a.Cols = WorksheetClass.MaxColumns)
            For Each p In If(l_WholeSheet OrElse l_WholeLines, StoredPositions(), CellPositions())
                Dim c = Sheet.EnsureCell(p.Item1, p.Item2)
                If c.Formats Is Nothing Then c.Formats = New Dictionary(Of String, Object)
                c.Formats(name) = value
            Next
        End Sub
        Friend Function GetFormatValue(name As String, dflt As Object) As Object
            Return GetFormat(name, dflt)
        End Function

        Public Property NumberFormat As Object Implements Range.NumberFormat
            Get
                Return Common(Function(c) If(c Is Nothing, "General", c.NumberFormat))
            End Get
            Set(v As Object)
                For Each p In CellPositions()
                    Sheet.EnsureCell(p.Item1, p.Item2).NumberFormat = CStr(v)
                Next
            End Set
        End Property
        ''' <summary>
        ''' Passes NumberFormat through unchanged. Excel's NumberFormatLocal gives and takes the
        ''' format codes in the user's language.
        ''' </summary>
        Public Property NumberFormatLocal As Object Implements Range.NumberFormatLocal
            Get
                Return NumberFormat
            End Get
            Set(v As Object)
                NumberFormat = v
            End Set
        End Property
        ''' <summary>The defined name that refers exactly to this range; setting it defines one.</summary>
        Public Property Name As Object Implements Range.Name
            Get
                Dim full = "=" & SheetAddress()
                Dim n = Sheet.Book.NameList.FirstOrDefault(Function(x) String.Equals(CStr(x.RefersTo), full, StringComparison.OrdinalIgnoreCase))
                If n Is Nothing Then Throw New COMException("Application-defined or object-defined error", &H800A03EC)
                Return n
            End Get
            Set(v As Object)
                Sheet.Book.Names.Add(CStr(v), Me)
            End Set
        End Property
        ''' <summary>Sheet!$A$1 (the form Excel gives a name's RefersTo).</summary>
        Friend Function SheetAddress() As String
            Return RefParser.QuoteSheet(Sheet.Name) & "!" & Address()
        End Function
        Public Property ID As String Implements Range.ID
            Get
                Return If(Sheet.GetCell(First.R1, First.C1)?.ID, "")
            End Get
            Set(v As String)
                Sheet.EnsureCell(First.R1, First.C1).ID = v
            End Set
        End Property
        Public Property Locked As Object Implements Range.Locked
            Get
                Return GetFormat("Locked", True)
            End Get
            Set(v As Object)
                SetFormat("Locked", CBool(v))
            End Set
        End Property
        Public Property HorizontalAlignment As Object Implements Range.HorizontalAlignment
            Get
                Return GetFormat("HorizontalAlignment", CInt(XlHAlign.xlHAlignGeneral))
            End Get
            Set(v As Object)
                SetFormat("HorizontalAlignment", CInt(v))
            End Set
        End Property
        Public Property VerticalAlignment As Object Implements Range.VerticalAlignment
            Get
                Return GetFormat("VerticalAlignment", CInt(XlVAlign.xlVAlignBottom))
            End Get
            Set(v As Object)
                SetFormat("VerticalAlignment", CInt(v))
            End Set
        End Property
        Public Property WrapText As Object Implements Range.WrapText
            Get
                Return GetFormat("WrapText", False)
            End Get
            Set(v As Object)
                SetFormat("WrapText", CBool(v))
            End Set
        End Property
        Public Property IndentLevel As Object Implements Range.IndentLevel
            Get
                Return GetFormat("IndentLevel", 0)
            End Get
            Set(v As Object)
                SetFormat("IndentLevel", CInt(v))
            End Set
        End Property
        ''' <summary>Width in characters of the columns (Null when they differ); 8.43 by default.</summary>
        Public Property ColumnWidth As Object Implements Range.ColumnWidth
            Get
                ' Only the first 256 columns are compared. A range whose later columns differ in
                ' width still gives one width here, where Excel gives Null.
                Dim w = Enumerable.Range(First.C1, Math.Min(First.Cols, 256)).Select(Function(c) Sheet.ColumnWidthPoints(c) * 8.43 / 48).Distinct().ToList()
                Return If(w.Count = 1, CObj(Math.Round(w(0), 2)), DBNull.Value)
            End Get
            Set(v As Object)
                For c = First.C1 To First.C2
                    Sheet.ColumnWidths(c) = CDbl(v)
                Next
            End Set
        End Property
        Public Property RowHeight As Object Implements Range.RowHeight
            Get
                ' Only the first 1024 rows are compared. A range whose later rows differ in height
                ' still gives one height here, where Excel gives Null.
                Dim h = Enumerable.Range(First.R1, Math.Min(First.Rows, 1024)).Select(Function(r) Sheet.RowHeightOf(r)).Distinct().ToList()
                Return If(h.Count = 1, CObj(h(0)), DBNull.Value)
            End Get
            Set(v As Object)
                For r = First.R1 To First.R2
                    Sheet.RowHeights(r) = CDbl(v)
                Next
            End Set
        End Property

        ''' <summary>Whole columns (a Columns range) or else whole rows: hidden when all of them are.</summary>
        Public Property Hidden As Object Implements Range.Hidden
            Get
                ' Any range is accepted, and it is treated as rows unless it is a Columns range;
                ' only the first 100000 rows are checked. Excel raises an error when the range
                ' does not span whole rows or columns.
                If Mode = RangeMode.Columns Then Return Enumerable.Range(First.C1, First.Cols).All(Function(c) Sheet.HiddenColumns.Contains(c))
                Return Enumerable.Range(First.R1, Math.Min(First.Rows, 100000)).All(Function(r) Sheet.HiddenRows.Contains(r))
            End Get
            Set(v As Object)
                For Each a In AreaList
                    Dim cols = Mode = RangeMode.Columns
                    For i = If(cols, a.C1, a.R1) To If(cols, a.C2, a.R2)
                        Dim hidden = If(cols, Sheet.HiddenColumns, Sheet.HiddenRows)
                        If CBool(v) Then hidden.Add(i) Else hidden.Remove(i)
                    Next
                Next
            End Set
        End Property
        Public Property OutlineLevel As Object Implements Range.OutlineLevel
            Get
                Dim levels = If(Mode = RangeMode.Columns, Sheet.ColumnLevels, Sheet.RowLevels)
                Dim n As Integer
                Return If(levels.TryGetValue(If(Mode = RangeMode.Columns, First.C1, First.R1), n), n, 1)
            End Get
            Set(v As Object)
                Dim cols = Mode = RangeMode.Columns
                Dim levels = If(cols, Sheet.ColumnLevels, Sheet.RowLevels)
                For i = If(cols, First.C1, First.R1) To If(cols, First.C2, First.R2)
                    levels(i) = CInt(v)
                Next
            End Set
        End Property
        ''' <summary>Whole rows (or columns) go one outline level down, as Excel's Data > Group does.</summary>
        Public Function Group(Optional Start As Object = Nothing, Optional [End] As Object = Nothing, Optional By As Object = Nothing, Optional Periods As Object = Nothing) As Object Implements Range.Group
            Dim cols = Mode = RangeMode.Columns
            Dim levels = If(cols, Sheet.ColumnLevels, Sheet.RowLevels)
            For i = If(cols, First.C1, First.R1) To If(cols, First.C2, First.R2)
                Dim n As Integer
                ' The level grows by one on every call with no upper limit. Excel's outline stops
                ' at eight levels.
                levels(i) = If(levels.TryGetValue(i, n), n, 1) + 1
            Next
            Return True
        End Function
        ''' <summary>Columns take the width of their longest shown text; rows the height of their most lines.</summary>
        Public Function AutoFit() As Object Implements Range.AutoFit
            If Mode = RangeMode.Columns Then
                For c = First.C1 To Math.Min(First.C2, WorksheetClass.MaxColumns)
                    Dim col = c
                    Dim texts = New RangeClass(Sheet, New Rect(1, col, WorksheetClass.MaxRows, col)).StoredPositions().Select(Function(p) CStr(New RangeClass(Sheet, New Rect(p.Item1, col, p.Item1, col)).Text)).ToList()
                    ' Width comes from the character count of the longest shown text plus a fixed
                    ' margin, and row height from a fixed height per line. Excel measures the text
                    ' in the cells' fonts instead.
                    If texts.Count > 0 Then Sheet.ColumnWidths(col) = Math.Max(1, texts.Max(Function(t) t.Length)) + 0.71
                Next
            Else
                For Each p In StoredPositions().GroupBy(Function(x) x.Item1)
                    Dim row = p.Key
                    Dim lines = p.Max(Function(x) CStr(New RangeClass(Sheet, New Rect(row, x.Item2, row, x.Item2)).Text).Split(ChrW(10)).Length)
                    Sheet.RowHeights(row) = 15.0 * lines
                Next
            End If
            Return True
        End Function
        ''' <summary>Moves the cells to Destination, or marks them for the next Paste (which then moves them).</summary>
        Public Function Cut(Optional Destination As Object = Nothing) As Object Implements Range.Cut
            If RefParser.Given(Destination) Then
                Dim dest = DirectCast(Destination, RangeClass)
                dest.PasteFrom(Me, XlPasteType.xlPasteAll)
                FinishCut(dest)
            Else
                App.Clipboard = Me
                App.ClipboardIsCut = True
            End If
            Return True
        End Function
        ''' <summary>Clears the cut cells that the paste did not cover, and ends the cut.</summary>
        Friend Sub FinishCut(dest As RangeClass)
            Dim target = New Rect(dest.First.R1, dest.First.C1, dest.First.R1 + First.Rows - 1, dest.First.C1 + First.Cols - 1)
            For Each p In StoredPositions()
                If dest.Sheet Is Sheet AndAlso target.Contains(p.Item1, p.Item2) Then Continue For
                Sheet.CellMap.Remove(WorksheetClass.Key(p.Item1, p.Item2))
            Next
            If App.Clipboard Is Me Then App.Clipboard = Nothing
            App.ClipboardIsCut = False
        End Sub

        Public Function Activate() As Object Implements Range.Activate
            Dim cell = CellAt(First.R1, First.C1)
            Dim sel = Sheet.Selected
            Sheet.SelectRange(If(sel.IntersectWith(cell) IsNot Nothing AndAlso Sheet.Book.App.ActiveBook Is Sheet.Book, sel, Me), cell)
            Return True
        End Function
        Public Function [Select]() As Object Implements Range.Select
            Sheet.SelectRange(Me, CellAt(First.R1, First.C1))
            Return True
        End Function
        Public Function Clear() As Object Implements Range.Clear
            Sheet.CheckUnprotected(Me)
            For Each p In StoredPositions()
                Sheet.CellMap.Remove(WorksheetClass.Key(p.Item1, p.Item2))
            Next
            Sheet.RaiseChange(Me)
            Return True
        End Function
        Public Function ClearContents() As Object Implements Range.ClearContents
            Sheet.CheckUnprotected(Me)
            For Each p In StoredPositions()
                Dim c = Sheet.GetCell(p.Item1, p.Item2)
                c.Value = Nothing : c.Formula = Nothing : c.Cached = Nothing : c.ArrayArea = Nothing
            Next
            Sheet.RaiseChange(Me)
            Return True
        End Function
        Public Function ClearFormats() As Object Implements Range.ClearFormats
            For Each p In StoredPositions()
                Dim c = Sheet.GetCell(p.Item1, p.Item2)
                c.Formats = Nothing : c.NumberFormat = "General"
            Next
            Return True
        End Function
        Public Sub ClearComments() Implements Range.ClearComments
            For Each p In StoredPositions()
                Sheet.GetCell(p.Item1, p.Item2).Comment = Nothing
            Next
        End Sub

        Public Function Copy(Optional Destination As Object = Nothing) As Object Implements Range.Copy
            If RefParser.Given(Destination) Then
                DirectCast(Destination, RangeClass).PasteFrom(Me, XlPasteType.xlPasteAll)
            Else
                App.Clipboard = New RangeClass(Sheet, First)
                App.ClipboardIsCut = False
            End If
            Return True
        End Function

        ''' <summary>Pastes the source block at this range's first cell; formulas move their relative references.</summary>
        Friend Sub PasteFrom(src As RangeClass, what As XlPasteType, Optional skipBlanks As Boolean = False, Optional transpose As Boolean = False)
            Dim s = src.First
            Dim cells As New List(Of Tuple(Of Integer, Integer, CellData))
            For r = s.R1 To s.R2
                For c = s.C1 To s.C2
                    Dim sc = src.Sheet.GetCell(r, c)
                    If skipBlanks AndAlso (sc Is Nothing OrElse sc.IsEmpty) Then Continue For
                    Dim dr = If(transpose, c - s.C1, r - s.R1), dc = If(transpose, r - s.R1, c - s.C1)
                    Dim copy = If(sc Is Nothing, New CellData(), sc.Clone())
                    If sc IsNot Nothing AndAlso sc.Formula IsNot Nothing Then
                        Dim r1c1 = RefParser.ConvertFormula(sc.Formula, XlReferenceStyle.xlA1, XlReferenceStyle.xlR1C1, -1, r, c)
                        copy.Formula = RefParser.ConvertFormula(r1c1, XlReferenceStyle.xlR1C1, XlReferenceStyle.xlA1, -1, First.R1 + dr, First.C1 + dc)
                        copy.ArrayArea = Nothing
                    End If
                    If what = XlPasteType.xlPasteValues AndAlso sc IsNot Nothing Then copy.Value = src.ValueOf(sc, True) : copy.Formula = Nothing
                    cells.Add(Tuple.Create(First.R1 + dr, First.C1 + dc, copy))
                Next
            Next
            For Each t In cells
                Dim target = Sheet.EnsureCell(t.Item1, t.Item2)
                Select Case what
                    Case XlPasteType.xlPasteFormats
                        target.NumberFormat = t.Item3.NumberFormat
                        target.Formats = t.Item3.Formats
                    Case XlPasteType.xlPasteValues, XlPasteType.xlPasteFormulas
                        target.Value = t.Item3.Value : target.Formula = t.Item3.Formula : target.Cached = t.Item3.Cached
                    Case Else
                        Sheet.CellMap(WorksheetClass.Key(t.Item1, t.Item2)) = t.Item3
                End Select
            Next
            Dim rows = If(transpose, s.Cols, s.Rows), cols = If(transpose, s.Rows, s.Cols)
            Sheet.RaiseChange(New RangeClass(Sheet, New Rect(First.R1, First.C1, First.R1 + rows - 1, First.C1 + cols - 1)))
        End Sub

        Public Function PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteAll, Optional Operation As XlPasteSpecialOperation = XlPasteSpecialOperation.xlPasteSpecialOperationNone, Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing) As Object Implements Range.PasteSpecial
            If App.Clipboard Is Nothing Then Throw New COMException("PasteSpecial method of Range class failed", &H800A03EC)
            Dim source = App.Clipboard
            ' Operation is ignored, so no add, subtract, multiply or divide is applied as in
            ' Excel. Paste types other than formats, values and formulas all fall to PasteFrom's
            ' case that replaces the whole cell, unlike Excel's narrower types such as comments,
            ' validation or column widths.
            PasteFrom(source, Paste, RefParser.Given(SkipBlanks) AndAlso CBool(SkipBlanks), RefParser.Given(Transpose) AndAlso CBool(Transpose))
            If App.ClipboardIsCut Then source.FinishCut(Me)
            Return True
        End Function

        ''' <summary>Which way cells move: given, or by the range's shape as Excel decides (whole rows/columns, else wider moves rows).</summary>
        Private Function ShiftsRows(shift As Object, up As Integer) As Boolean
            If RefParser.Given(shift) Then Return CInt(shift) = up
            If Mode = RangeMode.Rows OrElse (First.C1 = 1 AndAlso First.C2 = WorksheetClass.MaxColumns) Then Return True
            If Mode = RangeMode.Columns OrElse (First.R1 = 1 AndAlso First.R2 = WorksheetClass.MaxRows) Then Return False
            Return First.Cols >= First.Rows
        End Function

        Private Sub MoveCells(rows As Boolean, start As Integer, delta As Integer, lo As Integer, hi As Integer)
            Dim moved As New Dictionary(Of Long, CellData)
            For Each p In Sheet.CellMap.ToList()
                Dim r = CInt(p.Key \ WorksheetClass.MaxColumns) + 1, c = CInt(p.Key Mod WorksheetClass.MaxColumns) + 1
                Dim along = If(rows, r, c), across = If(rows, c, r)
                If across < lo OrElse across > hi OrElse along < start Then Continue For
                Sheet.CellMap.Remove(p.Key)
                Dim n = along + delta
                ' Cells shifted up or left land from start + delta on (the deleted block); none goes above it.
                If n < start + delta AndAlso delta < 0 Then Continue For
                If n > If(rows, WorksheetClass.MaxRows, WorksheetClass.MaxColumns) Then Continue For
                moved(If(rows, WorksheetClass.Key(n, c), WorksheetClass.Key(r, n))) = p.Value
            Next
            For Each p In moved
                Sheet.CellMap(p.Key) = p.Value
            Next
            RefParser.ShiftReferences(Sheet, rows, start, delta, lo, hi)
        End Sub

        Public Function Delete(Optional Shift As Object = Nothing) As Object Implements Range.Delete
            Sheet.CheckUnprotected(Me)
            Dim a = First
            If ShiftsRows(Shift, XlDeleteShiftDirection.xlShiftUp) Then
                Clear()
                MoveCells(True, a.R2 + 1, -a.Rows, a.C1, a.C2)
            Else
                Clear()
                MoveCells(False, a.C2 + 1, -a.Cols, a.R1, a.R2)
            End If
            Sheet.RaiseChange(Me)
            Return True
        End Function
        ''' <summary>
        ''' CopyOrigin is ignored, and the inserted cells start with no content or formats. Excel by
        ''' default gives them the formatting of the cells above or to the left.
        ''' </summary>
        Public Function Insert(Optional Shift As Object = Nothing, Optional CopyOrigin As Object = Nothing) As Object Implements Range.Insert
            Sheet.CheckUnprotected(Me)
            Dim a = First
            If ShiftsRows(Shift, XlInsertShiftDirection.xlShiftDown) Then
                MoveCells(True, a.R1, a.Rows, a.C1, a.C2)
            Else
                MoveCells(False, a.C1, a.Cols, a.R1, a.R2)
            End If
            Sheet.RaiseChange(Me)
            Return True
        End Function
        Public Sub Merge(Optional Across As Object = Nothing) Implements Range.Merge
            For Each a In AreaList
                Dim parts = If(RefParser.Given(Across) AndAlso CBool(Across), Enumerable.Range(a.R1, a.Rows).Select(Function(r) New Rect(r, a.C1, r, a.C2)).ToList(), New List(Of Rect) From {a})
                For Each m In parts
                    ' The merged cells other than the upper-left one keep their values here. Excel
                    ' keeps only the upper-left cell's value and discards the rest.
                    Sheet.Merged.RemoveAll(Function(x) x.Intersect(m).HasValue)
                    Sheet.Merged.Add(m)
                Next
            Next
        End Sub
        Public Sub UnMerge() Implements Range.UnMerge
            For Each a In AreaList
                Dim area = a
                Sheet.Merged.RemoveAll(Function(x) x.Intersect(area).HasValue)
            Next
        End Sub
        Public Function AddComment(Optional Text As Object = Nothing) As Comment Implements Range.AddComment
            Dim c = Sheet.EnsureCell(First.R1, First.C1)
            If c.Comment IsNot Nothing Then Throw New COMException("Application-defined or object-defined error", &H800A03EC)
            c.Comment = New CommentClass(Sheet, First.R1, First.C1)
            If RefParser.Given(Text) Then c.Comment.TextValue = CStr(Text)
            Return c.Comment
        End Function
        Public Function BorderAround(Optional LineStyle As Object = Nothing, Optional Weight As XlBorderWeight = XlBorderWeight.xlThin, Optional ColorIndex As XlColorIndex = XlColorIndex.xlColorIndexAutomatic, Optional Color As Object = Nothing) As Object Implements Range.BorderAround
            Dim a = First
            Dim style = If(RefParser.Given(LineStyle), LineStyle, CObj(CInt(XlLineStyle.xlContinuous)))
            For Each edge In {Tuple.Create(XlBordersIndex.xlEdgeTop, New Rect(a.R1, a.C1, a.R1, a.C2)), Tuple.Create(XlBordersIndex.xlEdgeBottom, New Rect(a.R2, a.C1, a.R2, a.C2)),
                              Tuple.Create(XlBordersIndex.xlEdgeLeft, New Rect(a.R1, a.C1, a.R2, a.C1)), Tuple.Create(XlBordersIndex.xlEdgeRight, New Rect(a.R1, a.C2, a.R2, a.C2))}
                Dim side = New FormatProxy(New RangeClass(Sheet, edge.Item2), "Border" & CInt(edge.Item1))
                side.LineStyle = style
                side.Weight = CInt(Weight)
                If RefParser.Given(Color) Then side.Color = Color Else side.ColorIndex = CInt(ColorIndex)
            Next
            Return True
        End Function

        ''' <summary>Searches the range row by row (or column by column) after the given cell, wrapping round as Excel does.</summary>
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing, Optional LookAt As Object = Nothing, Optional SearchOrder As Object = Nothing, Optional SearchDirection As XlSearchDirection = XlSearchDirection.xlNext, Optional MatchCase As Object = Nothing, Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing) As Range Implements Range.Find
            ' LookIn, LookAt and SearchOrder fall back to fixed defaults when omitted; Excel
            ' instead reuses the settings saved by the previous Find. The text is matched
            ' literally, with no * or ? wildcards as Excel allows. MatchByte and SearchFormat are
            ' ignored.
            Dim text = Convert.ToString(What, CultureInfo.CurrentCulture)
            Dim whole = RefParser.Given(LookAt) AndAlso CInt(LookAt) = XlLookAt.xlWhole
            Dim inFormulas = Not RefParser.Given(LookIn) OrElse CInt(LookIn) = XlFindLookIn.xlFormulas
            Dim byCols = RefParser.Given(SearchOrder) AndAlso CInt(SearchOrder) = XlSearchOrder.xlByColumns
            Dim cmp = If(RefParser.Given(MatchCase) AndAlso CBool(MatchCase), StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Dim search As Func(Of RangeClass, RangeClass) =
                Function(start)
                    Dim hits = StoredPositions().Where(Function(p)
                                                           Dim c = Sheet.GetCell(p.Item1, p.Item2)
                                                           Dim s = If(inFormulas, CStr(FormulaText(c, XlReferenceStyle.xlA1, p.Item1, p.Item2)), NumberFormats.Format(ValueOf(c, False), c.NumberFormat))
                                                           Return If(whole, String.Equals(s, text, cmp), s.IndexOf(text, cmp) >= 0)
                                                       End Function).ToList()
                    If byCols Then hits = hits.OrderBy(Function(p) p.Item2).ThenBy(Function(p) p.Item1).ToList()
                    If SearchDirection = XlSearchDirection.xlPrevious Then hits.Reverse()
                    If hits.Count = 0 Then Return Nothing
                    Dim sr = If(start Is Nothing, First.R1, start.First.R1), sc = If(start Is Nothing, First.C1, start.First.C1)
                    Dim key = Function(p As Tuple(Of Integer, Integer)) If(byCols, CLng(p.Item2) * WorksheetClass.MaxRows + p.Item1, CLng(p.Item1) * WorksheetClass.MaxColumns + p.Item2)
                    Dim startKey = key(Tuple.Create(sr, sc))
                    Dim nextHit = hits.FirstOrDefault(Function(p) If(SearchDirection = XlSearchDirection.xlPrevious, key(p) < startKey, key(p) > startKey))
                    If nextHit Is Nothing AndAlso start Is Nothing AndAlso hits.Any(Function(p) key(p) = startKey) Then nextHit = Tuple.Create(sr, sc)
                    If nextHit Is Nothing Then nextHit = hits(0)
                    Return CellAt(nextHit.Item1, nextHit.Item2)
                End Function
            Sheet.LastFind = search
            Return search(If(TryCast(After, RangeClass), CellAt(First.R2, First.C2)))
        End Function
        Public Function FindNext(Optional After As Object = Nothing) As Range Implements Range.FindNext
            If Sheet.LastFind Is Nothing Then Return Nothing
            Return Sheet.LastFind(If(TryCast(After, RangeClass), Me))
        End Function

        Public Function SpecialCells(Type As XlCellType, Optional Value As Object = Nothing) As Range Implements Range.SpecialCells
            Dim scope = If(CountOf() = 1, DirectCast(Sheet.UsedRange, RangeClass), Me)
            Dim hits As List(Of Tuple(Of Integer, Integer))
            ' The Value argument is ignored, so constants and formulas are not narrowed by value
            ' type as in Excel. Each hit also becomes its own one-cell area, where Excel joins
            ' adjacent cells into larger areas.
            Select Case Type
                Case XlCellType.xlCellTypeLastCell
                    Dim u = DirectCast(Sheet.UsedRange, RangeClass).First
                    Return CellAt(u.R2, u.C2)
                Case XlCellType.xlCellTypeConstants
                    hits = scope.StoredPositions().Where(Function(p) Sheet.GetCell(p.Item1, p.Item2).Formula Is Nothing AndAlso Sheet.GetCell(p.Item1, p.Item2).Value IsNot Nothing).ToList()
                Case XlCellType.xlCellTypeFormulas
                    hits = scope.StoredPositions().Where(Function(p) Sheet.GetCell(p.Item1, p.Item2).Formula IsNot Nothing).ToList()
                Case XlCellType.xlCellTypeBlanks
                    hits = scope.CellPositions().Where(Function(p) Sheet.GetCell(p.Item1, p.Item2) Is Nothing OrElse Sheet.GetCell(p.Item1, p.Item2).IsEmpty).ToList()
                ' Cell types not listed above (visible cells, comments and the rest) return the
                ' whole scope unfiltered, unlike Excel, which selects only the matching cells.
                Case Else
                    Return scope
            End Select
            If hits.Count = 0 Then Throw New COMException("No cells were found.", &H800A03EC)
            Return New RangeClass(Sheet, hits.Select(Function(p) New Rect(p.Item1, p.Item2, p.Item1, p.Item2)).ToList())
        End Function

        Public Function ShowPrecedents(Optional Remove As Object = Nothing) As Object Implements Range.ShowPrecedents
            Dim cell = CellAt(First.R1, First.C1)
            Sheet.Arrows.RemoveAll(Function(t) t.Item2.First.Equals(cell.First))
            If Not (RefParser.Given(Remove) AndAlso CBool(Remove)) Then
                For Each a In Formulas.PrecedentsOf(cell, False)
                    Sheet.Arrows.Add(Tuple.Create(New RangeClass(Sheet, a), cell))
                Next
            End If
            Return True
        End Function
        Public Function ShowDependents(Optional Remove As Object = Nothing) As Object Implements Range.ShowDependents
            Dim cell = CellAt(First.R1, First.C1)
            Sheet.Arrows.RemoveAll(Function(t) t.Item1.First.Equals(cell.First))
            If Not (RefParser.Given(Remove) AndAlso CBool(Remove)) Then
                For Each a In Formulas.DependentsOf(cell, False)
                    Sheet.Arrows.Add(Tuple.Create(cell, New RangeClass(Sheet, a)))
                Next
            End If
            Return True
        End Function
        ''' <summary>Selects the far end of a tracer arrow drawn by ShowPrecedents/ShowDependents and returns it.</summary>
        Public Function NavigateArrow(Optional TowardPrecedent As Object = Nothing, Optional ArrowNumber As Object = Nothing, Optional LinkNumber As Object = Nothing) As Object Implements Range.NavigateArrow
            Dim toward = Not RefParser.Given(TowardPrecedent) OrElse CBool(TowardPrecedent)
            Dim cell = CellAt(First.R1, First.C1)
            Dim ends = If(toward, Sheet.Arrows.Where(Function(t) t.Item2.First.Equals(cell.First)).Select(Function(t) t.Item1),
                                  Sheet.Arrows.Where(Function(t) t.Item1.First.Equals(cell.First)).Select(Function(t) t.Item2)).ToList()
            Dim n = If(RefParser.Given(ArrowNumber), CInt(ArrowNumber), 1)
            If n < 1 OrElse n > ends.Count Then Return cell
            ends(n - 1).Select()
            Return ends(n - 1)
        End Function
        ''' <summary>Opens Excel's Insert Function dialog on the first cell through the host's dialog handler.</summary>
        Public Function FunctionWizard() As Object Implements Range.FunctionWizard
            CellAt(First.R1, First.C1).Select()
            Return App.Dialogs(XlBuiltInDialog.xlDialogFunctionWizard).Show()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Select Case Mode
                Case RangeMode.Rows
                    Return AreaList.SelectMany(Function(a) Enumerable.Range(a.R1, a.Rows).Select(Function(r) New RangeClass(Sheet, New List(Of Rect) From {New Rect(r, a.C1, r, a.C2)}, RangeMode.Rows))).GetEnumerator()
                Case RangeMode.Columns
                    Return AreaList.SelectMany(Function(a) Enumerable.Range(a.C1, a.Cols).Select(Function(c) New RangeClass(Sheet, New List(Of Rect) From {New Rect(a.R1, c, a.R2, c)}, RangeMode.Columns))).GetEnumerator()
            End Select
            Return CellPositions().Select(Function(p) CellAt(p.Item1, p.Item2)).GetEnumerator()
        End Function
    End Class

    Public Class AreasCollection
        Implements Areas
        Private ReadOnly m_List As List(Of RangeClass)
        Friend Sub New(list As List(Of RangeClass))
            m_List = list
        End Sub
        Public ReadOnly Property Count As Integer Implements Areas.Count
            Get
                Return m_List.Count
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As Integer) As Range Implements Areas._Default
            Get
                Return m_List(Index - 1)
            End Get
        End Property
        Public Function Item(Index As Integer) As Range Implements Areas.Item
            Return m_List(Index - 1)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function
    End Class

End Namespace
