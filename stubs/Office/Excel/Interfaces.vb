' Stand-in for Excel's interop interfaces (Microsoft.Office.Interop.Excel): the members the add-ins call, in Excel's shapes.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel

    <ComImport, Guid("000208D5-0000-0000-C000-000000000046")>
    Public Interface _Application
        ReadOnly Property Application As Application
        <Dynamic> ReadOnly Property Parent As <Dynamic> Object
        ReadOnly Property ActiveCell As Range
        <Dynamic> ReadOnly Property ActiveSheet As <Dynamic> Object
        ReadOnly Property ActiveWindow As Window
        ReadOnly Property ActiveWorkbook As Workbook
        <Dynamic> ReadOnly Property Selection As <Dynamic> Object
        ReadOnly Property Workbooks As Workbooks
        ReadOnly Property Worksheets As Sheets
        ReadOnly Property Sheets As Sheets
        ReadOnly Property Windows As Windows
        ReadOnly Property Cells As Range
        ''' <summary>
        ''' Each Optional Object parameter in this file defaults to Nothing. The real interop
        ''' declares these parameters optional with no default value, so VB and C# callers that omit
        ''' them pass System.Reflection.Missing.Value and Excel treats the argument as not given.
        ''' Code compiled against this stub passes Nothing instead.
        ''' </summary>
        ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        ReadOnly Property Build As Integer
        ReadOnly Property Version As String
        ReadOnly Property Hwnd As Integer
        <Dynamic> ReadOnly Property HinstancePtr As <Dynamic> Object
        <Dynamic> ReadOnly Property International(Optional Index As Object = Nothing) As <Dynamic> Object
        ReadOnly Property CommandBars As Core.CommandBars
        ReadOnly Property Dialogs As Dialogs
        ReadOnly Property WorksheetFunction As WorksheetFunction
        ReadOnly Property MultiThreadedCalculation As MultiThreadedCalculation
        ReadOnly Property AddIns As AddIns
        Property Calculation As XlCalculation
        Property Cursor As XlMousePointer
        Property CutCopyMode As XlCutCopyMode
        Property DisplayAlerts As Boolean
        Property DisplayFormulaBar As Boolean
        Property DisplayStatusBar As Boolean
        Property EnableCancelKey As XlEnableCancelKey
        Property EnableEvents As Boolean
        Property Interactive As Boolean
        Property ReferenceStyle As XlReferenceStyle
        Property ScreenUpdating As Boolean
        Property SheetsInNewWorkbook As Integer
        <Dynamic> Property StatusBar As <Dynamic> Object
        Property UseSystemSeparators As Boolean
        Property Visible As Boolean
        Property WindowState As XlWindowState
        Property Caption As String
        Property UserName As String
        Property CopyObjectsWithCells As Boolean
        Sub Calculate()
        Sub CalculateFull()
        Function ConvertFormula(Formula As Object, FromReferenceStyle As XlReferenceStyle, Optional ToReferenceStyle As Object = Nothing, Optional ToAbsolute As Object = Nothing, Optional RelativeTo As Object = Nothing) As <Dynamic> Object
        Function Evaluate(Name As Object) As <Dynamic> Object
        Function ExecuteExcel4Macro([String] As String) As <Dynamic> Object
        Function InputBox(Prompt As String, Optional Title As Object = Nothing, Optional [Default] As Object = Nothing, Optional Left As Object = Nothing, Optional Top As Object = Nothing, Optional HelpFile As Object = Nothing, Optional HelpContextID As Object = Nothing, Optional Type As Object = Nothing) As <Dynamic> Object
        ''' <summary>
        ''' The real Intersect and Union take Arg1 and Arg2 and then separate optional parameters
        ''' Arg3 through Arg30. Here a ParamArray stands in for them, so extra ranges arrive packed
        ''' into one Object array and there is no limit of thirty.
        ''' </summary>
        Function Intersect(Arg1 As Range, Arg2 As Range, ParamArray Args As Object()) As Range
        Function Union(Arg1 As Range, Arg2 As Range, ParamArray Args As Object()) As Range
        Sub OnKey(Key As String, Optional Procedure As Object = Nothing)
        Sub OnTime(EarliestTime As Object, Procedure As String, Optional LatestTime As Object = Nothing, Optional Schedule As Object = Nothing)
        Sub Quit()
        Function RegisterXLL(Filename As String) As Boolean
        ''' <summary>
        ''' The real Run takes Macro followed by thirty separate optional parameters, Arg1 through
        ''' Arg30, each passing Missing when omitted. This ParamArray gathers whatever is given into
        ''' an array and accepts any number of arguments.
        ''' </summary>
        Function Run(Macro As Object, ParamArray Args As Object()) As <Dynamic> Object
    End Interface

    Public Delegate Sub AppEvents_NewWorkbookEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookOpenEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookActivateEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookDeactivateEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookBeforeCloseEventHandler(Wb As Workbook, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_WorkbookBeforeSaveEventHandler(Wb As Workbook, SaveAsUI As Boolean, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_WorkbookAfterSaveEventHandler(Wb As Workbook, Success As Boolean)
    Public Delegate Sub AppEvents_WorkbookNewSheetEventHandler(Wb As Workbook, Sh As Object)
    Public Delegate Sub AppEvents_WindowActivateEventHandler(Wb As Workbook, Wn As Window)
    Public Delegate Sub AppEvents_WindowDeactivateEventHandler(Wb As Workbook, Wn As Window)
    Public Delegate Sub AppEvents_SheetActivateEventHandler(Sh As Object)
    Public Delegate Sub AppEvents_SheetDeactivateEventHandler(Sh As Object)
    Public Delegate Sub AppEvents_SheetBeforeRightClickEventHandler(Sh As Object, Target As Range, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_SheetSelectionChangeEventHandler(Sh As Object, Target As Range)
    Public Delegate Sub AppEvents_SheetChangeEventHandler(Sh As Object, Target As Range)
    Public Delegate Sub AppEvents_SheetCalculateEventHandler(Sh As Object)
    Public Delegate Sub AppEvents_AfterCalculateEventHandler()

    ''' <summary>
    ''' In the real interop this event interface carries ComEventInterface, which binds it to
    ''' Excel's source interface and an event provider, so that adding a handler opens a COM
    ''' connection point. Here it is a plain interface with neither attribute. The same holds for
    ''' WorkbookEvents_Event and DocEvents_Event.
    ''' </summary>
    Public Interface AppEvents_Event
        Event NewWorkbook As AppEvents_NewWorkbookEventHandler
        Event WorkbookOpen As AppEvents_WorkbookOpenEventHandler
        Event WorkbookActivate As AppEvents_WorkbookActivateEventHandler
        Event WorkbookDeactivate As AppEvents_WorkbookDeactivateEventHandler
        Event WorkbookBeforeClose As AppEvents_WorkbookBeforeCloseEventHandler
        Event WorkbookBeforeSave As AppEvents_WorkbookBeforeSaveEventHandler
        Event WorkbookAfterSave As AppEvents_WorkbookAfterSaveEventHandler
        Event WorkbookNewSheet As AppEvents_WorkbookNewSheetEventHandler
        Event WindowActivate As AppEvents_WindowActivateEventHandler
        Event WindowDeactivate As AppEvents_WindowDeactivateEventHandler
        Event SheetActivate As AppEvents_SheetActivateEventHandler
        Event SheetDeactivate As AppEvents_SheetDeactivateEventHandler
        Event SheetBeforeRightClick As AppEvents_SheetBeforeRightClickEventHandler
        Event SheetSelectionChange As AppEvents_SheetSelectionChangeEventHandler
        Event SheetChange As AppEvents_SheetChangeEventHandler
        Event SheetCalculate As AppEvents_SheetCalculateEventHandler
        Event AfterCalculate As AppEvents_AfterCalculateEventHandler
    End Interface

    <ComImport, Guid("000208D5-0000-0000-C000-000000000046"), CoClass(GetType(ApplicationClass))>
    Public Interface Application
        Inherits _Application, AppEvents_Event
    End Interface

    <ComImport, Guid("000208DA-0000-0000-C000-000000000046")>
    Public Interface _Workbook
        ReadOnly Property Application As Application
        <Dynamic> ReadOnly Property Parent As <Dynamic> Object
        ReadOnly Property Name As String
        ReadOnly Property FullName As String
        ReadOnly Property Path As String
        <Dynamic> ReadOnly Property ActiveSheet As <Dynamic> Object
        ReadOnly Property Sheets As Sheets
        ReadOnly Property Worksheets As Sheets
        ReadOnly Property Excel4IntlMacroSheets As Sheets
        ReadOnly Property Names As Names
        ReadOnly Property Windows As Windows
        ReadOnly Property FileFormat As XlFileFormat
        ReadOnly Property HasVBProject As Boolean
        ReadOnly Property ProtectStructure As Boolean
        ReadOnly Property ProtectWindows As Boolean
        ReadOnly Property MultiUserEditing As Boolean
        <Dynamic> ReadOnly Property BuiltinDocumentProperties As <Dynamic> Object
        Property IsAddin As Boolean
        Property Saved As Boolean
        Property OnSave As String
        Sub Activate()
        Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
        Sub Save()
        Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As Object = Nothing, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing)
        Sub Protect(Optional Password As Object = Nothing, Optional [Structure] As Object = Nothing, Optional Windows As Object = Nothing)
        Sub Unprotect(Optional Password As Object = Nothing)
        Sub BreakLink(Name As String, Type As XlLinkType)
        Sub RunAutoMacros(Which As Integer)
    End Interface

    Public Delegate Sub WorkbookEvents_OpenEventHandler()
    Public Delegate Sub WorkbookEvents_ActivateEventHandler()
    Public Delegate Sub WorkbookEvents_BeforeCloseEventHandler(ByRef Cancel As Boolean)
    Public Delegate Sub WorkbookEvents_BeforeSaveEventHandler(SaveAsUI As Boolean, ByRef Cancel As Boolean)
    Public Delegate Sub WorkbookEvents_NewSheetEventHandler(Sh As Object)
    Public Delegate Sub WorkbookEvents_SheetChangeEventHandler(Sh As Object, Target As Range)
    Public Delegate Sub WorkbookEvents_SheetCalculateEventHandler(Sh As Object)

    Public Interface WorkbookEvents_Event
        Event Open As WorkbookEvents_OpenEventHandler
        Event Activate As WorkbookEvents_ActivateEventHandler
        Event BeforeClose As WorkbookEvents_BeforeCloseEventHandler
        Event BeforeSave As WorkbookEvents_BeforeSaveEventHandler
        Event NewSheet As WorkbookEvents_NewSheetEventHandler
        Event SheetChange As WorkbookEvents_SheetChangeEventHandler
        Event SheetCalculate As WorkbookEvents_SheetCalculateEventHandler
    End Interface

    <ComImport, Guid("000208DA-0000-0000-C000-000000000046"), CoClass(GetType(WorkbookClass))>
    Public Interface Workbook
        Inherits _Workbook, WorkbookEvents_Event
    End Interface

    <ComImport, Guid("000208D8-0000-0000-C000-000000000046")>
    Public Interface _Worksheet
        Default ReadOnly Property _Evaluate(Name As Object) As <Dynamic> Object
        ReadOnly Property Application As Application
        <Dynamic> ReadOnly Property Parent As <Dynamic> Object
        ReadOnly Property Index As Integer
        ReadOnly Property Cells As Range
        ReadOnly Property Rows As Range
        ReadOnly Property Columns As Range
        ReadOnly Property UsedRange As Range
        ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        ReadOnly Property Names As Names
        ReadOnly Property Shapes As Shapes
        ReadOnly Property Comments As Comments
        ReadOnly Property Outline As Outline
        ReadOnly Property PageSetup As PageSetup
        ReadOnly Property Protection As Protection
        ReadOnly Property ProtectContents As Boolean
        ReadOnly Property ProtectionMode As Boolean
        Property Name As String
        Property Visible As XlSheetVisibility
        Property DisplayPageBreaks As Boolean
        Sub Activate()
        Sub Calculate()
        Sub [Select](Optional Replace As Object = Nothing)
        Sub Delete()
        Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
        Sub Move(Optional Before As Object = Nothing, Optional After As Object = Nothing)
        Sub Paste(Optional Destination As Object = Nothing, Optional Link As Object = Nothing)
        Sub ClearArrows()
        Function Evaluate(Name As Object) As <Dynamic> Object
        Function ChartObjects(Optional Index As Object = Nothing) As <Dynamic> Object
        Function TextBoxes(Optional Index As Object = Nothing) As <Dynamic> Object
        Function Lines(Optional Index As Object = Nothing) As <Dynamic> Object
        Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing, Optional AllowFormattingCells As Object = Nothing, Optional AllowFormattingColumns As Object = Nothing, Optional AllowFormattingRows As Object = Nothing, Optional AllowInsertingColumns As Object = Nothing, Optional AllowInsertingRows As Object = Nothing, Optional AllowInsertingHyperlinks As Object = Nothing, Optional AllowDeletingColumns As Object = Nothing, Optional AllowDeletingRows As Object = Nothing, Optional AllowSorting As Object = Nothing, Optional AllowFiltering As Object = Nothing, Optional AllowUsingPivotTables As Object = Nothing)
        Sub Unprotect(Optional Password As Object = Nothing)
    End Interface

    Public Delegate Sub DocEvents_ChangeEventHandler(Target As Range)
    Public Delegate Sub DocEvents_CalculateEventHandler()
    Public Delegate Sub DocEvents_SelectionChangeEventHandler(Target As Range)
    Public Delegate Sub DocEvents_ActivateEventHandler()
    Public Delegate Sub DocEvents_DeactivateEventHandler()

    Public Interface DocEvents_Event
        Event Change As DocEvents_ChangeEventHandler
        Event Calculate As DocEvents_CalculateEventHandler
        Event SelectionChange As DocEvents_SelectionChangeEventHandler
        Event Activate As DocEvents_ActivateEventHandler
        Event Deactivate As DocEvents_DeactivateEventHandler
    End Interface

    <ComImport, Guid("000208D8-0000-0000-C000-000000000046"), CoClass(GetType(WorksheetClass))>
    Public Interface Worksheet
        Inherits _Worksheet, DocEvents_Event
        Default Shadows ReadOnly Property _Evaluate(Name As Object) As <Dynamic> Object
    End Interface

    <ComImport, Guid("00020846-0000-0000-C000-000000000046"), DefaultMember("_Default")>
    Public Interface Range
        Inherits IEnumerable
        <Dynamic> Property _Default(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As <Dynamic> Object
        ReadOnly Property Application As Application
        <Dynamic> ReadOnly Property Parent As <Dynamic> Object
        ReadOnly Property Worksheet As Worksheet
        ReadOnly Property Address(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing, Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1, Optional External As Object = Nothing, Optional RelativeTo As Object = Nothing) As String
        ReadOnly Property AddressLocal(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing, Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1, Optional External As Object = Nothing, Optional RelativeTo As Object = Nothing) As String
        ReadOnly Property Areas As Areas
        ReadOnly Property Cells As Range
        ReadOnly Property Rows As Range
        ReadOnly Property Columns As Range
        ReadOnly Property EntireRow As Range
        ReadOnly Property EntireColumn As Range
        ReadOnly Property CurrentRegion As Range
        ReadOnly Property CurrentArray As Range
        ReadOnly Property MergeArea As Range
        ReadOnly Property Dependents As Range
        ReadOnly Property DirectDependents As Range
        ReadOnly Property Precedents As Range
        ReadOnly Property DirectPrecedents As Range
        ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        ReadOnly Property Offset(Optional RowOffset As Object = Nothing, Optional ColumnOffset As Object = Nothing) As Range
        ReadOnly Property Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
        ReadOnly Property Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
        ReadOnly Property Row As Integer
        ReadOnly Property Column As Integer
        ReadOnly Property Count As Integer
        <Dynamic> ReadOnly Property CountLarge As <Dynamic> Object
        <Dynamic> ReadOnly Property HasFormula As <Dynamic> Object
        <Dynamic> ReadOnly Property HasArray As <Dynamic> Object
        <Dynamic> ReadOnly Property MergeCells As <Dynamic> Object
        <Dynamic> ReadOnly Property Text As <Dynamic> Object
        <Dynamic> ReadOnly Property Left As <Dynamic> Object
        <Dynamic> ReadOnly Property Top As <Dynamic> Object
        <Dynamic> ReadOnly Property Width As <Dynamic> Object
        <Dynamic> ReadOnly Property Height As <Dynamic> Object
        ReadOnly Property Font As Font
        ReadOnly Property Interior As Interior
        ReadOnly Property Borders As Borders
        ReadOnly Property Comment As Comment
        ReadOnly Property FormatConditions As FormatConditions
        ReadOnly Property Validation As Validation
        <Dynamic> Property Value(Optional RangeValueDataType As Object = Nothing) As <Dynamic> Object
        <Dynamic> Property Value2 As <Dynamic> Object
        <Dynamic> Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As <Dynamic> Object
        <Dynamic> Property Hidden As <Dynamic> Object
        <Dynamic> Property OutlineLevel As <Dynamic> Object
        Function Group(Optional Start As Object = Nothing, Optional [End] As Object = Nothing, Optional By As Object = Nothing, Optional Periods As Object = Nothing) As Object
        <Dynamic> Property Formula As <Dynamic> Object
        <Dynamic> Property FormulaLocal As <Dynamic> Object
        <Dynamic> Property FormulaR1C1 As <Dynamic> Object
        <Dynamic> Property FormulaR1C1Local As <Dynamic> Object
        <Dynamic> Property FormulaArray As <Dynamic> Object
        <Dynamic> Property NumberFormat As <Dynamic> Object
        <Dynamic> Property NumberFormatLocal As <Dynamic> Object
        <Dynamic> Property Name As <Dynamic> Object
        Property ID As String
        <Dynamic> Property Locked As <Dynamic> Object
        <Dynamic> Property HorizontalAlignment As <Dynamic> Object
        <Dynamic> Property VerticalAlignment As <Dynamic> Object
        <Dynamic> Property WrapText As <Dynamic> Object
        <Dynamic> Property IndentLevel As <Dynamic> Object
        <Dynamic> Property ColumnWidth As <Dynamic> Object
        <Dynamic> Property RowHeight As <Dynamic> Object
        Function Activate() As <Dynamic> Object
        Function [Select]() As <Dynamic> Object
        Function Clear() As <Dynamic> Object
        Function ClearContents() As <Dynamic> Object
        Function ClearFormats() As <Dynamic> Object
        Sub ClearComments()
        Function Copy(Optional Destination As Object = Nothing) As <Dynamic> Object
        Function Delete(Optional Shift As Object = Nothing) As <Dynamic> Object
        Function Insert(Optional Shift As Object = Nothing, Optional CopyOrigin As Object = Nothing) As <Dynamic> Object
        Sub Merge(Optional Across As Object = Nothing)
        Sub UnMerge()
        Function AutoFit() As <Dynamic> Object
        Function Cut(Optional Destination As Object = Nothing) As <Dynamic> Object
        Function AddComment(Optional Text As Object = Nothing) As Comment
        Function BorderAround(Optional LineStyle As Object = Nothing, Optional Weight As XlBorderWeight = XlBorderWeight.xlThin, Optional ColorIndex As XlColorIndex = XlColorIndex.xlColorIndexAutomatic, Optional Color As Object = Nothing) As <Dynamic> Object
        Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing, Optional LookAt As Object = Nothing, Optional SearchOrder As Object = Nothing, Optional SearchDirection As XlSearchDirection = XlSearchDirection.xlNext, Optional MatchCase As Object = Nothing, Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing) As Range
        Function FindNext(Optional After As Object = Nothing) As Range
        Function SpecialCells(Type As XlCellType, Optional Value As Object = Nothing) As Range
        Function PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteAll, Optional Operation As XlPasteSpecialOperation = XlPasteSpecialOperation.xlPasteSpecialOperationNone, Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing) As <Dynamic> Object
        Function NavigateArrow(Optional TowardPrecedent As Object = Nothing, Optional ArrowNumber As Object = Nothing, Optional LinkNumber As Object = Nothing) As <Dynamic> Object
        Function ShowDependents(Optional Remove As Object = Nothing) As <Dynamic> Object
        Function ShowPrecedents(Optional Remove As Object = Nothing) As <Dynamic> Object
        Function FunctionWizard() As <Dynamic> Object
    End Interface

    <ComImport, Guid("00020860-0000-0000-C000-000000000046"), DefaultMember("_Default")>
    Public Interface Areas
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As Integer) As Range
        Function Item(Index As Integer) As Range
    End Interface

    ''' <summary>
    ''' The real interop declares Sheets as a COM import with its own GUID. Here Sheets is a plain
    ''' .NET interface, as are the other non-event interfaces below that lack ComImport and Guid,
    ''' such as Workbooks, Names, Windows, Font and Validation.
    ''' </summary>
    <DefaultMember("_Default")>
    Public Interface Sheets
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        <Dynamic> Default ReadOnly Property _Default(Index As Object) As <Dynamic> Object
        Function Item(Index As Object) As <Dynamic> Object
        Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing, Optional Type As Object = Nothing) As <Dynamic> Object
    End Interface

    <DefaultMember("_Default")>
    Public Interface Workbooks
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As Object) As Workbook
        Function Item(Index As Object) As Workbook
        Function Add(Optional Template As Object = Nothing) As Workbook
        Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing, Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
        Sub Close()
    End Interface

    <DefaultMember("_Default")>
    Public Interface Names
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As Object, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
        Function Item(Optional Index As Object = Nothing, Optional IndexLocal As Object = Nothing, Optional RefersTo As Object = Nothing) As Name
        Function Add(Optional Name As Object = Nothing, Optional RefersTo As Object = Nothing, Optional Visible As Object = Nothing, Optional MacroType As Object = Nothing, Optional ShortcutKey As Object = Nothing, Optional Category As Object = Nothing, Optional NameLocal As Object = Nothing, Optional RefersToLocal As Object = Nothing, Optional CategoryLocal As Object = Nothing, Optional RefersToR1C1 As Object = Nothing, Optional RefersToR1C1Local As Object = Nothing) As Name
    End Interface

    Public Interface Name
        <Dynamic> ReadOnly Property Parent As <Dynamic> Object
        <Dynamic> Property RefersToLocal As <Dynamic> Object
        ReadOnly Property RefersToRange As Range
        Property Name As String
        <Dynamic> Property RefersTo As <Dynamic> Object
        <Dynamic> Property RefersToR1C1 As <Dynamic> Object
        Property Value As String
        Property Visible As Boolean
        Sub Delete()
    End Interface

    <DefaultMember("_Default")>
    Public Interface Windows
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As Object) As Window
        Function Item(Index As Object) As Window
    End Interface

    Public Interface Window
        ReadOnly Property Application As Application
        <Dynamic> ReadOnly Property Parent As <Dynamic> Object
        <Dynamic> ReadOnly Property ActiveSheet As <Dynamic> Object
        ReadOnly Property ActivePane As Pane
        ReadOnly Property Panes As Panes
        ReadOnly Property Hwnd As Integer
        ReadOnly Property UsableHeight As Double
        ReadOnly Property UsableWidth As Double
        ReadOnly Property VisibleRange As Range
        Property DisplayGridlines As Boolean
        Property FreezePanes As Boolean
        Property SplitColumn As Integer
        Property SplitRow As Integer
        <Dynamic> Property Caption As <Dynamic> Object
        Property Visible As Boolean
        Property WindowState As XlWindowState
        <Dynamic> Property Zoom As <Dynamic> Object
        Function Activate() As <Dynamic> Object
    End Interface

    <DefaultMember("_Default")>
    Public Interface Panes
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As Integer) As Pane
        Function Item(Index As Integer) As Pane
    End Interface

    Public Interface Pane
        ReadOnly Property VisibleRange As Range
        Function PointsToScreenPixelsX(Points As Integer) As Integer
        Function PointsToScreenPixelsY(Points As Integer) As Integer
    End Interface

    Public Interface Font
        <Dynamic> Property Bold As <Dynamic> Object
        <Dynamic> Property Italic As <Dynamic> Object
        <Dynamic> Property Color As <Dynamic> Object
        <Dynamic> Property ColorIndex As <Dynamic> Object
        <Dynamic> Property Name As <Dynamic> Object
        <Dynamic> Property Size As <Dynamic> Object
        <Dynamic> Property Underline As <Dynamic> Object
        <Dynamic> Property Strikethrough As <Dynamic> Object
        <Dynamic> Property Subscript As <Dynamic> Object
        <Dynamic> Property Superscript As <Dynamic> Object
        <Dynamic> Property OutlineFont As <Dynamic> Object
        <Dynamic> Property Shadow As <Dynamic> Object
        <Dynamic> Property Background As <Dynamic> Object
        <Dynamic> Property FontStyle As <Dynamic> Object
        <Dynamic> Property ThemeFont As <Dynamic> Object
    End Interface

    Public Interface Interior
        <Dynamic> Property Color As <Dynamic> Object
        <Dynamic> Property ColorIndex As <Dynamic> Object
        <Dynamic> Property Pattern As <Dynamic> Object
        <Dynamic> Property ThemeColor As <Dynamic> Object
        <Dynamic> Property TintAndShade As <Dynamic> Object
    End Interface

    Public Interface Border
        <Dynamic> Property Color As <Dynamic> Object
        <Dynamic> Property ColorIndex As <Dynamic> Object
        <Dynamic> Property LineStyle As <Dynamic> Object
        <Dynamic> Property Weight As <Dynamic> Object
    End Interface

    <DefaultMember("_Default")>
    Public Interface Borders
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As XlBordersIndex) As Border
        Function Item(Index As XlBordersIndex) As Border
        <Dynamic> Property Color As <Dynamic> Object
        <Dynamic> Property ColorIndex As <Dynamic> Object
        <Dynamic> Property LineStyle As <Dynamic> Object
        <Dynamic> Property Weight As <Dynamic> Object
    End Interface

    <ComImport, Guid("00020878-0000-0000-C000-000000000046")>
    Public Interface Characters
        ReadOnly Property Font As Font
        Property Text As String
    End Interface

    <ComImport, Guid("00024427-0000-0000-C000-000000000046")>
    Public Interface Comment
        ReadOnly Property Shape As Shape
        Property Visible As Boolean
        Function Text(Optional Str As Object = Nothing, Optional Start As Object = Nothing, Optional Overwrite As Object = Nothing) As String
        Sub Delete()
    End Interface

    <DefaultMember("_Default")>
    Public Interface Comments
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As Integer) As Comment
        Function Item(Index As Integer) As Comment
    End Interface

    <DefaultMember("_Default")>
    Public Interface FormatConditions
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        <Dynamic> Default ReadOnly Property _Default(Index As Object) As <Dynamic> Object
        Function Item(Index As Object) As <Dynamic> Object
        Function Add(Type As XlFormatConditionType, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing, Optional [String] As Object = Nothing, Optional TextOperator As Object = Nothing, Optional DateOperator As Object = Nothing, Optional ScopeType As Object = Nothing) As <Dynamic> Object
        Sub Delete()
    End Interface

    Public Interface FormatCondition
        ReadOnly Property AppliesTo As Range
        ReadOnly Property Borders As Borders
        ReadOnly Property Font As Font
        ReadOnly Property Interior As Interior
        ReadOnly Property Formula1 As String
        ReadOnly Property Type As Integer
        Sub Delete()
    End Interface

    Public Interface Validation
        ReadOnly Property Type As Integer
        ReadOnly Property Formula1 As String
        Property InCellDropdown As Boolean
        Property IgnoreBlank As Boolean
        Property ShowError As Boolean
        Sub Add(Type As XlDVType, Optional AlertStyle As Object = Nothing, Optional [Operator] As Object = Nothing, Optional Formula1 As Object = Nothing, Optional Formula2 As Object = Nothing)
        Sub Delete()
    End Interface

    Public Interface Outline
        Property SummaryColumn As XlSummaryColumn
        Property SummaryRow As XlSummaryRow
        Function ShowLevels(Optional RowLevels As Object = Nothing, Optional ColumnLevels As Object = Nothing) As <Dynamic> Object
    End Interface

    Public Interface PageSetup
        <Dynamic> Property Orientation As <Dynamic> Object
        <Dynamic> Property Zoom As <Dynamic> Object
        <Dynamic> Property FitToPagesWide As <Dynamic> Object
        <Dynamic> Property FitToPagesTall As <Dynamic> Object
        Property PrintArea As String
        Property PrintGridlines As Boolean
        Property CenterHeader As String
        Property LeftFooter As String
    End Interface

    Public Interface Protection
        ReadOnly Property AllowFormattingCells As Boolean
        ReadOnly Property AllowFormattingColumns As Boolean
        ReadOnly Property AllowFormattingRows As Boolean
    End Interface

    Public Interface MultiThreadedCalculation
        Property Enabled As Boolean
        <Dynamic> Property ThreadMode As <Dynamic> Object
        ReadOnly Property ThreadCount As Integer
    End Interface

    <DefaultMember("_Default")>
    Public Interface Dialogs
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As XlBuiltInDialog) As Dialog
        Function Item(Index As XlBuiltInDialog) As Dialog
    End Interface

    Public Interface Dialog
        ''' <summary>
        ''' The real Dialog.Show takes thirty separate optional parameters, Arg1 through Arg30,
        ''' rather than a ParamArray.
        ''' </summary>
        Function Show(ParamArray Args As Object()) As Boolean
    End Interface

    <DefaultMember("_Default")>
    Public Interface AddIns
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property _Default(Index As Object) As AddIn
        Function Add(Filename As String, Optional CopyFile As Object = Nothing) As AddIn
    End Interface

    Public Interface AddIn
        ReadOnly Property Name As String
        ReadOnly Property FullName As String
        Property Installed As Boolean
    End Interface

    Public Interface WorksheetFunction
        ''' <summary>
        ''' In the real WorksheetFunction, Count, CountA and Median take Arg1 and then separate
        ''' optional parameters Arg2 through Arg30. Here a ParamArray takes their place, so any
        ''' number of further arguments is accepted.
        ''' </summary>
        Function Count(Arg1 As Object, ParamArray Args As Object()) As Double
        Function CountA(Arg1 As Object, ParamArray Args As Object()) As Double
        Function IsError(Arg1 As Object) As Boolean
        Function Median(Arg1 As Object, ParamArray Args As Object()) As Double
        Function Text(Arg1 As Object, Arg2 As String) As String
    End Interface
End Namespace
