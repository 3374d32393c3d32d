' Stand-in for Excel's Application coclass: the in-memory host the add-ins run in (workbooks, switches, events, macros).
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace Global.Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application"), ComVisible(True)>
    Public Class ApplicationClass
        Implements Application

        Friend ReadOnly Books As New List(Of WorkbookClass)
        Friend ActiveBook As WorkbookClass
        Friend Clipboard As RangeClass
        Friend ClipboardShape As ShapeClass
        Friend ActiveChartValue As ChartClass
        Private ReadOnly m_Macros As New Dictionary(Of String, Func(Of Object(), Object))(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_Functions As New Dictionary(Of String, Func(Of Object(), Object))(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_OnTime As New List(Of Tuple(Of DateTime, String, Timer))
        Private ReadOnly m_Keys As New Dictionary(Of String, Object)
        Private m_StatusBar As Object = False
        Private m_Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic

        ''' <summary>The window handle Excel reports as Hwnd; a host that shows a main window sets it.</summary>
        Public Property HostWindowHandle As IntPtr

        ''' <summary>Makes a macro callable by name through Run, OnTime and OnKey (the host's stand-in for VBA).</summary>
        Public Sub RegisterMacro(Name As String, Handler As Func(Of Object(), Object))
            m_Macros(Name) = Handler
        End Sub

        ''' <summary>Makes a worksheet function (an add-in's UDF) callable from cell formulas.</summary>
        Public Sub RegisterFunction(Name As String, Handler As Func(Of Object(), Object))
            m_Functions(Name) = Handler
        End Sub

        Friend Function FindMacro(Name As String) As Func(Of Object(), Object)
            Dim h As Func(Of Object(), Object) = Nothing
            m_Macros.TryGetValue(Name, h)
            Return h
        End Function

        Friend Function FindFunction(Name As String) As Func(Of Object(), Object)
            Dim f As Func(Of Object(), Object) = Nothing
            m_Functions.TryGetValue(Name, f)
            Return f
        End Function

        Public Sub New()
            Try
                HostWindowHandle = Process.GetCurrentProcess().MainWindowHandle
            Catch
            End Try
        End Sub

        Public ReadOnly Property Application As Application Implements _Application.Application
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Parent As Object Implements _Application.Parent
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property ActiveWorkbook As Workbook Implements _Application.ActiveWorkbook
            Get
                Return ActiveBook
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object Implements _Application.ActiveSheet
            Get
                Return ActiveBook?.ActiveSheet
            End Get
        End Property
        Public ReadOnly Property ActiveWindow As Window Implements _Application.ActiveWindow
            Get
                Return ActiveBook?.Window
            End Get
        End Property
        Public ReadOnly Property ActiveCell As Range Implements _Application.ActiveCell
            Get
                Dim ws = TryCast(ActiveSheet, WorksheetClass)
                If ws Is Nothing Then Return Nothing
                Return ws.ActiveCellRange
            End Get
        End Property
        ''' <summary>The chart element last selected while its chart is active, else the sheet's selected range.</summary>
        Public ReadOnly Property Selection As Object Implements _Application.Selection
            Get
                If ActiveChartValue?.Selection IsNot Nothing Then Return ActiveChartValue.Selection
                Return TryCast(ActiveSheet, WorksheetClass)?.SelectionRange
            End Get
        End Property
        Public ReadOnly Property Workbooks As Workbooks Implements _Application.Workbooks
            Get
                Return New WorkbooksCollection(Me)
            End Get
        End Property
        Public ReadOnly Property Worksheets As Sheets Implements _Application.Worksheets
            Get
                Return ActiveBook?.Worksheets
            End Get
        End Property
        Public ReadOnly Property Sheets As Sheets Implements _Application.Sheets
            Get
                Return ActiveBook?.Sheets
            End Get
        End Property
        Public ReadOnly Property Windows As Windows Implements _Application.Windows
            Get
                Return New WindowsCollection(Books.Select(Function(b) CType(b.Window, Window)).ToList())
            End Get
        End Property
        Public ReadOnly Property Cells As Range Implements _Application.Cells
            Get
                Return TryCast(ActiveSheet, WorksheetClass)?.Cells
            End Get
        End Property
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements _Application.Range
            Get
                Dim ws = TryCast(ActiveSheet, WorksheetClass)
                Return RefParser.RangeOf(Me, ws, Cell1, Cell2)
            End Get
        End Property
        Public ReadOnly Property Build As Integer Implements _Application.Build
            Get
                ' Excel reports its own build number here, but this stub returns the build part of
                ' this assembly's version, so the value changes only when the stub is rebuilt.
                Return GetType(ApplicationClass).Assembly.GetName().Version.Build
            End Get
        End Property
        Public ReadOnly Property Version As String Implements _Application.Version
            Get
                ' This is a fixed string in this stub, whereas Excel reports the version of the
                ' copy that is running.
                Return "16.0"
            End Get
        End Property
        ''' <summary>Excel's main window when no host sets one: a hidden form, made when its handle is first asked for.</summary>
        Private m_MainWindow As System.Windows.Forms.Form

        Public ReadOnly Property Hwnd As Integer Implements _Application.Hwnd
            Get
                If HostWindowHandle = IntPtr.Zero Then
                    ' Excel gives the handle of its own main window. With no host handle set, this
                    ' stub makes a hidden form on first use and keeps that form's handle from then
                    ' on.
                    m_MainWindow = New System.Windows.Forms.Form With {.Text = Caption, .ShowInTaskbar = False}
                    HostWindowHandle = m_MainWindow.Handle
                End If
                Return HostWindowHandle.ToInt32()
            End Get
        End Property
        Public ReadOnly Property HinstancePtr As Object Implements _Application.HinstancePtr
            Get
                Return Marshal.GetHINSTANCE(GetType(ApplicationClass).Module)
            End Get
        End Property
        Public ReadOnly Property International(Optional Index As Object = Nothing) As Object Implements _Application.International
            Get
                Dim c = CultureInfo.CurrentCulture
                Dim dec = c.NumberFormat.NumberDecimalSeparator
                Select Case CType(CInt(Index), XlApplicationInternational)
                    Case XlApplicationInternational.xlCountryCode, XlApplicationInternational.xlCountrySetting
                        Return CountryCode(c)
                    Case XlApplicationInternational.xlDecimalSeparator : Return dec
                    Case XlApplicationInternational.xlThousandsSeparator : Return c.NumberFormat.NumberGroupSeparator
                    Case XlApplicationInternational.xlListSeparator : Return c.TextInfo.ListSeparator
                    Case XlApplicationInternational.xlLeftBrace : Return "{"
                    Case XlApplicationInternational.xlRightBrace : Return "}"
                    Case XlApplicationInternational.xlColumnSeparator : Return If(dec = ",", ".", ",")
                    Case XlApplicationInternational.xlRowSeparator : Return ";"
                    Case XlApplicationInternational.xlAlternateArraySeparator : Return If(dec = ",", ",", ".")
                    Case XlApplicationInternational.xlDateSeparator : Return c.DateTimeFormat.DateSeparator
                    Case XlApplicationInternational.xlTimeSeparator : Return c.DateTimeFormat.TimeSeparator
                    Case XlApplicationInternational.xlDateOrder
                        Dim p = c.DateTimeFormat.ShortDatePattern.ToLowerInvariant()
                        Return If(p.IndexOf("y"c) < p.IndexOf("m"c), 2, If(p.IndexOf("d"c) < p.IndexOf("m"c), 1, 0))
                    Case XlApplicationInternational.xlNonEnglishFunctions
                        Return c.TwoLetterISOLanguageName <> "en"
                End Select
                ' Excel answers every XlApplicationInternational index. This stub answers only the
                ' cases listed above and gives Nothing for any other index.
                Return Nothing
            End Get
        End Property

        Private Shared Function CountryCode(c As CultureInfo) As Integer
            Dim codes As New Dictionary(Of String, Integer) From {{"US", 1}, {"CA", 2}, {"RU", 7}, {"FR", 33}, {"ES", 34}, {"IT", 39},
                {"GB", 44}, {"DE", 49}, {"BR", 55}, {"JP", 81}, {"CN", 86}, {"PT", 351}, {"NL", 31}, {"AU", 61}}
            Dim code As Integer
            ' Excel reports the country set for the system. This stub knows only the regions in
            ' the table above and reports 1 for any other region, a neutral culture or the
            ' invariant culture.
            If Not c.IsNeutralCulture AndAlso c.Name <> "" AndAlso codes.TryGetValue(New RegionInfo(c.Name).TwoLetterISORegionName, code) Then Return code
            Return 1
        End Function

        Private m_CommandBars As Core.CommandBars
        Public ReadOnly Property CommandBars As Core.CommandBars Implements _Application.CommandBars
            Get
                If m_CommandBars Is Nothing Then m_CommandBars = New Core.CommandBarsClass(Me)
                Return m_CommandBars
            End Get
        End Property

        ''' <summary>Built-in dialogs run through handlers the host registers under "Dialog:" & the dialog number.</summary>
        Public ReadOnly Property Dialogs As Dialogs Implements _Application.Dialogs
            Get
                Return New DialogsCollection(Me)
            End Get
        End Property
        Public ReadOnly Property WorksheetFunction As WorksheetFunction Implements _Application.WorksheetFunction
            Get
                Return New WorksheetFunctionClass()
            End Get
        End Property
        Private ReadOnly m_MTC As New MultiThreadedCalculationClass()
        Public ReadOnly Property MultiThreadedCalculation As MultiThreadedCalculation Implements _Application.MultiThreadedCalculation
            Get
                Return m_MTC
            End Get
        End Property
        Friend ReadOnly AddInList As New List(Of AddInClass)
        Public ReadOnly Property AddIns As AddIns Implements _Application.AddIns
            Get
                Return New AddInsCollection(Me)
            End Get
        End Property

        Public Property Calculation As XlCalculation Implements _Application.Calculation
            Get
                If Books.Count = 0 Then Throw New COMException("Unable to get the Calculation property: no workbook is open.", &H800A03EC)
                Return m_Calculation
            End Get
            Set(value As XlCalculation)
                If Books.Count = 0 Then Throw New COMException("Unable to set the Calculation property: no workbook is open.", &H800A03EC)
                m_Calculation = value
            End Set
        End Property
        Public Property Cursor As XlMousePointer = XlMousePointer.xlDefault Implements _Application.Cursor
        Public Property CutCopyMode As XlCutCopyMode Implements _Application.CutCopyMode
            Get
                Return If(Clipboard Is Nothing, CType(0, XlCutCopyMode), If(ClipboardIsCut, XlCutCopyMode.xlCut, XlCutCopyMode.xlCopy))
            End Get
            Set(value As XlCutCopyMode)
                If value = 0 Then Clipboard = Nothing
            End Set
        End Property
        Public Property DisplayAlerts As Boolean = True Implements _Application.DisplayAlerts
        Public Property DisplayFormulaBar As Boolean = True Implements _Application.DisplayFormulaBar
        Public Property DisplayStatusBar As Boolean = True Implements _Application.DisplayStatusBar
        Public Property EnableCancelKey As XlEnableCancelKey = XlEnableCancelKey.xlInterrupt Implements _Application.EnableCancelKey
        Public Property EnableEvents As Boolean = True Implements _Application.EnableEvents
        Public Property Interactive As Boolean = True Implements _Application.Interactive
        Public Property ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1 Implements _Application.ReferenceStyle
        Public Property ScreenUpdating As Boolean = True Implements _Application.ScreenUpdating
        Public Property SheetsInNewWorkbook As Integer = 1 Implements _Application.SheetsInNewWorkbook
        Public Property StatusBar As Object Implements _Application.StatusBar
            Get
                Return m_StatusBar
            End Get
            Set(value As Object)
                m_StatusBar = If(TypeOf value Is Boolean, CObj(False), value)
            End Set
        End Property
        Public Property UseSystemSeparators As Boolean = True Implements _Application.UseSystemSeparators
        Public Property Visible As Boolean Implements _Application.Visible
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal Implements _Application.WindowState
        Public Property Caption As String = "Excel" Implements _Application.Caption
        Public Property UserName As String = Environment.UserName Implements _Application.UserName
        Public Property CopyObjectsWithCells As Boolean = True Implements _Application.CopyObjectsWithCells
        Friend ClipboardIsCut As Boolean

        Public Sub Calculate() Implements _Application.Calculate
            For Each b In Books.ToList()
                b.Calculate()
            Next
            If EnableEvents Then RaiseEvent AfterCalculate()
        End Sub
        Public Sub CalculateFull() Implements _Application.CalculateFull
            ' Excel's CalculateFull forces every formula in all open workbooks to recalculate.
            ' Here it does exactly what Calculate does.
            Calculate()
        End Sub

        Public Function ConvertFormula(Formula As Object, FromReferenceStyle As XlReferenceStyle, Optional ToReferenceStyle As Object = Nothing, Optional ToAbsolute As Object = Nothing, Optional RelativeTo As Object = Nothing) As Object Implements _Application.ConvertFormula
            Dim target = If(RefParser.Given(ToReferenceStyle), CType(CInt(ToReferenceStyle), XlReferenceStyle), FromReferenceStyle)
            Dim rel = TryCast(RelativeTo, RangeClass)
            Return RefParser.ConvertFormula(CStr(Formula), FromReferenceStyle, target, If(RefParser.Given(ToAbsolute), CInt(ToAbsolute), -1), If(rel Is Nothing, 1, rel.Row), If(rel Is Nothing, 1, rel.Column))
        End Function

        Public Function Evaluate(Name As Object) As Object Implements _Application.Evaluate
            Return Formulas.EvaluateText(Me, TryCast(ActiveSheet, WorksheetClass), CStr(Name))
        End Function

        ''' <summary>XLM macros: only the commands the add-ins send are known; CANCEL.KEY sets EnableCancelKey.</summary>
        Public Function ExecuteExcel4Macro([String] As String) As Object Implements _Application.ExecuteExcel4Macro
            Dim m = System.Text.RegularExpressions.Regex.Match([String], "^\s*CANCEL\.KEY\((TRUE|FALSE)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If m.Success Then
                EnableCancelKey = If(m.Groups(1).Value.ToUpperInvariant() = "TRUE", XlEnableCancelKey.xlInterrupt, XlEnableCancelKey.xlDisabled)
                Return True
            End If
            Return Run("XLM:" & [String])
        End Function

        ''' <summary>Asks through the host's "InputBox" macro when registered, else through the VB input box; Type 8 gives a Range.</summary>
        Public Function InputBox(Prompt As String, Optional Title As Object = Nothing, Optional [Default] As Object = Nothing, Optional Left As Object = Nothing, Optional Top As Object = Nothing, Optional HelpFile As Object = Nothing, Optional HelpContextID As Object = Nothing, Optional Type As Object = Nothing) As Object Implements _Application.InputBox
            Dim answer As Object
            If m_Macros.ContainsKey("InputBox") Then
                answer = m_Macros("InputBox")(New Object() {Prompt, Title, [Default], Type})
            Else
                answer = Interaction.InputBox(Prompt, If(RefParser.Given(Title), CStr(Title), "Input"), If(RefParser.Given([Default]), CStr([Default]), ""))
                If CStr(answer) = "" Then answer = False
            End If
            If TypeOf answer Is String AndAlso RefParser.Given(Type) AndAlso (CInt(Type) And 8) <> 0 Then
                Return RefParser.RangeOf(Me, TryCast(ActiveSheet, WorksheetClass), CStr(answer).TrimStart("="c), Nothing)
            End If
            Return answer
        End Function

        Public Function Intersect(Arg1 As Range, Arg2 As Range, ParamArray Args As Object()) As Range Implements _Application.Intersect
            Dim result = DirectCast(Arg1, RangeClass)
            For Each r In New Object() {Arg2}.Concat(Args)
                ' Arguments left out come as Nothing or Type.Missing.
                If Not TypeOf r Is RangeClass OrElse result Is Nothing Then Continue For
                result = result.IntersectWith(DirectCast(r, RangeClass))
            Next
            Return result
        End Function

        Public Function Union(Arg1 As Range, Arg2 As Range, ParamArray Args As Object()) As Range Implements _Application.Union
            Dim a = DirectCast(Arg1, RangeClass)
            Dim areas As New List(Of Rect)(a.AreaList)
            For Each r In New Object() {Arg2}.Concat(Args)
                If TypeOf r Is RangeClass Then areas.AddRange(DirectCast(r, RangeClass).AreaList)
            Next
            ' Excel fails when the ranges lie on different sheets. This stub puts every area on
            ' the first range's sheet and raises no error.
            Return New RangeClass(a.Sheet, areas)
        End Function

        Public Sub OnKey(Key As String, Optional Procedure As Object = Nothing) Implements _Application.OnKey
            If RefParser.Given(Procedure) Then m_Keys(Key) = Procedure Else m_Keys.Remove(Key)
        End Sub

        ''' <summary>Runs the macro bound to a key with OnKey (what a key press does in Excel); False when the key has none.</summary>
        Public Function PressKey(Key As String) As Boolean
            Dim p As Object = Nothing
            If Not m_Keys.TryGetValue(Key, p) OrElse CStr(p) = "" Then Return False
            Run(CStr(p))
            Return True
        End Function

        Public Sub OnTime(EarliestTime As Object, Procedure As String, Optional LatestTime As Object = Nothing, Optional Schedule As Object = Nothing) Implements _Application.OnTime
            ' LatestTime is ignored here. Excel skips the procedure when it cannot run it before
            ' LatestTime, but this stub always runs it once the timer fires.
            Dim at As DateTime = If(TypeOf EarliestTime Is DateTime, CDate(EarliestTime), DateTime.FromOADate(CDbl(EarliestTime)))
            SyncLock m_OnTime
                If RefParser.Given(Schedule) AndAlso Not CBool(Schedule) Then
                    Dim found = m_OnTime.FirstOrDefault(Function(t) t.Item1 = at AndAlso String.Equals(t.Item2, Procedure, StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New COMException("Method 'OnTime' of object '_Application' failed", &H800A03EC)
                    found.Item3.Dispose()
                    m_OnTime.Remove(found)
                    Return
                End If
                Dim context = SynchronizationContext.Current
                Dim entry As Tuple(Of DateTime, String, Timer) = Nothing
                Dim fire As TimerCallback =
                    Sub(state)
                        SyncLock m_OnTime
                            If Not m_OnTime.Remove(entry) Then Return
                        End SyncLock
                        entry.Item3.Dispose()
                        If context IsNot Nothing Then context.Post(Sub(s) Run(Procedure), Nothing) Else Run(Procedure)
                    End Sub
                Dim wait = Math.Max(0, CLng((at - DateTime.Now).TotalMilliseconds))
                entry = Tuple.Create(at, Procedure, New Timer(fire, Nothing, Timeout.Infinite, Timeout.Infinite))
                m_OnTime.Add(entry)
                entry.Item3.Change(wait, Timeout.Infinite)
            End SyncLock
        End Sub

        Public Sub Quit() Implements _Application.Quit
            For Each b In Books.ToList()
                ' Excel asks whether to save changed workbooks (unless DisplayAlerts is False) and
                ' then ends itself. This stub closes every workbook without saving or asking, and
                ' the application object stays usable.
                b.Close(False)
            Next
        End Sub

        ''' <summary>An XLL registers when the host registered a macro named "RegisterXLL:" & its file name.</summary>
        Public Function RegisterXLL(Filename As String) As Boolean Implements _Application.RegisterXLL
            Dim h As Func(Of Object(), Object) = Nothing
            If Not m_Macros.TryGetValue("RegisterXLL:" & IO.Path.GetFileName(Filename), h) Then Return False
            Return CBool(h(New Object() {Filename}))
        End Function

        Public Function Run(Macro As Object, ParamArray Args As Object()) As Object Implements _Application.Run
            Dim name = CStr(Macro)
            Dim h As Func(Of Object(), Object) = Nothing
            ' Excel runs the macro in the named workbook. This stub drops the workbook part, and
            ' if needed the module part, and then looks up registered handlers. For example,
            ' "Book1.xlsm!Module1.Foo" is tried as the full text, then as "Module1.Foo", then as
            ' "Foo", so macros with the same name in different workbooks are not told apart.
            Dim bare = If(name.Contains("!"), name.Substring(name.LastIndexOf("!"c) + 1), name)
            If m_Macros.TryGetValue(name, h) OrElse m_Macros.TryGetValue(bare, h) OrElse
               m_Macros.TryGetValue(bare.Substring(bare.LastIndexOf("."c) + 1), h) Then
                Return h(If(Args, New Object() {}))
            End If
            Throw New COMException("Cannot run the macro '" & name & "'. The macro may not be available in this workbook.", &H800A03EC)
        End Function

        Friend Sub Activate(b As WorkbookClass)
            If ActiveBook Is b Then Return
            Dim old = ActiveBook
            ActiveBook = b
            If Not EnableEvents Then Return
            If old IsNot Nothing Then
                RaiseEvent WorkbookDeactivate(old)
                RaiseEvent WindowDeactivate(old, old.Window)
            End If
            If b IsNot Nothing Then
                RaiseEvent WorkbookActivate(b)
                RaiseEvent WindowActivate(b, b.Window)
            End If
        End Sub

        Friend Sub OnNewWorkbook(b As WorkbookClass)
            Books.Add(b)
            If EnableEvents Then RaiseEvent NewWorkbook(b)
            Activate(b)
        End Sub
        Friend Sub OnWorkbookOpen(b As WorkbookClass)
            Books.Add(b)
            If EnableEvents Then RaiseEvent WorkbookOpen(b)
            If Not b.IsAddin Then Activate(b)
        End Sub
        Friend Function OnBeforeClose(b As WorkbookClass) As Boolean
            Dim cancel = False
            If EnableEvents Then RaiseEvent WorkbookBeforeClose(b, cancel)
            Return cancel
        End Function
        Friend Function OnBeforeSave(b As WorkbookClass, saveAsUI As Boolean) As Boolean
            Dim cancel = False
            If EnableEvents Then RaiseEvent WorkbookBeforeSave(b, saveAsUI, cancel)
            Return cancel
        End Function
        Friend Sub OnAfterSave(b As WorkbookClass, ok As Boolean)
            If EnableEvents Then RaiseEvent WorkbookAfterSave(b, ok)
        End Sub
        Friend Sub OnClosed(b As WorkbookClass)
            Books.Remove(b)
            If ActiveBook Is b Then
                ActiveBook = Nothing
                Activate(Books.LastOrDefault(Function(x) Not x.IsAddin))
            End If
        End Sub
        Friend Sub OnNewSheet(b As WorkbookClass, sh As Object)
            If EnableEvents Then RaiseEvent WorkbookNewSheet(b, sh)
        End Sub
        Friend Sub OnSheetActivate(sh As WorksheetClass, old As WorksheetClass)
            If Not EnableEvents Then Return
            If old IsNot Nothing Then RaiseEvent SheetDeactivate(old)
            RaiseEvent SheetActivate(sh)
        End Sub
        Friend Sub OnSheetChange(sh As WorksheetClass, target As RangeClass)
            If EnableEvents Then RaiseEvent SheetChange(sh, target)
        End Sub
        Friend Sub OnSelectionChange(sh As WorksheetClass, target As RangeClass)
            If EnableEvents Then RaiseEvent SheetSelectionChange(sh, target)
        End Sub
        Friend Sub OnSheetCalculate(sh As WorksheetClass)
            If EnableEvents Then RaiseEvent SheetCalculate(sh)
        End Sub

        ''' <summary>What a right click on a cell does in Excel: raises SheetBeforeRightClick; True when a handler cancelled it.</summary>
        Public Function RightClick(Target As Range) As Boolean
            Dim cancel = False
            If EnableEvents Then RaiseEvent SheetBeforeRightClick(Target.Worksheet, Target, cancel)
            Return cancel
        End Function

        Public Event NewWorkbook As AppEvents_NewWorkbookEventHandler Implements AppEvents_Event.NewWorkbook
        Public Event WorkbookOpen As AppEvents_WorkbookOpenEventHandler Implements AppEvents_Event.WorkbookOpen
        Public Event WorkbookActivate As AppEvents_WorkbookActivateEventHandler Implements AppEvents_Event.WorkbookActivate
        Public Event WorkbookDeactivate As AppEvents_WorkbookDeactivateEventHandler Implements AppEvents_Event.WorkbookDeactivate
        Public Event WorkbookBeforeClose As AppEvents_WorkbookBeforeCloseEventHandler Implements AppEvents_Event.WorkbookBeforeClose
        Public Event WorkbookBeforeSave As AppEvents_WorkbookBeforeSaveEventHandler Implements AppEvents_Event.WorkbookBeforeSave
        Public Event WorkbookAfterSave As AppEvents_WorkbookAfterSaveEventHandler Implements AppEvents_Event.WorkbookAfterSave
        Public Event WorkbookNewSheet As AppEvents_WorkbookNewSheetEventHandler Implements AppEvents_Event.WorkbookNewSheet
        Public Event WindowActivate As AppEvents_WindowActivateEventHandler Implements AppEvents_Event.WindowActivate
        Public Event WindowDeactivate As AppEvents_WindowDeactivateEventHandler Implements AppEvents_Event.WindowDeactivate
        Public Event SheetActivate As AppEvents_SheetActivateEventHandler Implements AppEvents_Event.SheetActivate
        Public Event SheetDeactivate As AppEvents_SheetDeactivateEventHandler Implements AppEvents_Event.SheetDeactivate
        Public Event SheetBeforeRightClick As AppEvents_SheetBeforeRightClickEventHandler Implements AppEvents_Event.SheetBeforeRightClick
        Public Event SheetSelectionChange As AppEvents_SheetSelectionChangeEventHandler Implements AppEvents_Event.SheetSelectionChange
        Public Event SheetChange As AppEvents_SheetChangeEventHandler Implements AppEvents_Event.SheetChange
        Public Event SheetCalculate As AppEvents_SheetCalculateEventHandler Implements AppEvents_Event.SheetCalculate
        Public Event AfterCalculate As AppEvents_AfterCalculateEventHandler Implements AppEvents_Event.AfterCalculate
    End Class

    Public Class WorkbooksCollection
        Implements Workbooks
        Private ReadOnly m_App As ApplicationClass
        Public Sub New(app As ApplicationClass)
            m_App = app
        End Sub
        Public ReadOnly Property Count As Integer Implements Workbooks.Count
            Get
                Return m_App.Books.Count
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As Object) As Workbook Implements Workbooks._Default
            Get
                Return Item(Index)
            End Get
        End Property
        Public Function Item(Index As Object) As Workbook Implements Workbooks.Item
            If TypeOf Index Is String Then
                Dim b = m_App.Books.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse
                                                       String.Equals(IO.Path.GetFileNameWithoutExtension(x.Name), CStr(Index), StringComparison.OrdinalIgnoreCase))
                If b Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
                Return b
            End If
            Dim i = CInt(Index)
            If i < 1 OrElse i > m_App.Books.Count Then Throw New COMException("Subscript out of range", &H8002000B)
            Return m_App.Books(i - 1)
        End Function
        Public Function Add(Optional Template As Object = Nothing) As Workbook Implements Workbooks.Add
            Dim b As WorkbookClass
            If TypeOf Template Is String AndAlso IO.File.Exists(CStr(Template)) Then
                b = Xlsx.Read(m_App, CStr(Template))
                b.SetName(Nothing, NextBookName(m_App))
            Else
                ' Excel fails when a string template names a file that does not exist. This stub
                ' instead makes a new workbook with one sheet. Any template that is given and is
                ' not an existing file also gets one sheet, not SheetsInNewWorkbook sheets.
                b = New WorkbookClass(m_App, NextBookName(m_App), If(RefParser.Given(Template), 1, m_App.SheetsInNewWorkbook))
            End If
            m_App.OnNewWorkbook(b)
            Return b
        End Function
        Friend Shared Function NextBookName(app As ApplicationClass) As String
            Dim n = 1
            While app.Books.Any(Function(x) x.Name = "Book" & n)
                n += 1
            End While
            Return "Book" & n
        End Function
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing, Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook Implements Workbooks.Open
            Dim full = IO.Path.GetFullPath(Filename)
            Dim existing = m_App.Books.FirstOrDefault(Function(x) String.Equals(x.FullName, full, StringComparison.OrdinalIgnoreCase))
            If existing IsNot Nothing Then Return existing
            If Not IO.File.Exists(full) Then Throw New COMException("Sorry, we couldn't find " & Filename & ". Is it possible it was moved, renamed or deleted?", &H800A03EC)
            Dim b = Xlsx.Read(m_App, full)
            m_App.OnWorkbookOpen(b)
            Return b
        End Function
        Public Sub Close() Implements Workbooks.Close
            For Each b In m_App.Books.ToList()
                b.Close()
            Next
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_App.Books.ToList().GetEnumerator()
        End Function
    End Class

    Public Class MultiThreadedCalculationClass
        Implements MultiThreadedCalculation
        Public Property Enabled As Boolean = True Implements MultiThreadedCalculation.Enabled
        Public Property ThreadMode As Object = -4105 Implements MultiThreadedCalculation.ThreadMode
        Public ReadOnly Property ThreadCount As Integer Implements MultiThreadedCalculation.ThreadCount
            Get
                Return If(Enabled, Environment.ProcessorCount, 1)
            End Get
        End Property
    End Class

    Public Class DialogsCollection
        Implements Dialogs
        Private ReadOnly m_App As ApplicationClass
        Public Sub New(app As ApplicationClass)
            m_App = app
        End Sub
        Public ReadOnly Property Count As Integer Implements Dialogs.Count
            Get
                Return [Enum].GetValues(GetType(XlBuiltInDialog)).Length
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As XlBuiltInDialog) As Dialog Implements Dialogs._Default
            Get
                Return Item(Index)
            End Get
        End Property
        Public Function Item(Index As XlBuiltInDialog) As Dialog Implements Dialogs.Item
            Return New DialogClass(m_App, Index)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return [Enum].GetValues(GetType(XlBuiltInDialog)).Cast(Of XlBuiltInDialog).Select(Function(d) Item(d)).GetEnumerator()
        End Function
    End Class

    Public Class DialogClass
        Implements Dialog
        Private ReadOnly m_App As ApplicationClass, m_Id As XlBuiltInDialog
        Public Sub New(app As ApplicationClass, id As XlBuiltInDialog)
            m_App = app : m_Id = id
        End Sub
        ''' <summary>Shows the dialog through the host's "Dialog:" & number macro; False (cancelled) when the host has none.</summary>
        Public Function Show(ParamArray Args As Object()) As Boolean Implements Dialog.Show
            Try
                Return CBool(m_App.Run("Dialog:" & CInt(m_Id), Args))
            Catch ex As COMException
                Return False
            End Try
        End Function
    End Class

    Public Class AddInClass
        Implements AddIn
        Public Sub New(file As String)
            FullName = IO.Path.GetFullPath(file)
        End Sub
        Public ReadOnly Property Name As String Implements AddIn.Name
            Get
                Return IO.Path.GetFileName(FullName)
            End Get
        End Property
        Public ReadOnly Property FullName As String Implements AddIn.FullName
        Public Property Installed As Boolean Implements AddIn.Installed
    End Class

    Public Class AddInsCollection
        Implements AddIns
        Private ReadOnly m_App As ApplicationClass
        Public Sub New(app As ApplicationClass)
            m_App = app
        End Sub
        Public ReadOnly Property Count As Integer Implements AddIns.Count
            Get
                Return m_App.AddInList.Count
            End Get
        End Property
        Default Public ReadOnly Property _Default(Index As Object) As AddIn Implements AddIns._Default
            Get
                ' A name with no match throws InvalidOperationException from First, and an index
                ' out of range throws ArgumentOutOfRangeException. Excel raises a COM "Subscript
                ' out of range" error in both cases.
                If TypeOf Index Is String Then Return m_App.AddInList.First(Function(a) String.Equals(IO.Path.GetFileNameWithoutExtension(a.Name), IO.Path.GetFileNameWithoutExtension(CStr(Index)), StringComparison.OrdinalIgnoreCase))
                Return m_App.AddInList(CInt(Index) - 1)
            End Get
        End Property
        Public Function Add(Filename As String, Optional CopyFile As Object = Nothing) As AddIn Implements AddIns.Add
            ' Excel fails when the file is not found and may copy it when CopyFile is set. This
            ' stub does not check that the file exists and ignores CopyFile.
            Dim a = New AddInClass(Filename)
            m_App.AddInList.Add(a)
            Return a
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_App.AddInList.GetEnumerator()
        End Function
    End Class

    Public Class WorksheetFunctionClass
        Implements WorksheetFunction
        Private Shared Function Values(a As Object, rest As Object()) As IEnumerable(Of Object)
            Return Formulas.Flatten(New Object() {a}.Concat(rest))
        End Function
        Public Function Count(Arg1 As Object, ParamArray Args As Object()) As Double Implements WorksheetFunction.Count
            Return Values(Arg1, Args).Count(Function(v) TypeOf v Is Double)
        End Function
        Public Function CountA(Arg1 As Object, ParamArray Args As Object()) As Double Implements WorksheetFunction.CountA
            Return Values(Arg1, Args).Count(Function(v) v IsNot Nothing)
        End Function
        Public Function IsError(Arg1 As Object) As Boolean Implements WorksheetFunction.IsError
            Return Formulas.IsErrorValue(If(TypeOf Arg1 Is RangeClass, DirectCast(Arg1, RangeClass).Value2, Arg1))
        End Function
        Public Function Median(Arg1 As Object, ParamArray Args As Object()) As Double Implements WorksheetFunction.Median
            Dim n = Values(Arg1, Args).OfType(Of Double).OrderBy(Function(x) x).ToList()
            If n.Count = 0 Then Throw New COMException("Unable to get the Median property of the WorksheetFunction class", &H800A03EC)
            Return If(n.Count Mod 2 = 1, n(n.Count \ 2), (n(n.Count \ 2 - 1) + n(n.Count \ 2)) / 2)
        End Function
        Public Function Text(Arg1 As Object, Arg2 As String) As String Implements WorksheetFunction.Text
            Return NumberFormats.Format(If(TypeOf Arg1 Is RangeClass, DirectCast(Arg1, RangeClass).Value2, Arg1), Arg2)
        End Function
    End Class
End Namespace
