' Stand-in for Excel's reference handling and the little formula evaluation the add-ins ask for (names, references, UDFs).
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Global.Microsoft.Office.Interop.Excel

    Friend Module RefParser
        ''' <summary>An optional argument the caller gave (neither Nothing nor Missing).</summary>
        Public Function Given(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is Global.System.Reflection.Missing
        End Function

        Public Function ColumnNumber(letters As String) As Integer
            Dim n = 0
            For Each ch In letters.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - 64)
            Next
            Return n
        End Function

        Public Function ColumnLetters(col As Integer) As String
            Dim s = ""
            While col > 0
                Dim m = (col - 1) Mod 26
                s = ChrW(65 + m) & s
                col = (col - 1) \ 26
            End While
            Return s
        End Function

        Public Function QuoteSheet(name As String) As String
            Return If(Regex.IsMatch(name, "^[A-Za-z_][A-Za-z0-9_.]*$") AndAlso Not Regex.IsMatch(name, "^[A-Za-z]{1,3}\d+$"), name, "'" & name.Replace("'", "''") & "'")
        End Function

        Private Function Part(n As Integer, abs As Boolean, style As XlReferenceStyle, letter As Char, base As Integer) As String
            If style = XlReferenceStyle.xlR1C1 Then Return letter & If(abs, n.ToString(), If(n = base, "", "[" & (n - base) & "]"))
            Return If(abs, "$", "") & If(letter = "C"c, ColumnLetters(n), n.ToString())
        End Function

        Public Function AreaAddress(a As Rect, rowAbs As Boolean, colAbs As Boolean, style As XlReferenceStyle, baseRow As Integer, baseCol As Integer) As String
            Dim wholeRows = a.C1 = 1 AndAlso a.C2 = WorksheetClass.MaxColumns, wholeCols = a.R1 = 1 AndAlso a.R2 = WorksheetClass.MaxRows
            If style = XlReferenceStyle.xlR1C1 Then
                Dim cellText = Function(r As Integer, c As Integer) Part(r, rowAbs, style, "R"c, baseRow) & Part(c, colAbs, style, "C"c, baseCol)
                If wholeRows AndAlso Not wholeCols Then Return Part(a.R1, rowAbs, style, "R"c, baseRow) & If(a.Rows > 1, ":" & Part(a.R2, rowAbs, style, "R"c, baseRow), "")
                If wholeCols AndAlso Not wholeRows Then Return Part(a.C1, colAbs, style, "C"c, baseCol) & If(a.Cols > 1, ":" & Part(a.C2, colAbs, style, "C"c, baseCol), "")
                Return cellText(a.R1, a.C1) & If(a.Rows = 1 AndAlso a.Cols = 1, "", ":" & cellText(a.R2, a.C2))
            End If
            If wholeRows AndAlso Not wholeCols Then Return Part(a.R1, rowAbs, style, "R"c, 0) & ":" & Part(a.R2, rowAbs, style, "R"c, 0)
            If wholeCols AndAlso Not wholeRows Then Return Part(a.C1, colAbs, style, "C"c, 0) & ":" & Part(a.C2, colAbs, style, "C"c, 0)
            Dim one = Function(r As Integer, c As Integer) Part(c, colAbs, style, "C"c, 0) & Part(r, rowAbs, style, "R"c, 0)
            Return one(a.R1, a.C1) & If(a.Rows = 1 AndAlso a.Cols = 1, "", ":" & one(a.R2, a.C2))
        End Function

        ''' <summary>Range(Cell1, Cell2): a reference text, or the block spanning two ranges/references.</summary>
        Public Function RangeOf(app As ApplicationClass, ws As WorksheetClass, cell1 As Object, cell2 As Object) As RangeClass
            Dim a = If(TypeOf cell1 Is RangeClass, DirectCast(cell1, RangeClass), TryRange(app, ws, CStr(cell1), ws?.Book))
            If a Is Nothing Then Throw New COMException("Method 'Range' of object '_Worksheet' failed", &H800A03EC)
            If Not Given(cell2) Then Return a
            Dim b = If(TypeOf cell2 Is RangeClass, DirectCast(cell2, RangeClass), TryRange(app, ws, CStr(cell2), ws?.Book))
            If b Is Nothing Then Throw New COMException("Method 'Range' of object '_Worksheet' failed", &H800A03EC)
            Dim x = a.First, y = b.First
            Return New RangeClass(a.Sheet, New Rect(Math.Min(x.R1, y.R1), Math.Min(x.C1, y.C1), Math.Max(x.R2, y.R2), Math.Max(x.C2, y.C2)))
        End Function

        Private ReadOnly AreaPattern As New Regex("^(?:(\$?)([A-Za-z]{1,3})(\$?)(\d+)(?::(\$?)([A-Za-z]{1,3})(\$?)(\d+))?|(\$?)([A-Za-z]{1,3}):(\$?)([A-Za-z]{1,3})|(\$?)(\d+):(\$?)(\d+))$")

        Friend Function ParseArea(text As String) As Rect?
            Dim m = AreaPattern.Match(text.Trim())
            If Not m.Success Then Return Nothing
            If m.Groups(2).Success Then
                Dim r1 = CInt(m.Groups(4).Value), c1 = ColumnNumber(m.Groups(2).Value)
                Dim r2 = If(m.Groups(8).Success, CInt(m.Groups(8).Value), r1), c2 = If(m.Groups(6).Success, ColumnNumber(m.Groups(6).Value), c1)
                If c1 > WorksheetClass.MaxColumns OrElse c2 > WorksheetClass.MaxColumns OrElse r1 < 1 OrElse r2 > WorksheetClass.MaxRows Then Return Nothing
                Return New Rect(r1, c1, r2, c2)
            End If
            If m.Groups(10).Success Then Return New Rect(1, ColumnNumber(m.Groups(10).Value), WorksheetClass.MaxRows, ColumnNumber(m.Groups(12).Value))
            Return New Rect(CInt(m.Groups(14).Value), 1, CInt(m.Groups(16).Value), WorksheetClass.MaxColumns)
        End Function

        ''' <summary>Splits at top-level commas (not inside quotes, brackets or parentheses).</summary>
        Public Function SplitTop(text As String, sep As Char) As List(Of String)
            Dim parts As New List(Of String)
            Dim depth = 0, quote = False, start = 0
            For i = 0 To text.Length - 1
                Dim ch = text(i)
                If ch = "'"c OrElse ch = """"c Then quote = Not quote
                If quote Then Continue For
                If ch = "("c OrElse ch = "["c OrElse ch = "{"c Then depth += 1
                If ch = ")"c OrElse ch = "]"c OrElse ch = "}"c Then depth -= 1
                If ch = sep AndAlso depth = 0 Then
                    parts.Add(text.Substring(start, i - start))
                    start = i + 1
                End If
            Next
            parts.Add(text.Substring(start))
            Return parts
        End Function

        ''' <summary>A range from a reference text: A1, $A$1:$B$2, A:C, 1:3, Sheet!A1, '[Book]Sheet'!A1, names, and unions of these;
        ''' row and col give the formula's cell, from which a name's relative references count (0: as written).</summary>
        Public Function TryRange(app As ApplicationClass, ws As WorksheetClass, text As String, Optional book As WorkbookClass = Nothing, Optional row As Integer = 0, Optional col As Integer = 0) As RangeClass
            If text Is Nothing Then Return Nothing
            text = text.Trim().TrimStart("="c)
            If text = "" Then Return Nothing
            Dim parts = SplitTop(text, ","c)
            If parts.Count > 1 Then
                Dim all = parts.Select(Function(p) TryRange(app, ws, p, book)).ToList()
                If all.Any(Function(r) r Is Nothing) OrElse all.Select(Function(r) r.Sheet).Distinct().Count() > 1 Then Return Nothing
                Return New RangeClass(all(0).Sheet, all.SelectMany(Function(r) r.AreaList).ToList())
            End If
            book = If(book, ws?.Book)
            Dim sheet = ws
            Dim bang = text.LastIndexOf("!"c)
            If bang > 0 Then
                Dim prefix = text.Substring(0, bang).Trim()
                If prefix.StartsWith("'") AndAlso prefix.EndsWith("'") Then prefix = prefix.Substring(1, prefix.Length - 2).Replace("''", "'")
                Dim bm = Regex.Match(prefix, "^(?:.*\\)?\[([^\]]+)\](.*)$")
                If bm.Success Then
                    book = app.Books.FirstOrDefault(Function(b) String.Equals(b.Name, bm.Groups(1).Value, StringComparison.OrdinalIgnoreCase))
                    If book Is Nothing Then Return Nothing
                    prefix = bm.Groups(2).Value
                ElseIf book Is Nothing OrElse Not book.SheetList.Any(Function(s) String.Equals(s.Name, prefix, StringComparison.OrdinalIgnoreCase)) Then
                    Dim owner = app.Books.FirstOrDefault(Function(b) b.SheetList.Any(Function(s) String.Equals(s.Name, prefix, StringComparison.OrdinalIgnoreCase)) AndAlso b Is app.ActiveBook)
                    If owner IsNot Nothing Then book = owner
                    If book Is Nothing AndAlso app.Books.Any(Function(b) String.Equals(b.Name, prefix, StringComparison.OrdinalIgnoreCase)) Then
                        ' Book!Name: a workbook-level name of another workbook
                        book = app.Books.First(Function(b) String.Equals(b.Name, prefix, StringComparison.OrdinalIgnoreCase))
                        Dim wn = NamesCollection.FindName(book, Nothing, text.Substring(bang + 1))
                        Return If(wn Is Nothing, Nothing, TryRange(app, book.ActiveWs, CStr(wn.RefersTo), book))
                    End If
                End If
                If book Is Nothing Then Return Nothing
                sheet = book.SheetList.FirstOrDefault(Function(s) String.Equals(s.Name, prefix, StringComparison.OrdinalIgnoreCase))
                If sheet Is Nothing Then Return Nothing
                text = text.Substring(bang + 1)
            End If
            Dim area = ParseArea(text)
            If area.HasValue Then Return If(sheet Is Nothing, Nothing, New RangeClass(sheet, area.Value))
            If book Is Nothing Then Return Nothing
            Dim n = NamesCollection.FindName(book, sheet, text)
            If n Is Nothing Then Return Nothing
            Return TryRange(app, If(n.Sheet, sheet), RelativeTo(CStr(n.RefersTo), row, col), book, row, col)
        End Function

        Private ReadOnly A1Ref As New Regex("(?<![A-Za-z0-9_.""!\]])(\$?)([A-Za-z]{1,3})(\$?)(\d{1,7})(?![A-Za-z0-9_(])|(?<=!)(\$?)([A-Za-z]{1,3})(\$?)(\d{1,7})(?![A-Za-z0-9_(])")
        Private ReadOnly R1C1Ref As New Regex("(?<![A-Za-z0-9_.""])R(\[-?\d+\]|\d+)?C(\[-?\d+\]|\d+)?(?![A-Za-z0-9_(])", RegexOptions.IgnoreCase)

        ''' <summary>Rewrites cell references between A1 and R1C1 around a base cell, outside string literals.
        ''' toAbsolute: -1 keeps each reference's kind, 1 absolute, 2 absolute row, 3 absolute column, 4 relative.</summary>
        Public Function ConvertFormula(formula As String, fromStyle As XlReferenceStyle, toStyle As XlReferenceStyle, toAbsolute As Integer, baseRow As Integer, baseCol As Integer) As String
            If formula Is Nothing Then Return Nothing
            Dim pieces = Regex.Split(formula, "(""[^""]*"")")
            For i = 0 To pieces.Length - 1 Step 2
                If fromStyle = XlReferenceStyle.xlA1 Then
                    pieces(i) = A1Ref.Replace(pieces(i), Function(m)
                                                             Dim g = If(m.Groups(2).Success, 0, 4)
                                                             Dim colAbs = m.Groups(1 + g).Value = "$", rowAbs = m.Groups(3 + g).Value = "$"
                                                             Dim col = ColumnNumber(m.Groups(2 + g).Value), row = CInt(m.Groups(4 + g).Value)
                                                             If col > WorksheetClass.MaxColumns Then Return m.Value
                                                             Kinds(toAbsolute, rowAbs, colAbs)
                                                             Return AreaAddress(New Rect(row, col, row, col), rowAbs, colAbs, toStyle, baseRow, baseCol)
                                                         End Function)
                Else
                    pieces(i) = R1C1Ref.Replace(pieces(i), Function(m)
                                                               Dim rowAbs = m.Groups(1).Success AndAlso Not m.Groups(1).Value.StartsWith("[")
                                                               Dim colAbs = m.Groups(2).Success AndAlso Not m.Groups(2).Value.StartsWith("[")
                                                               Dim row = If(rowAbs, CInt(m.Groups(1).Value), baseRow + If(m.Groups(1).Success, CInt(m.Groups(1).Value.Trim("["c, "]"c)), 0))
                                                               Dim col = If(colAbs, CInt(m.Groups(2).Value), baseCol + If(m.Groups(2).Success, CInt(m.Groups(2).Value.Trim("["c, "]"c)), 0))
                                                               If row < 1 OrElse col < 1 Then Return "#REF!"
                                                               Kinds(toAbsolute, rowAbs, colAbs)
                                                               Return AreaAddress(New Rect(row, col, row, col), rowAbs, colAbs, toStyle, baseRow, baseCol)
                                                           End Function)
                End If
            Next
            Return String.Concat(pieces)
        End Function

        Private ReadOnly QualifiedRef As New Regex("(?<![A-Za-z0-9_.$""])((?:'(?:[^']|'')+'|[A-Za-z0-9_.\[\]]+)!)?(\$?)([A-Za-z]{1,3})(\$?)(\d{1,7})(?![A-Za-z0-9_(!])")

        ''' <summary>After rows (or columns) of a sheet moved by delta from start, between lo and hi across, rewrites every
        ''' formula and name of the workbook that refers to them, as Excel does; references into deleted cells become #REF!.</summary>
        Public Sub ShiftReferences(sheet As WorksheetClass, rows As Boolean, start As Integer, delta As Integer, lo As Integer, hi As Integer)
            Dim book = sheet.Book
            Dim rewrite = Function(text As String, home As WorksheetClass) As String
                              Dim pieces = Regex.Split(text, "(""[^""]*"")")
                              For i = 0 To pieces.Length - 1 Step 2
                                  pieces(i) = QualifiedRef.Replace(pieces(i), Function(m)
                                                                                   Dim target = home
                                                                                   If m.Groups(1).Success Then
                                                                                       Dim name = m.Groups(1).Value.TrimEnd("!"c).Trim("'"c).Replace("''", "'")
                                                                                       name = name.Substring(name.IndexOf("]"c) + 1)
                                                                                       target = book.SheetList.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
                                                                                   End If
                                                                                   Dim col = ColumnNumber(m.Groups(3).Value), row = CInt(m.Groups(5).Value)
                                                                                   If target IsNot sheet OrElse col > WorksheetClass.MaxColumns Then Return m.Value
                                                                                   Dim along = If(rows, row, col), across = If(rows, col, row)
                                                                                   If across < lo OrElse across > hi Then Return m.Value
                                                                                   If delta < 0 AndAlso along >= start + delta AndAlso along < start Then Return m.Groups(1).Value & "#REF!"
                                                                                   If along < start Then Return m.Value
                                                                                   along += delta
                                                                                   If rows Then row = along Else col = along
                                                                                   Return m.Groups(1).Value & m.Groups(2).Value & ColumnLetters(col) & m.Groups(4).Value & row
                                                                               End Function)
                              Next
                              Return String.Concat(pieces)
                          End Function
            For Each ws In book.SheetList
                For Each c In ws.CellMap.Values.Where(Function(x) x.Formula IsNot Nothing)
                    c.Formula = rewrite(c.Formula, ws)
                Next
            Next
            For Each n In book.NameList
                n.RefersTo = rewrite(CStr(n.RefersTo), If(n.Sheet, book.ActiveWs))
            Next
        End Sub

        ''' <summary>A name's reference seen from a cell: its relative rows and columns count from A1 (as when the name is
        ''' defined with A1 active) and move with the cell, wrapping round the sheet's edges as Excel's do.</summary>
        Public Function RelativeTo(refersTo As String, row As Integer, col As Integer) As String
            If refersTo Is Nothing OrElse row < 1 OrElse col < 1 Then Return refersTo
            Dim pieces = Regex.Split(refersTo, "(""[^""]*"")")
            For i = 0 To pieces.Length - 1 Step 2
                pieces(i) = A1Ref.Replace(pieces(i), Function(m)
                                                         Dim g = If(m.Groups(2).Success, 0, 4)
                                                         Dim colAbs = m.Groups(1 + g).Value = "$", rowAbs = m.Groups(3 + g).Value = "$"
                                                         Dim c = ColumnNumber(m.Groups(2 + g).Value), r = CInt(m.Groups(4 + g).Value)
                                                         If c > WorksheetClass.MaxColumns OrElse (rowAbs AndAlso colAbs) Then Return m.Value
                                                         If Not rowAbs Then r = (r - 1 + row - 1) Mod WorksheetClass.MaxRows + 1
                                                         If Not colAbs Then c = (c - 1 + col - 1) Mod WorksheetClass.MaxColumns + 1
                                                         Return m.Groups(1 + g).Value & ColumnLetters(c) & m.Groups(3 + g).Value & r
                                                     End Function)
            Next
            Return String.Concat(pieces)
        End Function

        Private Sub Kinds(toAbsolute As Integer, ByRef rowAbs As Boolean, ByRef colAbs As Boolean)
            If toAbsolute < 1 Then Return
            rowAbs = toAbsolute = 1 OrElse toAbsolute = 2
            colAbs = toAbsolute = 1 OrElse toAbsolute = 3
        End Sub
    End Module

    ''' <summary>Evaluates formulas made of literals, references, names, + - * / ^ &amp; comparisons, a few sums and the
    ''' worksheet functions the host registered (the add-ins' own functions). Anything else gives #NAME?.</summary>
    Friend Module Formulas
        Public Const ErrNull As Integer = -2146826288, ErrDiv0 As Integer = -2146826281, ErrValue As Integer = -2146826273,
            ErrRef As Integer = -2146826265, ErrName As Integer = -2146826259, ErrNum As Integer = -2146826252, ErrNA As Integer = -2146826246
        Private ReadOnly ErrorNames As New Dictionary(Of Integer, String) From {{ErrNull, "#NULL!"}, {ErrDiv0, "#DIV/0!"}, {ErrValue, "#VALUE!"},
            {ErrRef, "#REF!"}, {ErrName, "#NAME?"}, {ErrNum, "#NUM!"}, {ErrNA, "#N/A"}}

        Public Function IsErrorValue(v As Object) As Boolean
            Return TypeOf v Is Integer AndAlso ErrorNames.ContainsKey(CInt(v))
        End Function
        Public Function ErrorText(code As Integer) As String
            Return ErrorNames(code)
        End Function
        Public Function ErrorCode(text As String) As Object
            Dim p = ErrorNames.FirstOrDefault(Function(x) x.Value = text)
            Return If(p.Value Is Nothing, CObj(text), p.Key)
        End Function

        Public Function ToFormulaText(v As Object) As String
            If TypeOf v Is String Then Return """" & CStr(v).Replace("""", """""") & """"
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        Public Iterator Function Flatten(items As IEnumerable(Of Object)) As IEnumerable(Of Object)
            For Each it In items
                Dim rg = TryCast(it, RangeClass)
                ' A whole sheet or column gives the values of the cells the sheet holds; the others are blank.
                If rg IsNot Nothing AndAlso rg.AreaList.Sum(Function(a) CLng(a.Rows) * a.Cols) > 100000 Then
                    it = rg.StoredPositions().Select(Function(p) New RangeClass(rg.Sheet, New Rect(p.Item1, p.Item2, p.Item1, p.Item2)).Value2).ToArray()
                ElseIf rg IsNot Nothing Then
                    it = rg.Value2
                End If
                If TypeOf it Is Array Then
                    For Each x In DirectCast(it, Array)
                        Yield x
                    Next
                ElseIf it IsNot Nothing Then
                    Yield If(TypeOf it Is String OrElse TypeOf it Is Boolean OrElse Not TypeOf it Is IConvertible, it, Convert.ToDouble(it, CultureInfo.InvariantCulture))
                End If
            Next
        End Function

        <ThreadStatic> Private t_Busy As HashSet(Of CellData)

        ''' <summary>A formula cell's value; a cell met again while evaluating itself (a circular reference) gives 0.</summary>
        Public Function EvaluateCell(ws As WorksheetClass, c As CellData) As Object
            If t_Busy Is Nothing Then t_Busy = New HashSet(Of CellData)
            If Not t_Busy.Add(c) Then Return 0.0
            Try
                Dim v = Evaluate(ws.Book.App, ws, c.Formula, cell:=c)
                If TypeOf v Is RangeClass Then v = DirectCast(v, RangeClass).Value2
                If TypeOf v Is Array Then v = DirectCast(v, Array).Cast(Of Object).FirstOrDefault()
                If v Is Nothing Then v = 0.0
                ' When the formula gives #NAME? and the cell already holds a cached value, this
                ' stub returns the cached value. Excel recalculates and shows #NAME? in that case.
                Return If(IsErrorValue(v) AndAlso CInt(v) = ErrName AndAlso c.Cached IsNot Nothing, c.Cached, v)
            Finally
                t_Busy.Remove(c)
            End Try
        End Function

        ''' <summary>Application/Worksheet.Evaluate: a reference gives its Range, anything else its value.</summary>
        Public Function EvaluateText(app As ApplicationClass, ws As WorksheetClass, text As String) As Object
            Dim r = RefParser.TryRange(app, ws, text, ws?.Book)
            If r IsNot Nothing Then Return r
            ' 'Book'!Name of a workbook-level name holding a constant (=8), as settings are kept
            Dim bn = Regex.Match(text.Trim().TrimStart("="c), "^'?([^'!]+)'?!([A-Za-z_\][A-Za-z0-9_.]*)$")
            If bn.Success Then
                Dim book = app.Books.FirstOrDefault(Function(b) String.Equals(b.Name, bn.Groups(1).Value.Replace("''", "'"), StringComparison.OrdinalIgnoreCase))
                Dim n = If(book Is Nothing, Nothing, NamesCollection.FindName(book, Nothing, bn.Groups(2).Value))
                If n IsNot Nothing Then Return Evaluate(app, book.ActiveWs, CStr(n.RefersTo))
            End If
            ' '[Book]Sheet'!Name of a sheet-level name holding a constant, as a sheet's settings are kept
            Dim sn = Regex.Match(text.Trim().TrimStart("="c), "^'?\[([^\]]+)\](.+?)'?!([A-Za-z_\\][A-Za-z0-9_.]*)$")
            If sn.Success Then
                Dim book = app.Books.FirstOrDefault(Function(b) String.Equals(b.Name, sn.Groups(1).Value.Replace("''", "'"), StringComparison.OrdinalIgnoreCase))
                Dim sheet = book?.SheetList.FirstOrDefault(Function(s) String.Equals(s.Name, sn.Groups(2).Value.Replace("''", "'"), StringComparison.OrdinalIgnoreCase))
                Dim n = If(sheet Is Nothing, Nothing, NamesCollection.FindName(book, sheet, sn.Groups(3).Value))
                If n IsNot Nothing Then Return Evaluate(app, sheet, CStr(n.RefersTo))
            End If
            Return Evaluate(app, ws, text)
        End Function

        ''' <summary>A formula's value; cell (or row and col) is the cell it stands in, from which names' relative references count.</summary>
        Public Function Evaluate(app As ApplicationClass, ws As WorksheetClass, text As String, Optional row As Integer = 0, Optional col As Integer = 0, Optional cell As CellData = Nothing) As Object
            Dim p As New Parser With {.App = app, .Ws = ws, .Src = text.Trim().TrimStart("="c), .Row = row, .Col = col, .Cell = cell}
            Try
                Dim v = p.Compare()
                p.SkipSpace()
                Return If(p.Pos < p.Src.Length, ErrName, v)
            Catch ex As InvalidCastException
                Return ErrValue
            Catch ex As FormatException
                Return ErrValue
            End Try
        End Function

        ''' <summary>The references a formula names, resolved to areas of sheets.</summary>
        Public Function ReferencesOf(ws As WorksheetClass, formula As String) As List(Of RangeClass)
            Dim list As New List(Of RangeClass)
            Dim body = Regex.Replace(formula, """[^""]*""", "")
            For Each m As Match In Regex.Matches(body, "((?:'[^']+'|[A-Za-z0-9_.\[\]]+)!)?\$?[A-Za-z]{1,3}\$?\d+(?::\$?[A-Za-z]{1,3}\$?\d+)?(?![A-Za-z0-9_(])|(?<![A-Za-z0-9_.$])[A-Za-z_\\][A-Za-z0-9_.]*(?![A-Za-z0-9_.(!])")
                Dim r = RefParser.TryRange(ws.Book.App, ws, m.Value, ws.Book)
                If r IsNot Nothing Then list.Add(r)
            Next
            Return list
        End Function

        Public Function PrecedentsOf(target As RangeClass, deep As Boolean) As List(Of Rect)
            Dim found As New List(Of Rect)
            Dim todo As New Queue(Of RangeClass)
            todo.Enqueue(target)
            While todo.Count > 0
                Dim cur = todo.Dequeue()
                For Each p In cur.StoredPositions()
                    Dim c = cur.Sheet.GetCell(p.Item1, p.Item2)
                    If c.Formula Is Nothing Then Continue For
                    For Each r In ReferencesOf(cur.Sheet, c.Formula).Where(Function(x) x.Sheet Is target.Sheet)
                        For Each a In r.AreaList.Where(Function(x) Not found.Contains(x))
                            found.Add(a)
                            If deep Then todo.Enqueue(New RangeClass(r.Sheet, a))
                        Next
                    Next
                Next
            End While
            Return found
        End Function

        Public Function DependentsOf(target As RangeClass, deep As Boolean) As List(Of Rect)
            Dim found As New List(Of Rect)
            Dim todo As New Queue(Of RangeClass)
            todo.Enqueue(target)
            While todo.Count > 0
                Dim cur = todo.Dequeue()
                For Each k In target.Sheet.CellMap.ToList()
                    If k.Value.Formula Is Nothing Then Continue For
                    Dim r = CInt(k.Key \ WorksheetClass.MaxColumns) + 1, c = CInt(k.Key Mod WorksheetClass.MaxColumns) + 1
                    Dim a = New Rect(r, c, r, c)
                    If found.Contains(a) Then Continue For
                    If ReferencesOf(target.Sheet, k.Value.Formula).Any(Function(x) x.Sheet Is cur.Sheet AndAlso x.IntersectWith(cur) IsNot Nothing) Then
                        found.Add(a)
                        If deep Then todo.Enqueue(New RangeClass(target.Sheet, a))
                    End If
                Next
            End While
            Return found
        End Function

        Private Class Parser
            Public App As ApplicationClass, Ws As WorksheetClass, Src As String, Pos As Integer, Row As Integer, Col As Integer, Cell As CellData

            ''' <summary>Finds the formula's cell on its sheet, the first time a name asks where it stands.</summary>
            Private Sub Locate()
                If Row > 0 OrElse Cell Is Nothing OrElse Ws Is Nothing Then Return
                Dim key = Ws.CellMap.FirstOrDefault(Function(p) p.Value Is Cell).Key
                Row = CInt(key \ WorksheetClass.MaxColumns) + 1 : Col = CInt(key Mod WorksheetClass.MaxColumns) + 1
            End Sub

            Public Sub SkipSpace()
                While Pos < Src.Length AndAlso Src(Pos) = " "c
                    Pos += 1
                End While
            End Sub
            Private Function Peek(s As String) As Boolean
                SkipSpace()
                Return String.Compare(Src, Pos, s, 0, s.Length, StringComparison.Ordinal) = 0
            End Function
            Private Function Take(s As String) As Boolean
                If Not Peek(s) Then Return False
                Pos += s.Length
                Return True
            End Function

            Private Shared Function Num(v As Object) As Double
                If TypeOf v Is RangeClass Then v = DirectCast(v, RangeClass).Value2
                If v Is Nothing Then Return 0
                If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
                If TypeOf v Is String Then Return Double.Parse(CStr(v), CultureInfo.InvariantCulture)
                Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
            End Function
            Private Shared Function Scalar(v As Object) As Object
                If TypeOf v Is RangeClass Then v = DirectCast(v, RangeClass).Value2
                If TypeOf v Is Array Then v = DirectCast(v, Array).Cast(Of Object).FirstOrDefault()
                Return v
            End Function
            Private Shared Function Err(ParamArray vs As Object()) As Object
                Return vs.Select(AddressOf Scalar).FirstOrDefault(AddressOf IsErrorValue)
            End Function

            Public Function Compare() As Object
                Dim a = Concat()
                For Each op In {"<>", "<=", ">=", "=", "<", ">"}
                    If Take(op) Then
                        Dim b = Concat()
                        If Err(a, b) IsNot Nothing Then Return Err(a, b)
                        Dim x = Scalar(a), y = Scalar(b)
                        ' If either side is text, both sides are compared as text, so "0">1 gives
                        ' FALSE here, and booleans compare as 1 and 0, so TRUE>5 gives FALSE.
                        ' Excel orders by type instead: numbers below text, and text below
                        ' logicals. There both of these give TRUE.
                        Dim c = If(TypeOf x Is String OrElse TypeOf y Is String, String.Compare(CStr(x), CStr(y), StringComparison.OrdinalIgnoreCase), Num(x).CompareTo(Num(y)))
                        Select Case op
                            Case "<>" : Return c <> 0
                            Case "<=" : Return c <= 0
                            Case ">=" : Return c >= 0
                            Case "=" : Return c = 0
                            Case "<" : Return c < 0
                            Case Else : Return c > 0
                        End Select
                    End If
                Next
                Return a
            End Function
            Private Function Concat() As Object
                Dim a = Additive()
                While Take("&")
                    Dim b = Additive()
                    a = If(Err(a, b), CObj(NumberFormats.Format(Scalar(a), "General") & NumberFormats.Format(Scalar(b), "General")))
                End While
                Return a
            End Function
            Private Function Additive() As Object
                Dim a = Term()
                While Peek("+") OrElse Peek("-")
                    Dim minus = Src(Pos) = "-"c : Pos += 1
                    Dim b = Term()
                    a = If(Err(a, b), CObj(If(minus, Num(a) - Num(b), Num(a) + Num(b))))
                End While
                Return a
            End Function
            Private Function Term() As Object
                Dim a = Power()
                While Peek("*") OrElse Peek("/")
                    Dim div = Src(Pos) = "/"c : Pos += 1
                    Dim b = Power()
                    If Err(a, b) IsNot Nothing Then
                        a = Err(a, b)
                    ElseIf div Then
                        a = If(Num(b) = 0, CObj(ErrDiv0), Num(a) / Num(b))
                    Else
                        a = Num(a) * Num(b)
                    End If
                End While
                Return a
            End Function
            Private Function Power() As Object
                Dim a = Unary()
                While Take("^")
                    Dim b = Unary()
                    ' Math.Pow gives 1 for 0^0, where Excel gives #NUM!.
                    a = If(Err(a, b), CObj(Math.Pow(Num(a), Num(b))))
                End While
                Return a
            End Function
            Private Function Unary() As Object
                If Take("-") Then
                    Dim v = Unary()
                    Return If(Err(v), CObj(-Num(v)))
                End If
                If Take("+") Then Return Unary()
                Dim p = Primary()
                If Take("%") Then Return If(Err(p), CObj(Num(p) / 100))
                Return p
            End Function
            Private Function Primary() As Object
                SkipSpace()
                If Pos >= Src.Length Then Return ErrValue
                If Take("(") Then
                    Dim v = Compare()
                    Take(")")
                    Return v
                End If
                If Src(Pos) = """"c Then
                    Dim m = Regex.Match(Src.Substring(Pos), "^""((?:[^""]|"""")*)""")
                    Pos += m.Length
                    Return m.Groups(1).Value.Replace("""""", """")
                End If
                If Src(Pos) = "#"c Then
                    Dim m = Regex.Match(Src.Substring(Pos), "^#(NULL!|DIV/0!|VALUE!|REF!|NAME\?|NUM!|N/A)")
                    Pos += Math.Max(1, m.Length)
                    Return ErrorCode(m.Value)
                End If
                Dim numMatch = Regex.Match(Src.Substring(Pos), "^\d+(\.\d*)?([eE][+-]?\d+)?")
                If numMatch.Success AndAlso Not Regex.IsMatch(Src.Substring(Pos), "^\d+:\d+") Then
                    Pos += numMatch.Length
                    Return Double.Parse(numMatch.Value, CultureInfo.InvariantCulture)
                End If
                Dim word = Regex.Match(Src.Substring(Pos), "^(?:'(?:[^']|'')+'|[A-Za-z0-9_.\[\]\\]+)!(?:\$?[A-Za-z]{0,3}\$?\d*(?::\$?[A-Za-z]{0,3}\$?\d*)?|[A-Za-z_][A-Za-z0-9_.]*)|^\$?[A-Za-z]{1,3}\$?\d+:\$?[A-Za-z]{1,3}\$?\d+|^\$?\d+:\$?\d+|^\$?[A-Za-z]{1,3}:\$?[A-Za-z]{1,3}|^[A-Za-z_\\$][A-Za-z0-9_.$]*")
                If Not word.Success Then
                    Pos = Src.Length
                    Return ErrName
                End If
                Pos += word.Length
                If Take("(") Then Return CallFunction(word.Value)
                Select Case word.Value.ToUpperInvariant()
                    Case "TRUE" : Return True
                    Case "FALSE" : Return False
                End Select
                If Not RefParser.ParseArea(word.Value.Substring(word.Value.LastIndexOf("!"c) + 1)).HasValue Then Locate()
                Dim r = RefParser.TryRange(App, Ws, word.Value, Ws?.Book, Row, Col)
                If r IsNot Nothing Then Return r
                Dim n = If(Ws Is Nothing, Nothing, NamesCollection.FindName(Ws.Book, Ws, word.Value))
                If n IsNot Nothing Then
                    Locate()
                    Return Evaluate(App, If(n.Sheet, Ws), RefParser.RelativeTo(CStr(n.RefersTo), Row, Col), Row, Col)
                End If
                Return ErrName
            End Function

            Private Function CallFunction(name As String) As Object
                Dim args As New List(Of Object)
                If Not Take(")") Then
                    Do
                        args.Add(If(Peek(",") OrElse Peek(")"), Global.System.Reflection.Missing.Value, Compare()))
                    Loop While Take(",")
                    Take(")")
                End If
                Dim values = Function() Flatten(args.Where(Function(a) Not TypeOf a Is Global.System.Reflection.Missing)).ToList()
                Select Case name.ToUpperInvariant()
                    Case "SUM" : Return If(values().FirstOrDefault(AddressOf IsErrorValue), CObj(values().OfType(Of Double).Sum()))
                    Case "MIN" : Return values().OfType(Of Double).DefaultIfEmpty(0).Min()
                    Case "MAX" : Return values().OfType(Of Double).DefaultIfEmpty(0).Max()
                    Case "AVERAGE"
                        Dim n = values().OfType(Of Double).ToList()
                        Return If(n.Count = 0, CObj(ErrDiv0), n.Average())
                    Case "COUNT" : Return CDbl(values().OfType(Of Double).Count())
                    Case "IF"
                        Dim cond = Scalar(args(0))
                        If IsErrorValue(cond) Then Return cond
                        Return If(Num(cond) <> 0, If(args.Count > 1, args(1), True), If(args.Count > 2, args(2), False))
                    Case "NA" : Return ErrNA
                End Select
                ' Only SUM, MIN, MAX, AVERAGE, COUNT, IF and NA are built in. In this stub, any
                ' other worksheet function the host has not registered (ROUND, for example) gives
                ' #NAME?. Excel evaluates all of its built-in functions.
                Dim f = App.FindFunction(name)
                If f Is Nothing Then Return ErrName
                Return f(args.Select(Function(a) If(TypeOf a Is RangeClass, a, a)).ToArray())
            End Function
        End Class
    End Module
End Namespace
