''' <summary>The model window 003's ModelListDialogController opens. Its tables need a model scan, which needs the
''' XLL (no stand-in), so this covers what the window asks of the controller by itself.</summary>
Public Class ModelListDialogTests

    <Fact>
    Public Sub ModelListDialogAsksForTheTableOfEachTabAndForTheIssuesView()
        ' Each event handler appends the value it receives, so the lists keep both how many events
        ' fired and in what order.
        Using l_Dialog As New ModelListDialog(NewRiskContext())
            Dim l_Modes As New List(Of ModelListDialogDisplayMode)
            Dim l_Issues As New List(Of Boolean)
            AddHandler l_Dialog.DisplayModeChanged, Sub(m) l_Modes.Add(m)
            AddHandler l_Dialog.IssuesViewChanged, Sub(b) l_Issues.Add(b)
            ' The dialog is shown before any tab or button is changed, as it would be in use.
            l_Dialog.Show()
            ' The tab index is the display mode, so the pages must stand in the enum's order.
            For Each l_Index In {3, 2, 1, 0}
                ' The indices go from 3 down to 0, so each step picks a page different from the
                ' one before it.
                l_Dialog.DXTabMain.SelectedTabPageIndex = l_Index
            Next
            ' The expected modes follow the indices visited: 3 gives StatisticFunctions, 2
            ' Correlations, 1 Outputs and 0 Inputs. Reordering either the pages or the enum
            ' changes this array.
            Assert.Equal(New ModelListDialogDisplayMode() {ModelListDialogDisplayMode.StatisticFunctions, ModelListDialogDisplayMode.Correlations,
                          ModelListDialogDisplayMode.Outputs, ModelListDialogDisplayMode.Inputs}, l_Modes.ToArray())
            ' One check of the issues button must raise IssuesViewChanged exactly once, with True.
            l_Dialog.DXCheckButtonIssuesView.Checked = True
            Assert.Equal(New Boolean() {True}, l_Issues.ToArray())
        End Using
    End Sub

    ' An output and a statistic function as a model scan hands them to the window (the scan itself needs the XLL).
    Private Class ScannedOutput
        Inherits ModelOutput
        ''' <summary>
        ''' The cell passed in is kept as Cell. The worksheet and address shown in the table are
        ''' both read from it.
        ''' </summary>
        Public Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range)
            MyBase.New(p_Context)
            Cell = p_Cell
        End Sub
        Public Overrides ReadOnly Property Cell As Microsoft.Office.Interop.Excel.Range
        Public Overrides ReadOnly Property Name(Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
            Get
                Return "Profit"
            End Get
        End Property
        Public Overrides ReadOnly Property LocalFunction As String
            Get
                Return "RiskOutput(""Profit"",""Results"",1)"
            End Get
        End Property
        ''' <summary>
        ''' Returning the heading type's own name shows which heading each column asked for. The
        ''' Category column gets "ColumnHeading" because DefaultOutputRangeType is set to that
        ''' below, and the RangeName column gets "RangeNameAsString".
        ''' </summary>
        Public Overrides ReadOnly Property RangeName(p_HeadingType As HeadingType) As String
            Get
                Return p_HeadingType.ToString()
            End Get
        End Property
        Public Overrides ReadOnly Property ExcelCellAddressDisplayText(p_Qualification As DT.XLUtil.ExcelCellAddressQualification) As String
            Get
                ' OnlyWorksheet gives the sheet name, which fills the Worksheet column with
                ' "Sheet1". Any other qualification gives the cell's address.
                Return If(p_Qualification = DT.XLUtil.ExcelCellAddressQualification.OnlyWorksheet, Cell.Worksheet.Name, Cell.Address)
            End Get
        End Property
        ''' <summary>
        ''' These overrides are auto-properties that are never assigned, so they keep their type's
        ''' default value.
        ''' </summary>
        Public Overrides ReadOnly Property FormulaSegment As DT.XLUtil.TextSegment
        Public Overrides ReadOnly Property RangeIndex As Integer
        Public Overrides ReadOnly Property Units As String
        Public Overrides ReadOnly Property UseDateFormatting As Boolean
        Public Overrides ReadOnly Property DefaultNameInUse As Boolean
    End Class

    Private Class ScannedStatFunction
        Inherits ModelStatFunction
        Public Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range)
            ' The base constructor gets the Theoretical category and the cell. The Category
            ' column's text is checked against that category.
            MyBase.New(p_Context, StatFunctionCategory.Theoretical, p_Cell)
        End Sub
        Public Overrides ReadOnly Property LocalFunction As String
            Get
                Return "RiskTheoMean(A1)"
            End Get
        End Property
        Default Public Overrides ReadOnly Property ExcelCellAddressDisplayText(p_Qualification As DT.XLUtil.ExcelCellAddressQualification) As String
            Get
                Return If(p_Qualification = DT.XLUtil.ExcelCellAddressQualification.OnlyWorksheet, Cell.Worksheet.Name, Cell.Address)
            End Get
        End Property
        Public Overrides ReadOnly Property FormulaSegment As DT.XLUtil.TextSegment
        ''' <summary>
        ''' The target name is fixed at "A1" to match the formula that LocalFunction returns.
        ''' </summary>
        Public Overrides ReadOnly Property TargetName(Optional p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
            Get
                Return "A1"
            End Get
        End Property
        Public Overrides ReadOnly Property TargetCell As Microsoft.Office.Interop.Excel.Range
        Protected Overrides ReadOnly Property RiskFunction As DT.ParseExcelFormula.ParsedExcelFormula.RiskFunction
        Public Overrides ReadOnly Property TargetIsMultiple As Boolean
    End Class

    ' The outputs and statistic functions tables show each item's place, range or kind, and formula, as the inputs
    ' table shows its inputs.
    <Fact>
    Public Sub OutputAndStatisticFunctionTablesShowTheScannedItems()
        Dim l_Context = NewRiskContext()
        Dim l_Sheet As Microsoft.Office.Interop.Excel.Worksheet = l_Context.ExcelApplication.Workbooks.Add().Worksheets(1)
        ' GetUninitializedObject builds a ModelScan without running its constructor, so no scan
        ' takes place. Only the fields set by reflection below hold values, and every other field
        ' is Nothing or zero.
        Dim l_Scan = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ModelScan)), ModelScan)
        Dim l_Flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' The private field names must match ModelScan's own. If a field is renamed, GetField
        ' returns Nothing and SetValue throws.
        GetType(ModelScan).GetField("m_Outputs", l_Flags).SetValue(l_Scan, New List(Of ModelOutput) From {New ScannedOutput(l_Context, l_Sheet.Range("B2"))})
        GetType(ModelScan).GetField("m_StatFunctions", l_Flags).SetValue(l_Scan, New List(Of ModelStatFunction) From {New ScannedStatFunction(l_Context, l_Sheet.Range("C3"))})
        ' Putting the prepared scan into the context's field means the dialog reads these two
        ' items as the model's outputs and statistic functions.
        GetType(RiskContext).GetField("m_ModelScan", l_Flags).SetValue(l_Context, l_Scan)
        Using l_Dialog As New ModelListDialog(l_Context)
            ' The tables' fields as the controller gives them.
            Dim l_Fields = Function(p_Name As String, p_Types As RiskFieldCommonType())
                               Dim l_Collection As New RiskFieldInfoCollection(p_Name, p_Name)
                               For Each t In p_Types
                                   l_Collection.Add(New RiskFieldInfo(l_Context, t))
                               Next
                               Return l_Collection
                           End Function
            Dim l_Common = {RiskFieldCommonType.Workbook, RiskFieldCommonType.Worksheet, RiskFieldCommonType.Category, RiskFieldCommonType.Name, RiskFieldCommonType.RangeName, RiskFieldCommonType.Function}
            With l_Dialog.DialogConfiguration
                ' The outputs table's Category column takes its text from this heading type, which
                ' is why it shows "ColumnHeading".
                .DefaultOutputRangeType = HeadingType.ColumnHeading
                .InputFields = l_Fields("Inputs", l_Common)
                .OutputFields = l_Fields("Outputs", l_Common)
                .StatisticFunctionFields = l_Fields("StatisticFunctions", l_Common)
                .CorrelationFields = l_Fields("Correlations", l_Common)
            End With
            ' Adds the field as a visible column, attaches an unbound source of one row, then
            ' reads that row's value. The column is added first so that the source fills it.
            Dim l_Value = Function(p_View As DevExpress.XtraGrid.Views.Grid.GridView, p_Field As String)
                              p_View.Columns.AddField(p_Field).Visible = True
                              DT.CoreUI.DXGridUtil.AttachUnboundSource(p_View, 1)
                              Return p_View.GetListSourceRowCellValue(0, p_Field)
                          End Function
            ' The expected values come from the ScannedOutput overrides: the sheet name, two
            ' heading type names, the fixed name and the fixed formula.
            Assert.Equal({"Sheet1", "ColumnHeading", "RangeNameAsString", "Profit", "RiskOutput(""Profit"",""Results"",1)"},
                         {"Worksheet", "Category", "RangeName", "Name", "Function"}.Select(Function(f) l_Value(l_Dialog.DXGridViewOutputs, f)))
            ' The category text comes from EnumText for Theoretical with the flag True, so the
            ' test follows any change to that text.
            Assert.Equal({"Sheet1", EnumText.StatFunctionCategory(l_Context, StatFunctionCategory.Theoretical, True), "RiskTheoMean(A1)"},
                         {"Worksheet", "Category", "Function"}.Select(Function(f) l_Value(l_Dialog.DXGridViewStatisticFunctions, f)))
        End Using
    End Sub

    ' The settings menu's percentile item is checked while the percentile columns show, and enabled only where the table has them.
    <Fact>
    Public Sub SettingsMenuPercentileItemFollowsThePercentileColumns()
        Dim l_Context = NewRiskContext()
        Using l_Dialog As New ModelListDialog(l_Context)
            Dim l_Fields = Function(p_Types As RiskFieldCommonType())
                               Dim l_Collection As New RiskFieldInfoCollection("Fields", "Fields")
                               For Each t In p_Types
                                   l_Collection.Add(New RiskFieldInfo(l_Context, t))
                               Next
                               Return l_Collection
                           End Function
            ' Only the inputs get the lower and upper percentile fields. The outputs have none,
            ' which is what the last step of the test relies on.
            l_Dialog.DialogConfiguration.InputFields = l_Fields({RiskFieldCommonType.Category, RiskFieldCommonType.LPercentile, RiskFieldCommonType.UPercentile})
            l_Dialog.DialogConfiguration.OutputFields = l_Fields({RiskFieldCommonType.Category})
            ' Find searches child controls too. Single throws if no control, or more than one, has
            ' that name.
            Dim l_Settings = CType(l_Dialog.Controls.Find("DXDropDownButtonSettings", True).Single(), DevExpress.XtraEditors.DropDownButton)
            ' Each call opens the drop-down before reading its items, and takes the last menu item
            ' as the percentile item.
            Dim l_Item = Function()
                             l_Settings.ShowDropDown()
                             Dim l_Items = CType(l_Settings.DropDownControl, DevExpress.Utils.Menu.DXPopupMenu).Items
                             Return CType(l_Items(l_Items.Count - 1), DevExpress.Utils.Menu.DXMenuCheckItem)
                         End Function
            ' While the inputs table shows its percentile columns, the item is checked and
            ' enabled.
            Assert.True(l_Item().Checked)
            Assert.True(l_Item().Enabled)
            ' Hiding every input field, the percentile ones included, must clear the check.
            For Each l_Field As RiskFieldInfo In l_Dialog.DialogConfiguration.InputFields
                l_Field.Visible = False
            Next
            Assert.False(l_Item().Checked)
            ' The outputs table has no percentile fields, so the item must be disabled.
            l_Dialog.DialogConfiguration.DisplayMode = ModelListDialogDisplayMode.Outputs
            Assert.False(l_Item().Enabled)
        End Using
    End Sub

End Class
