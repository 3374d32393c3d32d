' Drives the model list dialog, which shows four tables taken from the current model scan: inputs,
' outputs, statistic functions and correlation instances. The constructor builds the column layout
' for each table once per session and keeps it in shared fields, and then connects the view.
' UpdateDialog copies counts, notes, captions and column visibility from g_Context.ModelScan into
' the view's DialogConfiguration. The view's event handlers first check the selection with
' ValidateSelection and then edit the worksheet cells or the scan; most of them end with
' UpdateDialog, which rescans only when the scan is read-only. The constructor stops in-cell
' function error checking, and DisplayDialog or GenerateSwapReport starts it again once the dialog
' is finished.
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Licensing
Imports Galvator.DT.Reporting.DXReportObject
Imports Galvator.DT.Native

Imports ExcelRange = Microsoft.Office.Interop.Excel.Range

Imports Galvator.DT.Simulation.Excel.RunningExcelSimLibContext
Imports Galvator.DT.Simulation

''' <summary>
''' Controller for the model list dialog. It holds no model data of its own: every row index it
''' receives from the view is resolved through g_Context.ModelScan, so an index is only meaningful
''' against the scan that was current when the view was last refreshed.
''' </summary>
Friend Class ModelListDialogController
    Inherits DialogController
    ''' <summary>
    ''' Column layouts for the four tables, shared by every instance. They are built by the first
    ''' constructor call and reused on later openings, so a column change made in one dialog session
    ''' carries over to the next until ResetSessionSettings clears them.
    ''' </summary>
    Private Shared s_InputTableSettings As TableSettings
    Private Shared s_OutputTableSettings As TableSettings
    Private Shared s_StatisticFunctionTableSettings As TableSettings
    Private Shared s_CorrelationTableSettings As TableSettings

    ''' <summary>
    ''' Default cap on visible rows for grouping, sorting and category counting, used when the
    ''' registry holds no "MaxNumItemsToGroupOrSort" value under the form's persistence path.
    ''' </summary>
    Private Const MAX_NUM_ITEMS_TO_GROUP_OR_SORT As Integer = 10000

    ''' <summary>
    ''' Effective grouping and sorting cap read from the registry in the constructor. UpdateDialog
    ''' compares row counts with it to decide whether to add the "grouping not available" note and
    ''' whether to count categories.
    ''' </summary>
    Private m_MaxNumItemsToGroupOrSort As Integer
    ''' <summary>
    ''' True while a report is being built. SelectExcelRange checks it so that focus changes caused
    ''' by report generation do not move the worksheet selection.
    ''' </summary>
    Private m_ReportInProgress As Boolean
    ''' <summary>
    ''' Records whether in-cell function error checking was on when this controller was created. It
    ''' decides whether checking is restarted on exit and whether the status bar is cleared or set
    ''' when focus moves.
    ''' </summary>
    Private m_AllowCheckingFuntionErrorsInCell As Boolean

    Public Declare Function InvalidateRect Lib "User32" (ByVal hWnd As IntPtr, ByVal lpRect As IntPtr, ByVal bErase As Boolean) As Boolean

#Region "Shared Method - Public"

    ''' <summary>
    ''' Clears the session (temporary settings)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ResetSessionSettings()
        ' Setting the shared layouts to Nothing makes the next constructor call rebuild all four
        ' tables from their defaults.
        s_InputTableSettings = Nothing
        s_OutputTableSettings = Nothing
        s_StatisticFunctionTableSettings = Nothing
        s_CorrelationTableSettings = Nothing
    End Sub

    ''' <summary>
    ''' Displays the dialog
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub Display()
        ' The form is disposed when the Using block ends, after the modal dialog has closed, and
        ' DisplayDialog restores the Excel state in its own Finally block before that.
        Using l_Form As New ModelListDialog(g_Context)
            Dim l_Controller As New ModelListDialogController(l_Form)
            l_Controller.DisplayDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Generates the function swap report without displaying the dialog
    ''' </summary>
    ''' <param name="p_Report"></param>
    ''' <param name="p_ReportTypes"></param>
    ''' <param name="p_Workbook"></param>
    ''' <remarks></remarks>
    Public Shared Sub GenerateSwapReport(p_Report As Report, p_ReportTypes As IEnumerable(Of FunctionSwapReportType), p_Workbook As String)
        Try
            Using l_Form As New ModelListDialog(g_Context)
                ' The object initializer sets the report flag before any event can fire, so the
                ' view's focus events during generation never change the Excel selection.
                Dim l_Controller As New ModelListDialogController(l_Form) With {.m_ReportInProgress = True}
                Try
                    ' With all three arguments False, a model scan runs here only when none exists
                    ' yet, in which case UpdateDialog performs a completeness scan.
                    l_Controller.UpdateDialog(False, False, False)
                    l_Controller.m_View.GenerateSwapReport(p_Report, p_ReportTypes, p_Workbook)
                    l_Controller.Close(DialogResult.Ignore)
                Finally
                    ' The constructor has already stopped error checking, and DisplayDialog is
                    ' never called on this path, so checking is restarted here. It sits in a
                    ' Finally block so that it also happens when report generation throws.
                    If (l_Controller.m_AllowCheckingFuntionErrorsInCell) Then
                        g_ExcelInterface.StartCheckingFunctionErrorsInCell()
                    End If
                End Try
            End Using
        Catch ex As Exception
            ' Any failure, including one raised while constructing the form or controller, is
            ' reported to the user with the common "unable to generate report" text and is not
            ' rethrown.
            g_Context.DisplayAppException(ex, g_Context.CommonString(CommonString.UnableToGenerateReport))
        End Try
    End Sub

#End Region

#Region "Constructor - Public"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="p_Form"></param>
    ''' <remarks></remarks>
    Public Sub New(p_Form As ModelListDialog)
        MyBase.New(p_Form)
        ' Assigning the WithEvents field connects every Handles m_View.* method below to this view
        ' instance.
        m_View = p_Form

        ' Error checking is stopped for the whole life of the dialog. Whoever creates the
        ' controller must make sure it is restarted; DisplayDialog and GenerateSwapReport do this
        ' from their Finally blocks.
        m_AllowCheckingFuntionErrorsInCell = g_ExcelInterface.AllowCheckingFuntionErrorsInCell
        If (m_AllowCheckingFuntionErrorsInCell) Then
            g_ExcelInterface.StopCheckingFunctionErrorsInCell()
        End If

        Dim l_Fields As RiskFieldInfoCollection
        ' The output layout must be built before the input layout, because the input columns are
        ' copied from s_OutputTableSettings.TableFields. If this block ran later, that loop would
        ' read a Nothing reference.
        If s_OutputTableSettings Is Nothing Then
            l_Fields = GetCommonFields("Outputs", Me.Localizer.ControlText("DXGridOutputs", "Report"))
            s_OutputTableSettings = New TableSettings(g_Context, l_Fields, MyBase.Form.Name, False)
            s_OutputTableSettings.SaveAsDefaults()
        End If

        If s_InputTableSettings Is Nothing Then
            ' The input table starts with the status column, then takes the common columns from
            ' the output layout, then adds input-only columns such as graph, formula, lock and the
            ' statistics columns.
            l_Fields = New RiskFieldInfoCollection("Inputs", Me.Localizer.ControlText("DXGridInputs", "Report"))

            With l_Fields
                .Add(New RiskFieldInfoStatus(g_Context))

                ' Name and Function are replaced by new field objects with AllowMerge set to True,
                ' because the common-field versions have AllowMerge set to False. Every other
                ' common field is added as it stands.
                For Each l_Field As RiskFieldInfo In s_OutputTableSettings.TableFields
                    Select Case l_Field.CommonType
                        Case RiskFieldCommonType.Name
                            l_Fields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Name) With {
                                .AllowMerge = True
                            })
                        Case RiskFieldCommonType.Function
                            l_Fields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Function) With {
                                         .AllowMerge = True
                                })
                        Case Else
                            l_Fields.Add(l_Field)
                    End Select
                Next

                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Graph))
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Formula))
                ' Time series, correlate, multi-way and both percentile columns start hidden; the
                ' user can show them through the table settings dialog.
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.TimeSeries) With {.Visible = False})

                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Lock))
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Collect))
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Correlate) With {.Visible = False})
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.MultiWay) With {.Visible = False})

                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Mean))
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Minimum))
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Maximum))
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.StdDeviation))
                ' The lower and upper percentile captions come from the first and last entries of
                ' the user's percentile preferences. UpdateDialog fills them again later if a
                ' caption is empty.
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.LPercentile) With {.Visible = False,
                                                                                         .Caption = FormatUtil.FormatPercentileLabel(g_Context.Preferences.Percentiles.FirstOrDefault(), False)})
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.UPercentile) With {.Visible = False,
                                                                                         .Caption = FormatUtil.FormatPercentileLabel(g_Context.Preferences.Percentiles.LastOrDefault(), False)})
            End With

            s_InputTableSettings = New TableSettings(g_Context, l_Fields, MyBase.Form.Name, False)
            s_InputTableSettings.SaveAsDefaults()
        End If

        If s_StatisticFunctionTableSettings Is Nothing Then
            ' Statistic functions use the common columns plus function category and formula name.
            ' UpdateDialog shows the category column only when the scan holds statistic functions
            ' of the NonEmbeddedRISK category.
            l_Fields = GetCommonFields("StatisticFunctions", Me.Localizer.ControlText("DXGridStatisticFunctions", "Report"))
            l_Fields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.FunctionCategory))
            l_Fields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.FormulaName))
            s_StatisticFunctionTableSettings = New TableSettings(g_Context, l_Fields, MyBase.Form.Name, False)

            s_StatisticFunctionTableSettings.SaveAsDefaults()
        End If

        If s_CorrelationTableSettings Is Nothing Then
            ' The correlations layout does not use GetCommonFields: it has workbook, worksheet, a
            ' Name column that can be grouped (GroupIndex 3), and a custom CorrelationInstance
            ' column.
            l_Fields = New RiskFieldInfoCollection("Correlations", Me.Localizer.ControlText("DXGridCorrelations", "Report"))
            l_Fields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Workbook))
            l_Fields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Worksheet))

            With l_Fields
                .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Name) With
                    {
                        .AllowMerge = False,
                        .AllowGroup = True,
                        .GroupIndex = 3
                    })

                ' This field is built by hand and not through a RiskFieldCommonType, so its
                ' caption and tooltip are looked up from the DXGridCorrelations localizer entries
                ' using the field's own name.
                Dim CorrelationInstanceField As New RiskFieldInfo("CorrelationInstance", "", -1) With
                    {
                        .Caption = MyBase.Localizer.GridColumnHeader("DXGridCorrelations", .Name),
                        .Note = MyBase.Localizer.GridColumnToolTip("DXGridCorrelations", .Name),
                        .IsFixed = False,
                        .AllowShowHide = False,
                        .AllowSort = True,
                        .Width = 100,
                        .DataType = PalFieldDataType.String,
                        .HeaderHorzAlignment = PalFieldHorzAlignment.Center,
                        .CellHorzAlignment = PalFieldHorzAlignment.Center
                    }
                .Add(CorrelationInstanceField)
            End With

            s_CorrelationTableSettings = New TableSettings(g_Context, l_Fields, MyBase.Form.Name, False)

            s_CorrelationTableSettings.SaveAsDefaults()
        End If

        ' The dialog always opens in Inputs mode. The field collections come from the shared
        ' layouts, so any change the view makes to them lasts for the session.
        With m_View.DialogConfiguration
            .DisplayMode = ModelListDialogDisplayMode.Inputs
            .InputFields = s_InputTableSettings.TableFields
            .OutputFields = s_OutputTableSettings.TableFields
            .StatisticFunctionFields = s_StatisticFunctionTableSettings.TableFields
            .CorrelationFields = s_CorrelationTableSettings.TableFields
            ' The correlation details collection is rebuilt on every construction from the current
            ' input columns and is not kept in a shared setting.
            .CorrelationDetailFields = New RiskFieldInfoCollection("CorrelationDetails", "Inputs")

            'Workbook, category, worksheet and graph fields are not used in correlation details
            With .CorrelationDetailFields
                ' The columns are filtered by name and not by common type. For example, an input
                ' layout of Status, Workbook, Worksheet, Category, Name, ..., Graph, Formula keeps
                ' Status, Name and Formula and drops the other four.
                For Each l_InputField As RiskFieldInfo In s_InputTableSettings.TableFields
                    Select Case l_InputField.Name
                        Case "Workbook", "Category", "Worksheet", "Graph"
                            'do nothing
                        Case Else
                            .Add(l_InputField)
                    End Select
                Next
            End With

            Dim l_DefaultHeadingType As HeadingType
            ' The default heading type is Category when the active workbook is recognised by
            ' SRA.SRAMain.IsSRAWorkbook, and Name otherwise. The same value is used for both the
            ' input category grouping and the output range grouping.
            l_DefaultHeadingType = If(SRA.SRAMain.IsSRAWorkbook(g_ExcelApplication.ActiveWorkbook),
                HeadingType.Category, HeadingType.Name)
            .DefaultInputCategoryType = l_DefaultHeadingType ' must come before DefaultOutputRangeType
            .DefaultOutputRangeType = l_DefaultHeadingType ' must come before any call to UpdateDialog
        End With

        ' The cap is read from the registry under the persistence path with the form name
        ' appended. If the value is missing, MAX_NUM_ITEMS_TO_GROUP_OR_SORT (10,000) is used.
        Dim l_RegistryPath As String = String.Format("{0}\{1}", g_Context.SettingDefaults.RegistryPersistencePath(False),
                MyBase.Form.Name)
        m_MaxNumItemsToGroupOrSort = RegistryUtil.ReadValue(Of Integer)(l_RegistryPath,
                "MaxNumItemsToGroupOrSort", MAX_NUM_ITEMS_TO_GROUP_OR_SORT)

    End Sub

