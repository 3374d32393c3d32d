' Stand-in for Excel's Worksheet coclass: a sparse grid of cells (values, formulas as text, formats), names, shapes, events.
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel

    ''' <summary>One cell's content: a value, or a formula (text) with the value it last gave; plus its formats.</summary>
    Friend Class CellData
        Public Value As Object
        Public Formula As String
        Public Cached As Object
        Public NumberFormat As String = "General"
        Public Formats As Dictionary(Of String, Object)
        Public Comment As CommentClass
        Public ID As String
        Public ArrayArea As Rect?

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Value Is Nothing AndAlso Formula Is Nothing
            End Get
        End Property

        Public Function Clone() As CellData
            Dim c = DirectCast(MemberwiseClone(), CellData)
            If Formats IsNot Nothing Then c.Formats = New Dictionary(Of String, Object)(Formats)
            ' Comments are not carried over when a sheet is copied in this stub, unlike Excel,
            ' where Worksheet.Copy duplicates a sheet's comments with its cells.
            c.Comment = Nothing
            Return c
        End Function
    End Class

    <ComVisible(True)>
    Public Class WorksheetClass
        Implements Worksheet

        Public Const MaxRows As Integer = 1048576, MaxColumns As Integer = 16384
        Friend ReadOnly Book As WorkbookClass
        Friend ReadOnly CellMap As New Dictionary(Of Long, CellData)
        ''' <summary>Formats set on the whole sheet (Cells): kept once here rather than in every cell.</summary>
        Friend ReadOnly SheetFormats As New Dictionary(Of String, Object)
        Friend ReadOnly Merged As New List(Of Rect)
        Friend ReadOnly RowHeights As New Dictionary(Of Integer, Double)
        Friend ReadOnly ColumnWidths As New Dictionary(Of Integer, Double)
        Friend ReadOnly ShapeList As New List(Of ShapeClass)
        Friend ReadOnly Conditions As New List(Of FormatConditionClass)
        Friend ReadOnly HiddenRows As New HashSet(Of Integer), HiddenColumns As New HashSet(Of Integer)
        Friend ReadOnly RowLevels As New Dictionary(Of Integer, Integer), ColumnLevels As New Dictionary(Of Integer, Integer)
        Friend Selected As RangeClass
        Friend ActiveCellRange As RangeClass
        Friend LastFind As Func(Of RangeClass, RangeClass)
        Private m_Name As String
        Private m_Password As String

        Friend Sub New(book As WorkbookClass, name As String)
            Me.Book = book
            m_Name = name
            Selected = New RangeClass(Me, New Rect(1, 1, 1, 1))
            ActiveCellRange = Selected
        End Sub

        Friend Shared Function Key(row As Integer, col As Integer) As Long
            Return CLng(row - 1) * MaxColumns + (col - 1)
        End Function

        Friend Function GetCell(row As Integer, col As Integer) As CellData
            Dim c As CellData = Nothing
            CellMap.TryGetValue(Key(row, col), c)
            Return c
        End Function

        Friend Function EnsureCell(row As Integer, col As Integer) As CellData
            Dim k = Key(row, col)
            Dim c As CellData = Nothing
            If Not CellMap.TryGetValue(k, c) Then
                c = New CellData()
                CellMap(k) = c
            End If
            Return c
        End Function

        Friend Function RowHeightOf(row As Integer) As Double
            Dim h As Double
            If HiddenRows.Contains(row) Then Return 0
            Return If(RowHeights.TryGetValue(row, h), h, 15.0)
        End Function

        ''' <summary>A column's width in points; Excel's default width of 8.43 characters is 48 points.</summary>
        Friend Function ColumnWidthPoints(col As Integer) As Double
            Dim w As Double
            If HiddenColumns.Contains(col) Then Return 0
            Return If(ColumnWidths.TryGetValue(col, w), w, 8.43) * 48 / 8.43
        End Function

        Friend ReadOnly Property SelectionRange As RangeClass
            Get
                Return Selected
            End Get
        End Property

        ''' <summary>Code may change a sheet protected with UserInterfaceOnly; else locked cells refuse changes.</summary>
        Friend Sub CheckUnprotected(target As RangeClass)
            If Not ProtectContents OrElse ProtectionMode Then Return
            For Each p In target.CellPositions()
                Dim c = GetCell(p.Item1, p.Item2)
                ' A cell without its own lock state takes the sheet's (Cells.Locked), else Excel's default: locked.
                Dim v As Object = Nothing
                Dim locked = If(c IsNot Nothing AndAlso c.Formats IsNot Nothing AndAlso c.Formats.TryGetValue("Locked", v), CBool(v), Not SheetFormats.TryGetValue("Locked", v) OrElse CBool(v))
                If locked Then Throw New COMException("The cell or chart you're trying to change is on a protected sheet.", &H800A03EC)
            Next
        End Sub

        Public ReadOnly Property Application As Application Implements _Worksheet.Application
            Get
                Return Book.App
            End Get
        End Property
        Public ReadOnly Property Parent As Object Implements _Worksheet.Parent
            Get
                Return Book
            End Get
        End Property
        Public ReadOnly Property Index As Integer Implements _Worksheet.Index
            Get
                Return Book.SheetList.IndexOf(Me) + 1
            End Get
        End Property
        Public ReadOnly Property Cells As Range Implements _Worksheet.Cells
            Get
                Return New RangeClass(Me, New Rect(1, 1, MaxRows, MaxColumns))
            End Get
        End Property
        Public ReadOnly Property Rows As Range Implements _Worksheet.Rows
            Get
                Return New RangeClass(Me, New List(Of Rect) From {New Rect(1, 1, MaxRows, MaxColumns)}, RangeMode.Rows)
            End Get
        End Property
        Public ReadOnly Property Columns As Range Implements _Worksheet.Columns
            Get
                Return New RangeClass(Me, New List(Of Rect) From {New Rect(1, 1, MaxRows, MaxColumns)}, RangeMode.Columns)
            End Get
        End Property
        ''' <summary>The smallest block holding every cell with content or formats; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range Implements _Worksheet.UsedRange
            Get
                If CellMap.Count = 0 Then Return New RangeClass(Me, New Rect(1, 1, 1, 1))
                Dim r1 = Integer.MaxValue, c1 = Integer.MaxValue, r2 = 0, c2 = 0
                For Each k In CellMap.Keys
                    Dim r = CInt(k \ MaxColumns) + 1, c = CInt(k Mod MaxColumns) + 1
                    r1 = Math.Min(r1, r) : c1 = Math.Min(c1, c) : r2 = Math.Max(r2, r) : c2 = Math.Max(c2, c)
                Next
                Return New RangeClass(Me, New Rect(r1, c1, r2, c2))
            End Get
        End Property
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements _Worksheet.Range
            Get
                Return RefParser.RangeOf(Book.App, Me, Cell1, Cell2)
            End Get
        End Property
        Public ReadOnly Property Names As Names Implements _Worksheet.Names
            Get
                Return New NamesCollection(Book, Me)
            End Get
        End Property
        Public ReadOnly Property Shapes As Shapes Implements _Worksheet.Shapes
            Get
                Return New ShapesCollection(Me)
            End Get
        End Property
        Public ReadOnly Property Comments As Comments Implements _Worksheet.Comments
            Get
                Return New CommentsCollection(CellMap.OrderBy(Function(p) p.Key).Select(Function(p) p.Value.Comment).Where(Function(c) c IsNot Nothing).ToList())
            End Get
        End Property
        Private ReadOnly m_Outline As New OutlineClass()
        Public ReadOnly Property Outline As Outline Implements _Worksheet.Outline
            Get
                Return m_Outline
            End Get
        End Property
        Private ReadOnly m_PageSetup As New PageSetupClass()
        Public ReadOnly Property PageSetup As PageSetup Implements _Worksheet.PageSetup
            Get
                Return m_PageSetup
            End Get
        End Property
        Private ReadOnly m_Protection As New ProtectionClass()
        Public ReadOnly Property Protection As Protection Implements _Worksheet.Protection
            Get
                Return m_Protection
            End Get
        End Property
        Public Property ProtectContentsFlag As Boolean
        Public ReadOnly Property ProtectContents As Boolean Implements _Worksheet.ProtectContents
            Get
                Return ProtectContentsFlag
            End Get
        End Property
        Private m_UserInterfaceOnly As Boolean
        Public ReadOnly Property ProtectionMode As Boolean Implements _Worksheet.ProtectionMode
            Get
                Return ProtectContentsFlag AndAlso m_UserInterfaceOnly
            End Get
        End Property
        Public Property Name As String Implements _Worksheet.Name
            Get
                Return m_Name
            End Get
            Set(value As String)
                ' An empty name passes these checks in this stub, unlike Excel, which rejects a
                ' blank sheet name.
                If Book.SheetList.Any(Function(s) s IsNot Me AndAlso String.Equals(s.Name, value, StringComparison.OrdinalIgnoreCase)) OrElse value.Length > 31 OrElse value.IndexOfAny("[]:*?/\".ToCharArray()) >= 0 Then
                    Throw New COMException("That name is already taken or is not a valid sheet name.", &H800A03EC)
                End If
                m_Name = value
            End Set
        End Property
        ''' <summary>
        ''' Hiding the last visible sheet is accepted in this stub, unlike Excel, which raises an
        ''' error when every sheet would be hidden.
        ''' </summary>
        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible Implements _Worksheet.Visible
        Public Property DisplayPageBreaks As Boolean Implements _Worksheet.DisplayPageBreaks

        Public Sub Activate() Implements _Worksheet.Activate
            Book.App.Activate(Book)
            Dim old = Book.ActiveWs
            If old Is Me Then Return
            Book.ActiveWs = Me
            If Book.EventsOn Then
                If old IsNot Nothing Then old.RaiseDeactivate()
                RaiseEvent ActivateEvent()
            End If
            Book.App.OnSheetActivate(Me, old)
        End Sub
        Friend Sub RaiseDeactivate()
            RaiseEvent Deactivate()
        End Sub

        Friend Sub SelectRange(r As RangeClass, active As RangeClass)
            Activate()
            Book.App.ActiveChartValue = Nothing
            Selected = r
            ActiveCellRange = active
            If Book.EventsOn Then RaiseEvent SelectionChange(r)
            Book.App.OnSelectionChange(Me, r)
        End Sub

        Public Sub Calculate() Implements _Worksheet.Calculate
            For Each c In CellMap.Values.Where(Function(x) x.Formula IsNot Nothing).ToList()
                c.Cached = Formulas.EvaluateCell(Me, c)
            Next
            If Book.EventsOn Then RaiseEvent CalculateEvent()
            Book.RaiseSheetCalculate(Me)
        End Sub

        Public Sub [Select](Optional Replace As Object = Nothing) Implements _Worksheet.Select
            Activate()
        End Sub

        Public Sub Delete() Implements _Worksheet.Delete
            If Book.ProtectStructure Then Throw New COMException("Workbook is protected and cannot be changed.", &H800A03EC)
            If Book.SheetList.Where(Function(s) s.Visible = XlSheetVisibility.xlSheetVisible).Count() <= 1 AndAlso Visible = XlSheetVisibility.xlSheetVisible Then
                Throw New COMException("A workbook must contain at least one visible worksheet.", &H800A03EC)
            End If
            Dim i = Book.SheetList.IndexOf(Me)
            Book.SheetList.Remove(Me)
            Book.NameList.RemoveAll(Function(n) n.Sheet Is Me)
            If Book.ActiveWs Is Me Then Book.ActiveWs = Book.SheetList(Math.Min(i, Book.SheetList.Count - 1))
            Book.Saved = False
        End Sub

        ''' <summary>Copies the sheet before/after another sheet (which may be in another workbook), or into a new workbook.</summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing) Implements _Worksheet.Copy
            Dim target = If(TryCast(Before, WorksheetClass), TryCast(After, WorksheetClass))
            Dim book As WorkbookClass
            If target Is Nothing Then
                book = New WorkbookClass(Me.Book.App, WorkbooksCollection.NextBookName(Me.Book.App), 0)
                Me.Book.App.OnNewWorkbook(book)
            Else
                book = target.Book
            End If
            Dim pos = If(target Is Nothing, 0, book.SheetList.IndexOf(target) + If(TypeOf After Is WorksheetClass, 1, 0))
            Dim name = m_Name, n = 2
            While book.SheetList.Any(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
                name = m_Name & " (" & n & ")" : n += 1
            End While
            Dim copy = book.AddSheet(name, pos)
            For Each p In CellMap
                copy.CellMap(p.Key) = p.Value.Clone()
            Next
            ' Shapes, conditional formats, hidden rows and columns, and outline levels are not
            ' copied here, unlike Excel, whose Worksheet.Copy reproduces them on the new sheet.
            copy.Merged.AddRange(Merged)
            For Each p In RowHeights : copy.RowHeights(p.Key) = p.Value : Next
            For Each p In ColumnWidths : copy.ColumnWidths(p.Key) = p.Value : Next
            For Each nm In Me.Book.NameList.Where(Function(x) x.Sheet Is Me).ToList()
                book.NameList.Add(New NameClass(book, copy, nm.ShortName) With {.RefersTo = nm.RefersTo, .Visible = nm.Visible})
            Next
            copy.Visible = Visible
            book.RaiseNewSheet(copy)
            copy.Activate()
        End Sub

        Public Sub Move(Optional Before As Object = Nothing, Optional After As Object = Nothing) Implements _Worksheet.Move
            Dim target = If(TryCast(Before, WorksheetClass), TryCast(After, WorksheetClass))
            If target Is Nothing OrElse target.Book IsNot Book Then
                Copy(Before, After)
                Delete()
                Return
            End If
            Book.SheetList.Remove(Me)
            Book.SheetList.Insert(Book.SheetList.IndexOf(target) + If(TypeOf After Is WorksheetClass, 1, 0), Me)
        End Sub

        Public Sub Paste(Optional Destination As Object = Nothing, Optional Link As Object = Nothing) Implements _Worksheet.Paste
            Dim dest = If(TryCast(Destination, RangeClass), Selected)
            If Book.App.Clipboard Is Nothing Then Throw New COMException("Paste method of Worksheet class failed", &H800A03EC)
            dest.PasteFrom(Book.App.Clipboard, XlPasteType.xlPasteAll)
            If Book.App.ClipboardIsCut Then Book.App.Clipboard.FinishCut(dest)
        End Sub

        Friend ReadOnly Arrows As New List(Of Tuple(Of RangeClass, RangeClass))
        Public Sub ClearArrows() Implements _Worksheet.ClearArrows
            Arrows.Clear()
        End Sub

        ''' <summary>ws("Name") / ws("A1"): what Excel's bracket evaluation gives (a Range for a reference).</summary>
        Default Public ReadOnly Property _Evaluate(Name As Object) As Object Implements _Worksheet._Evaluate, Worksheet._Evaluate
            Get
                Return Evaluate(Name)
            End Get
        End Property

        Public Function Evaluate(Name As Object) As Object Implements _Worksheet.Evaluate
            Return Formulas.EvaluateText(Book.App, Me, CStr(Name))
        End Function

        Public Function ChartObjects(Optional Index As Object = Nothing) As Object Implements _Worksheet.ChartObjects
            Dim all = New ChartObjectsCollection(Me)
            Return If(RefParser.Given(Index), all.Item(Index), CObj(all))
        End Function
        Public Function TextBoxes(Optional Index As Object = Nothing) As Object Implements _Worksheet.TextBoxes
            Return ShapeItem(Index, ShapeKind.TextBox)
        End Function
        Public Function Lines(Optional Index As Object = Nothing) As Object Implements _Worksheet.Lines
            Return ShapeItem(Index, ShapeKind.Line)
        End Function
        Private Function ShapeItem(index As Object, kind As ShapeKind) As Object
            Dim list = ShapeList.Where(Function(s) s.Kind = kind).ToList()
            If Not RefParser.Given(index) Then Return New ShapesCollection(Me, list)
            Dim found = If(TypeOf index Is String, list.FirstOrDefault(Function(s) String.Equals(s.Name, CStr(index), StringComparison.OrdinalIgnoreCase)),
                           list.ElementAtOrDefault(CInt(index) - 1))
            If found Is Nothing Then Throw New COMException("Unable to get the " & kind.ToString() & " property of the Worksheet class", &H800A03EC)
            Return found
        End Function

        ''' <summary>
        ''' Only Password, Contents, UserInterfaceOnly and the three AllowFormatting arguments take
        ''' effect in this stub; DrawingObjects, Scenarios and the AllowInserting, AllowDeleting,
        ''' AllowSorting, AllowFiltering and AllowUsingPivotTables arguments are ignored, unlike
        ''' Excel, which records them on the sheet and its Protection object.
        ''' </summary>
        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing, Optional AllowFormattingCells As Object = Nothing, Optional AllowFormattingColumns As Object = Nothing, Optional AllowFormattingRows As Object = Nothing, Optional AllowInsertingColumns As Object = Nothing, Optional AllowInsertingRows As Object = Nothing, Optional AllowInsertingHyperlinks As Object = Nothing, Optional AllowDeletingColumns As Object = Nothing, Optional AllowDeletingRows As Object = Nothing, Optional AllowSorting As Object = Nothing, Optional AllowFiltering As Object = Nothing, Optional AllowUsingPivotTables As Object = Nothing) Implements _Worksheet.Protect
            If ProtectContentsFlag AndAlso Not String.IsNullOrEmpty(m_Password) AndAlso m_Password <> If(RefParser.Given(Password), CStr(Password), "") Then
                Throw New COMException("The password you supplied is not correct.", &H800A03EC)
            End If
            m_Password = If(RefParser.Given(Password), CStr(Password), "")
            ProtectContentsFlag = Not RefParser.Given(Contents) OrElse CBool(Contents)
            m_UserInterfaceOnly = RefParser.Given(UserInterfaceOnly) AndAlso CBool(UserInterfaceOnly)
            m_Protection.AllowFormattingCells = RefParser.Given(AllowFormattingCells) AndAlso CBool(AllowFormattingCells)
            m_Protection.AllowFormattingColumns = RefParser.Given(AllowFormattingColumns) AndAlso CBool(AllowFormattingColumns)
            m_Protection.AllowFormattingRows = RefParser.Given(AllowFormattingRows) AndAlso CBool(AllowFormattingRows)
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing) Implements _Worksheet.Unprotect
            If Not String.IsNullOrEmpty(m_Password) AndAlso m_Password <> If(RefParser.Given(Password), CStr(Password), "") Then
                Throw New COMException("The password you supplied is not correct.", &H800A03EC)
            End If
            ProtectContentsFlag = False
            m_UserInterfaceOnly = False
        End Sub

        Friend Sub RaiseChange(target As RangeClass)
            If Book.EventsOn Then RaiseEvent Change(target)
            Book.RaiseSheetChange(Me, target)
        End Sub

        Public Event Change As DocEvents_ChangeEventHandler Implements DocEvents_Event.Change
        Public Event CalculateEvent As DocEvents_CalculateEventHandler Implements DocEvents_Event.Calculate
        Public Event SelectionChange As DocEvents_SelectionChangeEventHandler Implements DocEvents_Event.SelectionChange
        Public Event ActivateEvent As DocEvents_ActivateEventHandler Implements DocEvents_Event.Activate
        Public Event Deactivate As DocEvents_DeactivateEventHandler Implements DocEvents_Event.Deactivate
    End Class

    Public Class OutlineClass
        Implements Outline
        Public Property SummaryColumn As XlSummaryColumn = XlSummaryColumn.xlSummaryOnRight Implements Outline.SummaryColumn
        Public Property SummaryRow As XlSummaryRow = XlSummaryRow.xlSummaryBelow Implements Outline.SummaryRow
        Public Property RowLevels As Integer
        Public Property ColumnLevels As Integer
        ''' <summary>
        ''' In this stub the levels are only recorded; Excel's ShowLevels also hides or shows the
        ''' outlined rows and columns.
        ''' </summary>
        Public Function ShowLevels(Optional RowLevels As Object = Nothing, Optional ColumnLevels As Object = Nothing) As Object Implements Outline.ShowLevels
            If RefParser.Given(RowLevels) Then Me.RowLevels = CInt(RowLevels)
            If RefParser.Given(ColumnLevels) Then Me.ColumnLevels = CInt(ColumnLevels)
            Return True
        End Function
    End Class

    Public Class PageSetupClass
        Implements PageSetup
        Public Property Orientation As Object = 1 Implements PageSetup.Orientation
        Public Property Zoom As Object = 100 Implements PageSetup.Zoom
        Public Property FitToPagesWide As Object = 1 Implements PageSetup.FitToPagesWide
        Public Property FitToPagesTall As Object = 1 Implements PageSetup.FitToPagesTall
        Public Property PrintArea As String = "" Implements PageSetup.PrintArea
        Public Property PrintGridlines As Boolean Implements PageSetup.PrintGridlines
        Public Property CenterHeader As String = "" Implements PageSetup.CenterHeader
        Public Property LeftFooter As String = "" Implements PageSetup.LeftFooter
    End Class

    Public Class ProtectionClass
        Implements Protection
        Public Property AllowFormattingCells As Boolean Implements Protection.AllowFormattingCells
        Public Property AllowFormattingColumns As Boolean Implements Protection.AllowFormattingColumns
        Public Property AllowFormattingRows As Boolean Implements Protection.AllowFormattingRows
    End Class

    Public Class CommentClass
        Implements Comment
        Friend ReadOnly Owner As WorksheetClass, Row As Integer, Col As Integer
        Friend TextValue As String = ""
        Private ReadOnly m_Shape As ShapeClass
        Public Sub New(owner As WorksheetClass, row As Integer, col As Integer)
            Me.Owner = owner : Me.Row = row : Me.Col = col
            m_Shape = New ShapeClass(owner, ShapeKind.Comment, "Comment " & (owner.CellMap.Values.Where(Function(c) c.Comment IsNot Nothing).Count() + 1)) With {.Visible = Core.MsoTriState.msoFalse}
        End Sub
        ''' <summary>Whether the comment is always shown (its shape's visibility; hidden by default, as in Excel).</summary>
        Public Property Visible As Boolean Implements Comment.Visible
            Get
                Return m_Shape.Visible = Core.MsoTriState.msoTrue
            End Get
            Set(value As Boolean)
                m_Shape.Visible = If(value, Core.MsoTriState.msoTrue, Core.MsoTriState.msoFalse)
            End Set
        End Property
        Public ReadOnly Property Shape As Shape Implements Comment.Shape
            Get
                Return m_Shape
            End Get
        End Property
        Public Function Text(Optional Str As Object = Nothing, Optional Start As Object = Nothing, Optional Overwrite As Object = Nothing) As String Implements Comment.Text
            If RefParser.Given(Str) Then
                Dim at = If(RefParser.Given(Start), CInt(Start) - 1, 0)
                If RefParser.Given(Start) AndAlso Not (RefParser.Given(Overwrite) AndAlso CBool(Overwrite)) Then
                    TextValue = TextValue.Insert(Math.Min(at, TextValue.Length), CStr(Str))
                ElseIf RefParser.Given(Start) Then
                    TextValue = TextValue.Substring(0, Math.Min(at, TextValue.Length)) & CStr(Str)
                Else
                    TextValue = CStr(Str)
                End If
            End If
            Return TextValue
        End Function
        Public Sub Delete() Implements Comment.Delete
            Dim c = Owner.GetCell(Row, Col)
            If c IsNot Nothing Then c.Comment = Nothing
        End Sub
    End Class

    Public Class CommentsCollection
        Implements Comments
        Private ReadOnly m_List As List(Of CommentClass)
        Public Sub New(list As List(Of CommentClass))
            m_List = list
        End Sub
        Public ReadOnly Property Count As Integer Implements Comments.Count
            Get
                Return m_List.Count
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As Integer) As Comment Implements Comments._Default
            Get
                Return m_List(Index - 1)
            End Get
        End Property
        Public Function Item(Index As Integer) As Comment Implements Comments.Item
            Return m_List(Index - 1)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function
    End Class
End Namespace
