' Stand-in for Excel's Workbook coclass, its Sheets, Names and Windows: an in-memory workbook saved to and read from .xlsx.
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel

    <ComVisible(True)>
    Public Class WorkbookClass
        Implements Workbook

        Friend ReadOnly App As ApplicationClass
        Friend ReadOnly SheetList As New List(Of WorksheetClass)
        Friend ReadOnly NameList As New List(Of NameClass)
        Friend ActiveWs As WorksheetClass
        Friend ReadOnly Window As WindowClass
        Private m_Name As String, m_Path As String = ""
        Private m_Password As String

        Friend Sub New(app As ApplicationClass, name As String, sheetCount As Integer)
            Me.App = app
            m_Name = name
            Window = New WindowClass(Me)
            For i = 1 To sheetCount
                AddSheet("Sheet" & i, SheetList.Count)
            Next
            If SheetList.Count > 0 Then ActiveWs = SheetList(0)
            Saved = True
        End Sub

        Friend Sub SetName(path As String, name As String)
            m_Path = If(path, "")
            m_Name = name
        End Sub

        Friend Function AddSheet(name As String, position As Integer) As WorksheetClass
            Dim ws = New WorksheetClass(Me, name)
            SheetList.Insert(position, ws)
            Return ws
        End Function

        Friend Function NewSheetName() As String
            Dim n = 1
            While SheetList.Any(Function(s) String.Equals(s.Name, "Sheet" & n, StringComparison.OrdinalIgnoreCase))
                n += 1
            End While
            Return "Sheet" & n
        End Function

        Public ReadOnly Property Application As Application Implements _Workbook.Application
            Get
                Return App
            End Get
        End Property
        Public ReadOnly Property Parent As Object Implements _Workbook.Parent
            Get
                Return App
            End Get
        End Property
        Public ReadOnly Property Name As String Implements _Workbook.Name
            Get
                Return m_Name
            End Get
        End Property
        Public ReadOnly Property Path As String Implements _Workbook.Path
            Get
                Return m_Path
            End Get
        End Property
        Public ReadOnly Property FullName As String Implements _Workbook.FullName
            Get
                Return If(m_Path = "", m_Name, IO.Path.Combine(m_Path, m_Name))
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object Implements _Workbook.ActiveSheet
            Get
                Return ActiveWs
            End Get
        End Property
        Public ReadOnly Property Sheets As Sheets Implements _Workbook.Sheets
            Get
                Return New SheetsCollection(Me)
            End Get
        End Property
        Public ReadOnly Property Worksheets As Sheets Implements _Workbook.Worksheets
            Get
                Return New SheetsCollection(Me)
            End Get
        End Property
        ''' <summary>This workbook holds no XLM macro sheets.</summary>
        Public ReadOnly Property Excel4IntlMacroSheets As Sheets Implements _Workbook.Excel4IntlMacroSheets
            Get
                Return New SheetsCollection(Me, True)
            End Get
        End Property
        Public ReadOnly Property Names As Names Implements _Workbook.Names
            Get
                Return New NamesCollection(Me, Nothing)
            End Get
        End Property
        Public ReadOnly Property Windows As Windows Implements _Workbook.Windows
            Get
                Return New WindowsCollection(New List(Of Window) From {Window})
            End Get
        End Property
        Public ReadOnly Property FileFormat As XlFileFormat Implements _Workbook.FileFormat
            Get
                ' The format is read only from the name's extension, so a name ending in .xlsb
                ' reports xlOpenXMLWorkbook here, whereas Excel reports xlExcel12 for such a
                ' binary workbook.
                Select Case IO.Path.GetExtension(m_Name).ToLowerInvariant()
                    Case ".xls" : Return XlFileFormat.xlExcel8
                    Case ".xla" : Return XlFileFormat.xlAddIn
                    Case ".xlam" : Return XlFileFormat.xlOpenXMLAddIn
                    Case ".xlsm" : Return XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                    Case Else : Return XlFileFormat.xlOpenXMLWorkbook
                End Select
            End Get
        End Property
        ''' <summary>The stand-in carries no VBA project.</summary>
        Public ReadOnly Property HasVBProject As Boolean Implements _Workbook.HasVBProject
            Get
                Return FileFormat = XlFileFormat.xlOpenXMLWorkbookMacroEnabled OrElse FileFormat = XlFileFormat.xlOpenXMLAddIn OrElse FileFormat = XlFileFormat.xlAddIn
            End Get
        End Property
        Public Property ProtectStructureFlag As Boolean
        Public ReadOnly Property ProtectStructure As Boolean Implements _Workbook.ProtectStructure
            Get
                Return ProtectStructureFlag
            End Get
        End Property
        Public Property ProtectWindowsFlag As Boolean
        Public ReadOnly Property ProtectWindows As Boolean Implements _Workbook.ProtectWindows
            Get
                Return ProtectWindowsFlag
            End Get
        End Property
        ''' <summary>A workbook open in memory is never shared.</summary>
        Public ReadOnly Property MultiUserEditing As Boolean Implements _Workbook.MultiUserEditing
            Get
                Return False
            End Get
        End Property
        Friend ReadOnly Properties As New Core.DocumentPropertiesClass()
        Public ReadOnly Property BuiltinDocumentProperties As Object Implements _Workbook.BuiltinDocumentProperties
            Get
                Return Properties
            End Get
        End Property
        Public Property IsAddin As Boolean Implements _Workbook.IsAddin
        Public Property Saved As Boolean Implements _Workbook.Saved
        Public Property OnSave As String Implements _Workbook.OnSave

        Public Sub Activate() Implements _Workbook.Activate
            App.Activate(Me)
            If EventsOn Then RaiseEvent WorkbookActivateEvent()
        End Sub

        Friend ReadOnly Property EventsOn As Boolean
            Get
                Return App.EnableEvents
            End Get
        End Property

        ''' <summary>
        ''' Close never prompts. When SaveChanges is omitted, the workbook closes without saving,
        ''' whereas Excel asks the user whether to save unsaved changes while alerts are on.
        ''' RouteWorkbook is ignored.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing) Implements _Workbook.Close
            Dim cancel = False
            If EventsOn Then RaiseEvent BeforeClose(cancel)
            If cancel OrElse App.OnBeforeClose(Me) Then Return
            If RefParser.Given(SaveChanges) AndAlso CBool(SaveChanges) Then
                If RefParser.Given(Filename) Then SaveAs(Filename) Else Save()
            End If
            App.OnClosed(Me)
        End Sub

        Public Sub Save() Implements _Workbook.Save
            If m_Path = "" Then
                SaveAs(IO.Path.Combine(Environment.CurrentDirectory, IO.Path.ChangeExtension(m_Name, ".xlsx")))
            Else
                WriteTo(FullName, False)
            End If
        End Sub

        ''' <summary>
        ''' Only Filename is used. FileFormat, both passwords, ReadOnlyRecommended, CreateBackup,
        ''' AccessMode and the rest are ignored, and the same Xlsx.Write call runs whatever the
        ''' extension. Excel instead writes the chosen format and applies the passwords.
        ''' </summary>
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As Object = Nothing, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing) Implements _Workbook.SaveAs
            Dim file = IO.Path.GetFullPath(If(RefParser.Given(Filename), CStr(Filename), FullName))
            If IO.Path.GetExtension(file) = "" Then file &= ".xlsx"
            WriteTo(file, True)
        End Sub

        Private Sub WriteTo(file As String, saveAs As Boolean)
            Dim cancel = False
            If EventsOn Then RaiseEvent BeforeSave(saveAs, cancel)
            If cancel OrElse App.OnBeforeSave(Me, saveAs) Then Return
            Dim ok = False
            Try
                Xlsx.Write(Me, file)
                m_Path = IO.Path.GetDirectoryName(file)
                m_Name = IO.Path.GetFileName(file)
                Saved = True
                ok = True
            Finally
                App.OnAfterSave(Me, ok)
            End Try
        End Sub

        Public Sub Protect(Optional Password As Object = Nothing, Optional [Structure] As Object = Nothing, Optional Windows As Object = Nothing) Implements _Workbook.Protect
            m_Password = If(RefParser.Given(Password), CStr(Password), "")
            ProtectStructureFlag = Not RefParser.Given([Structure]) OrElse CBool([Structure])
            ProtectWindowsFlag = RefParser.Given(Windows) AndAlso CBool(Windows)
        End Sub

        ''' <summary>
        ''' When a password is set and none is passed, this throws the wrong-password error, whereas
        ''' Excel prompts the user for the password.
        ''' </summary>
        Public Sub Unprotect(Optional Password As Object = Nothing) Implements _Workbook.Unprotect
            If Not String.IsNullOrEmpty(m_Password) AndAlso m_Password <> If(RefParser.Given(Password), CStr(Password), "") Then
                Throw New COMException("The password you supplied is not correct.", &H800A03EC)
            End If
            ProtectStructureFlag = False
            ProtectWindowsFlag = False
        End Sub

        ''' <summary>Runs this workbook's Auto_Open (1), Auto_Close (2), Auto_Activate (3) or Auto_Deactivate (4) macro,
        ''' registered by the host as "Name!Auto_Open" and so on; a workbook without that macro runs nothing, as in Excel.</summary>
        Public Sub RunAutoMacros(Which As Integer) Implements _Workbook.RunAutoMacros
            Dim kinds = {"Auto_Open", "Auto_Close", "Auto_Activate", "Auto_Deactivate"}
            If Which < 1 OrElse Which > kinds.Length Then Throw New COMException("RunAutoMacros method of Workbook class failed", &H800A03EC)
            Dim h = App.FindMacro(Name & "!" & kinds(Which - 1))
            If h IsNot Nothing Then h(New Object() {})
        End Sub

        ''' <summary>Links to other workbooks: formulas naming [Name] are replaced by their values.</summary>
        Public Sub BreakLink(Name As String, Type As XlLinkType) Implements _Workbook.BreakLink
            Dim key = "[" & IO.Path.GetFileName(Name) & "]"
            For Each ws In SheetList
                For Each c In ws.CellMap.Values.Where(Function(x) x.Formula IsNot Nothing AndAlso x.Formula.IndexOf(key, StringComparison.OrdinalIgnoreCase) >= 0).ToList()
                    c.Value = c.Cached
                    c.Formula = Nothing
                Next
            Next
        End Sub

        Friend Sub Calculate()
            For Each ws In SheetList.ToList()
                ws.Calculate()
            Next
        End Sub

        Friend Sub RaiseSheetChange(ws As WorksheetClass, target As RangeClass)
            Saved = False
            If Not EventsOn Then Return
            RaiseEvent SheetChange(ws, target)
            App.OnSheetChange(ws, target)
        End Sub
        Friend Sub RaiseSheetCalculate(ws As WorksheetClass)
            If Not EventsOn Then Return
            RaiseEvent SheetCalculate(ws)
            App.OnSheetCalculate(ws)
        End Sub
        Friend Sub RaiseNewSheet(ws As WorksheetClass)
            Saved = False
            If Not EventsOn Then Return
            RaiseEvent NewSheet(ws)
            App.OnNewSheet(Me, ws)
        End Sub
        ''' <summary>Raises the workbook's Open event, as Excel does once a workbook has loaded.</summary>
        Friend Sub RaiseOpen()
            If EventsOn Then RaiseEvent Open()
        End Sub

        Public Event Open As WorkbookEvents_OpenEventHandler Implements WorkbookEvents_Event.Open
        Public Event WorkbookActivateEvent As WorkbookEvents_ActivateEventHandler Implements WorkbookEvents_Event.Activate
        Public Event BeforeClose As WorkbookEvents_BeforeCloseEventHandler Implements WorkbookEvents_Event.BeforeClose
        Public Event BeforeSave As WorkbookEvents_BeforeSaveEventHandler Implements WorkbookEvents_Event.BeforeSave
        Public Event NewSheet As WorkbookEvents_NewSheetEventHandler Implements WorkbookEvents_Event.NewSheet
        Public Event SheetChange As WorkbookEvents_SheetChangeEventHandler Implements WorkbookEvents_Event.SheetChange
        Public Event SheetCalculate As WorkbookEvents_SheetCalculateEventHandler Implements WorkbookEvents_Event.SheetCalculate
    End Class

    Public Class SheetsCollection
        Implements Sheets
        Private ReadOnly m_Book As WorkbookClass, m_Empty As Boolean
        Public Sub New(book As WorkbookClass, Optional empty As Boolean = False)
            m_Book = book : m_Empty = empty
        End Sub
        Private ReadOnly Property List As List(Of WorksheetClass)
            Get
                Return If(m_Empty, New List(Of WorksheetClass), m_Book.SheetList)
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements Sheets.Count
            Get
                Return List.Count
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As Object) As Object Implements Sheets._Default
            Get
                Return Item(Index)
            End Get
        End Property
        Public Function Item(Index As Object) As Object Implements Sheets.Item
            If TypeOf Index Is String Then
                Dim ws = List.FirstOrDefault(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If ws Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
                Return ws
            End If
            Dim i = CInt(Index)
            If i < 1 OrElse i > List.Count Then Throw New COMException("Subscript out of range", &H8002000B)
            Return List(i - 1)
        End Function
        ''' <summary>
        ''' Type is ignored, so every added sheet is a worksheet, whereas Excel adds a chart sheet
        ''' or macro sheet when Type asks for one.
        ''' </summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As Object Implements Sheets.Add
            If m_Book.ProtectStructure Then Throw New COMException("Workbook is protected and cannot be changed.", &H800A03EC)
            Dim pos = m_Book.SheetList.IndexOf(If(TryCast(m_Book.ActiveWs, WorksheetClass), m_Book.SheetList.FirstOrDefault()))
            If TypeOf Before Is WorksheetClass Then pos = m_Book.SheetList.IndexOf(DirectCast(Before, WorksheetClass))
            If TypeOf After Is WorksheetClass Then pos = m_Book.SheetList.IndexOf(DirectCast(After, WorksheetClass)) + 1
            If pos < 0 Then pos = 0
            Dim ws As WorksheetClass = Nothing
            For i = 1 To If(RefParser.Given(Count), CInt(Count), 1)
                ws = m_Book.AddSheet(m_Book.NewSheetName(), pos)
                m_Book.RaiseNewSheet(ws)
            Next
            ws.Activate()
            Return ws
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class NamesCollection
        Implements Names
        Private ReadOnly m_Book As WorkbookClass, m_Sheet As WorksheetClass
        Public Sub New(book As WorkbookClass, sheet As WorksheetClass)
            m_Book = book : m_Sheet = sheet
        End Sub
        ''' <summary>Workbook names list every name; a sheet's Names only the names local to it.</summary>
        Private ReadOnly Property List As List(Of NameClass)
            Get
                Return If(m_Sheet Is Nothing, m_Book.NameList, m_Book.NameList.Where(Function(n) n.Sheet Is m_Sheet).ToList())
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements Names.Count
            Get
                Return List.Count
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As Object, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name Implements Names._Default
            Get
                Return Item(Index, IndexLocal, RefersTo)
            End Get
        End Property
        Public Function Item(Optional Index As Object = Nothing, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name Implements Names.Item
            Dim key = If(RefParser.Given(Index), Index, IndexLocal)
            Dim found As NameClass
            If TypeOf key Is String Then
                found = FindName(m_Book, m_Sheet, CStr(key))
            ElseIf RefParser.Given(key) Then
                Dim i = CInt(key)
                found = If(i >= 1 AndAlso i <= List.Count, List(i - 1), Nothing)
            Else
                found = List.FirstOrDefault(Function(n) String.Equals(n.RefersTo, CStr(RefersTo), StringComparison.OrdinalIgnoreCase))
            End If
            If found Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
            Return found
        End Function
        ''' <summary>Finds "Name" or "Sheet!Name" (sheet-local first when a sheet is given), as Excel resolves names.</summary>
        Friend Shared Function FindName(book As WorkbookClass, sheet As WorksheetClass, key As String) As NameClass
            Dim bang = key.LastIndexOf("!"c)
            If bang > 0 Then
                Dim sname = key.Substring(0, bang).Trim("'"c)
                sheet = book.SheetList.FirstOrDefault(Function(s) String.Equals(s.Name, sname, StringComparison.OrdinalIgnoreCase))
                key = key.Substring(bang + 1)
                Return book.NameList.FirstOrDefault(Function(n) n.Sheet Is sheet AndAlso String.Equals(n.ShortName, key, StringComparison.OrdinalIgnoreCase))
            End If
            Return If(book.NameList.FirstOrDefault(Function(n) sheet IsNot Nothing AndAlso n.Sheet Is sheet AndAlso String.Equals(n.ShortName, key, StringComparison.OrdinalIgnoreCase)),
                      book.NameList.FirstOrDefault(Function(n) n.Sheet Is Nothing AndAlso String.Equals(n.ShortName, key, StringComparison.OrdinalIgnoreCase)))
        End Function
        Public Function Add(Optional Name As Object = Nothing, Optional RefersTo As Object = Nothing, Optional Visible As Object = Nothing, Optional MacroType As Object = Nothing, Optional ShortcutKey As Object = Nothing, Optional Category As Object = Nothing, Optional NameLocal As Object = Nothing, Optional RefersToLocal As Object = Nothing, Optional CategoryLocal As Object = Nothing, Optional RefersToR1C1 As Object = Nothing, Optional RefersToR1C1Local As Object = Nothing) As Name Implements Names.Add
            Dim text = CStr(If(RefParser.Given(Name), Name, NameLocal))
            Dim sheet = m_Sheet
            Dim bang = text.LastIndexOf("!"c)
            If bang > 0 Then
                Dim sname = text.Substring(0, bang).Trim("'"c)
                sheet = m_Book.SheetList.First(Function(s) String.Equals(s.Name, sname, StringComparison.OrdinalIgnoreCase))
                text = text.Substring(bang + 1)
            End If
            Dim target = If(RefParser.Given(RefersTo), RefersTo, If(RefParser.Given(RefersToLocal), RefersToLocal, Nothing))
            Dim refers As String
            If TypeOf target Is RangeClass Then
                refers = "=" & DirectCast(target, RangeClass).SheetAddress()
            ElseIf target IsNot Nothing Then
                refers = CStr(target)
                If TypeOf target Is String AndAlso Not refers.StartsWith("=") Then refers = "=""" & refers & """"
                If Not TypeOf target Is String Then refers = "=" & Formulas.ToFormulaText(target)
            Else
                Dim r1c1 = CStr(If(RefParser.Given(RefersToR1C1), RefersToR1C1, RefersToR1C1Local))
                refers = RefParser.ConvertFormula(r1c1, XlReferenceStyle.xlR1C1, XlReferenceStyle.xlA1, -1, 1, 1)
            End If
            Dim existing = m_Book.NameList.FirstOrDefault(Function(n) n.Sheet Is sheet AndAlso String.Equals(n.ShortName, text, StringComparison.OrdinalIgnoreCase))
            If existing Is Nothing Then
                existing = New NameClass(m_Book, sheet, text)
                m_Book.NameList.Add(existing)
            End If
            existing.RefersTo = refers
            existing.Visible = Not RefParser.Given(Visible) OrElse CBool(Visible)
            Return existing
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class NameClass
        Implements Name
        Friend ReadOnly Book As WorkbookClass
        Friend Sheet As WorksheetClass
        Friend ShortName As String
        Public Sub New(book As WorkbookClass, sheet As WorksheetClass, name As String)
            Me.Book = book : Me.Sheet = sheet : ShortName = name
        End Sub
        Public ReadOnly Property Parent As Object Implements Name.Parent
            Get
                Return If(CObj(Sheet), Book)
            End Get
        End Property
        Public Property Name As String Implements Name.Name
            Get
                Return If(Sheet Is Nothing, ShortName, RefParser.QuoteSheet(Sheet.Name) & "!" & ShortName)
            End Get
            Set(value As String)
                ShortName = value.Substring(value.LastIndexOf("!"c) + 1)
            End Set
        End Property
        Public Property RefersTo As Object Implements Name.RefersTo
        Public Property RefersToR1C1 As Object Implements Name.RefersToR1C1
            Get
                Return RefParser.ConvertFormula(CStr(RefersTo), XlReferenceStyle.xlA1, XlReferenceStyle.xlR1C1, -1, 1, 1)
            End Get
            Set(value As Object)
                RefersTo = RefParser.ConvertFormula(CStr(value), XlReferenceStyle.xlR1C1, XlReferenceStyle.xlA1, -1, 1, 1)
            End Set
        End Property
        Public Property RefersToLocal As Object Implements Name.RefersToLocal
            Get
                ' Only commas are swapped for the current list separator. Excel's local form also
                ' translates function names and other separators into the user's language.
                Return CStr(RefersTo).Replace(",", Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            End Get
            Set(value As Object)
                RefersTo = CStr(value).Replace(Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator, ",")
            End Set
        End Property
        Public Property Value As String Implements Name.Value
            Get
                Return CStr(RefersTo)
            End Get
            Set(value As String)
                RefersTo = value
            End Set
        End Property
        Public Property Visible As Boolean = True Implements Name.Visible
        ''' <summary>The range the name refers to; fails as in Excel when it refers to no range.</summary>
        Public ReadOnly Property RefersToRange As Range Implements Name.RefersToRange
            Get
                Dim r = RefParser.TryRange(Book.App, If(Sheet, Book.ActiveWs), CStr(RefersTo).TrimStart("="c), Book)
                If r Is Nothing Then Throw New COMException("Application-defined or object-defined error", &H800A03EC)
                Return r
            End Get
        End Property
        Public Sub Delete() Implements Name.Delete
            Book.NameList.Remove(Me)
        End Sub
    End Class

    Public Class WindowsCollection
        Implements Windows
        Private ReadOnly m_List As List(Of Window)
        Public Sub New(list As List(Of Window))
            m_List = list
        End Sub
        Public ReadOnly Property Count As Integer Implements Windows.Count
            Get
                Return m_List.Count
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As Object) As Window Implements Windows._Default
            Get
                Return Item(Index)
            End Get
        End Property
        Public Function Item(Index As Object) As Window Implements Windows.Item
            If TypeOf Index Is String Then Return m_List.First(Function(w) String.Equals(CStr(w.Caption), CStr(Index), StringComparison.OrdinalIgnoreCase))
            Return m_List(CInt(Index) - 1)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function
    End Class

    Public Class WindowClass
        Implements Window, Panes, Pane
        Private ReadOnly m_Book As WorkbookClass
        Public Sub New(book As WorkbookClass)
            m_Book = book
        End Sub
        Public ReadOnly Property Application As Application Implements Window.Application
            Get
                Return m_Book.App
            End Get
        End Property
        Public ReadOnly Property Parent As Object Implements Window.Parent
            Get
                Return m_Book
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object Implements Window.ActiveSheet
            Get
                Return m_Book.ActiveWs
            End Get
        End Property
        Public ReadOnly Property ActivePane As Pane Implements Window.ActivePane
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Panes As Panes Implements Window.Panes
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Hwnd As Integer Implements Window.Hwnd
            Get
                Return m_Book.App.Hwnd
            End Get
        End Property
        ''' <summary>The window's client size in points, at 96 dpi (0.75 point a pixel), from the primary screen.</summary>
        Public ReadOnly Property UsableHeight As Double Implements Window.UsableHeight
            Get
                Return ScreenArea().Height * 0.75
            End Get
        End Property
        Public ReadOnly Property UsableWidth As Double Implements Window.UsableWidth
            Get
                Return ScreenArea().Width * 0.75
            End Get
        End Property
        Private Shared Function ScreenArea() As System.Drawing.Rectangle
            Try
                Return System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
            Catch
                Return New System.Drawing.Rectangle(0, 0, 1024, 768)
            End Try
        End Function
        ''' <summary>
        ''' Setting Caption does nothing, and the caption always reads as the workbook name, whereas
        ''' Excel shows the caption that was set.
        ''' </summary>
        Public Property Caption As Object Implements Window.Caption
            Get
                Return m_Book.Name
            End Get
            Set(value As Object)
            End Set
        End Property
        Public Property Visible As Boolean = True Implements Window.Visible
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal Implements Window.WindowState
        Public Property Zoom As Object = 100.0 Implements Window.Zoom
        Public Function Activate() As Object Implements Window.Activate
            m_Book.Activate()
            Return True
        End Function
        ''' <summary>
        ''' There is always exactly one pane, the window itself, whatever SplitRow, SplitColumn or
        ''' FreezePanes hold. Excel has two or four panes once the window is split or frozen.
        ''' </summary>
        Public ReadOnly Property PaneCount As Integer Implements Panes.Count
            Get
                Return 1
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As Integer) As Pane Implements Panes._Default
            Get
                Return Me
            End Get
        End Property
        Public Function Item(Index As Integer) As Pane Implements Panes.Item
            Return Me
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New Object() {Me}.GetEnumerator()
        End Function
        ''' <summary>Rows and columns from A1 that fit the usable area at the sheet's row heights and column widths.</summary>
        Public Property DisplayGridlines As Boolean = True Implements Window.DisplayGridlines
        Public Property SplitColumn As Integer Implements Window.SplitColumn
        Public Property SplitRow As Integer Implements Window.SplitRow
        ''' <summary>Freezing keeps the rows above SplitRow and the columns left of SplitColumn in view.</summary>
        Public Property FreezePanes As Boolean Implements Window.FreezePanes
        ''' <summary>
        ''' The range always starts at A1 because no scroll position is used, whereas Excel's
        ''' VisibleRange begins at the window's ScrollRow and ScrollColumn. Traced: a working area
        ''' 768 pixels high gives UsableHeight 576 points; at Zoom 200 the first loop adds rows
        ''' until their summed heights reach 288 points.
        ''' </summary>
        Public ReadOnly Property VisibleRange As Range Implements Pane.VisibleRange, Window.VisibleRange
            Get
                Dim ws = m_Book.ActiveWs
                Dim h = 0.0, w = 0.0, rows = 0, cols = 0
                While h < UsableHeight * 100 / CDbl(Zoom)
                    rows += 1 : h += ws.RowHeightOf(rows)
                End While
                While w < UsableWidth * 100 / CDbl(Zoom)
                    cols += 1 : w += ws.ColumnWidthPoints(cols)
                End While
                Return New RangeClass(ws, New Rect(1, 1, rows, cols))
            End Get
        End Property
        ''' <summary>
        ''' The offset is taken from the corner of the primary screen's working area rather than
        ''' from the window's grid as in Excel, so the result ignores where the window and its
        ''' headers actually sit.
        ''' </summary>
        Public Function PointsToScreenPixelsX(Points As Integer) As Integer Implements Pane.PointsToScreenPixelsX
            Return ScreenArea().Left + CInt(Points / 0.75 * CDbl(Zoom) / 100)
        End Function
        Public Function PointsToScreenPixelsY(Points As Integer) As Integer Implements Pane.PointsToScreenPixelsY
            Return ScreenArea().Top + CInt(Points / 0.75 * CDbl(Zoom) / 100)
        End Function
    End Class
End Namespace