#End Region

#Region "Methods - Public"


#End Region

#Region "Methods - Private"

    ''' <summary>
    ''' Wrapper function that calls ModelListDialogController.Display(), but accommodates some
    ''' unique scenarios - which typically revolves around Excel application state.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisplayDialog()

        ' Initialised to Nothing so that the Finally block can tell whether SetInterfaceState had
        ' succeeded before an exception occurred.
        Dim l_InterfaceState As InterfaceState = Nothing
        Dim l_IsProtected As Boolean

        Try
            ' The Excel interface state is changed for the life of the dialog and restored in
            ' Finally. ClearStatusBarOnRestore makes the restore also clear any error message that
            ' FocusInputChanged wrote to the status bar.
            l_InterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, "", False, False, False, True, False, False)
            l_InterfaceState.ClearStatusBarOnRestore = True
            g_ExcelInterface.StopBrowsingResults()

            g_Context.Telemetry.RecordEvent_ModelList_Display()

            ' The first refresh forces a full model scan and resets the status column, so the
            ' dialog never opens on a stale scan.
            Me.UpdateDialog(True, False, True)
            ' l_IsProtected only becomes True when SRA protection was actually removed here. The
            ' Finally block uses it to restore sheet protection, so edits made from the dialog can
            ' write to those sheets.
            If g_SRAMain IsNot Nothing Then
                l_IsProtected = g_SRAMain.UnprotectAllSRAModelWS()
            End If
            ' Once the form is first shown, the handler pumps the message queue 100 times so
            ' pending window messages are processed before the user can interact with the dialog.
            AddHandler Form.Shown, Sub(s, e)
                                       For i As Integer = 1 To 100
                                           Application.DoEvents()
                                       Next
                                   End Sub
            ' This call blocks until the modal dialog closes. All editing happens inside it
            ' through the m_View event handlers.
            g_Context.DisplayModalDialog(Me)

        Finally
            ' The cleanup steps are independent of each other and each one is guarded, so a
            ' failure partway through DisplayDialog still restores whatever had been changed.
            If l_InterfaceState IsNot Nothing Then
                l_InterfaceState.Restore(g_ExcelApplication)
            End If
            ' A scan that is not read-only is discarded on close. The next caller then rescans,
            ' and no longer sees the in-place updates made while the dialog was open.
            If (Not g_Context.ModelScan Is Nothing) Then
                If (Not g_Context.ModelScan.IsReadOnly) Then
                    ' Throw away the model scan. 
                    g_Context.ClearModelScan()
                End If
            End If
            If (m_AllowCheckingFuntionErrorsInCell) Then
                g_ExcelInterface.StartCheckingFunctionErrorsInCell()
            End If
            If l_IsProtected Then
                g_Context.ProtectedSheetManager.RestoreSheetProtection()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the view from the model scan. p_PerformModelScan forces a rescan;
    ''' p_PreventCategoryCount skips recomputing whether the category column is shown;
    ''' p_ResetStatusField clears the status column's state. Edit handlers pass ModelScan.IsReadOnly
    ''' as the first argument, so a read-only scan, which was not updated in place, is rebuilt.
    ''' </summary>
    Private Sub UpdateDialog(Optional p_PerformModelScan As Boolean = False,
        Optional p_PreventCategoryCount As Boolean = False,
        Optional p_ResetStatusField As Boolean = False)

        g_Context.DebugLog.WriteText("ModelListDialogController: UpdateDialog", True)
        ' A forced scan runs without the completeness check. When no scan exists at all, a scan
        ' with the completeness flag set is run, so l_ModelScan is never Nothing below.
        If (p_PerformModelScan) Then
            Dim l_CompletenessScan = False
            g_Context.PerformModelScan(True, l_CompletenessScan, False, True)
        ElseIf g_Context.ModelScan Is Nothing Then
            g_Context.PerformModelScan(True, True, False, False)
        End If

        Dim l_ModelScan = g_Context.ModelScan

        With m_View
            With .DialogConfiguration
                'Determine row limit cap
                Dim l_MaxNumItemsPerPal As Integer = 1000000
                Dim l_CorrelationsEnabledState = g_Context.SimulationSettings.CorrelationEnabledState

                ' Update the label.
                ' First, construct its text.
                Dim l_Strings As New List(Of String)()

                ' The header text is made of the localized workbook, worksheet and issue counts,
                ' each added only when the scan has that feature turned on, and the parts are
                ' joined with two spaces.
                If l_ModelScan.IsMultiWorkbookEnabled Then
                    l_Strings.Add(Me.Localizer.MiscText("Workbooks", l_ModelScan.NumWorkbooks.ToString("N0")))

                End If

                If l_ModelScan.IsMultiWorksheetEnabled Then
                    l_Strings.Add(Me.Localizer.MiscText("Worksheets", l_ModelScan.NumWorksheets.ToString("N0")))
                End If

                If l_ModelScan.ErrorScanningEnabled Then
                    .NumIssues = l_ModelScan.NumInputsWithErrors
                    l_Strings.Add(Me.Localizer.MiscText("Issues", .NumIssues.ToString("N0")))
                Else
                    ' -1 marks that error scanning is off, so the issue count is not known. It is
                    ' kept apart from 0, which means the scan found no issues.
                    .NumIssues = -1
                End If

                .HeaderText = String.Join("  ", l_Strings)

                ' Notes are worked out for every table, not only the visible one, so each tab's
                ' note is already correct when the user switches to it.
                For Each ModeType As ModelListDialogDisplayMode In System.Enum.GetValues(GetType(ModelListDialogDisplayMode))
                    Dim l_Fields As RiskFieldInfoCollection = .GetFieldsByDisplayMode(ModeType)
                    Dim l_Notes As New List(Of String)

                    Dim l_NumAvailableItems As Integer = GetNumItems(ModeType, l_ModelScan)
                    Dim l_NumVisibleItems As Integer = Math.Min(l_NumAvailableItems, l_MaxNumItemsPerPal)

                    'Notes for Table
                    If l_NumAvailableItems > l_MaxNumItemsPerPal Then
                        Dim message = palTable.Message(g_Context, palTableMessage.cMaxNumItemsExceeded, l_MaxNumItemsPerPal.ToString("N0"))
                        l_Notes.Add(message)
                    End If
                    If l_NumVisibleItems > m_MaxNumItemsToGroupOrSort Then
                        l_Notes.Add(palTable.Message(g_Context, palTableMessage.cGroupingNotAvailable))
                    End If

                    'Notes for Correlations
                    If (ModeType = ModelListDialogDisplayMode.Inputs Or ModeType = ModelListDialogDisplayMode.Correlations) AndAlso
                            l_CorrelationsEnabledState = Main.CorrelationEnabledState.AllCorrelationsDisabled AndAlso
                            l_ModelScan.HasCorrelations() Then
                        l_Notes.Add(Me.Localizer.MiscText("CorrelationsDisabledNote"))
                    End If

                    ' Notes are joined with line breaks; an empty list clears any note left from
                    ' an earlier refresh.
                    l_Fields.Note = String.Join(Environment.NewLine, l_Notes)
                Next

                ' Everything from here on configures only the active table. Other tables are
                ' configured when DisplayModeChanged makes them active.
                Dim l_CurrentMode = .DisplayMode
                Dim l_CurrentFields = .ActiveFields
                Dim l_NumItems As Integer = GetNumItems(l_CurrentMode, l_ModelScan)
                Dim l_CategoryFieldCaption As String = Nothing
                Dim l_CategoryFieldToolTip As String = Nothing
                Dim l_FunctionToolTip As String = Nothing
                Dim l_GraphToolTip As String = Nothing

                ' NumGridRows uses the same 1,000,000 cap as the notes above, so the grid and the
                ' maximum-exceeded note always agree.
                .NumGridRows = Math.Min(l_NumItems, l_MaxNumItemsPerPal)
                .NumGridColumns = l_CurrentFields.Count
                Select Case l_CurrentMode
                    Case ModelListDialogDisplayMode.Inputs
                        l_CategoryFieldCaption = Me.Localizer.GridColumnHeader("DXGridInputs", "Category")
                        l_CategoryFieldToolTip = Me.Localizer.GridColumnToolTip("DXGridInputs", "Category")
                        l_FunctionToolTip = Me.Localizer.GridColumnToolTip("DXGridInputs", "Function")
                        l_GraphToolTip = Me.Localizer.GridColumnToolTip("DXGridInputs", "Graph")
                    Case ModelListDialogDisplayMode.Outputs
                        l_CategoryFieldCaption = Me.Localizer.GridColumnHeader("DXGridOutputs", "Range")
                        l_CategoryFieldToolTip = Me.Localizer.GridColumnToolTip("DXGridOutputs", "Range")
                        l_FunctionToolTip = Me.Localizer.GridColumnToolTip("DXGridOutputs", "Function")
                        l_GraphToolTip = Me.Localizer.GridColumnToolTip("DXGridOutputs", "Graph")
                    Case ModelListDialogDisplayMode.StatisticFunctions
                        l_CategoryFieldCaption = Me.Localizer.GridColumnHeader("DXGridStatisticFunctions", "Category")
                        l_CategoryFieldToolTip = Me.Localizer.GridColumnToolTip("DXGridStatisticFunctions", "Category")
                        l_FunctionToolTip = Me.Localizer.GridColumnToolTip("DXGridStatisticFunctions", "Function")
                        Dim l_NameField = l_CurrentFields(RiskFieldCommonType.Name)
                        If l_NameField IsNot Nothing Then
                            l_NameField.Note = Me.Localizer.GridColumnToolTip("DXGridStatisticFunctions", "Name")
                        End If
                        ' The function category column is shown only when at least one statistic
                        ' function of the NonEmbeddedRISK category exists.
                        Dim l_Field As RiskFieldInfo = l_CurrentFields(RiskFieldCommonType.FunctionCategory)
                        If l_Field IsNot Nothing Then
                            l_Field.Visible = l_ModelScan.NumStatFunctions(StatFunctionCategory.NonEmbeddedRISK) > 0
                        End If
                    Case ModelListDialogDisplayMode.Correlations
                        ' Grouping by name is enabled only when some correlation definition has
                        ' more than one instance; otherwise every group would hold a single row.
                        Dim l_Field As RiskFieldInfo = l_CurrentFields(RiskFieldCommonType.Name)
                        If l_Field IsNot Nothing Then
                            l_Field.GroupEnabled = l_ModelScan.SomeCorrelationsHaveMultipleInstances
                        End If
                        ' In Correlations mode the status column is reset in the input layout,
                        ' because the correlations layout has no status column of its own.
                        l_Field = .InputFields(RiskFieldCommonType.Status)
                        If l_Field IsNot Nothing Then
                            If p_ResetStatusField Then
                                DirectCast(l_Field, RiskFieldInfoStatus).Reset()
                            End If
                        End If
                End Select

                ' Category counting is skipped for large tables. For example, 12,000 rows with the
                ' default cap of 10,000 leaves the category column's visibility and grouping as
                ' they were.
                Dim l_ShouldCountCategory = .NumGridRows <= m_MaxNumItemsToGroupOrSort
                Dim l_CategoryField = l_CurrentFields(RiskFieldCommonType.Category)
                If l_CategoryField IsNot Nothing Then
                    With l_CategoryField
                        .Caption = l_CategoryFieldCaption
                        .Note = l_CategoryFieldToolTip
                        ' When counting is allowed, the category column is shown and can be
                        ' grouped only if the scan has category names (inputs) or range names
                        ' (outputs) for the chosen heading type. Statistic functions always show
                        ' it. In Correlations mode l_ShouldEnable stays False, which hides the
                        ' column.
                        If l_ShouldCountCategory And Not p_PreventCategoryCount Then
                            Dim l_ShouldEnable As Boolean
                            Select Case l_CurrentMode
                                Case ModelListDialogDisplayMode.Inputs
                                    l_ShouldEnable = l_ModelScan.HasInputCategoryNames(m_View.DialogConfiguration.DefaultInputCategoryType)
                                Case ModelListDialogDisplayMode.Outputs
                                    l_ShouldEnable = l_ModelScan.HasOutputRangeNames(m_View.DialogConfiguration.DefaultOutputRangeType)
                                Case ModelListDialogDisplayMode.StatisticFunctions
                                    l_ShouldEnable = True
                            End Select
                            .AllowGroup = l_ShouldEnable
                            .Visible = l_ShouldEnable
                        End If
                    End With
                End If

                ' Grouping and sorting are turned off for the whole table when it is empty or
                ' larger than the cap, even if some columns are set up for them.
                Dim l_SomeItemsExist = .NumGridRows > 0 And l_ShouldCountCategory

                ' Grouping and sorting are enabled only when the collection also has at least one
                ' group field or sort field, as well as rows to work on.
                l_CurrentFields.AllowGroup = l_SomeItemsExist AndAlso
                    l_CurrentFields.GroupFields.Count > 0
                l_CurrentFields.AllowSort = l_SomeItemsExist AndAlso
                    l_CurrentFields.SortFields.Count > 0
                'Set Note on Function field
                Dim l_FunctionField = l_CurrentFields(RiskFieldCommonType.Function)
                If l_FunctionField IsNot Nothing Then
                    l_FunctionField.Note = l_FunctionToolTip
                End If
                Dim l_GraphField = l_CurrentFields(RiskFieldCommonType.Graph)
                If l_GraphField IsNot Nothing Then
                    l_GraphField.Note = l_GraphToolTip
                End If

                'Set Caption for Default Percentiles 
                Dim l_Field1 = l_CurrentFields(RiskFieldCommonType.LPercentile)
                If l_Field1 IsNot Nothing Then
                    If String.IsNullOrEmpty(l_Field1.Caption) Then
                        Dim l_Percentile = g_Context.Preferences.Percentiles.FirstOrDefault()
                        l_Field1.Caption = FormatUtil.FormatPercentileLabel(l_Percentile, False)
                    End If
                End If

                Dim l_Field2 = l_CurrentFields(RiskFieldCommonType.UPercentile)
                If l_Field2 IsNot Nothing Then
                    If String.IsNullOrEmpty(l_Field2.Caption) Then
                        Dim l_Percentile = g_Context.Preferences.Percentiles.LastOrDefault()
                        l_Field2.Caption = FormatUtil.FormatPercentileLabel(l_Percentile, False)
                    End If
                End If

                ' Status fields are reset only when the caller asks for it: opening the dialog,
                ' changing display mode and toggling the issues view all ask for it.
                Dim l_StatusField = l_CurrentFields(RiskFieldCommonType.Status)
                If l_StatusField IsNot Nothing Then
                    If p_ResetStatusField Then
                        DirectCast(l_StatusField, RiskFieldInfoStatus).Reset()
                    End If
                End If

                ' The workbook column is added or removed to match the scan: it is removed when
                ' the scan is not multi-workbook and added at position 0 when it is multi-workbook
                ' and missing.
                Dim l_Workbook = l_CurrentFields(RiskFieldCommonType.Workbook)
                If l_Workbook IsNot Nothing Then
                    If Not l_ModelScan.IsMultiWorkbookEnabled Then
                        l_CurrentFields.Remove(l_Workbook)
                    End If
                Else
                    If l_ModelScan.IsMultiWorkbookEnabled Then
                        l_Workbook = New RiskFieldInfo(g_Context, RiskFieldCommonType.Workbook)
                        l_CurrentFields.Insert(0, l_Workbook)
                    End If
                End If

                ' A missing worksheet column is added at position 1, which places it right after
                ' the workbook column when that column is present.
                Dim l_Worksheet = l_CurrentFields(RiskFieldCommonType.Worksheet)
                If l_Worksheet IsNot Nothing Then
                    If Not l_ModelScan.IsMultiWorksheetEnabled Then
                        l_CurrentFields.Remove(l_Worksheet)
                    End If
                Else
                    If l_ModelScan.IsMultiWorksheetEnabled Then
                        l_Worksheet = New RiskFieldInfo(g_Context, RiskFieldCommonType.Worksheet)
                        l_CurrentFields.Insert(1, l_Worksheet)
                    End If
                End If
            End With

            ' UpdateDialogState applies all the configuration set above to the view, so it must
            ' run after every field change.
            .UpdateDialogState()

        End With

        g_Context.DebugLog.WriteCloseIndent()
    End Sub

    ''' <summary>
    ''' Returns the common headings for output, input, and statistical function fields
    ''' </summary>
    ''' <param name="p_Name"></param>
    ''' <param name="p_Caption"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCommonFields(ByVal p_Name As String, ByVal p_Caption As String) As RiskFieldInfoCollection
        ' Builds the columns shared by the output and statistic-function tables and copied into
        ' the input table: workbook, worksheet, category, name, range name and function. Name and
        ' Function have merging turned off here; the input table replaces them with mergeable
        ' versions.
        Dim l_Fields As New RiskFieldInfoCollection(p_Name, p_Caption)

        l_Fields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Workbook))
        l_Fields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Worksheet))
        l_Fields.Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Category))

        With l_Fields
            .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Name) With
                {
                .AllowMerge = False
                })

            .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.RangeName))
            .Add(New RiskFieldInfo(g_Context, RiskFieldCommonType.Function) With
                {
                .AllowMerge = False
                })
        End With

        Return l_Fields
    End Function

    ''' <summary>
    ''' Shows total number of items based on mode
    ''' </summary>
    ''' <param name="p_DisplayMode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNumItems(ByVal p_DisplayMode As ModelListDialogDisplayMode, ByVal p_ModelScan As ModelScan) As Integer
        ' Each display mode maps to one count in the scan. Correlations count attachment
        ' instances, not definitions.
        Select Case p_DisplayMode
            Case ModelListDialogDisplayMode.Inputs
                Return p_ModelScan.NumInputs
            Case ModelListDialogDisplayMode.Outputs
                Return p_ModelScan.NumOutputs
            Case ModelListDialogDisplayMode.StatisticFunctions
                Return p_ModelScan.NumStatFunctions
            Case ModelListDialogDisplayMode.Correlations
                Return p_ModelScan.NumCorrelationInstances
            Case Else
                ' Reached only by a ModelListDialogDisplayMode value with no case above, for
                ' example after a new mode is added; UpdateDialog loops over every enum value, so
                ' such a value would fail here.
                Throw New ArgumentOutOfRangeException("DisplayMode")
        End Select
    End Function

    ''' <summary>
    ''' Moves the Excel selection to the range behind the focused row, so the worksheet follows the
    ''' grid.
    ''' </summary>
    Private Sub SelectExcelRange(p_ExcelRange As ExcelRange)
        ' The selection is left alone in Input interface mode, when there is no range, and while a
        ' report is being generated.
        If (Not g_ExcelInterface.UIMode = InterfaceMode.Input) And
                Not (p_ExcelRange Is Nothing) And
                (Not m_ReportInProgress) Then

            Dim _ExcelApplication As Microsoft.Office.Interop.Excel.Application = g_Context.ExcelApplication
            Dim l_ActiveWorkbook As Microsoft.Office.Interop.Excel.Workbook = _ExcelApplication.ActiveWorkbook
            ' The range's workbook is compared with the active workbook by reference, to decide
            ' below whether the selection has to move across workbooks.
            Dim l_ExcelRangeWorkbook As Microsoft.Office.Interop.Excel.Workbook = DirectCast(p_ExcelRange.Worksheet.Parent, Microsoft.Office.Interop.Excel.Workbook)
            ' Clears any input error message that an earlier focus change wrote to the status bar,
            ' before FocusInputChanged may write a new one.
            If (m_AllowCheckingFuntionErrorsInCell) Then
                XLApplication.ClearStatusBar(_ExcelApplication)
            End If
            ' Modify the formula bar so it redraws.
            Dim l_Action = New Action(Sub()
                                          If _ExcelApplication.DisplayFormulaBar AndAlso
                                              XLApplication.VersionBetter(l_ActiveWorkbook) >= XLMajorVersion.Excel2019OrO365 Then
                                              _ExcelApplication.DisplayFormulaBar = False
                                              _ExcelApplication.DisplayFormulaBar = True
                                          End If
                                      End Sub)
            ' On Excel 2013 or later, selecting a range in a workbook other than the active one is
            ' done inside CloseTemporarily. In every other case the selection is made directly.
            If XLApplication.VersionNaive(_ExcelApplication) >= XLMajorVersion.Excel2013 AndAlso
                    l_ActiveWorkbook IsNot l_ExcelRangeWorkbook Then
                CloseTemporarily(
                Sub()
                    XLRange.SetAsSelection(p_ExcelRange)
                    l_Action()
                End Sub)
            Else
                XLRange.SetAsSelection(p_ExcelRange)
                l_Action()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Invokes the edit dialog for inputs
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EditInputs()
        Dim l_ModelInput As ModelInput = Nothing
        ' Assigning Nothing to an Integer gives 0; the real index is assigned only after
        ' validation succeeds.
        Dim l_Index As Integer = Nothing
        Dim l_SelectedIndices = m_View.SelectedInputIndices
        Dim l_ExcelRange As ExcelRange = Nothing

        ' Only the first selected input is edited, even when several rows are selected.
        If ValidateSelection(ModelListDialogDisplayMode.Inputs, l_SelectedIndices, l_ExcelRange) Then
            l_Index = l_SelectedIndices.FirstOrDefault()
            l_ModelInput = g_Context.ModelScan.GetModelInput(l_Index)

            If l_ModelInput IsNot Nothing AndAlso
                    l_ModelInput.Cell IsNot Nothing Then

                Dim l_TotalBadArgs As Integer
                ' The telemetry value is the number of bad arguments for a BadArgs error, 1 for
                ' any other error, and 0 when the input has no errors.
                If l_ModelInput.HasErrors Then
                    If l_ModelInput.GetErrors.ErrType = DistributionErrInfo.ErrorType.BadArgs Then
                        l_TotalBadArgs = l_ModelInput.GetErrors().BadArgsInfo.Length
                    Else
                        l_TotalBadArgs = 1
                    End If
                Else
                    l_TotalBadArgs = 0
                End If
                g_Context.Telemetry.RecordEvent_ModelList_EditInput(l_TotalBadArgs)

                ' The editing dialogs run inside CloseTemporarily. Exceptions are caught inside
                ' the lambda, so a failed edit shows a message and does not stop the model list
                ' dialog.
                CloseTemporarily(
                Sub()
                    Try
                        Dim l_Cell As ExcelRange = l_ModelInput.Cell
                        ' Time series inputs occupy an array formula, so the whole CurrentArray is
                        ' passed to the time series dialog, which may return a different vector.
                        If l_ModelInput.IsTimeSeries Then
                            Dim l_TSRange = l_Cell.CurrentArray
                            Dim l_NewVector As ExcelRange = l_TSRange

                            If DefineTSDialogController.Display(l_Cell, l_NewVector) Then
                                ' A read-only scan cannot be updated cell by cell; in that case
                                ' UpdateDialog below rescans instead.
                                If (Not g_Context.ModelScan.IsReadOnly) Then
                                    Dim l_NumTimePeriods = l_ModelInput.NumTimePeriods
                                    Dim l_FirstInputInTimeSeries = l_ModelInput.FirstInputInTimeSeries
                                    Dim l_RangeUnion = XLRange.Union(l_TSRange, l_NewVector)
                                    Dim l_CellRangesToUpdate As List(Of ExcelRange) = New List(Of ExcelRange)
                                    Dim l_InputIndices As List(Of Integer) = New List(Of Integer)

                                    ' The union of the old and new ranges is updated, so cells
                                    ' that were dropped from the series are also refreshed.
                                    For i As Integer = 0 To l_RangeUnion.Cells.Count - 1
                                        Dim l_CurrentRange = DirectCast(l_RangeUnion.Cells(i + 1), ExcelRange)
                                        ' Cells inside the old period count map to consecutive
                                        ' input indices; any extra cells reuse the first index.
                                        ' For example, with 3 periods, a first index of 10 and 5
                                        ' cells in the union, the indices are 10, 11, 12, 10, 10.
                                        Dim l_InputIndexInCategory As Integer = If(i < l_NumTimePeriods,
                                                                                  l_FirstInputInTimeSeries + i,
                                                                                  l_FirstInputInTimeSeries)

                                        l_CellRangesToUpdate.Add(l_CurrentRange)
                                        l_InputIndices.Add(l_InputIndexInCategory)
                                    Next

                                    g_Context.ModelScan.UpdateModelByCells(l_CellRangesToUpdate, False, True, False, Nothing, l_InputIndices, Nothing)
                                End If
                                ' UpdateDialog is passed IsReadOnly, so a rescan is forced only
                                ' when the in-place update above was skipped.
                                UpdateDialog(g_Context.ModelScan.IsReadOnly)
                            End If
                        Else
                            ' Ordinary inputs are edited in the distribution dialog at the input's
                            ' position within the cell formula; the scan is then updated for that
                            ' single cell using the input index.
                            If DefineDistributionDialogController.Display(l_Cell, l_ModelInput.InputIndexInFormula) Then
                                If (Not g_Context.ModelScan.IsReadOnly) Then
                                    g_Context.ModelScan.UpdateModelByCell(l_Cell, True, True, True, 0,
                                                                         l_Index, 0)
                                End If
                                UpdateDialog(g_Context.ModelScan.IsReadOnly)
                            End If
                        End If
                    Catch ex As Exception
                        g_Context.DisplayAppException(ex, "Unable to edit input.")
                    End Try
                End Sub)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Invokes the edit dialog for outputs
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EditOutputs()
        Dim l_ModelOutput As ModelOutput = Nothing
        Dim l_Index As Integer = Nothing
        Dim l_SelectedIndices = m_View.SelectedOutputIndices
        Dim l_ExcelRange As ExcelRange = Nothing

        If ValidateSelection(ModelListDialogDisplayMode.Outputs, l_SelectedIndices, l_ExcelRange) Then
            l_Index = l_SelectedIndices.FirstOrDefault()
            l_ModelOutput = g_Context.ModelScan.GetModelOutput(l_Index)

            If l_ModelOutput IsNot Nothing AndAlso
                    l_ModelOutput.Cell IsNot Nothing Then

                Dim l_Cell As ExcelRange = l_ModelOutput.Cell
                CloseTemporarily(
                Sub()
                    Try
                        Dim l_Result As AddOutputSimpleDialogController.AddSingleOutputDialogResult
                        ' Both OK and ShowAdvancedOptions count as an accepted edit, so the scan
                        ' is updated and the dialog refreshed in either case.
                        l_Result = AddOutputSimpleDialogController.Display(l_ModelOutput.ConstructDefinition, True)
                        If (l_Result = AddOutputSimpleDialogController.AddSingleOutputDialogResult.OK) Or
                            (l_Result = AddOutputSimpleDialogController.AddSingleOutputDialogResult.ShowAdvancedOptions) Then
                            If (Not g_Context.ModelScan.IsReadOnly) Then
                                ' The output index is passed in the output slot; the input and
                                ' statistic slots are 0.
                                g_Context.ModelScan.UpdateModelByCell(l_Cell, True, False, False, l_Index, 0, 0)
                            End If
                            UpdateDialog(g_Context.ModelScan.IsReadOnly)
                        End If
                    Catch ex As Exception
                        g_Context.DisplayAppException(ex, "Unable to edit output.")
                    End Try
                End Sub)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Invokes the edit dialog for a correlation instance
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EditCorrelations()
        Dim l_CorrInstance As CorrelationAttachmentInstance = Nothing
        Dim l_Index As Integer = Nothing
        Dim l_ExcelRange As ExcelRange = Nothing

        ' A correlation can be reached from either table: from Inputs through the selected input's
        ' correlation range, or from Correlations through the selected instance row. Any other
        ' mode does nothing.
        Select Case m_View.DialogConfiguration.DisplayMode
            Case ModelListDialogDisplayMode.Inputs
                Dim l_SelectedInputIndices = m_View.SelectedInputIndices
                If ValidateSelection(ModelListDialogDisplayMode.Inputs, l_SelectedInputIndices, l_ExcelRange) Then
                    Dim l_InputFuncIndex As Integer = l_SelectedInputIndices.FirstOrDefault()
                    Dim l_ModelInput As ModelInput = g_Context.ModelScan.GetModelInput(l_InputFuncIndex)

                    ' An input that is not correlated has no correlation range, so the edit stops
                    ' silently without a message.
                    If l_ModelInput Is Nothing OrElse
                        l_ModelInput.GetCorrelationRange() Is Nothing Then Exit Sub

                    l_Index = g_Context.ModelScan.GetModelCorrelationInstanceIndexByModelInput(l_ModelInput)
                Else
                    Exit Sub
                End If

            Case ModelListDialogDisplayMode.Correlations
                Dim l_SelectedIndices = m_View.SelectedCorrInstanceIndices
                If ValidateSelection(ModelListDialogDisplayMode.Correlations, l_SelectedIndices, l_ExcelRange) Then
                    l_Index = l_SelectedIndices.FirstOrDefault()
                Else
                    Exit Sub
                End If

            Case Else
                Exit Sub
        End Select

        ' We now have the index of the correlation instance
        UpdateDialog(True, True)
        ' The scan is refreshed before the instance is looked up, with category counting skipped
        ' to keep the refresh cheap.
        l_CorrInstance = g_Context.ModelScan.GetModelCorrelationInstance(l_Index)

        If (l_CorrInstance IsNot Nothing) Then
            CloseTemporarily(
            Sub()
                Try
                    ' The instance's parent collection and that collection's parent definition are
                    ' what the copula dialog edits; l_Index2 is the instance's position within
                    ' that collection.
                    Dim l_ParentCollection = l_CorrInstance.Parent
                    Dim l_ParentDefinition = l_ParentCollection.Parent
                    Dim l_Index2 = l_ParentCollection.IndexOf(l_CorrInstance)
                    Dim l_NewCorrelationSet As CorrelationDefinition = Nothing

                    ' OK replaces the definition with the returned set and RemoveExistingCopula
                    ' replaces it with Nothing. Any other result leaves the model unchanged. The
                    ' dialog is refreshed only when UpdateModelCorrelations reports a change.
                    Select Case DefineCopulaDialogController.Display(l_ParentDefinition,
                        l_ParentDefinition.TypeOfCorrelatedFunctions, l_Index2, l_NewCorrelationSet)
                        Case DefineCopulaDialogController.DefineCopulaDialogResult.OK
                            If (g_Context.ModelScan.UpdateModelCorrelations(l_NewCorrelationSet,
                                l_ParentDefinition)) Then
                                UpdateDialog(g_Context.ModelScan.IsReadOnly, True)
                            End If

                        Case DefineCopulaDialogController.DefineCopulaDialogResult.RemoveExistingCopula
                            If (g_Context.ModelScan.UpdateModelCorrelations(Nothing, l_ParentDefinition)) Then
                                UpdateDialog(g_Context.ModelScan.IsReadOnly, True)
                            End If

                    End Select

                Catch ex As Exception
                    g_Context.DisplayAppException(ex, "Unable to edit correlations.")
                End Try
            End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Invokes the edit dialog for statistic functions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EditStatisticFuntions()
        Dim l_ModelStatFunction As ModelStatFunction = Nothing
        Dim l_Index As Integer = Nothing
        Dim l_SelectedIndices = m_View.SelectedStatFunctionIndices
        Dim l_ExcelRange As ExcelRange = Nothing

        If ValidateSelection(ModelListDialogDisplayMode.StatisticFunctions, l_SelectedIndices, l_ExcelRange) Then
            l_Index = l_SelectedIndices.FirstOrDefault()
            l_ModelStatFunction = g_Context.ModelScan.GetModelStatFunction(l_Index)

            If l_ModelStatFunction IsNot Nothing AndAlso
                    l_ModelStatFunction.Cell IsNot Nothing Then

                Dim l_Cell As ExcelRange = l_ModelStatFunction.Cell
                ' The formula bar state is captured before the edit because the wizard step hides
                ' the bar. The Finally block puts back this original state.
                Dim l_DisplayFormulaBar As Boolean = g_ExcelApplication.DisplayFormulaBar

                CloseTemporarily(
                Sub()
                    ' l_LocalFormula holds the cell's original formula while the cell temporarily
                    ' contains only the function. A value that is not Nothing tells the Catch
                    ' block that the original must be written back.
                    Dim l_LocalFormula As String = Nothing
                    Try
                        l_Cell.Activate()
                        Dim l_SimpleFunction As String = l_ModelStatFunction.LocalFunction
                        l_LocalFormula = XLRange.GetFormulaXLocal(g_Context, l_Cell)

                        ' The formula's first character (for example "=") is put in front of the
                        ' bare function, so that the cell holds only that function while the
                        ' wizard is open.
                        Dim l_LeadingChar As Char = l_LocalFormula.FirstOrDefault()
                        XLRange.SetFormulaXLocal(g_Context, l_Cell, StringUtil.AddLeadingString(l_SimpleFunction,
                            l_LeadingChar))
                        g_ExcelApplication.DisplayFormulaBar = False
                        ' FunctionWizard returns a Boolean True only when the user accepts; any
                        ' other result, or an unchanged or invalid function, leads to the Else
                        ' branch, which restores the original formula.
                        Dim l_Result As Object = l_Cell.FunctionWizard()

                        Dim l_FxResult As String = StringUtil.RemoveLeadingString(
                            XLRange.GetFormulaXLocal(g_Context, l_Cell), l_LeadingChar)

                        ' The comparison ignores case, so an edit that only changes letter case
                        ' counts as no change.
                        If (l_Result.GetType() Is GetType(Boolean)) AndAlso
                                DirectCast(l_Result, Boolean) AndAlso
                                Not l_SimpleFunction.Equals(l_FxResult, StringComparison.OrdinalIgnoreCase) AndAlso
                                ValidateFormula(l_FxResult) Then

                            ' The accepted function text is put back into the original full
                            ' formula through the statistic function's FormulaSegment, so the rest
                            ' of the formula is kept.
                            Dim l_NewLocalFormula As String = l_ModelStatFunction.FormulaSegment.ReplaceText(
                                l_LocalFormula, l_FxResult)

                            XLRange.SetFormulaXLocal(g_Context, l_Cell, l_NewLocalFormula)
                            ' Clearing the saved formula here means that an exception raised while
                            ' updating the scan does not overwrite the accepted edit with the old
                            ' formula.
                            l_LocalFormula = Nothing
                            If (Not g_Context.ModelScan.IsReadOnly) Then
                                g_Context.ModelScan.UpdateModelByCell(l_Cell, False, False, True, 0, 0, l_Index)
                            End If
                            UpdateDialog(g_Context.ModelScan.IsReadOnly)
                        Else
                            XLRange.SetFormulaXLocal(g_Context, l_Cell, l_LocalFormula)
                        End If

                    Catch ex As Exception
                        ' If the exception happened while the cell held only the bare function,
                        ' the original formula is written back before the error is shown.
                        If l_LocalFormula IsNot Nothing Then
                            XLRange.SetFormulaXLocal(g_Context, l_Cell, l_LocalFormula)
                        End If
                        g_Context.DisplayAppException(ex, "Unable to edit statistic function.")

                    Finally
                        If g_ExcelApplication.DisplayFormulaBar <> l_DisplayFormulaBar Then
                            g_ExcelApplication.DisplayFormulaBar = l_DisplayFormulaBar
                        End If
                    End Try
                End Sub)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks that the selection is not empty and that the first selected item's range can be
    ''' edited. On failure it shows the message on the form and returns False, and never throws. The
    ''' range is returned through p_SelectionRange only on success.
    ''' </summary>
    Private Function ValidateSelection(p_DisplayMode As ModelListDialogDisplayMode, p_SelectedIndices As IEnumerable(Of Integer), Optional ByRef p_SelectionRange As Microsoft.Office.Interop.Excel.Range = Nothing) As Boolean

        Try
            Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range
            Dim l_ShouldFlagCellAsEditable As Boolean
            Select Case p_DisplayMode
                Case ModelListDialogDisplayMode.Inputs
                    ' An empty or Nothing selection raises a localized exception; the Catch block
                    ' below turns it into a form error message.
                    If (p_SelectedIndices Is Nothing OrElse p_SelectedIndices.Count = 0) Then
                        Throw New InvalidOperationException(Me.Localizer.Message("SelectInputsFirst"))
                    End If
                    Dim l_InputIndex = p_SelectedIndices.FirstOrDefault()
                    Dim l_ModelInput As ModelInput = g_Context.ModelScan.GetModelInput(l_InputIndex)

                    ' Only the first selected index is checked, so a multi-row action validates
                    ' one row and applies to all of them.
                    l_ExcelRange = l_ModelInput.Cell
                    ' Time series inputs are array formulas, so they get the protection check and
                    ' not the single-cell editability check.
                    l_ShouldFlagCellAsEditable = Not l_ModelInput.IsTimeSeries

                Case ModelListDialogDisplayMode.Outputs
                    If (p_SelectedIndices Is Nothing OrElse p_SelectedIndices.Count = 0) Then
                        Throw New InvalidOperationException(Me.Localizer.Message("SelectOutputsFirst"))
                    End If
                    Dim l_OutputIndex = p_SelectedIndices.FirstOrDefault()
                    Dim l_ModelOutput As ModelOutput = g_Context.ModelScan.GetModelOutput(l_OutputIndex)

                    l_ExcelRange = l_ModelOutput.Cell
                    l_ShouldFlagCellAsEditable = True

                Case ModelListDialogDisplayMode.Correlations
                    If (p_SelectedIndices Is Nothing OrElse p_SelectedIndices.Count = 0) Then
                        Throw New InvalidOperationException(Me.Localizer.Message("SelectCorrelationsFirst"))
                    End If
                    Dim l_CorrInstanceIndex = p_SelectedIndices.FirstOrDefault()
                    Dim l_CorrInstance As CorrelationAttachmentInstance = g_Context.ModelScan.GetModelCorrelationInstance(l_CorrInstanceIndex)

                    ' For correlations, the range checked is that of the definition that owns the
                    ' instance, and only its protection is checked.
                    l_ExcelRange = l_CorrInstance.Parent.Parent.ExcelRange
                    l_ShouldFlagCellAsEditable = False

                Case ModelListDialogDisplayMode.StatisticFunctions
                    If (p_SelectedIndices Is Nothing OrElse p_SelectedIndices.Count = 0) Then
                        Throw New InvalidOperationException(Me.Localizer.Message("SelectStatisticFunctionsFirst"))
                    End If
                    Dim l_StatFunctionIndex = p_SelectedIndices.FirstOrDefault()
                    Dim l_ModelStatFunction As ModelStatFunction = g_Context.ModelScan.GetModelStatFunction(l_StatFunctionIndex)

                    l_ExcelRange = l_ModelStatFunction.Cell
                    l_ShouldFlagCellAsEditable = True

                Case Else
                    Return False
            End Select

            ' A row with no range passes validation without any check.
            If l_ExcelRange IsNot Nothing Then
                If l_ShouldFlagCellAsEditable Then
                    XLRange.CheckSingleCellFormulaIsEditable(g_Context, l_ExcelRange, True)
                Else
                    XLRange.CheckFormulaIsProtected(g_Context, l_ExcelRange)
                End If
            End If
            p_SelectionRange = l_ExcelRange

            Return True

        Catch ex As Exception
            ' Every exception here, including a Nothing item from the scan or a failed editability
            ' check, becomes a form error with the exception's message.
            g_Context.DisplayFormError(Me.Form, ex.Message)

            Return False
        End Try
    End Function

#End Region

#Region "Methods - IModelListDialog Interface Methods"

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below bind to the view's events; the
    ''' constructor's assignment turns them on.
    ''' </summary>
    Private WithEvents m_View As IModelListDialog

    ''' <summary>
    ''' Parsing is the only test: the parsed formula is disposed at once. The function returns True
    ''' on success and throws on failure; it never returns False.
    ''' </summary>
    Private Function ValidateFormula(p_LocalFormula As String) As Boolean
        Try
            Using l_Formula = New ParsedExcelFormula(g_Context.NativeContext, True, p_LocalFormula)

            End Using
        Catch
            ' The parser's own error is replaced by the common "unsupported localization" message,
            ' which the callers' Catch blocks then show.
            Throw New Exception(g_Context.CommonString(CommonString.UnsupportedLocalization))
        End Try
        Return True
    End Function

    Private Sub DisplayModeChanged(p_DisplayMode As ModelListDialogDisplayMode) _
        Handles m_View.DisplayModeChanged

        ' Only a real change triggers a refresh, which resets the status column.
        ' GenerateReportRequested depends on this to move through the modes.
        If m_View.DialogConfiguration.DisplayMode <> p_DisplayMode Then
            m_View.DialogConfiguration.DisplayMode = p_DisplayMode
            Me.UpdateDialog(, , True)
        End If
    End Sub

    Private Sub DefaultInputCategoryTypeChanged(p_HeadingType As HeadingType) _
        Handles m_View.DefaultInputCategoryTypeChanged
        ' Changing a heading type refreshes without recounting categories, so the category
        ' column's visibility stays as it was.
        If m_View.DialogConfiguration.DefaultInputCategoryType <> p_HeadingType Then
            m_View.DialogConfiguration.DefaultInputCategoryType = p_HeadingType
            UpdateDialog(, True)
        End If
    End Sub

    Private Sub DefaultOutputRangeTypeChanged(p_HeadingType As HeadingType) _
        Handles m_View.DefaultOutputRangeTypeChanged
        If m_View.DialogConfiguration.DefaultOutputRangeType <> p_HeadingType Then
            m_View.DialogConfiguration.DefaultOutputRangeType = p_HeadingType
            UpdateDialog(, True)
        End If
    End Sub

    Private Sub DisplayTableSettingsDialog() _
        Handles m_View.DisplayTableSettingsDialog
        ' The settings dialog edits the active table's field collection directly, with the True
        ' flag, unlike the session defaults built in the constructor.
        Dim l_TableSettings As New TableSettings(g_Context, m_View.DialogConfiguration.ActiveFields,
                MyBase.Form.Name, True) With {.Help = HelpContext.ModelWindowTableSettingsDialog}
        If TableSettingsDialogController.Display(l_TableSettings, MyBase.Form) Then
            Me.UpdateDialog(, True)
        End If
    End Sub

    Public Sub FocusInputChanged(ByVal p_Index As Integer) _
        Handles m_View.FocusInputChanged
        ' Focus events come with scan indices. A row with no matching scan item does nothing.
        Dim l_ModelInput As ModelInput = g_Context.ModelScan.GetModelInput(p_Index)

        If l_ModelInput IsNot Nothing Then

            SelectExcelRange(l_ModelInput.Cell)

            ' The input's error message is shown in the Excel status bar only while error checking
            ' was on at startup and the scan has error scanning turned on.
            If (m_AllowCheckingFuntionErrorsInCell) Then
                If g_Context.ModelScan.ErrorScanningEnabled() AndAlso
                        l_ModelInput.HasErrors Then
                    Dim l_ErrorMessage = m_View.GetInputErrorMessage(l_ModelInput, True)
                    XLApplication.SetStatusBar(g_ExcelApplication, l_ErrorMessage)
                End If
            End If

        End If
    End Sub

    Public Sub FocusOutputChanged(ByVal p_Index As Integer) _
        Handles m_View.FocusOutputChanged
        Dim l_ModelOutput As ModelOutput = g_Context.ModelScan.GetModelOutput(p_Index)

        If l_ModelOutput IsNot Nothing Then
            SelectExcelRange(l_ModelOutput.Cell)
        End If
    End Sub

    Public Sub FocusCorrInstanceChanged(p_Index As Integer) _
        Handles m_View.FocusCorrInstanceChanged

        Dim l_CorrInstance As CorrelationAttachmentInstance = g_Context.ModelScan.GetModelCorrelationInstance(p_Index)
        If l_CorrInstance IsNot Nothing Then
            ' A correlation instance selects the expanded range of its definition, not the
            ' ExcelRange used by ValidateSelection.
            SelectExcelRange(l_CorrInstance.Parent.Parent.ExpandedRange)
        End If
    End Sub

    Public Sub FocusStatFunctionChanged(p_Index As Integer) _
        Handles m_View.FocusStatFunctionChanged
        Dim l_ModelStatFunction As ModelStatFunction = g_Context.ModelScan.GetModelStatFunction(p_Index)

        If l_ModelStatFunction IsNot Nothing Then
            SelectExcelRange(l_ModelStatFunction.Cell)
        End If
    End Sub

    Public Sub LockInputsRequested(ByVal p_IsLocking As Boolean) _
        Handles m_View.LockInputsRequested

        Dim l_SelectedInputIndices = m_View.SelectedInputIndices
        Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range = Nothing

        'Lock Selected Function(s)
        If ValidateSelection(ModelListDialogDisplayMode.Inputs, l_SelectedInputIndices, l_ExcelRange) Then
            ' Lock is applied to every selected input, not only the first, with the last argument
            ' True. The refresh rescans only when the scan is read-only and skips category
            ' counting.
            If (g_Context.ModelScan.UpdateFunctions(l_SelectedInputIndices,
                FunctionUpdateType.EditDistributionProperty,
                DistributionProperty.Lock, p_IsLocking, True)) Then
                UpdateDialog(g_Context.ModelScan.IsReadOnly, True)
            End If
        End If
    End Sub


    Public Sub CollectInputsRequested(ByVal p_IsCollecting As Boolean) _
        Handles m_View.CollectInputsRequested

        Dim l_SelectedInputIndices = m_View.SelectedInputIndices
        Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range = Nothing

        'Change Collection setting to selected Function(s)
        If ValidateSelection(ModelListDialogDisplayMode.Inputs, l_SelectedInputIndices, l_ExcelRange) Then
            If (g_Context.ModelScan.UpdateFunctions(l_SelectedInputIndices,
                FunctionUpdateType.EditDistributionProperty,
                DistributionProperty.Collect,
                p_IsCollecting, True)) Then
                UpdateDialog(g_Context.ModelScan.IsReadOnly, True)
            End If
        End If
    End Sub

    Public Sub CorrelateInputsRequested(p_CorrelationMethod As CorrelationMethod) _
        Handles m_View.CorrelateInputsRequested

        Dim l_SelectedInputIndices = m_View.SelectedInputIndices
        Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range = Nothing

        'Correlate Selected Function(s)
        If ValidateSelection(ModelListDialogDisplayMode.Inputs, l_SelectedInputIndices, l_ExcelRange) Then

            Dim l_CellRangesToCorrelate As ExcelRange = Nothing

            ' The cells of all selected inputs are joined into one Excel range so the correlation
            ' command receives the whole selection at once.
            For Each l_InputFuncIndex In l_SelectedInputIndices
                Dim l_ModelInput As ModelInput = g_Context.ModelScan.GetModelInput(l_InputFuncIndex)
                If (l_CellRangesToCorrelate Is Nothing) Then
                    l_CellRangesToCorrelate = l_ModelInput.Cell
                Else
                    l_CellRangesToCorrelate = g_ExcelApplication.Union(l_CellRangesToCorrelate, l_ModelInput.Cell)
                End If
            Next

            CloseTemporarily(
            Sub()
                Try
                    ' After a correlation is added or changed, a full rescan is always forced,
                    ' whatever the read-only state, because correlation instances are derived from
                    ' the scan.
                    If CorrelationCommands.HandleAddOrEditCorrelationCommandForSelectedRange(p_CorrelationMethod,
                        l_CellRangesToCorrelate, TypeOfCorrelatedFunctions.RegularDistribution) Then
                        UpdateDialog(True, True)
                    End If

                Catch ex As Exception
                    g_Context.DisplayAppException(ex, "Unable to edit correlations.")
                End Try
            End Sub)
        End If
    End Sub

    Public Sub UncorrelateInputsRequested() _
        Handles m_View.UncorrelateInputsRequested

        Dim l_SelectedInputIndices = m_View.SelectedInputIndices
        Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range = Nothing

        'Removed Correlation for Selected Input(s)
        If ValidateSelection(ModelListDialogDisplayMode.Inputs, l_SelectedInputIndices, l_ExcelRange) Then
            ' Correlation is removed from every selected input through UpdateFunctions; the
            ' property and value arguments are placeholders for this update type.
            If (g_Context.ModelScan.UpdateFunctions(l_SelectedInputIndices,
                FunctionUpdateType.RemoveCorrelation,
                DistributionProperty.Lock, Nothing, True)) Then
                UpdateDialog(g_Context.ModelScan.IsReadOnly, True)
            End If
        End If
    End Sub

    Public Sub CategorizeInputsRequested() _
        Handles m_View.CategorizeInputsRequested
        Dim l_SelectedInputIndices = m_View.SelectedInputIndices
        Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range = Nothing

        'Categorize Selected Input(s)
        If ValidateSelection(ModelListDialogDisplayMode.Inputs, l_SelectedInputIndices, l_ExcelRange) Then
            Dim l_InputIndex = l_SelectedInputIndices.FirstOrDefault()
            Dim l_ModelInput As ModelInput = g_Context.ModelScan.GetModelInput(l_InputIndex)

            If l_ModelInput IsNot Nothing Then
                CloseTemporarily(
                    Sub()
                        Try
                            Dim l_DefaultHeadingType = m_View.DialogConfiguration.DefaultInputCategoryType
                            Dim l_CellRange As ExcelRange = l_ModelInput.Cell
                            Dim l_IsAuto As Boolean
                            ' The input's Category property argument is read from its function.
                            ' Nothing means no explicit category, which is treated as automatic.
                            Dim l_AutoName As FlexibleValue = FunctionUtilities.ReadPropertyFunctionArgument(g_Context,
                                        l_CellRange, l_ModelInput.LocalFunction, ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Category, 0)

                            l_IsAuto = l_AutoName Is Nothing

                            Dim l_FlexibleValueAutoCategoryName As FlexibleValue = Nothing

                            ' For an automatic category, the dialog is given the name derived from
                            ' the input under the current default heading type; otherwise it is
                            ' given the explicit value.
                            If l_IsAuto Then
                                Dim l_AutoCategoryName = l_ModelInput.Category(l_DefaultHeadingType)
                                l_FlexibleValueAutoCategoryName = New FlexibleValue(g_Context, l_AutoCategoryName)
                            Else
                                l_FlexibleValueAutoCategoryName = l_AutoName
                            End If

                            ' The value passed to the dialog is the one applied to every selected
                            ' input when the user accepts.
                            If InputCategoriesDialogController.Display(l_IsAuto, l_FlexibleValueAutoCategoryName, l_DefaultHeadingType, Nothing) Then
                                If (g_Context.ModelScan.UpdateFunctions(l_SelectedInputIndices,
                                    FunctionUpdateType.EditDistributionProperty,
                                    DistributionProperty.Category,
                                    l_FlexibleValueAutoCategoryName, True)) Then
                                    UpdateDialog(g_Context.ModelScan.IsReadOnly)
                                End If
                            End If

                        Catch ex As Exception
                            g_Context.DisplayAppException(ex, "Unable to edit input category.")
                        End Try
                    End Sub)
            End If
        End If
    End Sub

    Public Sub EditModeEntered(p_DisplayMode As ModelListDialogDisplayMode) _
        Handles m_View.EditModeEntered

        ' Called when the view enters edit mode on a row; each mode goes to its editor, and any
        ' other mode is ignored.
        Select Case p_DisplayMode
            Case ModelListDialogDisplayMode.Inputs
                Me.EditInputs()
            Case ModelListDialogDisplayMode.Outputs
                Me.EditOutputs()
            Case ModelListDialogDisplayMode.Correlations
                Me.EditCorrelations()
            Case ModelListDialogDisplayMode.StatisticFunctions
                Me.EditStatisticFuntions()
            Case Else
                Return
        End Select
    End Sub

    'Edit Function from Common Functions Dialog
    Public Sub EditFunctionRequested(p_DisplayMode As ModelListDialogDisplayMode) _
        Handles m_View.EditFunctionRequested

        Dim l_Prompt As String = Me.Localizer.MiscText("EditFunctionPrompt")
        Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim l_FormulaSegment As TextSegment = Nothing
        Dim l_LocalFunction As String = Nothing
        Dim l_InputIndex As Integer = 0
        Dim l_OutputIndex As Integer = 0
        Dim l_StatIndex As Integer = 0
        Dim l_SelectedIndices As IEnumerable(Of Integer) = Nothing

        Select Case p_DisplayMode
            ' The Correlations tab also edits through the input selection, so its rows are
            ' validated and edited as inputs.
            Case ModelListDialogDisplayMode.Inputs, ModelListDialogDisplayMode.Correlations
                l_SelectedIndices = m_View.SelectedInputIndices
                If ValidateSelection(ModelListDialogDisplayMode.Inputs, l_SelectedIndices, l_ExcelRange) = False Then Exit Sub

                l_InputIndex = l_SelectedIndices.FirstOrDefault()
                Dim l_ModelInput As ModelInput = g_Context.ModelScan.GetModelInput(l_InputIndex)
                If l_ModelInput Is Nothing Then Exit Sub

                Dim l_TotalBadArgs As Integer
                If l_ModelInput.HasErrors Then
                    If l_ModelInput.GetErrors.ErrType = DistributionErrInfo.ErrorType.BadArgs Then
                        l_TotalBadArgs = l_ModelInput.GetErrors().BadArgsInfo.Length
                    Else
                        l_TotalBadArgs = 1
                    End If
                Else
                    l_TotalBadArgs = 0
                End If
                g_Context.Telemetry.RecordEvent_ModelList_EditInput(l_TotalBadArgs)

                l_ExcelRange = l_ModelInput.Cell
                l_LocalFunction = l_ModelInput.LocalFunction
                l_FormulaSegment = l_ModelInput.FormulaSegment

            Case ModelListDialogDisplayMode.Outputs
                l_SelectedIndices = m_View.SelectedOutputIndices
                If ValidateSelection(ModelListDialogDisplayMode.Outputs, l_SelectedIndices, l_ExcelRange) = False Then Exit Sub

                l_OutputIndex = l_SelectedIndices.FirstOrDefault()
                Dim l_ModelOutput As ModelOutput = g_Context.ModelScan.GetModelOutput(l_OutputIndex)
                If l_ModelOutput Is Nothing Then Exit Sub

                l_ExcelRange = l_ModelOutput.Cell
                l_LocalFunction = l_ModelOutput.LocalFunction
                l_FormulaSegment = l_ModelOutput.FormulaSegment

            Case ModelListDialogDisplayMode.StatisticFunctions
                l_SelectedIndices = m_View.SelectedStatFunctionIndices
                If ValidateSelection(ModelListDialogDisplayMode.StatisticFunctions, l_SelectedIndices, l_ExcelRange) = False Then Exit Sub

                l_StatIndex = l_SelectedIndices.FirstOrDefault()
                Dim l_ModelStatFunction As ModelStatFunction = g_Context.ModelScan.GetModelStatFunction(l_StatIndex)
                If l_ModelStatFunction Is Nothing Then Exit Sub

                l_ExcelRange = l_ModelStatFunction.Cell
                l_LocalFunction = l_ModelStatFunction.LocalFunction
                l_FormulaSegment = l_ModelStatFunction.FormulaSegment

        End Select

        CloseTemporarily(
            Sub()
                Try
                    ' Type:=0 asks Excel for a formula. Cancel returns a Boolean, which is handled
                    ' together with a blank entry on the next line.
                    Dim l_Formula As Object = g_ExcelApplication.InputBox(l_Prompt, g_Context.ProductName, l_LocalFunction, Type:=0)

                    If l_Formula.GetType Is GetType(Boolean) OrElse (String.IsNullOrWhiteSpace(l_Formula.ToString())) Then Return

                    Dim l_UserFormula As String = l_Formula.ToString()
                    ' The returned text has its doubled quotes collapsed to single quotes.
                    l_UserFormula = l_UserFormula.Replace("""""", """")
                    ' The first two characters and the last character are removed. For example,
                    ' the 7-character text ="X(1)" becomes X(1) (Substring(2, 4)). Text shorter
                    ' than 3 characters throws, and the Catch below reports it.
                    l_UserFormula = l_UserFormula.Substring(2, l_UserFormula.Length - 3)
                    ' Case is ignored when comparing, so nothing is written when the function text
                    ' is unchanged apart from case.
                    If Not l_LocalFunction.Equals(l_UserFormula, StringComparison.OrdinalIgnoreCase) Then

                        If ValidateFormula(l_UserFormula) Then
                            'replace function here
                            Dim l_LocalFormula As String = XLRange.GetFormulaXLocal(g_Context, l_ExcelRange)
                            Dim l_NewFormula As String = l_FormulaSegment.ReplaceText(l_LocalFormula, l_UserFormula)
                            XLRange.SetFormulaXLocal(g_Context, l_ExcelRange, l_NewFormula)

                            If (Not g_Context.ModelScan.IsReadOnly) Then
                                ' All three indices are passed; the two that belong to other modes
                                ' stay at 0.
                                g_Context.ModelScan.UpdateModelByCell(l_ExcelRange, True, True, True, l_OutputIndex, l_InputIndex, l_StatIndex)
                            End If
                            UpdateDialog(g_Context.ModelScan.IsReadOnly)
                        End If
                    End If
                Catch ex As Exception
                    g_Context.DisplayAppException(ex, "Unable to edit function.")
                End Try
            End Sub)
    End Sub


    Public Sub DeleteRequested(p_DisplayMode As ModelListDialogDisplayMode) _
        Handles m_View.DeleteRequested
        Dim l_IsUpdated As Boolean = False
        Dim l_SelectedIndices As IEnumerable(Of Integer) = Nothing
        Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Try
            Select Case p_DisplayMode
                Case ModelListDialogDisplayMode.Inputs
                    'Change Collection setting to selected Function(s)
                    l_SelectedIndices = m_View.SelectedInputIndices
                    ' Deletion validates only the first selected row but removes every selected
                    ' row that remains after embedded items are filtered out.
                    If Not ValidateSelection(p_DisplayMode, l_SelectedIndices, l_ExcelRange) Then Exit Sub
                    Dim l_IsSRAWorkbook As Boolean
                    ' CheckIfRangeIsInSRAModel is also an event handler. Here it is called
                    ' directly to find whether the first range belongs to an SRA model; the
                    ' negated result becomes the last argument to UpdateFunctions.
                    CheckIfRangeIsInSRAModel(l_ExcelRange, l_IsSRAWorkbook)

                    Dim l_SelectedInputIndicesCleaned As IEnumerable(Of Integer)
                    ' Embedded items are removed from the index list before deletion, so only
                    ' items that can be deleted on their own are passed to RemoveInput.
                    l_SelectedInputIndicesCleaned = g_Context.ModelScan.RemoveEmbeddedItems(l_SelectedIndices, RiskFunctionType.Input)
                    l_IsUpdated = g_Context.ModelScan.UpdateFunctions(l_SelectedInputIndicesCleaned, FunctionUpdateType.RemoveInput, Nothing, Nothing, Not l_IsSRAWorkbook)
                Case ModelListDialogDisplayMode.Outputs
                    l_SelectedIndices = m_View.SelectedOutputIndices
                    If Not ValidateSelection(p_DisplayMode, l_SelectedIndices, l_ExcelRange) Then Exit Sub
                    Dim l_IsSRAWorkbook As Boolean
                    CheckIfRangeIsInSRAModel(l_ExcelRange, l_IsSRAWorkbook)

                    Dim l_SelctdIndicesOutputsCleaned As IEnumerable(Of Integer) = g_Context.ModelScan.RemoveEmbeddedItems(l_SelectedIndices, RiskFunctionType.Output)
                    l_IsUpdated = g_Context.ModelScan.UpdateFunctions(l_SelctdIndicesOutputsCleaned, FunctionUpdateType.RemoveOutput, Nothing, Nothing, Not l_IsSRAWorkbook)
                Case ModelListDialogDisplayMode.StatisticFunctions
                    Dim l_SelectdIndicesFunctions = m_View.SelectedStatFunctionIndices
                    If Not ValidateSelection(p_DisplayMode, l_SelectdIndicesFunctions, l_ExcelRange) Then Exit Sub
                    Dim l_SelectdIndicesFunctionsCleaned As IEnumerable(Of Integer) = g_Context.ModelScan.RemoveEmbeddedItems(l_SelectdIndicesFunctions, RiskFunctionType.Statistic)
                    ' Statistic functions are removed with the last argument always True, without
                    ' the SRA check used for inputs and outputs.
                    l_IsUpdated = g_Context.ModelScan.UpdateFunctions(l_SelectdIndicesFunctionsCleaned, FunctionUpdateType.RemoveStatFunction, Nothing, Nothing, True)
                Case ModelListDialogDisplayMode.Correlations
                    Dim l_SelectedCorrIndices = m_View.SelectedCorrInstanceIndices
                    If Not ValidateSelection(p_DisplayMode, l_SelectedCorrIndices, l_ExcelRange) Then Exit Sub
                    Dim l_CorrInstance As CorrelationAttachmentInstance = g_Context.ModelScan.GetModelCorrelationInstance(l_SelectedCorrIndices.FirstOrDefault())

                    If l_CorrInstance Is Nothing Then Exit Sub

                    Dim l_Corrdefn = l_CorrInstance.Parent.Parent
                    l_IsUpdated = CorrelationCommands.HandleRemoveCorrelationCommand(l_Corrdefn)
                    ' The scan is updated only when the remove command succeeded, so l_IsUpdated
                    ' is True only when both steps succeed.
                    l_IsUpdated = l_IsUpdated AndAlso g_Context.ModelScan.UpdateModelCorrelations(Nothing, l_Corrdefn)
            End Select
            If l_IsUpdated Then
                UpdateDialog(g_Context.ModelScan.IsReadOnly)
            End If
        Catch ex As Exception
            g_Context.DisplayAppException(ex, "Unable to remove.")
        End Try
    End Sub

    Public Sub GenerateReportRequested(p_ReportType As ReportDestinationType) _
        Handles m_View.GenerateReportRequested

        Try
            Dim l_RestrictToActiveTable As Boolean = False

            Dim l_Report As New Report(New DXReportObject())
            With l_Report
                .DevExReport.ReportOutput = p_ReportType
                .DevExReport.ReportName = MyBase.Form.Text

                ' A report sent to Excel asks where to write it and whether to limit it to the
                ' active table; cancelling ends the request. Other destinations ask only the
                ' yes/no question about the active table.
                If .DevExReport.ReportOutput = ReportDestinationType.Excel Then
                    If Not ExcelReportDestinationQueryDialog.QueryUser(g_Context, MyBase.Form, .DevExReport.ColorScheme,
                        .DevExReport.ReportWhichExcelWorkbook, l_RestrictToActiveTable, 4) Then Return
                    g_ExcelInterface.StopBrowsingResults()
                Else
                    l_RestrictToActiveTable = g_Context.DisplayFormYesNoQuery(MyBase.Form, Me.Localizer.Message("ExportActiveTableOnly"))
                End If

                ' Values are exported in place of formulas only when the Editable color scheme is
                ' chosen.
                .DevExReport.ExportAsValue = .DevExReport.ColorScheme = ReportColorScheme.Editable
            End With

            CloseTemporarily(Sub()
                                 ' The flag is set before the mode changes below, so the focus
                                 ' events they fire do not move the Excel selection.
                                 m_ReportInProgress = True

                                 If Not l_RestrictToActiveTable Then
                                     Dim l_Temp As ModelListDialogDisplayMode = m_View.DialogConfiguration.DisplayMode
                                     ' Every other mode is activated once and the original mode is
                                     ' then restored. Through DisplayModeChanged, each table gets
                                     ' a full UpdateDialog before the report reads it, and the
                                     ' user is left on the same tab.
                                     For Each ModeType As ModelListDialogDisplayMode In System.Enum.GetValues(GetType(ModelListDialogDisplayMode))
                                         If ModeType <> l_Temp Then
                                             DisplayModeChanged(ModeType)
                                         End If
                                     Next
                                     DisplayModeChanged(l_Temp)
                                 End If

                                 Try
                                     m_View.GenerateReport(l_Report, l_RestrictToActiveTable)
                                 Catch ex As Exception
                                     g_Context.DisplayAppException(ex)
                                 Finally
                                     ' The flag is cleared in Finally so that a failed report does
                                     ' not keep SelectExcelRange turned off for the rest of the
                                     ' session.
                                     m_ReportInProgress = False
                                 End Try

                             End Sub)

        Catch ex As Exception
            g_Context.DisplayAppException(ex)
        End Try

    End Sub

    Private Sub IssuesViewChanged(p_IssuesViewEnabled As Boolean) _
        Handles m_View.IssuesViewChanged
        ' Toggling the issues view refreshes without recounting categories and resets the status
        ' column; a repeated value does nothing.
        If m_View.IssuesViewEnabled <> p_IssuesViewEnabled Then
            m_View.IssuesViewEnabled = p_IssuesViewEnabled
            UpdateDialog(, True, True)
        End If
    End Sub

    Private Sub CheckIfRangeIsInSRAModel(p_Range As Microsoft.Office.Interop.Excel.Range, ByRef p_Result As Boolean) _
        Handles m_View.CheckIfRangeIsInSRAModel
        ' With no SRA main object present, the result is False and the SRA check is skipped.
        p_Result = g_SRAMain IsNot Nothing AndAlso g_SRAMain.CheckIfRangeIsInSRAModel(p_Range,
                False)
    End Sub

    Public Sub MultiWayInputsRequested(ByVal p_IsMultiWay As Boolean) _
        Handles m_View.MultiWayInputsRequested

        Dim l_SelectedInputIndices = m_View.SelectedInputIndices
        Dim l_ExcelRange As Microsoft.Office.Interop.Excel.Range = Nothing

        'Change MultiWay setting to selected Function(s)
        If ValidateSelection(ModelListDialogDisplayMode.Inputs, l_SelectedInputIndices, l_ExcelRange) Then
            ' The multi-way flag is applied to every selected input, following the same pattern as
            ' lock and collect.
            If (g_Context.ModelScan.UpdateFunctions(l_SelectedInputIndices,
                FunctionUpdateType.EditDistributionProperty,
                DistributionProperty.MultiWay, p_IsMultiWay, True)) Then
                UpdateDialog(g_Context.ModelScan.IsReadOnly, True)
            End If
        End If
    End Sub

#End Region

End Class 'ModelListDialogController
