' Places a Risk worksheet function into the selected cell or range. It writes a starting formula,
' opens Excel's Function Wizard on it, and keeps the edited result only if the user confirms.
' Insert is the entry point: it resolves predefined distribution names, suspends template cell
' updates and the interface, identifies the function's category, and sends it down one of three
' paths. The paths are time-series array formulas over a whole area, property functions merged
' into an existing input or output function, and single-cell formulas built by per-category
' builders. Each path saves the cell's content before the wizard and then restores it or replaces
' it. All of them share the g_Context, g_ExcelApplication and g_SRAMain globals.
Option Explicit On

Imports DT = Galvator.DT
Imports ExcelInterop = Microsoft.Office.Interop.Excel
Imports Galvator.Risk.Main


''' <summary>
''' Commands related to Inserting Distributions, Outputs, Inputs, and other General Commands
''' </summary>
''' <remarks></remarks>
Public Class InsertFunctionCommands
    ''' <summary>
    ''' Looks up a localized message under the key "InsertFunctionCommands_Message_" plus the
    ''' partial key, passing up to four substitution arguments through to ResourceString.
    ''' </summary>
    Private Shared Function GetMessageString(ByVal p_PartialResourceKey As String, Optional ByVal p_SubstitutionArg0 As String = Nothing, Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing, Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
        Return g_Context.ResourceString(DT.Core.LocalizedStringCategory.MessageString, "InsertFunctionCommands_Message_" & p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

    ''' <summary>
    ''' Looks up localized default text for a property function argument, such as a default name or
    ''' units. By default it wraps the text in quotes so it can go straight into a formula as a
    ''' string literal.
    ''' </summary>
    Private Shared Function GetDefaultArgumentTextString(ByVal p_PartialResourceKey As String, Optional ByVal p_IncludeSurroundingQuotes As Boolean = True) As String
        Dim defaultText = g_Context.ResourceString(DT.Core.LocalizedStringCategory.MessageString, "InsertFunctionCommands_DefaultArgumentText_" & p_PartialResourceKey, Nothing, Nothing, Nothing, Nothing)
        If p_IncludeSurroundingQuotes Then defaultText = DT.Core.StringUtil.SurroundInQuotes(defaultText)
        Return defaultText
    End Function

    ''' <summary>
    ''' Inserts the function described in the supplied definition.
    ''' </summary>
    ''' <param name="p_FunctionName">Name of the function, in US-English format</param>
    ''' <returns>True if function was inserted, False otherwise</returns>
    ''' <remarks>
    ''' For previously defined distributions, name should have the form "PredefinedXX", where 
    ''' XX is the index number of the predefined distribution.
    ''' </remarks>
    Public Shared Function Insert(ByVal p_FunctionName As String, Optional ByVal p_Range As ExcelInterop.Range = Nothing) As Boolean
        ' With no explicit range, the current Excel selection is used, so callers from the ribbon
        ' can omit p_Range.
        If p_Range Is Nothing Then p_Range = DT.XLUtil.XLApplication.SelectionRange(g_ExcelApplication)

        Dim predefined As Boolean = False
        ' A name such as "Predefined3" is turned into index 3 of PredefinedDistributions, and that
        ' entry's name replaces the function name. A suffix that is not an integer makes CInt
        ' throw before any interface state is changed.
        If p_FunctionName.StartsWith("Predefined") Then
            p_FunctionName = g_Context.PredefinedDistributions(CInt(DT.Core.StringUtil.RemoveLeadingString(p_FunctionName, "Predefined"))).Name
            predefined = True
        End If

        ' Leaves any results-browsing mode before cells are edited.
        g_ExcelInterface.StopBrowsingResults(False)

        ' The previous PreventTemplateCellUpdates value is kept so the Finally block can put back
        ' exactly what was there, which matters if Insert is reached while updates are already
        ' suspended.
        Dim eventsPreviouslySuspended As Boolean
        If g_SRAMain IsNot Nothing Then
            eventsPreviouslySuspended = g_SRAMain.PreventTemplateCellUpdates
            g_SRAMain.PreventTemplateCellUpdates = True
        End If
        ' The returned state object is the only handle for undoing this interface change, so it
        ' must reach the Finally block even when a helper throws.
        Dim interfaceState = DT.XLUtil.XLApplication.SetInterfaceState(g_ExcelApplication, "", False, False, False, True, False, False)

        Dim success As Boolean = False
        Try
            ' The predefined flag is passed so category identification can treat a predefined
            ' distribution's name as a distribution.
            Dim category = RiskFunctions.IdentifyFunctionMainCategory(g_Context, p_FunctionName, predefined)
            Select Case category
                Case RiskFunctions.Category.None
                    Throw New DT.Core.PalDisplayableException(GetMessageString("UnableToIdentifyFunction"))

                Case RiskFunctions.Category.TimeSeriesAll
                    ' Time-series functions are array formulas, so they get the whole first area
                    ' of a possibly multi-area selection, not a single cell.
                    success = InsertTimeSeriesArrayFormula(p_Range.Areas(1), p_FunctionName)

                Case RiskFunctions.Category.PropertyFunctions
                    ' Property and standard functions only ever act on the top-left cell of the
                    ' range.
                    success = InsertPropertyFunction(DT.XLUtil.XLRange.Cell(p_Range, 1), p_FunctionName)

                Case Else
                    success = InsertStandardFormula(DT.XLUtil.XLRange.Cell(p_Range, 1), category, p_FunctionName)
            End Select

            ' Telemetry is recorded only when the wizard was confirmed, with the "Risk" prefix
            ' removed, so "RiskNormal" is logged as "Normal". A thrown exception, including
            ' OperationCanceledException from the property path, skips it and propagates to the
            ' caller.
            If success Then
                g_Context.Telemetry.RecordEvent_InsertFunction_Add(DT.Core.StringUtil.RemoveLeadingString(p_FunctionName, "Risk"))
            End If
            Insert = success
        Finally
            ' Runs on success, cancel and exception alike, restoring the interface first and then
            ' the template update flag.
            If interfaceState IsNot Nothing Then
                interfaceState.Restore(g_ExcelApplication, False)
                interfaceState = Nothing
            End If
            If g_SRAMain IsNot Nothing Then
                g_SRAMain.PreventTemplateCellUpdates = eventsPreviouslySuspended
            End If
        End Try
    End Function


#Region "Insert Time Series Function"

    ''' <summary>
    ''' Runs the time-series path. It validates the range, possibly widening it to a whole existing
    ''' array, backs up the content, writes the array formula, and shows the Function Wizard. If the
    ''' wizard is cancelled, the backup is written back. On confirm, whatever the wizard left in the
    ''' range stays.
    ''' </summary>
    Private Shared Function InsertTimeSeriesArrayFormula(p_Range As ExcelInterop.Range, p_FunctionName As String) As Boolean
        ' p_Range is passed ByRef, so when validation expands a single cell to its enclosing
        ' array, every later step here works on the expanded range.
        InsertTimeSeriesArrayFormula_ValidateRange(p_Range)
        Dim arrayFormula As String = InsertTimeSeriesArrayFormula_CreateFormulaUS(p_FunctionName)

        Dim hasArray As Boolean
        Dim content As Object = Nothing
        ' The backup must be taken after validation, so it covers the same, possibly expanded,
        ' range that is about to be overwritten.
        InsertTimeSeriesArrayFormula_BackupContent(p_Range, hasArray, content)

        '  entering the formula  as array                  
        DT.XLUtil.Dtools.SetArrayFormulaEnglish(p_Range, arrayFormula)

        ' The wizard edits the active selection, so the range is selected before the dialog opens.
        DT.XLUtil.XLRange.SetAsSelection(p_Range, False)
        Dim status = g_ExcelApplication.Dialogs(ExcelInterop.XlBuiltInDialog.xlDialogFunctionWizard).Show()

        If Not status Then
            InsertTimeSeriesArrayFormula_RestoreContent(p_Range, hasArray, content)
        End If
        InsertTimeSeriesArrayFormula = status
    End Function

    ''' <summary>
    ''' Rejects ranges whose array formulas cannot be replaced, and may replace p_Range with its
    ''' enclosing array.
    ''' </summary>
    Private Shared Sub InsertTimeSeriesArrayFormula_ValidateRange(ByRef p_Range As ExcelInterop.Range)
        ' For a multi-cell range, HasArray is not a Boolean when the cells differ. Any non-Boolean
        ' result is therefore treated as already containing array data, which leads to the
        ' stricter checks below.
        Dim currentIsArray = p_Range.HasArray
        Dim alreadyContainsArrayData = If(TypeOf currentIsArray Is Boolean, CBool(currentIsArray), True)

        DT.XLUtil.XLRange.CheckFormulaIsProtected(g_Context, p_Range)

        Dim sheet As ExcelInterop.Worksheet = p_Range.Worksheet
        ' Only protection that also blocks macros counts here. A sheet protected with
        ' ProtectionMode set, meaning user-interface-only protection, still allows code to edit
        ' it.
        Dim sheetIsProtected As Boolean = sheet.ProtectContents AndAlso Not sheet.ProtectionMode

        'if cells already contain array data, cant replace it
        If alreadyContainsArrayData Then
            ' Replacing an existing array needs edits that a protected sheet refuses, so this
            ' fails early with a readable message.
            If sheetIsProtected Then
                ' Attempt to operate on a protected sheet is illegal
                Throw New DT.Core.PalDisplayableException(GetMessageString("CannotOperateOnArrayFormulas"))
            End If
        End If

        ' If part of an existing array, then if it is in a single cell, expand range to the whole area.
        If alreadyContainsArrayData AndAlso p_Range.Cells.Count = 1 Then
            ' Picking one cell inside an existing array means "replace that array", so the range
            ' becomes the array's full extent and the overlap check below is skipped.
            p_Range = p_Range.CurrentArray
            Return
        End If

        If alreadyContainsArrayData Then
            Dim currentArray As ExcelInterop.Range = Nothing
            ' If reading CurrentArray throws for this range, currentArray stays Nothing, and the
            ' range is then rejected as overlapping.
            Try
                currentArray = p_Range.CurrentArray
            Catch ex As Exception
                ' keep currentArray as Nothing
            End Try

            ' A multi-cell range is accepted over existing array data only if it matches one
            ' existing array exactly. Covering part of an array, or more than one array, is
            ' refused.
            If currentArray Is Nothing OrElse Not DT.XLUtil.XLRange.Equivalent(p_Range, currentArray) Then
                ' attempting to overwrite only part of an existing array
                Throw New DT.Core.PalDisplayableException(GetMessageString("SelectedRangeOverlapsExistingArray"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the US-English array formula text for a time-series function from a TSDefinition with
    ''' no other arguments given. The "Risk" prefix is stripped first because TSDefinition takes the
    ''' bare name.
    ''' </summary>
    Private Shared Function InsertTimeSeriesArrayFormula_CreateFormulaUS(p_FunctionName As String) As String
        p_FunctionName = DT.Core.StringUtil.RemoveLeadingString(p_FunctionName, "Risk")
        Dim fullFormula = New Galvator.Risk.Main.TSDefinition(g_Context, p_FunctionName, Nothing, Nothing, Nothing, Nothing). _
                                ExcelFunction(False, True)
        ' The definition's Excel text is translated from local to US syntax because
        ' SetArrayFormulaEnglish expects English formula text.
        Dim xlfunc As String = g_Context.ExcelLocalization.TranslateFormula(fullFormula, DT.XLUtil.TranslateFormulaMode.LocalToUS)
        Return "=" & xlfunc
    End Function

    ''' <summary>
    ''' Saves either the array formula or the plain formula, and records which one, so the restore
    ''' can use the matching setter. Content is an Object because Formula on a multi-cell range can
    ''' return an array of per-cell formulas.
    ''' </summary>
    Private Shared Sub InsertTimeSeriesArrayFormula_BackupContent(p_Range As ExcelInterop.Range, ByRef p_Array As Boolean, ByRef p_Content As Object)
        If p_Range.HasArray Then
            p_Array = True
            p_Content = p_Range.FormulaArray
        Else
            p_Array = False
            p_Content = p_Range.Formula
        End If
    End Sub

    ''' <summary>
    ''' Undoes the time-series insertion after a cancelled wizard, using the kind of content
    ''' recorded by the backup.
    ''' </summary>
    Private Shared Sub InsertTimeSeriesArrayFormula_RestoreContent(p_Range As ExcelInterop.Range, p_Array As Boolean, p_Content As Object)
        If p_Array Then
            DT.XLUtil.Dtools.SetArrayFormulaEnglish(p_Range, CType(p_Content, String))
        Else
            p_Range.Formula = p_Content
        End If
    End Sub

#End Region


#Region "Insert Standard Function into Cell"

    ''' <summary>
    ''' Runs the single-cell path. A category- or name-specific builder produces the candidate
    ''' formula text, which is written into the cell for the Function Wizard. The wizard's result is
    ''' read back, the prior content is restored, and the result is written again only if the user
    ''' confirmed.
    ''' </summary>
    Private Shared Function InsertStandardFormula(p_Cell As ExcelInterop.Range, p_FunctionCategory As RiskFunctions.Category, p_FunctionName As String) As Boolean
        ' This check runs before any builder, so a locked or uneditable cell is refused before its
        ' content is read.
        DT.XLUtil.XLRange.CheckSingleCellFormulaIsEditable(g_Context, p_Cell, True)

        Dim function_xl As String
        Dim currentEventsState As Boolean

        Select Case p_FunctionCategory
            Case RiskFunctions.Category.DistributionsAll
                function_xl = InsertStandardFormula_Distribution(p_Cell, p_FunctionName)

            Case RiskFunctions.Category.OutputFunctions
                function_xl = InsertStandardFormula_OutputFunction(p_Cell, p_FunctionName)

            Case RiskFunctions.Category.WhatIfAnalysisFunctions
                function_xl = InsertStandardFormula_WhatIfAnalysisFunction(p_Cell, p_FunctionName)

            Case Else

                ' Functions with no category-specific builder are told apart by exact US name. Any
                ' other name gets the generic builder, which appends "Name()".
                Select Case p_FunctionName
                    Case "RiskSimTable"
                        function_xl = InsertStandardFormula_SimTable(p_Cell)

                    Case "RiskMakeInput"
                        function_xl = InsertStandardFormula_MakeInput(p_Cell)

                    Case "RiskJointProbMultiDim"
                        function_xl = InsertStandardFormula_RiskJointProbMultiDim(p_Cell)

                    Case Else   ' normal default handling
                        function_xl = InsertStandardFormula_GenericFunction(p_Cell, p_FunctionName)
                End Select
        End Select

        '  Activate selected cell (need for ExcelDialog)
        currentEventsState = g_ExcelApplication.EnableEvents
        g_ExcelApplication.EnableEvents = False ' prevents event handler triggering with the cell selection change.
        ' The prior content is read in local formula syntax, because the builders also produce
        ' local text and both are written back with SetFormulaXLocal.
        Dim priorContent As String = DT.XLUtil.XLRange.GetFormulaXLocal(g_Context, p_Cell, False)
        ' Some builders return text beginning with "=" and others, such as the distribution and
        ' RiskMakeInput builders, return text without it. The text is passed through
        ' AddLeadingString with "=" before it is written.
        Dim newContent As String = DT.Core.StringUtil.AddLeadingString(function_xl, "=")
        DT.XLUtil.XLRange.SetFormulaXLocal(g_Context, p_Cell, newContent)

        '   select cell only 
        DT.XLUtil.XLRange.SetAsSelection(p_Cell, False)

        '   use the Function Maker Dialog
        Dim status = g_ExcelApplication.Dialogs(ExcelInterop.XlBuiltInDialog.xlDialogFunctionWizard).Show()

        '  read the edited function and reset events
        newContent = DT.XLUtil.XLRange.GetFormulaXLocal(g_Context, p_Cell, False)

        ' Restore old content
        DT.XLUtil.XLRange.SetFormulaXLocal(g_Context, p_Cell, priorContent)

        ' Events are turned back on only after the prior content has been restored, so handlers do
        ' not see the temporary formula that was placed there for the wizard.
        g_ExcelApplication.EnableEvents = currentEventsState

        ' On cancel the cell keeps the restored prior content. On confirm, the wizard's edited
        ' formula replaces it.
        If status Then
            DT.XLUtil.XLRange.SetFormulaXLocal(g_Context, p_Cell, newContent)
        End If
        InsertStandardFormula = status

    End Function

    ''' <summary>
    ''' Builds the distribution text for the cell. A predefined distribution uses its stored
    ''' definition. Otherwise the cell's current value is passed to RiskDistributionDefaults so the
    ''' new distribution's defaults can be based on that value.
    ''' </summary>
    Private Shared Function InsertStandardFormula_Distribution(p_Cell As ExcelInterop.Range, p_FunctionName As String) As String
        ' The same constant is passed to both replacement builders, so the choice between number
        ' and date defaults never depends on it here.
        Const DefaultSaveNumbersAsStaticValues = True

        Dim function_xl As String
        Dim contentType = DT.XLUtil.XLRange.ContentType(p_Cell, True, g_Context)

        Dim distNameUS As String
        If g_Context.PredefinedDistributions.ContainsItem(p_FunctionName) Then
            ' insert predefined distributions
            distNameUS = g_Context.PredefinedDistributions(p_FunctionName).Definition(True)
        Else

            Select Case contentType
                Case DT.XLUtil.CellContentType.NumericValue
                    Dim numberValue As Double = p_Cell.Value
                    ' When the InsertRiskStaticValues preference is off, NaN is passed as the
                    ' static value. For example, a cell holding 50 passes 50 as the base number
                    ' and either 50 or NaN as the static value.
                    Dim value = If(g_Context.Preferences.InsertRiskStaticValues, numberValue, Double.NaN)
                    distNameUS = RiskDistributionDefaults.ReplacementForNumber(g_Context, p_FunctionName, p_Cell.Value, DefaultSaveNumbersAsStaticValues, value)

                Case DT.XLUtil.CellContentType.DateValue
                    Dim dateValue As Date = p_Cell.Value
                    ' The date case mirrors the numeric one, with Date.MinValue taking the place
                    ' of NaN when no static value is wanted.
                    Dim value = If(g_Context.Preferences.InsertRiskStaticValues, dateValue, Date.MinValue)
                    distNameUS = RiskDistributionDefaults.ReplacementForDate(g_Context, p_FunctionName, p_Cell.Value, DefaultSaveNumbersAsStaticValues, value)

                ' Text and empty cells both build the distribution around 0 with no static value.
                Case DT.XLUtil.CellContentType.TextCell
                    distNameUS = RiskDistributionDefaults.ReplacementForNumber(g_Context, p_FunctionName, 0.0R, DefaultSaveNumbersAsStaticValues, Nothing)

                Case DT.XLUtil.CellContentType.EmptyCell
                    distNameUS = RiskDistributionDefaults.ReplacementForNumber(g_Context, p_FunctionName, 0.0R, DefaultSaveNumbersAsStaticValues, Nothing)

                ' Any other content type, one the builder has no default for, raises
                ' ArgumentOutOfRangeException, which propagates through Insert.
                Case Else
                    Throw New ArgumentOutOfRangeException("ContentType")
            End Select
        End If

        ' Only for an empty cell is the cell's current formula text placed in front of the
        ' distribution, joined with "+". For number, date and text cells, the distribution
        ' replaces the content.
        If contentType = DT.XLUtil.CellContentType.EmptyCell Then
            function_xl = String.Concat(DT.XLUtil.XLRange.GetFormulaXLocal(g_Context, p_Cell, False), "+", distNameUS)
        Else
            function_xl = distNameUS
        End If

        Return function_xl
    End Function

    ''' <summary>
    ''' Builds the RiskOutput call for the cell, appended to an existing formula or standing alone.
    ''' RiskOutputSixSigma is turned into a RiskOutput that carries a RiskSixSigma property, with
    ''' limits based on the cell's value.
    ''' </summary>
    Private Shared Function InsertStandardFormula_OutputFunction(p_Cell As ExcelInterop.Range, p_FunctionName As String) As String
        Dim function_xl As String
        Dim contentType As DT.XLUtil.CellContentType = DT.XLUtil.XLRange.ContentType(p_Cell, True, g_Context)
        Dim priorContent As String = DT.XLUtil.XLRange.GetFormulaXLocal(g_Context, p_Cell, False)

        ' A cell may hold only one RiskOutput, so a second insertion is refused and the message
        ' names the cell address.
        If FunctionUtilities.RiskOutputInFormula(g_Context, priorContent, True) Then
            Throw New DT.Core.PalDisplayableException(GetMessageString("CellAlreadyContainsRiskOutputFunction", p_Cell.Address))
        End If

        Dim argumentList As String
        ' check if need alternate function prototype
        If StrComp(p_FunctionName, "RiskOutputSixSigma") = 0 Then
            ' returns string with the built function 
            Dim arguments As New List(Of String)
            ' For a numeric cell of 100, the arguments are 90% and 110% of the value, roughly 90
            ' and 110, then the value itself, 100. ToString uses the current culture.
            Select Case contentType
                Case DT.XLUtil.CellContentType.NumericValue
                    Dim num = CDbl(p_Cell.Value)
                    arguments.Add((0.9 * num).ToString())
                    arguments.Add((1.1 * num).ToString())
                    arguments.Add(num.ToString())

                Case DT.XLUtil.CellContentType.DateValue
                    Dim value = CDate(p_Cell.Value)
                    ' For a date, the limits are the day before and the day after, with the date
                    ' itself as the third argument, each written as a date function.
                    arguments.Add(DT.XLUtil.DateTimeFunction.FunctionFromDate(g_Context, value - TimeSpan.FromDays(1), True))
                    arguments.Add(DT.XLUtil.DateTimeFunction.FunctionFromDate(g_Context, value + TimeSpan.FromDays(1), True))
                    arguments.Add(DT.XLUtil.DateTimeFunction.FunctionFromDate(g_Context, value, True))

                Case Else
                    arguments.Add("")
                    arguments.Add("")
                    arguments.Add("")
            End Select
            ' Two more fixed arguments, "0" and "6", complete the RiskSixSigma argument list for
            ' every content type.
            arguments.Add("0")
            arguments.Add("6")

            Dim listSep = g_Context.ExcelLocalization.ListSeparator
            ' Three leading list separators leave RiskOutput's first three arguments empty, so
            ' RiskSixSigma becomes the fourth. For the numeric example with "," as the separator,
            ' this gives about RiskOutput(,,,RiskSixSigma(90,110,100,0,6)).
            argumentList = "RiskOutput(" & StrDup(3, listSep) & DT.XLUtil.FormulaUtil.ConstructLocalFunction(g_Context, "RiskSixSigma", arguments, True) & ")"
        Else
            argumentList = "RiskOutput()"
        End If

        ' An existing formula gets the output added with "+", so the cell's computed value is
        ' kept. A constant or empty cell is replaced by the output call alone.
        If CBool(p_Cell.HasFormula) Then
            function_xl = priorContent & "+" & argumentList
        Else
            function_xl = "=" & argumentList
        End If
        InsertStandardFormula_OutputFunction = function_xl
    End Function

    Private Shared Function InsertStandardFormula_SimTable(p_Cell As ExcelInterop.Range) As String
        Dim function_xl As String
        ' The template is written in US syntax and then translated, so the list separator inside
        ' the array constant matches the user's locale.
        Dim simtable As String = g_Context.ExcelLocalization.TranslateSimpleFormula("RiskSimTable({1,2,3})", DT.XLUtil.TranslateFormulaMode.USToLocal)
        Dim priorContent = DT.XLUtil.XLRange.GetFormulaXLocal(g_Context, p_Cell, False)
        If CBool(p_Cell.HasFormula) Then
            function_xl = priorContent & "+" & simtable
        Else
            function_xl = "=" & simtable
        End If
        InsertStandardFormula_SimTable = function_xl
    End Function

    ''' <summary>
    ''' Wraps the cell's existing formula in RiskMakeInput, for example "=A1*2" becomes
    ''' "RiskMakeInput(A1*2)". A cell with no formula gets an empty call.
    ''' </summary>
    Private Shared Function InsertStandardFormula_MakeInput(p_Cell As ExcelInterop.Range) As String
        Dim function_xl As String
        Dim priorContent = DT.XLUtil.XLRange.GetFormulaXLocal(g_Context, p_Cell, False)
        ' RiskMakeInput is refused in a cell that already holds RiskOutput.
        If FunctionUtilities.RiskOutputInFormula(g_Context, priorContent, True) Then
            Throw New DT.Core.PalDisplayableException(GetMessageString("RiskMakeInputMakesNoSenseInOutputCell"))
        End If

        ' The duplicate check is a case-insensitive substring search of the formula text.
        If priorContent.IndexOf("RiskMakeInput", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            Throw New DT.Core.PalDisplayableException(GetMessageString("CellAlreadyContainsRiskMakeInputFunction", p_Cell.Address))
        End If

        If CBool(p_Cell.HasFormula) Then
            function_xl = "RiskMakeInput(" & DT.Core.StringUtil.RemoveLeadingString(priorContent, "=") & ")"

        Else
            function_xl = "RiskMakeInput()"
        End If
        InsertStandardFormula_MakeInput = function_xl
    End Function

    Private Shared Function InsertStandardFormula_RiskJointProbMultiDim(p_Cell As ExcelInterop.Range) As String
        Dim function_xl As String
        Dim priorContent = DT.XLUtil.XLRange.GetFormulaXLocal(g_Context, p_Cell, False)
        Dim listSeparator As String = g_Context.ExcelLocalization.ListSeparator


        ' With "," as the separator, this gives
        ' RiskJointProbMultiDim(RiskJPVarDef(,,),RiskJPVarDef(,,)): two empty variable definitions
        ' for the user to fill in through the wizard.
        Dim fulljoint As String = "RiskJointProbMultiDim(RiskJPVarDef(" & listSeparator & listSeparator & ")" & listSeparator & "RiskJPVarDef(" & listSeparator & listSeparator & "))"

        ' the inserted text has only joint probabilities but no sim tables          


        If CBool(p_Cell.HasFormula) Then
            function_xl = priorContent & "+" & fulljoint    ' append the full joint to existing formula
        Else
            function_xl = "=" & fulljoint
        End If
        InsertStandardFormula_RiskJointProbMultiDim = function_xl
    End Function

    ''' <summary>
    ''' Fallback builder: appends an empty call, such as "+RiskX()", to an existing formula, or
    ''' makes the call the whole formula.
    ''' </summary>
    Private Shared Function InsertStandardFormula_GenericFunction(p_Cell As ExcelInterop.Range, p_FunctionName As String) As String
        Dim function_xl As String
        Dim priorContent = DT.XLUtil.XLRange.GetFormulaXLocal(g_Context, p_Cell, False)
        Dim functionName As String = p_FunctionName & "()"
        If CBool(p_Cell.HasFormula) Then
            function_xl = priorContent & "+" & functionName
        Else
            function_xl = "=" & functionName
        End If
        InsertStandardFormula_GenericFunction = function_xl
    End Function

    ''' <summary>
    ''' Builds a RiskVary-family call whose base value is read from the cell, and whose range comes
    ''' from the what-if settings for the plain variants.
    ''' </summary>
    Private Shared Function InsertStandardFormula_WhatIfAnalysisFunction(
                                                                            p_Cell As ExcelInterop.Range,
                                                                            p_FunctionName As String
                                                                        ) As String

        Dim whatIfSettings = g_Context.WhatIfAnalysisSettings
        Dim listSep As String = g_Context.ExcelLocalization.ListSeparator
        ' In discrete mode, the what-if settings format the minimum and maximum changes
        ' differently, so this flag is passed only to those two conversions.
        Dim isDiscreteCase As Boolean = (whatIfSettings.RangeType = RiskVaryRangeType.DiscreteRange)

        ' Get base value
        Dim baseCase = New DT.XLUtil.FlexibleValue(g_Context, p_Cell, Nothing, Nothing, False).Resolve(True)
        ' The base value is resolved from the cell, so a numeric or date cell becomes the first
        ' argument of the generated call.
        Dim baseCaseFormula As String = whatIfSettings.FlexibleValueToString(baseCase, False)

        ' Get RiskAutoVary range
        Dim minChangeFormula As String = whatIfSettings.FlexibleValueToString(whatIfSettings.MinChange, isDiscreteCase)
        Dim maxChangeFormula As String = whatIfSettings.FlexibleValueToString(whatIfSettings.MaxChange, isDiscreteCase)

        Dim automaticFormula As String = Nothing

        ' The name is upper-cased and "RISKAUTOVARY" is mapped to "RISKVARY", so
        ' "RiskAutoVaryMulti" and "RiskVaryMulti" both reach the "RISKVARYMULTI" case.
        p_FunctionName = p_FunctionName.ToUpperInvariant().
                                                        Replace("RISKAUTOVARY", "RISKVARY")
        ' Names outside these four cases leave automaticFormula as Nothing, and that Nothing is
        ' what the method returns.
        Select Case p_FunctionName
            Case "RISKVARY",
                      "RISKVARYMULTI"
                ' With "," as the separator, this yields "RISKVARY(base,min,max)", using the
                ' formatted settings values.
                automaticFormula = String.Format("{0}({1}{2}{3}{4}{5})",
                                                 p_FunctionName,
                                                 baseCaseFormula,
                                                 listSep,
                                                 minChangeFormula,
                                                 listSep,
                                                 maxChangeFormula)

            Case "RISKVARYTABLE",
                      "RISKVARYMULTITABLE"
                ' Table variants get only the base value and a trailing separator, leaving the
                ' table argument empty for the user to fill in.
                automaticFormula = String.Format("{0}({1}{2})",
                                                 p_FunctionName,
                                                 baseCaseFormula,
                                                 listSep)

        End Select

        Return automaticFormula

    End Function
#End Region


#Region "Property Functions"

    ''' <summary>
    ''' Adds a property function, such as RiskName, inside the cell's first RiskOutput or first
    ''' input distribution. The property text is edited in the Function Wizard, using a temporary
    ''' formula. The original formula is then restored and rewritten with the property added as an
    ''' extra argument. Cancelling throws OperationCanceledException instead of returning False.
    ''' </summary>
    Private Shared Function InsertPropertyFunction(p_Cell As ExcelInterop.Range, p_FunctionName As String) As Boolean
        Dim saveCurrentFormulaXLocal As String
        If p_Cell.HasArray Then
            Throw New DT.Core.PalDisplayableException(GetMessageString("NotAllowedForArrayFormulas"))
        End If

        DT.XLUtil.XLRange.CheckSingleCellFormulaIsEditable(g_Context, p_Cell, True)

        ' The original local formula is kept both for parsing and for the final text replacement,
        ' and it is written back after the wizard no matter what.
        saveCurrentFormulaXLocal = p_Cell.FormulaLocal
        Dim cellFormula = New ModelFormula(g_Context, p_Cell, saveCurrentFormulaXLocal)
        Dim isInputCell As Boolean = (cellFormula.Inputs.Count > 0)
        Dim isOutputCell As Boolean = (cellFormula.Outputs.Count > 0)

        ' The property's usage decides which kind of host function the cell must already contain.
        ' An unknown usage raises ArgumentOutOfRangeException.
        Dim usage = RiskFunctions.IdentifyPropertyFunctionUsage(g_Context, p_FunctionName)
        Select Case usage
            Case RiskFunctions.PropertyFunctionUsage.Output
                If Not isOutputCell Then
                    Throw New DT.Core.PalDisplayableException(GetMessageString("PropertyFunctionMustBeAddedToOutput"))
                End If
            Case RiskFunctions.PropertyFunctionUsage.Input
                If Not isInputCell Then
                    Throw New DT.Core.PalDisplayableException(GetMessageString("PropertyFunctionMustBeAddedToDistribution"))
                End If
            Case RiskFunctions.PropertyFunctionUsage.InputOrOutput
                If (Not isInputCell) And (Not isOutputCell) Then
                    Throw New DT.Core.PalDisplayableException(GetMessageString("PropertyFunctionMustBeAddedToOutputOrDistribution"))
                End If
            Case Else
                Throw New ArgumentOutOfRangeException("PropertyFunctionUsage")
        End Select

        Dim function_Segment As DT.XLUtil.TextSegment
        Dim functionText As String
        Dim isOutput As Boolean
        ' Output-only properties, and either-kind properties in a cell that has an output, attach
        ' to the first output. Everything else attaches to the first input.
        If (usage = RiskFunctions.PropertyFunctionUsage.Output) OrElse
          ((usage = RiskFunctions.PropertyFunctionUsage.InputOrOutput) And (isOutputCell)) Then
            Dim firstOutput = cellFormula.Outputs(0)
            function_Segment = firstOutput.FormulaSegment
            functionText = firstOutput.LocalFunction
            isOutput = True
        Else
            Dim firstInput = cellFormula.Inputs(0)
            function_Segment = firstInput.FormulaSegment
            functionText = firstInput.LocalFunction
            isOutput = False
        End If

        ' A case-insensitive check for "NAME(" in the host function stops the same property from
        ' being added twice.
        If functionText.ToUpper.Contains(p_FunctionName.ToUpper() & "(") Then
            Throw New DT.Core.PalDisplayableException(GetMessageString("PropertyFunctionAlreadyExists"))
        End If

        Dim propDefault As String = ConstructDefaultPropertyFunction(p_FunctionName, p_Cell)

        DT.XLUtil.XLRange.SetAsSelection(p_Cell, False)
        Dim status As Boolean
        Try
            ' this is to supress the FALSE being returned as an array
            ' steer this option only for the duration of the dialog
            DT.XLUtil.Dtools.SuppressPropertyFunctionReturnArray(1)

            ' The cell temporarily holds only the property call, so the wizard opens on that
            ' function alone.
            DT.XLUtil.XLRange.SetFormulaXLocal(g_Context, p_Cell, "=" & propDefault)

            status = g_ExcelApplication.Dialogs(ExcelInterop.XlBuiltInDialog.xlDialogFunctionWizard).Show()
            ' The edited property text is read before the Finally block puts the original formula
            ' back.
            propDefault = DT.Core.StringUtil.RemoveLeadingString(p_Cell.FormulaLocal, "=")
        Finally
            ' Reset and restore happen even if the dialog throws, so the cell never keeps the
            ' temporary formula.
            DT.XLUtil.Dtools.SuppressPropertyFunctionReturnArray(0)  ' Reset it back
            DT.XLUtil.XLRange.SetFormulaXLocal(g_Context, p_Cell, saveCurrentFormulaXLocal)
        End Try


        If Not status Then
            Throw New OperationCanceledException
        End If

        ' Output hosts get leading list separators based on how many arguments RiskOutput already
        ' has, so the property does not land in an early positional argument.
        Dim addParameters As Integer = 0 'The number of placeholders to be entered

        If isOutput Then
            ' The same first-output text that was chosen as the host function is parsed here, only
            ' to count the arguments of its first Risk function.
            Using parsedFormula = New DT.ParseExcelFormula.ParsedExcelFormula(g_Context.NativeContext, True, cellFormula.Outputs(0).LocalFunction)
                ' Zero or one existing arguments get two separators, two arguments get one, and
                ' three or more get none. Input hosts never get separators.
                Select Case parsedFormula.RiskFunctions(0).Arguments.Count
                    Case 0
                        ' Need two placeholders, for the comma and second parameter
                        addParameters = 2
                    Case 1
                        ' Need two placeholders, for the comma and second parameter
                        addParameters = 2
                    Case 2
                        ' Need one placeholder
                        addParameters = 1
                    Case Else
                        ' No placeholders need to be added.
                        addParameters = 0
                End Select
            End Using
        End If

        ' Insert the placeholders
        propDefault = StrDup(addParameters, g_Context.ExcelLocalization.ListSeparator) & propDefault

        ' The property text, with any leading separators, is added as a further parameter of the
        ' host function's local text.
        Dim replacementText As String = DT.XLUtil.FormulaUtil.AddParameterToFunction(g_Context, True, functionText, propDefault)
        ' Only the host function's segment of the saved formula is replaced, so the rest of the
        ' formula is kept, such as other terms joined with "+".
        Dim replacementFormula = function_Segment.ReplaceText(saveCurrentFormulaXLocal, replacementText)
        DT.XLUtil.XLRange.SetFormulaXLocal(g_Context, p_Cell, replacementFormula)

        Return True
    End Function

    ''' <summary>
    ''' Builds the US-syntax default call for a property function, fills its LOW, CV and HIGH tokens
    ''' from the cell's value, and translates the result to local syntax.
    ''' </summary>
    Private Shared Function ConstructDefaultPropertyFunction(p_FunctionName As String, p_Cell As ExcelInterop.Range) As String
        Dim oneArg As String
        Select Case p_FunctionName
            Case "RiskCategory"
                oneArg = "RiskCategory(" & GetDefaultArgumentTextString("Category") & ")"
            Case "RiskConvergence"
                ' Only the listed properties get preset arguments. Any other property becomes an
                ' empty "Name()" call.
                oneArg = "RiskConvergence(3,2,95%,TRUE)" 'no need to localize since passed to a custom-vba function
            Case "RiskIsDate"
                oneArg = "RiskIsDate(TRUE)"
            Case "RiskIsDiscrete"
                oneArg = "RiskIsDiscrete(TRUE)"
            Case "RiskName"
                oneArg = "RiskName(" & GetDefaultArgumentTextString("Input") & ")"
            Case "RiskSeed"
                oneArg = "RiskSeed(1,100)"
            Case "RiskShift"
                oneArg = "RiskShift(0)"
            Case "RiskSixSigma"
                oneArg = "RiskSixSigma(LOW,HIGH,CV,0,6)"
            Case "RiskStatic"
                oneArg = "RiskStatic(CV)"
            Case "RiskTruncate"
                oneArg = "RiskTruncate(LOW,HIGH)"
            Case "RiskTruncateP"
                oneArg = "RiskTruncateP(10%,90%)"
            Case "RiskUnits"
                oneArg = "RiskUnits(" & GetDefaultArgumentTextString("Units") & ")"
            Case Else
                oneArg = p_FunctionName & "()"

        End Select

        ' The tokens are filled by plain text replacement, LOW first, then CV, then HIGH.
        ' Templates without these tokens pass through unchanged.
        Try
            If DT.XLUtil.XLRange.IsDateType(p_Cell) Then
                ' A date cell is read through Value2 as an OLE automation number and converted
                ' back to a Date.
                Dim oneArg_LOW As Date = Date.FromOADate(CType(p_Cell.Value2, Double))
                ' For dates, LOW becomes the day before the cell's date, CV the date itself, and
                ' HIGH the day after.
                Dim oneArg_CENTER As Date = oneArg_LOW.AddDays(-1)
                Dim oneArg_HIGH As Date = oneArg_LOW.AddDays(1)
                oneArg = Replace(oneArg, "LOW", DT.XLUtil.DateTimeFunction.FunctionFromDate(g_Context, oneArg_CENTER, False))
                oneArg = Replace(oneArg, "CV", DT.XLUtil.DateTimeFunction.FunctionFromDate(g_Context, oneArg_LOW, False))
                oneArg = Replace(oneArg, "HIGH", DT.XLUtil.DateTimeFunction.FunctionFromDate(g_Context, oneArg_HIGH, False))

            Else
                ' For numbers, a cell holding 200 gives CV 200, LOW about 180 and HIGH about 220,
                ' written as invariant-culture text so the US-syntax template stays valid before
                ' translation.
                Dim oneArg_CV As Double = CType(p_Cell.Value, Double)
                Dim oneArg_LOW As Double = oneArg_CV * 0.9
                Dim oneArg_HIGH As Double = oneArg_CV * 1.1
                oneArg = Replace(oneArg, "LOW", DT.Core.StringUtil.DoubleToInvariantText(oneArg_LOW))
                oneArg = Replace(oneArg, "CV", DT.Core.StringUtil.DoubleToInvariantText(oneArg_CV))
                oneArg = Replace(oneArg, "HIGH", DT.Core.StringUtil.DoubleToInvariantText(oneArg_HIGH))

            End If
        Catch ex As Exception
            ' Do nothing. Array formula or invalid contents, return as-is
        End Try

        ' Translation to local syntax happens last, after the invariant numbers have been
        ' inserted.
        Return g_Context.ExcelLocalization.TranslateFormula(oneArg, DT.XLUtil.TranslateFormulaMode.USToLocal)
    End Function


#End Region

End Class
