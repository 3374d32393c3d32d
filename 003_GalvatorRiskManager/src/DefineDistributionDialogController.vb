' Runs a modal dialog that edits the risk distribution functions inside one worksheet cell's
' formula. Display either hands time-series array cells to another dialog or builds this
' controller, whose constructor turns the cell into formula text, parses it, builds a
' DefineDistributionSerializationRecord, picks an initial selection and renders. Every edit goes
' through ModifyFormulaSegment or CommitFreeEditedFormula, which replace m_Formula,
' m_ParsedFormula and m_SerializationRecord together and then recompute m_FormulaSelection.
' UpdateDialog then picks free-edit, function-selector or panel-edit mode and refreshes the
' formula bar, graph and distribution panel while m_PreventEvents blocks re-entrant handlers. On
' OK the formula is written to the cell, and DisplayDialog stores the record and restores the
' Excel state it changed.
Imports System.Linq
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

Partial Friend Class DefineDistributionDialogController
    Inherits DialogController

#Region "Constants"

    ''' <summary>
    ''' Caps the number of overlays. UpdateDialog_PanelEdit enables Add Overlay only while the
    ''' active input has fewer than this many, so the graph shows at most the main curve plus nine
    ''' overlays.
    ''' </summary>
    Private Const MAX_NUM_OVERLAYS As Integer = 9
    ''' <summary>
    ''' The bare name is compared case-insensitively in AddNewDistributionToFormulaSegment to detect
    ''' the wrap request. The prefixed form built below is the text actually written into formulas.
    ''' </summary>
    Private Const RISKMAKEINPUT_FUNCTION_NAME As String = "MakeInput"

#End Region

    Private Shared ReadOnly s_RiskMakeInput_Function As String = String.Format("Risk{0}", RISKMAKEINPUT_FUNCTION_NAME)

#Region "Members"

    ''' <summary>
    ''' These views raise the events handled further down through Handles clauses. Handlers that
    ''' could be triggered by the controller's own updates check m_PreventEvents first.
    ''' </summary>
    Private WithEvents m_View As IDefineDistributionDialog
    Private WithEvents m_GraphControl As GraphControl
    Private WithEvents m_DistPanel As IDistributionPanel
    Private WithEvents m_DistSelector As IPalDistributionSelector

    Private m_Cell As Range
    Private m_AutoNameHighlightCells As Range

    Private m_OriginalFormula As String 'The original formula, when this dialog opened, before any changes in this dialog
    Private m_FirstDisplayedFormula As String
    Private m_FreeEditingEnabled As Boolean
    ''' <summary>
    ''' Working formula shown in the formula bar. All TextSegment offsets held in m_FormulaSelection
    ''' and in the serialization record's inputs index into this exact string, so it must only be
    ''' replaced together with m_ParsedFormula and m_SerializationRecord.
    ''' </summary>
    Private m_Formula As String
    ''' <summary>
    ''' True when the cell held no formula, number, date or error value, so the constructor
    ''' substituted "=0". While it is set, no static-value argument is inserted for a new
    ''' distribution. Any successful edit clears it.
    ''' </summary>
    Private m_FormulaInModifiedInitialBlankState As Boolean = False
    Private m_ParsedFormula As ParsedExcelFormula
    Private m_FormulaSelection As FormulaSelectionInformation
    Private m_GraphManager As TheoreticalDistributionGraphManager
    ''' <summary>
    ''' Index of the input record whose graph the current m_GraphManager was built for.
    ''' UpdateDialog_Graph rebuilds the manager whenever the selection's index differs, so -1 forces
    ''' a rebuild.
    ''' </summary>
    Private m_DistributionRecordDisplayedInGraphManager As Integer = -1
    ''' <summary>
    ''' Set for the duration of UpdateDialog, so that view events fired by the controller's own
    ''' property changes do not start a nested update.
    ''' </summary>
    Private m_PreventEvents As Boolean
    ''' <summary>
    ''' Captures whether in-cell function error checking was on when the dialog opened. The
    ''' constructor switches it off, and DisplayDialog's Finally block switches it back on only in
    ''' that case.
    ''' </summary>
    Private m_AllowCheckingFuntionErrorsInCell As Boolean
    Private m_Callout As CellCallout = Nothing
    Private m_SerializationRecord As DefineDistributionSerializationRecord
    Private m_ExcelNameInCell As String ' EXAMPLE:    formula has riskuniform(riskname("uniname"), 1, 2) -->  m_ExcelNameInCell = "uniname"


#End Region

#Region "Constructor, destructor, initialization"

    ''' <summary>
    ''' Returns True only when the dialog was closed with OK. For time-series cells it returns
    ''' whatever DefineTSDialogController.Display returns. It returns False without showing anything
    ''' when the user declines the time-series query, or when a licensed fit distribution is in the
    ''' cell.
    ''' </summary>
    Public Shared Function Display(ByVal p_Cell As Range, Optional ByVal p_InputIndexToSelect As Integer = -1) As Boolean
        Dim isDisplayed As Boolean = False
        Globals.g_ExcelInterface.StopBrowsingResults( False)
        ' Array cells holding a time series are sent to the time-series dialog instead, but only
        ' after the user confirms.
        If p_Cell.HasArray AndAlso New Main.ModelFormula(g_Context, p_Cell).IsTimeSeries Then
            If g_Context.DisplayAppYesNoQuery(g_Context.ResourceString(LocalizedStringCategory.Risk, "Distribution_DefineDistribution_Message_SelectedCellHasTimeSeries"), DisplayAlertsOffQueryAction.UseDefault) = False Then Return False
            isDisplayed = DefineTSDialogController.Display(p_Cell, XLApplication.SelectionRange(g_ExcelApplication))
        Else
            Dim cellContainsDistribution As Boolean = FunctionUtilities.CellContainsRiskDistribution(g_Context, p_Cell)

            If g_Context.PackFeatureIsLicensed(PackFeature.RiskFit) AndAlso
                FunctionUtilities.CellContainsRiskFitDistribution(g_Context, p_Cell) Then
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.Risk, "Distribution_DefineDistribution_Message_GoToFitReview"))
                Return False
            End If

            ' Both conditions are needed: there must be an g_SRAMain instance and it must accept
            ' the cell as an input range. The result later decides read-only handling and sheet
            ' unprotection.
            Dim isSRAModelCell As Boolean = g_SRAMain IsNot Nothing AndAlso g_SRAMain.ValidateInputRange(p_Cell, False)
            XLRange.CheckSingleCellFormulaIsEditable(g_Context, p_Cell, Not cellContainsDistribution)

            ' The Using block disposes the form once the modal loop returns. The controller's own
            ' disposable objects are released separately by DisposeObjects inside DisplayDialog.
            Using View As New ModelUI.DefineDistributionDialog(g_Context)
                Dim Ctlr As New DefineDistributionDialogController(View, p_Cell, p_InputIndexToSelect,
                                                                   isSRAModelCell)
                isDisplayed = Ctlr.DisplayDialog
            End Using
        End If
        Return isDisplayed
    End Function

    ''' <summary>
    ''' The order of steps matters here. The view parts are captured first, then read-only status
    ''' and error checking are set up. Next the formula text is derived, parsed and turned into a
    ''' serialization record. Only after that can InitialFormulaSelection index into the record and
    ''' UpdateDialog render.
    ''' </summary>
    Private Sub New(ByVal p_Form As ModelUI.DefineDistributionDialog, ByVal p_Cell As Range, Optional ByVal p_InputIndexToSelect As Integer = -1, Optional ByVal p_IsSRAModelCell As Boolean = False)
        MyBase.New(p_Form)

        m_View = p_Form
        m_GraphControl = m_View.GraphControl
        m_GraphControl.SplitterWidth(True) = 150 ' Enough that most fractions will be readable
        m_DistPanel = m_View.DistributionPanel
        m_DistSelector = m_View.DistributionSelector

        m_Callout = New CellCallout(g_Context, p_Cell, Form)

        m_Cell = p_Cell
        m_View.Configuration.Location = m_Cell.AddressLocal(False, False)

        ' A protected formula makes the dialog read-only, and so does a locked cell in an SRA
        ' model. HandleDialogOK still writes the formula for SRA cells, and DisplayDialog may
        ' unprotect their sheet.
        m_View.Configuration.IsReadOnly = XLRange.FormulaIsProtected(m_Cell) OrElse (p_IsSRAModelCell AndAlso CBool(m_Cell.Locked))
        m_View.Configuration.IsSRAModelCell = p_IsSRAModelCell

        m_AllowCheckingFuntionErrorsInCell = g_ExcelInterface.AllowCheckingFuntionErrorsInCell
        If m_AllowCheckingFuntionErrorsInCell Then
            g_ExcelInterface.StopCheckingFunctionErrorsInCell()
        End If

        Dim selectedTitleName As String = Nothing
        Dim firstTitleToHighlight As Range = Nothing
        Dim secondTitleToHighlight As Range = Nothing
        ' RiskFindLabel fills the three ByRef variables. The union of the two label ranges is
        ' highlighted later whenever the active input uses its default name.
        Dtools.RiskFindLabel(m_Cell, selectedTitleName, firstTitleToHighlight, secondTitleToHighlight)
        m_AutoNameHighlightCells = XLRange.Union(firstTitleToHighlight, secondTitleToHighlight)

        If p_Cell.HasFormula Then
            m_Formula = XLRange.GetFormulaXLocal(g_Context, p_Cell)
            m_OriginalFormula = m_Formula
            m_FirstDisplayedFormula = m_Formula

            ' The defined-name lookup runs only when the static-values preference is on. Otherwise
            ' m_ExcelNameInCell stays Nothing, which changes how
            ' AddNewDistributionToFormulaSegment picks its value and how ModifyFormulaSegment
            ' appends.
            If g_Context.Preferences.InsertRiskStaticValues Then
                m_ExcelNameInCell = XLRange.GetDefinedNameInCell(g_Context, p_Cell)
            End If
            ' Check the formula for unlicensed functions
            If Not m_View.Configuration.IsReadOnly Then
                ' The unlicensed check runs only when the cell is not already read-only. A hit
                ' forces read-only and flags the configuration so the view can tell the user why.
                If FormulaContainsUnlicensedFunctions(m_Formula) Then
                    m_View.Configuration.IsReadOnly = True
                    m_View.Configuration.CellContainsUnlicensedDistributionFunction = True
                End If
            End If
        Else
            ' A cell without a formula is turned into formula text. A cell holding 5 becomes "=5".
            ' An error value keeps its text with "=" added if missing. A blank or text cell
            ' becomes "=0" and sets the blank-state flag.
            Dim value = p_Cell.Value
            m_OriginalFormula = XLRange.GetFormulaXLocal(g_Context, p_Cell)

            If XLApplication.IsExcelErrorValue(value) Then
                m_Formula = StringUtil.AddLeadingString(m_OriginalFormula, "=")
            ElseIf DateUtil.IsNonNumericDate(p_Cell.Value) Or IsNumeric(p_Cell.Value) Then
                m_Formula = "=" & CStr(p_Cell.Value)
            Else
                m_Formula = "=0"
                m_FormulaInModifiedInitialBlankState = True
            End If

            m_FirstDisplayedFormula = m_Formula
        End If
        ' This is the only place the record is built with True. Every later rebuild in
        ' ModifyFormulaSegment and CommitFreeEditedFormula passes False and then maps information
        ' over from the previous record.
        m_ParsedFormula = New ParsedExcelFormula(g_Context.NativeContext, True, m_Formula)
        m_SerializationRecord = New DefineDistributionSerializationRecord(g_Context, m_Cell, m_ParsedFormula, True)

        ' This must come after the serialization record exists, because the initial selection is
        ' looked up in its InputRecords.
        m_FormulaSelection = InitialFormulaSelection(p_InputIndexToSelect)
        UpdateDialog(UpdateDialogMode.Full)
    End Sub

    ''' <summary>
    ''' Releases the callout, graph manager and parsed formula, setting each to Nothing. A second
    ''' call is therefore harmless.
    ''' </summary>
    Private Sub DisposeObjects()
        If m_Callout IsNot Nothing Then
            m_Callout.Close()
            m_Callout = Nothing
        End If
        If m_GraphManager IsNot Nothing Then
            m_GraphManager.Dispose()
            m_GraphManager = Nothing
        End If
        If m_ParsedFormula IsNot Nothing Then
            m_ParsedFormula.Dispose()
            m_ParsedFormula = Nothing
        End If
        m_AutoNameHighlightCells = Nothing
    End Sub

    ''' <summary>
    ''' Wraps the modal dialog in Excel state changes and undoes them in Finally whether the dialog
    ''' succeeds, is cancelled or throws. On OK it saves the serialization record in KnownWorkbooks,
    ''' keyed by the cell.
    ''' </summary>
    Private Function DisplayDialog() As Boolean
        Dim changesCommitted As Boolean = False
        Dim state As InterfaceState = Nothing
        Dim arrayCSE As Boolean = False
        Dim unprotected As Boolean = False
        Try
            state = XLApplication.SetInterfaceState(g_ExcelApplication, String.Empty, False, False, True, False, False, False)

            If XLRange.IsSingleCellCSEArray(m_Cell) Then
                ' Re-assigning Formula to itself turns a single-cell CSE array into a plain
                ' formula while the dialog edits it. The Finally block reinstates the array form
                ' if nothing is committed.
                m_Cell.Formula = m_Cell.Formula
                arrayCSE = True
            End If

            If m_View.Configuration.IsSRAModelCell Then
                If XLRange.FormulaIsProtected(m_Cell) Then
                    unprotected = g_Context.ProtectedSheetManager.UnprotectSheet(m_Cell.Worksheet)
                End If
            End If

            Dim position = XLRange.AutoFormPosition(m_Cell, Form, True)
            Dim result = g_Context.DisplayModalDialog(Me, Nothing, position)

            ' OK is reported only after HandleDialogOK has allowed the window to close. That
            ' handler keeps the dialog open when writing the formula fails or the user rejects an
            ' error result.
            changesCommitted = (result = DialogResult.OK)

            If changesCommitted Then
                g_Context.KnownWorkbooks.DistributionRecord(m_Cell) = m_SerializationRecord
            End If

            Return changesCommitted
        Finally
            ' Clears any label highlighting that UpdateDialog applied during the session.
            g_ExcelInterface.ColorCellsManager.RemoveCellHighlighting()

            DisposeObjects()

            ' On cancel, the cell's current formula is written back as an array formula, reversing
            ' the conversion made before the dialog opened.
            If arrayCSE And Not (changesCommitted) Then _
                Dtools.SetArrayFormulaEnglish(m_Cell, CStr(m_Cell.Formula))

            If state IsNot Nothing Then
                state.Restore(g_ExcelApplication, False)
                state = Nothing
            End If

            ' Protection is restored only when this dialog removed it, so sheets that were already
            ' unprotected stay as they were.
            If unprotected Then
                g_Context.ProtectedSheetManager.RestoreSheetProtection(False)
            End If

            If m_AllowCheckingFuntionErrorsInCell Then
                g_ExcelInterface.StartCheckingFunctionErrorsInCell()
            End If
        End Try
    End Function

#End Region

#Region "Private helper functions"

    ''' <summary>
    ''' Picks what to select when the dialog opens, in this order. First an explicit index, which
    ''' throws if it is out of range or not editable. Next, when the cell shows an error, the first
    ''' editable input with errors. Then the first editable input, then the whole date text, then
    ''' the first free-standing number. If none of these applies it returns Nothing, which leaves
    ''' the dialog in function-selector mode.
    ''' </summary>
    Private Function InitialFormulaSelection(ByVal p_InputIndexToSelect As Integer) As FormulaSelectionInformation
        If p_InputIndexToSelect >= 0 Then
            ' With two input records, valid indexes are 0 and 1, so a requested index of 2 throws.
            If p_InputIndexToSelect > m_SerializationRecord.InputRecords.Count - 1 Then
                Throw New InvalidOperationException("The requested input index doesn't exist.")
            End If

            If Not m_SerializationRecord.InputRecords(p_InputIndexToSelect).Input.EditableInUI Then
                Throw New InvalidOperationException("Input not editable in the Define Distribution window.")
            End If

            Return New FormulaSelectionInformation(m_SerializationRecord.InputRecords(p_InputIndexToSelect).Input.FormulaSegment, FormulaSelectionType.InputRecord, p_InputIndexToSelect)
        Else
            If m_SerializationRecord.InputRecords.Count > 0 Then
                'Check if there's an editable input record
                Dim distInputRecord As Main.DefineDistributionInputRecord = Nothing

                'This checks for input records with errors.
                If XLApplication.IsExcelErrorValue(m_Cell.Value) Then
                    distInputRecord = m_SerializationRecord.InputRecords.FirstOrDefault(Function(x) x.Input.EditableInUI And x.Input.HasErrors)
                End If
                'If there are no errors, grab just the first input record that doesn't contain errors
                If distInputRecord Is Nothing Then
                    distInputRecord = m_SerializationRecord.InputRecords.FirstOrDefault(Function(x) x.Input.EditableInUI)
                End If

                If distInputRecord IsNot Nothing Then
                    Return New FormulaSelectionInformation(distInputRecord.Input.FormulaSegment, FormulaSelectionType.InputRecord, distInputRecord.Input.InputIndexInFormula)
                End If
            End If

            ' The segment starts at 1 to skip the "=". For a 9-character formula it covers
            ' positions 1 through 8.
            If FormulaIsSimpleDate Then
                ' A simple formula of just the date
                Return New FormulaSelectionInformation(New TextSegment(1, m_Formula.Length - 1), FormulaSelectionType.DateText, -1)
            End If

            'See if there's a selectable numeric value
            Dim numberTokens() As ParsedExcelFormula.Token = m_ParsedFormula.FilterTokens(ParsedExcelFormula.Token.TokenTypes.Number)

            If numberTokens.Length > 0 Then
                ' Numbers inside a function call, an expression or a string are skipped. Only a
                ' number standing on its own is offered as a distribution target.
                For Each token In numberTokens
                    ' Check for untyped input number 
                    ' Ignore numbers used as array indices or in date formulas
                    If ParsedExcelFormulaHelper.FindEncompassingToken(m_ParsedFormula, token.Position.Start,
                                  ParsedExcelFormula.Token.TokenTypes.Function Or ParsedExcelFormula.Token.TokenTypes.Expression Or ParsedExcelFormula.Token.TokenTypes.String) Is Nothing Then
                        ' Let me use that numeric value if the selection gets lost
                        Return New FormulaSelectionInformation(TextSegmentFromToken(token), FormulaSelectionType.Number, -1)
                    End If
                Next
            End If
            Return Nothing 'No info
        End If
    End Function

    ''' <summary>
    ''' Maps a caret position or selection in the formula bar to a selection. Returning
    ''' m_FormulaSelection unchanged means that the click should not move the current selection.
    ''' </summary>
    Private Function FormulaSelectionFromTextSelection(ByVal p_UserSelection As TextSegment) As FormulaSelectionInformation
        If FormulaIsSimpleDate Then
            'EXAMPLE:  = DATE(2010, 7, 20),   "" ""
            Return New FormulaSelectionInformation(New TextSegment(1, m_Formula.Length - 1), FormulaSelectionType.DateText, -1)
        ElseIf p_UserSelection.Start = 0 Then
            If m_SerializationRecord.InputRecords.Count = 0 Then
                Return Nothing
            Else
                Return New FormulaSelectionInformation(m_SerializationRecord.InputRecords(0).Input.FormulaSegment, FormulaSelectionType.InputRecord, 0)
            End If
        Else
            Dim selectedToken As ParsedExcelFormula.Token = Nothing
            Dim allowedTokens As ParsedExcelFormula.Token.TokenTypes = ParsedExcelFormula.Token.TokenTypes.Number Or
                                                                       ParsedExcelFormula.Token.TokenTypes.Operator Or
                                                                       ParsedExcelFormula.Token.TokenTypes.Reference Or
                                                                       ParsedExcelFormula.Token.TokenTypes.ExcelConstant Or
                                                                       ParsedExcelFormula.Token.TokenTypes.String Or
                                                                       ParsedExcelFormula.Token.TokenTypes.Unknown Or
                                                                       ParsedExcelFormula.Token.TokenTypes.WhiteSpace
            ' A selection with length must lie entirely inside one allowed token. A bare caret is
            ' resolved by looking at the characters on both sides of it.
            If p_UserSelection.Length > 0 Then
                selectedToken = ParsedExcelFormulaHelper.FindEncompassingToken(m_ParsedFormula, p_UserSelection, allowedTokens)
            Else
                selectedToken = IdentifyTokenForZeroLengthSelection(p_UserSelection.Start, allowedTokens)
            End If
            If selectedToken Is Nothing Then Return m_FormulaSelection
            If selectedToken.Types = ParsedExcelFormula.Token.TokenTypes.LocalFunctionName Then Return m_FormulaSelection 'The cursor is inside the name of the local function
            Dim disallowedTokens As ParsedExcelFormula.Token.TokenTypes = ParsedExcelFormula.Token.TokenTypes.Sheet_Name Or
                                                                          ParsedExcelFormula.Token.TokenTypes.Sheet_DelimitEnd Or
                                                                          ParsedExcelFormula.Token.TokenTypes.Sheet_DelimitStart
            If ParsedExcelFormulaHelper.TokenHasParentOfType(m_ParsedFormula, selectedToken, disallowedTokens) Then Return m_FormulaSelection ' We offer a selection for an entire sheet name, but don't highlight subparts of the sheet name
            ' In something like Truncate(2.5+0.5ഇ, 15)ഇ , it's more logical to consider the cursor in number 2 as being in Truncate(2.5ഇ====, 15) as being in the first argument and in 15 as being in the second
            'Which argument a cursor is in is a significant concept, so don't eliminate the cursor at the endpoint of the first argument.
            Dim truncateToken = ParsedExcelFormulaHelper.ParentTokenOfType(m_ParsedFormula, selectedToken, ParsedExcelFormula.Token.TokenTypes.Function)
            ' A token inside any function is accepted only when that function's text contains
            ' TRUNCATE, TRUNCATEP or SHIFT. Tokens inside other functions keep the previous
            ' selection.
            If truncateToken IsNot Nothing Then
                Dim n = m_Formula.Substring(truncateToken.Position.Start, truncateToken.Position.Length).ToUpper
                If Not (n.Contains("TRUNCATE") Or (n.Contains("TRUNCATEP")) Or (n.Contains("SHIFT"))) Then _
                    Return m_FormulaSelection ' All selections are highlighting entire arguments of a truncate here.
            End If
            'The selected token is not inside the local function.
            'Check to see if that token is the name of an input record.
            Dim newSelection As TextSegment = TextSegmentFromToken(selectedToken)
            ' A token counts as an input record only when its start and length match that record's
            ' segment exactly. A match that is not editable in the UI keeps the previous
            ' selection.
            For i As Integer = 0 To m_SerializationRecord.InputRecords.Count - 1
                If m_SerializationRecord.InputRecords(i).Input.FormulaSegment.Start = selectedToken.Position.Start And
                   m_SerializationRecord.InputRecords(i).Input.FormulaSegment.Length = selectedToken.Length Then
                    If Not m_SerializationRecord.InputRecords(i).Input.EditableInUI Then Return m_FormulaSelection
                    Return New FormulaSelectionInformation(newSelection, FormulaSelectionType.InputRecord, i)
                End If
            Next
            'The selected token, and the selection, isn't inside a local function name or an input record.
            Return New FormulaSelectionInformation(newSelection, If(selectedToken.Types = ParsedExcelFormula.Token.TokenTypes.Number, FormulaSelectionType.Number, FormulaSelectionType.Other), -1)
        End If
    End Function

    ''' <summary>
    ''' Looks at the character after the caret and the one before it, and prefers the shorter
    ''' enclosing token. In "=12+3" a caret at 3 sees "+" (length 1) and "12" (length 2), so "+"
    ''' wins. A caret at 4 sees "3" and "+", both of length 1, so the later "3" wins.
    ''' </summary>
    Private Function IdentifyTokenForZeroLengthSelection(ByVal p_Position As Integer, ByVal p_AllowedTypes As ParsedExcelFormula.Token.TokenTypes) As ParsedExcelFormula.Token
        Dim thisResult As ParsedExcelFormula.Token = ParsedExcelFormulaHelper.FindEncompassingToken(m_ParsedFormula, New TextSegment(p_Position, 1), p_AllowedTypes)
        Dim lastResult As ParsedExcelFormula.Token = ParsedExcelFormulaHelper.FindEncompassingToken(m_ParsedFormula, New TextSegment(p_Position - 1, 1), p_AllowedTypes)
        If lastResult Is Nothing And thisResult Is Nothing Then Return Nothing
        If lastResult Is Nothing Then Return thisResult
        If thisResult Is Nothing Then Return lastResult
        Return If((lastResult.Length < thisResult.Length), lastResult, thisResult) ' In case of tie, return the later one
    End Function

    ''' <summary>
    ''' True when everything after a leading "=" is something DateUtil treats as a non-numeric date,
    ''' such as a typed date constant.
    ''' </summary>
    Private ReadOnly Property FormulaIsSimpleDate() As Boolean
        Get
            Return DateUtil.IsNonNumericDate(StringUtil.RemoveLeadingString(m_Formula, "="))
        End Get
    End Property

    ''' <summary>
    ''' The selection index refers to the current m_SerializationRecord. This stays valid because
    ''' every path that replaces the record also recomputes m_FormulaSelection straight away.
    ''' </summary>
    Private ReadOnly Property ActiveInputRecord() As Main.DefineDistributionInputRecord
        Get
            If m_FormulaSelection Is Nothing Then Return Nothing
            If m_FormulaSelection.InputRecordIndex < 0 Then Return Nothing
            Return m_SerializationRecord.InputRecords(m_FormulaSelection.InputRecordIndex)
        End Get
    End Property

    ''' <summary>
    ''' Builds distribution text for p_FunctionName and hands it to ModifyFormulaSegment. The
    ''' RiskMakeInput request takes a wrapping path instead. Otherwise the text comes from a
    ''' predefined distribution, or from defaults seeded with the replaced date or number, or with
    ''' 1.0.
    ''' </summary>
    Private Sub AddNewDistributionToFormulaSegment(ByVal p_FunctionName As String, ByVal p_ReplacingSegment As TextSegment, Optional ByVal p_PromptWrapMessage As Boolean = False)
        'The p_ReplacingSegment defines the segment to be replaced - an empty segment is the end of formula.
        Dim replacementText As String = Nothing

        ' When the formula has no distribution and its body is a plain number such as "=5", or the
        ' formula is blank, no branch exits. Control then falls through to the general path below
        ' with "MakeInput" as the function name.
        If p_FunctionName.Equals(RISKMAKEINPUT_FUNCTION_NAME, StringComparison.OrdinalIgnoreCase) Then
            'User wants to wrap the selected portion of the formula with a RiskMakeInput function.  Most users that want this also want to choose a distribution
            'function to wrap.  Since the user hasn't chosen a distribution fucntion to wrap with the RiskMakeInput function, the resulting formula won't
            'have a distribution function.

            If Not (m_ParsedFormula.HasDistributionFunction) AndAlso Not String.IsNullOrWhiteSpace(m_Formula) Then
                'A numeric value is in the formula and the user wants to create a distribution with that numeric value.
                Dim valueText As String = If(m_Formula.StartsWith("="), m_Formula.Substring(1), m_Formula)
                If Not IsNumeric(valueText) Then 'Because we are checking formula.HasDistributionFunction above, if we get here there is a number in the formula
                    'other than a distribution function.  For example risksplice(riskuniform(1, 2), Risktriangle(2, 3, 4), .5, 5)
                    Dim replacementTextOuter As String = $"={s_RiskMakeInput_Function}({valueText})"
                    ' The whole string, including its "=", is replaced. "=A1*2" becomes
                    ' "=RiskMakeInput(A1*2)".
                    Dim frmLoc As New TextSegment(0, m_Formula.Length)
                    ModifyFormulaSegment(replacementTextOuter, frmLoc)
                    Exit Sub
                End If
            Else
                'The above sub is to handle the case when there is no distribution in the formula.  If we get here there must be a distribution
                'in the formula.
                Dim segment As TextSegment, addWrap As Boolean = False
                ' Offset of the formula body after a leading "=". Segments built from it leave the
                ' "=" in place.
                Dim textOff As Integer = If(m_Formula.StartsWith("="), 1, 0)

                ' When the current selection is something narrower than the whole body, a
                ' prompting caller asks whether to wrap the whole formula, and "no" wraps only the
                ' selection. Non-prompting callers and an absent selection always wrap the whole
                ' body.
                If m_FormulaSelection IsNot Nothing AndAlso
                   Not (m_FormulaSelection.FormulaSegment = New TextSegment(textOff, m_Formula.Length - textOff)) Then
                    Dim message As String = Localizer.Message("WrapWithRiskMakeInputPrompt")
                    If p_PromptWrapMessage Then
                        addWrap = g_Context.DisplayFormYesNoQuery(Form, message)
                    Else
                        addWrap = True
                    End If
                    segment = If(addWrap, New TextSegment(textOff, m_Formula.Length - textOff), m_FormulaSelection.FormulaSegment)
                Else
                    addWrap = True
                    segment = New TextSegment(textOff, m_Formula.Length - textOff)
                End If

                ' For "=RiskNormal(10,1)+5" (19 characters) the whole-body segment is (1,18). The
                ' result is "=RiskMakeInput(RiskNormal(10,1)+5)".
                Dim outterFunctionText As String = segment.TextSubstring(m_Formula)
                outterFunctionText = StringUtil.RemoveLeadingString(outterFunctionText, "=")
                Dim replacementTextOuter As String = $"{s_RiskMakeInput_Function}({outterFunctionText})"
                ModifyFormulaSegment(replacementTextOuter, segment)

                Exit Sub
            End If
        End If

        ' When the cell has a defined name, the cell's current value seeds the new distribution.
        ' Otherwise the text being replaced does.
        Dim replacementValue As Object = If(m_ExcelNameInCell IsNot Nothing, m_Cell.Value2, p_ReplacingSegment.TextSubstring(m_Formula))

        If g_Context.PredefinedDistributions.ContainsItem(p_FunctionName) Then
            replacementText = g_Context.PredefinedDistributions.Item(p_FunctionName).Definition(True)
        ElseIf DateUtil.IsNonNumericDate(replacementValue) Then
            Dim value As Date = CDate(replacementValue)
            replacementText =
                       RiskDistributionDefaults.ReplacementForDate(g_Context, p_FunctionName, value, True)
        ElseIf IsNumeric(replacementValue) Then
            Dim value As Double = CDbl(replacementValue)
            Dim staticValueArgument As Object = Nothing

            ' The static-value argument is the cell's name or the numeric value. It is used only
            ' when the preference is on and the formula is not the substituted "=0". A cell
            ' holding "=7" thus passes 7, while an originally blank cell passes nothing.
            If m_ExcelNameInCell IsNot Nothing Then
                If g_Context.Preferences.InsertRiskStaticValues And Not (m_FormulaInModifiedInitialBlankState) Then
                    staticValueArgument = m_ExcelNameInCell
                End If
            ElseIf g_Context.Preferences.InsertRiskStaticValues And Not (m_FormulaInModifiedInitialBlankState) Then
                staticValueArgument = value
            End If

            replacementText =
                    RiskDistributionDefaults.ReplacementForNumber(g_Context, p_FunctionName, value, True,
                                                                  staticValueArgument)
        Else
            replacementText =
                    RiskDistributionDefaults.ReplacementForNumber(g_Context, p_FunctionName, 1.0, True)
        End If

        ModifyFormulaSegment(replacementText, p_ReplacingSegment)
    End Sub

    ''' <summary>
    ''' Does nothing unless an input record is selected. Otherwise it overwrites that record's
    ''' segment with the panel's main distribution function text.
    ''' </summary>
    Private Sub UpdateSelectedDistributionWithDistPanelInformation()
        If m_FormulaSelection Is Nothing OrElse m_FormulaSelection.InputRecordIndex < 0 Then Exit Sub
        Dim replacementText As String = m_DistPanel.Distribution(0).ExcelFunction
        Dim tempFormula As New ParsedExcelFormula(g_Context.NativeContext, True, replacementText)
        tempFormula.Dispose()
        ModifyFormulaSegment(replacementText, m_FormulaSelection.FormulaSegment)
    End Sub

    ''' <summary>
    ''' This is the single path for structured edits. It builds the new text, parses it and creates
    ''' a new record mapped from the old one and the replaced segment. Then it swaps all three
    ''' fields and recomputes the selection against the new text.
    ''' </summary>
    Private Sub ModifyFormulaSegment(ByVal p_ReplacementText As String, ByVal p_ReplaceSegment As TextSegment)
        'The p_ReplacingSegment defines the segment to be replaced - an empty segment is the end of formula.
        Dim newFormula As String = m_Formula

        ' An empty segment means append. "=A1" plus "RiskNormal(0,1)" gives "=A1+RiskNormal(0,1)".
        ' A blank formula, or a cell with a defined name, is instead replaced outright by "=" and
        ' the new text.
        If p_ReplaceSegment.IsEmpty Then
            If String.IsNullOrWhiteSpace(newFormula) OrElse (m_ExcelNameInCell IsNot Nothing) Then
                newFormula = "="
            Else
                newFormula &= "+"
            End If
            newFormula &= p_ReplacementText
        Else
            newFormula = newFormula.Substring(0, p_ReplaceSegment.Start) & p_ReplacementText & newFormula.Substring(p_ReplaceSegment.Finish)
        End If

        ' Parsing and mapping happen before any field is assigned. If they throw, the controller's
        ' formula, parse and record stay as they were.
        Dim parsedFormula As New ParsedExcelFormula(g_Context.NativeContext, True, newFormula)
        Dim serializationRecord As New DefineDistributionSerializationRecord(g_Context, m_Cell, parsedFormula, False)
        serializationRecord.MapSerializationInformation(m_SerializationRecord, p_ReplaceSegment)

        m_Formula = newFormula
        m_FormulaInModifiedInitialBlankState = False
        If m_ParsedFormula IsNot Nothing Then m_ParsedFormula.Dispose()
        m_ParsedFormula = parsedFormula
        m_SerializationRecord = serializationRecord

        ' The caret is placed where the appended text starts. In "=A1+RiskNormal(0,1)" (19
        ' characters, 15 appended) that is position 4, so the new distribution becomes the
        ' selection when it maps to an input record.
        If p_ReplaceSegment.IsEmpty Then
            'The replaced segment had no length, so put the selection at the end of the formula, with any M defaults input selected
            m_FormulaSelection = FormulaSelectionFromTextSelection(New TextSegment(Len(m_Formula) - Len(p_ReplacementText), 0))
        Else
            ' A one-character selection at the start of the replaced text is used, so the new
            ' token there, usually the new input record, is the one picked.
            m_FormulaSelection = FormulaSelectionFromTextSelection(New TextSegment(p_ReplaceSegment.Start, 1))
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the text is unchanged or parses successfully. It returns False on any
    ''' exception, and because fields are assigned only after parsing, a rejected edit leaves the
    ''' previous state untouched.
    ''' </summary>
    Private Function CommitFreeEditedFormula(ByVal p_ModifiedFormula As String) As Boolean
        Try
            If p_ModifiedFormula = m_Formula Then
                m_FormulaSelection = FormulaSelectionFromTextSelection(m_View.FormulaHighlightedSegment)
                'Nothing changed
                Return True
            End If

            Dim parsedFormula As New ParsedExcelFormula(g_Context.NativeContext, True, p_ModifiedFormula)
            Dim serializationRecord As New DefineDistributionSerializationRecord(g_Context, m_Cell, parsedFormula, False)
            serializationRecord.MapSerializationInformation(m_SerializationRecord)

            m_Formula = p_ModifiedFormula
            m_FormulaInModifiedInitialBlankState = False
            If m_ParsedFormula IsNot Nothing Then m_ParsedFormula.Dispose()
            m_ParsedFormula = parsedFormula
            m_SerializationRecord = serializationRecord
            m_FormulaSelection = FormulaSelectionFromTextSelection(m_View.FormulaHighlightedSegment)
            ' Setting -1 differs from every valid record index, so the next UpdateDialog_Graph
            ' rebuilds the graph manager for the new record.
            m_DistributionRecordDisplayedInGraphManager = -1
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Updating"

    ''' <summary>
    ''' Chooses the UI mode in this order: free edit when enabled, then function selector when no
    ''' input record is selected, otherwise panel edit. It updates label highlighting and delegates
    ''' to the mode's refresher. Exceptions are swallowed so a failed refresh cannot crash the
    ''' dialog, and m_PreventEvents is always cleared.
    ''' </summary>
    Private Sub UpdateDialog(ByVal p_UpdateMode As UpdateDialogMode)

        Try
            m_PreventEvents = True

            With m_View.Configuration
                .AddOverlayEnabled = False
                .ClearOverlaysEnabled = False

                Dim lastUIMode = .UIMode
                If m_FreeEditingEnabled Then
                    .UIMode = DefineDistributionDialogConfiguration.InterfaceMode.FreeEdit
                ElseIf m_FormulaSelection Is Nothing OrElse m_FormulaSelection.InputRecordIndex < 0 Then
                    .UIMode = DefineDistributionDialogConfiguration.InterfaceMode.FunctionSelector
                Else
                    .UIMode = DefineDistributionDialogConfiguration.InterfaceMode.PanelEdit
                End If

                ' An input with an explicit name taken from a range of exactly two separate cells
                ' gets those cells highlighted. Otherwise the automatic label cells are
                ' highlighted only while the default name is in use, and highlighting is cleared
                ' in all other cases.
                If Not m_AutoNameHighlightCells Is Nothing Then
                    Dim inputRecord As DefineDistributionInputRecord = Me.ActiveInputRecord
                    If (Not (inputRecord Is Nothing) AndAlso Not (inputRecord.Input.DefaultNameInUse)) Then
                        If inputRecord.Input.Definition.Name.Source = FlexibleValueSource.Range Then
                            Dim rng As Range = inputRecord.Input.Definition.Name.ValueAsRange
                            If rng.Cells.Count = 2 AndAlso rng.Areas.Count = 2 Then
                                g_ExcelInterface.ColorCellsManager.HighlightCells(rng)
                            End If
                        End If
                    Else
                        If UpdateDialog_AutomaticNamesShouldBeHighlighted() Then
                            g_ExcelInterface.ColorCellsManager.HighlightCells(m_AutoNameHighlightCells)
                        Else
                            g_ExcelInterface.ColorCellsManager.RemoveCellHighlighting()
                        End If
                    End If
                End If

                Select Case .UIMode
                    Case DefineDistributionDialogConfiguration.InterfaceMode.FreeEdit
                        UpdateDialog_FreeEdit(p_UpdateMode)
                    Case DefineDistributionDialogConfiguration.InterfaceMode.FunctionSelector
                        UpdateDialog_FunctionSelector(p_UpdateMode, lastUIMode)
                    Case DefineDistributionDialogConfiguration.InterfaceMode.PanelEdit
                        UpdateDialog_PanelEdit(p_UpdateMode)
                End Select
            End With

            m_View.UpdateDialogState()
        Catch ex As Exception
            'Prevent updates from leading to crash
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    Private Function UpdateDialog_AutomaticNamesShouldBeHighlighted() As Boolean
        If m_AutoNameHighlightCells Is Nothing Then Return False

        Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord
        If inputRecord Is Nothing Then Return False
        If inputRecord.Input.DefaultNameInUse = True Then Return True

        Return False
    End Function

    Private Sub UpdateDialog_FreeEdit(ByVal p_UpdateMode As UpdateDialogMode)
        '  DoNothing
    End Sub

    ''' <summary>
    ''' The prompt follows the current selection. With no selection it depends on whether the
    ''' formula is blank. Otherwise a number, date text or other token each get their own prompt.
    ''' Focus moves to the selector only when the dialog has just switched into this mode.
    ''' </summary>
    Private Sub UpdateDialog_FunctionSelector(ByVal p_UpdateMode As UpdateDialogMode, ByVal p_OLDUIMode As DefineDistributionDialogConfiguration.InterfaceMode)
        Me.UpdateDialog_FormulaBar()

        Dim prompt As String
        If m_FormulaSelection Is Nothing Then
            If String.IsNullOrWhiteSpace(m_Formula) Then
                prompt = Me.Localizer.MiscText("DistributionSelectorPrompt_ChooseDistributionForCell")
            Else
                prompt = Me.Localizer.MiscText("DistributionSelectorPrompt_ChooseDistributionToAppendToTheEnd")
            End If
        Else
            Select Case m_FormulaSelection.Type
                Case FormulaSelectionType.Number
                    prompt = Me.Localizer.MiscText("DistributionSelectorPrompt_ChooseDistributionToReplaceNumber")
                Case FormulaSelectionType.DateText
                    prompt = Me.Localizer.MiscText("DistributionSelectorPrompt_ChooseDistributionToReplaceDate")
                Case Else
                    prompt = Me.Localizer.MiscText("DistributionSelectorPrompt_ChooseDistributionToReplaceFormula")
            End Select
        End If
        m_View.DistributionSelector.Prompt = prompt

        If p_OLDUIMode <> DefineDistributionDialogConfiguration.InterfaceMode.FunctionSelector Then
            m_View.SetFocusToDistSelector()
        End If
    End Sub

    ''' <summary>
    ''' GraphChangeEvent skips the graph rebuild, because the change came from the graph itself.
    ''' FormulaChangedInPanel skips repopulating the panel, so the user's in-progress panel edit is
    ''' not overwritten. The graph's current serialization is then stored back on the selected
    ''' record.
    ''' </summary>
    Private Sub UpdateDialog_PanelEdit(ByVal p_UpdateMode As UpdateDialogMode)
        Dim config = m_View.Configuration
        Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord

        Me.UpdateDialog_FormulaBar()

        If p_UpdateMode <> UpdateDialogMode.GraphChangeEvent Then Me.UpdateDialog_Graph()
        If p_UpdateMode <> UpdateDialogMode.FormulaChangedInPanel Then Me.UpdateDialog_DistributionPanel(inputRecord)

        If inputRecord IsNot Nothing Then
            config.AddOverlayEnabled = (inputRecord.Overlays.Count < MAX_NUM_OVERLAYS)
            config.ClearOverlaysEnabled = (inputRecord.Overlays.Count > 0)
        End If
        If inputRecord IsNot Nothing And m_GraphControl.Graph IsNot Nothing Then _
          m_SerializationRecord.InputRecords(m_FormulaSelection.InputRecordIndex).SetGraphSerializationString(m_GraphControl.Graph.SerializeToString(), False)
    End Sub

    Private Sub UpdateDialog_FormulaBar()
        Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord

        m_View.FormulaText = m_Formula
        ' With no selection the highlight is a zero-length segment at the end of the formula,
        ' where an appended distribution would go.
        m_View.FormulaHighlightedSegment = If(m_FormulaSelection Is Nothing, New TextSegment(m_Formula.Length, 0), m_FormulaSelection.FormulaSegment)
        With m_View.Configuration
            .ReplaceFormulaSelectionEnabled = (m_FormulaSelection IsNot Nothing)
            .AppendDistributionEnabled = (.UIMode <> DefineDistributionDialogConfiguration.InterfaceMode.FreeEdit)
            .RemoveSelectedDistributionEnabled = (inputRecord IsNot Nothing) AndAlso (.UIMode = DefineDistributionDialogConfiguration.InterfaceMode.PanelEdit)
        End With
    End Sub

    ''' <summary>
    ''' Redraw is suspended while the graph is rebuilt, and restored in Finally. The manager is
    ''' recreated when the selected record changed. When the record has no stored graph string, the
    ''' freshly built graph's serialization is saved into it after Update.
    ''' </summary>
    Private Sub UpdateDialog_Graph()
        Dim existingRedrawState As Boolean = m_GraphControl.Redraw
        m_GraphControl.Redraw = False

        Try
            If m_GraphManager IsNot Nothing AndAlso
              m_FormulaSelection.InputRecordIndex <> m_DistributionRecordDisplayedInGraphManager Then
                m_GraphControl.Graph = Nothing
                m_GraphManager.Dispose()
                m_GraphManager = Nothing
            End If

            Dim inputRecordNeedsUpdating As Boolean = False
            If m_GraphManager Is Nothing Then
                Dim graphSerializationString = Me.ActiveInputRecord.GraphSerializationString
                m_GraphManager = New TheoreticalDistributionGraphManager(g_Context, True, graphSerializationString)
                inputRecordNeedsUpdating = String.IsNullOrEmpty(graphSerializationString)
            End If

            ' The main input is curve 0 and overlay i is curve i+1. The distribution panel uses
            ' the same indexes, as do RemoveCurve and GetLegendBitmap.
            Dim curves As New List(Of Main.ModelInput)
            Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord
            If inputRecord IsNot Nothing Then
                curves.Add(inputRecord.Input)
                curves.AddRange(inputRecord.Overlays)
            End If
            m_GraphManager.CurveSources = curves

            m_GraphManager.Update()
            If inputRecordNeedsUpdating Then _
              inputRecord.SetGraphSerializationString(m_GraphManager.Graph.SerializeToString(), True)

            m_GraphControl.Graph = m_GraphManager.Graph
        Finally
            m_GraphControl.Redraw = existingRedrawState
            ' The displayed index is recorded even if building the graph failed, so the next call
            ' does not try to rebuild for the same record.
            m_DistributionRecordDisplayedInGraphManager = m_FormulaSelection.InputRecordIndex
        End Try
    End Sub

    ''' <summary>
    ''' Panel slot 0 holds the main distribution and slots 1 to n hold the overlays, each with the
    ''' legend icon of the graph curve at the same index. A missing main icon is tolerated, but any
    ''' other failure clears the panel.
    ''' </summary>
    Private Sub UpdateDialog_DistributionPanel(ByVal p_InputRecord As Main.DefineDistributionInputRecord)
        Try
            m_DistPanel.Redraw = False

            m_DistPanel.IsReadOnly = m_View.Configuration.IsReadOnly
            m_DistPanel.AllowLockIfReadOnly = m_View.Configuration.IsSRAModelCell
            m_DistPanel.AllowCollectIfReadOnly = m_View.Configuration.IsSRAModelCell
            m_DistPanel.AllowMultiWay = p_InputRecord.Input.IsWhatIfAnalysisAllowed
            m_DistPanel.IsRiskMakeInput = p_InputRecord.Input.IsRiskMakeInput

            ' The icon is 16 pixels scaled by the form's DPI factor, so a 1.5 factor gives 24 by
            ' 24.
            Dim iconSide As Integer = CInt(WinFormUtil.DPIScaleFactor(Form, True) * 16)
            Dim iconSize As New Size(iconSide, iconSide)
            m_DistPanel.ClearDistributions()
            m_DistPanel.Distribution(0) = p_InputRecord.Input.ConstructEditableDefinition()
            Try
                m_DistPanel.DistributionImage(0) = m_GraphManager.DistributionGraph.Curves(0).GetLegendBitmap(iconSize)
            Catch ex As Exception
                m_DistPanel.DistributionImage(0) = Nothing
            End Try

            For i As Integer = 0 To p_InputRecord.Overlays.Count - 1
                m_DistPanel.Distribution(i + 1) = p_InputRecord.Overlays(i).ConstructEditableDefinition()
                m_DistPanel.DistributionImage(i + 1) = m_GraphManager.DistributionGraph.Curves(i + 1).GetLegendBitmap(iconSize)
            Next
        Catch ex As Exception
            m_DistPanel.ClearDistributions()
        Finally
            m_DistPanel.Redraw = True
        End Try
    End Sub

#End Region

#Region "View - general event handlers"

    ''' <summary>
    ''' Index 0 is the main distribution. Switching it to RiskMakeInput with whole-expression
    ''' replacement wraps the entire formula, while other changes rewrite only the selected input's
    ''' segment. Overlay changes replace that overlay with an input that has no place in the
    ''' formula.
    ''' </summary>
    Private Sub DistPanel_DistributionChanged(p_Index As Integer, p_WasMakeInput As Boolean, p_ReplaceWholeExpression As Boolean) Handles m_DistPanel.DistributionChanged
        If m_PreventEvents Then Exit Sub

        Try
            'EXAMPLE: When switching the distribution to RiskMakeInput you want the whole distribution expression replaced.
            ' m_DistPanel.Distribution(0).  This will become  RiskMakeInput(riskname(), exponential())
            ' but you want RiskMakeInput(riskname(), exponential()) to be out in front where the distribution used to be: 
            ' riskname("Cell9") + riskMakeInput( riskExponential()) 
            If p_Index = 0 Then
                If p_ReplaceWholeExpression AndAlso Not m_DistPanel.Distribution(0) Is Nothing AndAlso
                   m_DistPanel.Distribution(0).Parameterization.DistributionType = DT.Core.FitLib.DistributionType.MakeInput Then
                    If String.IsNullOrEmpty(m_Formula) Then Exit Sub

                    Dim outerFunctionText As String = StringUtil.RemoveLeadingString(m_Formula, "=")
                    Dim replacementTextOuter As String = $"{s_RiskMakeInput_Function}({outerFunctionText})"
                    Dim off As Integer = If(m_Formula.StartsWith("="), 1, 0)
                    Dim frmLoc As New TextSegment(off, m_Formula.Length - off)
                    ModifyFormulaSegment(replacementTextOuter, frmLoc)
                Else
                    UpdateSelectedDistributionWithDistPanelInformation()
                End If
            Else
                'The distribution panel says that the formula segment for the overlay has changed.  If we get here
                'then the distribution in the formula segment of the overlay didn't match the distribution displayed in the
                'distribution panel for the overlay. This could happen if the user selects different distributions from the
                'drop down list.  in this case just set the formula segment to an empty segment.
                Dim formula As String = m_DistPanel.Distribution(p_Index).ExcelFunction
                Dim emptyTextSegment As New TextSegment()
                Dim modelInput As New Main.UnscannedModelInput(g_Context, m_Cell, emptyTextSegment, formula, p_Index,
                                                               False)
                ' The overlay list is zero-based while panel slot 0 is the main distribution,
                ' hence the minus one.
                ActiveInputRecord.Overlays(p_Index - 1) = modelInput
            End If

            ' A full update is used when RiskMakeInput is involved, since the formula's structure
            ' changed. Otherwise the panel is left alone so it keeps what the user is editing.
            UpdateDialog(If(p_WasMakeInput OrElse p_ReplaceWholeExpression, UpdateDialogMode.Full, UpdateDialogMode.FormulaChangedInPanel))
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToChangeDistribution"))
        End Try
    End Sub

    ''' <summary>
    ''' Panel slot p_DistIndex matches overlay p_DistIndex-1 and graph curve p_DistIndex.
    ''' </summary>
    Private Sub DistPanel_OverlayRemoved(p_DistIndex As Integer) Handles m_DistPanel.OverlayRemoved
        Try
            Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord
            If inputRecord Is Nothing Then Exit Sub

            inputRecord.Overlays.RemoveAt(p_DistIndex - 1)
            If m_GraphManager IsNot Nothing Then _
              m_GraphManager.RemoveCurve(p_DistIndex)
            UpdateDialog(UpdateDialogMode.Full)
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToRemoveOverlay"))
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the main distribution with an overlay. inputRecord is captured before
    ''' ModifyFormulaSegment, so it still refers to the old record and the old main input.
    ''' ActiveInputRecord after the edit is the new record, which receives the old main input as an
    ''' overlay in the promoted overlay's place.
    ''' </summary>
    Private Sub DistPanel_MainDistributionReplaced(ByVal p_DistIndex As Integer, ByVal p_UpdatedLocalFunction As String) Handles m_DistPanel.MainDistributionReplaced
        Try
            Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord
            If inputRecord Is Nothing Then Exit Sub

            ModifyFormulaSegment(p_UpdatedLocalFunction, m_FormulaSelection.FormulaSegment)

            Dim emptyTextSegment As New TextSegment()
            Dim modelInputMain As New Main.UnscannedModelInput(g_Context, m_Cell, emptyTextSegment, inputRecord.Input.LocalFunction, inputRecord.Input.InputIndexInFormula, False)

            ' When the new record has no overlays, the old record's overlays are copied except the
            ' promoted one, and then the old main input is inserted. Old [A,B] with p_DistIndex 1
            ' gives [B], then [M,B].
            If ActiveInputRecord.Overlays.Count = 0 Then
                Dim overlayIndex As Integer = 0
                For Each overlay In inputRecord.Overlays
                    If Not (overlayIndex = p_DistIndex - 1) Then
                        ActiveInputRecord.Overlays.Add(overlay)
                    End If
                    overlayIndex += 1
                Next
                ActiveInputRecord.Overlays.Insert(p_DistIndex - 1, modelInputMain)
            Else
                ' With [A,B] and p_DistIndex 2, inserting the old main input at 1 gives [A,M,B],
                ' and removing index 2 drops the promoted B, leaving [A,M].
                ActiveInputRecord.Overlays.Insert(p_DistIndex - 1, modelInputMain)
                ActiveInputRecord.Overlays.RemoveAt(p_DistIndex)
            End If

            UpdateDialog(UpdateDialogMode.Full)
            g_Context.Telemetry.RecordEvent_DefineDistribution_ReplaceWithOverlay()
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, "Unable to replace the main distribution")
        End Try
    End Sub

    Public Sub DistPanel_DisplayExcelSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_DistPanel.DisplayExcelRangeSelector
        CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    Private Sub DistPanel_DistributionHelpRequest(ByVal p_FunctionName As String) Handles m_DistPanel.DistributionHelpRequest
        Dim helpContent As HelpContext = RiskFunctions.FunctionHelp(g_Context, p_FunctionName, True)
        g_Context.DisplayHelp(helpContent)
    End Sub

    ''' <summary>
    ''' Selection changes are ignored while the view is being updated by the controller and while
    ''' free editing, because the text may not match the parsed formula.
    ''' </summary>
    Private Sub View_FormulaSelectionChanged(p_SelectedSegment As TextSegment) Handles m_View.FormulaSelectionChanged
        If m_PreventEvents Then Exit Sub
        If m_FreeEditingEnabled Then Exit Sub

        m_FormulaSelection = FormulaSelectionFromTextSelection(p_SelectedSegment)
        UpdateDialog(UpdateDialogMode.Full)
    End Sub

    Private Sub View_StartFreeEditing() Handles m_View.StartFreeEditing
        m_FreeEditingEnabled = True
        UpdateDialog(UpdateDialogMode.Full)
    End Sub

    ''' <summary>
    ''' An invalid formula asks the user whether to keep editing. Answering yes stays in free-edit
    ''' mode, and no drops the edit and returns to the last valid formula.
    ''' </summary>
    Private Sub View_CommitFreeEditing(p_FormulaText As String) Handles m_View.CommitFreeEditing
        If CommitFreeEditedFormula(p_FormulaText) Then
            m_FreeEditingEnabled = False
        Else
            m_FreeEditingEnabled = g_Context.DisplayFormYesNoQuery(Form, Localizer.Message("FreeEditYouveEnteredInvalidFormula"))
        End If
        UpdateDialog(UpdateDialogMode.Full)
    End Sub

    Private Sub View_CancelFreeEditing() Handles m_View.CancelFreeEditing
        m_FreeEditingEnabled = False
        UpdateDialog(UpdateDialogMode.Full)
    End Sub

    ''' <summary>
    ''' The user picks a cell in Excel. ExcelDistributionSelectionValidationCallback checks it
    ''' before ReplaceFormulaSelectionCallback runs.
    ''' </summary>
    Private Sub View_ReplaceFormulaSelection() Handles m_View.ReplaceFormulaSelection
        'Get an Excel cell that has a formula to be replaced
        Dim args As New ExcelRangeSelectorEventArgs(g_Context, AddressOf ReplaceFormulaSelectionCallback, Nothing,
                                      Localizer.Message("SelectCellContainingDistribution"),
                                      AddressOf ExcelDistributionSelectionValidationCallback, Nothing)
        CloseTemporarilyToDisplayRangeSelector(args)
    End Sub

    Private Sub ReplaceFormulaSelectionCallback(ByVal p_Range As Range)
        Try
            ' The picked cell's formula is qualified relative to m_Cell so references still
            ' resolve once moved. Only its first input replaces the current selection.
            Dim thisCallFormula = FormulaUtil.GetExternallyQualifiedFormula(m_Cell, p_Range, XLRange.GetFormulaXLocal(g_Context, p_Range), True)
            Dim newLocalFunction As String = (New Main.ModelFormula(g_Context, m_Cell, thisCallFormula)).Inputs(0).LocalFunction
            ModifyFormulaSegment(newLocalFunction, m_FormulaSelection.FormulaSegment)
            UpdateDialog(UpdateDialogMode.Full)
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToReplaceFormulaSelection"))
        End Try
    End Sub

    Private Sub View_AppendDistribution() Handles m_View.AppendDistribution
        Try
            Dim funcName As String = Nothing
            Dim success As Boolean = SelectFunctionDialog.Display(g_Context, Form, funcName, Localizer.MiscText("DistributionSelectorPrompt_SelectDistributionToAppendToTheFormula"), False)
            If Not success Then Exit Sub

            AddNewDistributionToFormulaSegment(funcName, New TextSegment())
            UpdateDialog(UpdateDialogMode.Full)
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToAppendDistribution"))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the selected input's segment with the input's own ReplacementText. When a "@" sits
    ''' just before the segment, the segment is widened by one to the left so the "@" is removed
    ''' too.
    ''' </summary>
    Private Sub View_RemoveSelectedDistribution() Handles m_View.RemoveSelectedDistribution
        Try
            Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord
            If inputRecord Is Nothing Or m_FormulaSelection Is Nothing Then Exit Sub
            Dim seg = inputRecord.Input.FormulaSegment
            If (seg.Start) > 0 AndAlso m_Formula.Substring(seg.Start - 1, 1) = "@" Then
                'Case in Excel like "@riskname("Uniform")": Looking for at-sign in front of name, if so then remove it.
                'Anything more complicated ("for example something@riskname(...)") then assume that the user knows
                'what he/she is doing, and leave it alone.
                seg = New TextSegment(seg.Start - 1, seg.Length + 1)
            End If
            ModifyFormulaSegment(inputRecord.Input.ReplacementText(), seg)
            UpdateDialog(UpdateDialogMode.Full)
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToRemoveDistribution"))
        End Try
    End Sub

    ''' <summary>
    ''' No prompt is requested here. A selection narrower than the whole formula is therefore always
    ''' wrapped together with the rest of the formula.
    ''' </summary>
    Private Sub View_WrapSelectedWithRiskMakeInput() Handles m_View.WrapWithMakeInput
        Try
            AddNewDistributionToFormulaSegment(RISKMAKEINPUT_FUNCTION_NAME, New TextSegment())
            UpdateDialog(UpdateDialogMode.Full)
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToWrapWithRiskMakeInput"))
        End Try
    End Sub

    Private Sub View_DisplayGraphFormattingOptions() Handles m_View.DisplayGraphFormattingOptions
        Try
            m_GraphControl.Graph.ShowOptionsDialog()
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToChangeGraphFormattingOptions"))
        End Try
    End Sub

#End Region

#Region "View - graph and distribution panel event handlers"

    Private Sub View_AddOverlay() Handles m_View.AddOverlay
        Try
            If Me.ActiveInputRecord Is Nothing Then Exit Sub

            Dim funcName As String = Nothing
            Dim success As Boolean = SelectFunctionDialog.Display(g_Context, Form, funcName, Localizer.MiscText("DistributionSelectorPrompt_SelectDistributionToOverlay"), True)
            If Not success Then Exit Sub

            ' Choosing "Excel" takes the overlay from a distribution in another cell through the
            ' range selector. Any other choice is built directly by AddOverlay.
            If funcName = "Excel" Then
                Dim args As New ExcelRangeSelectorEventArgs(g_Context, AddressOf AddOverlayExcelSelectionCallback, Nothing,
                                              Localizer.Message("SelectCellContainingDistribution"),
                                              AddressOf ExcelDistributionSelectionValidationCallback, Nothing)
                CloseTemporarilyToDisplayRangeSelector(args)
            Else
                AddOverlay(funcName)
            End If
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToAddOverlay"))
        End Try
    End Sub

    ''' <summary>
    ''' Unlike ReplaceFormulaSelectionCallback, the model formula is built against the picked cell.
    ''' The new overlay is appended, and panel slot Overlays.Count is the one it occupies.
    ''' </summary>
    Private Sub AddOverlayExcelSelectionCallback(ByVal p_Range As Range)
        Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord
        If inputRecord Is Nothing Then Exit Sub

        Dim thisCallFormula = FormulaUtil.GetExternallyQualifiedFormula(m_Cell, p_Range, XLRange.GetFormulaXLocal(g_Context, p_Range), True)

        Dim modelInput As Main.ModelInput = (New Main.ModelFormula(g_Context, p_Range, thisCallFormula)).Inputs(0)
        inputRecord.Overlays.Add(modelInput)
        UpdateDialog(UpdateDialogMode.Full)
        m_DistPanel.SelectDistribution(inputRecord.Overlays.Count)
        g_Context.Telemetry.RecordEvent_DefineDistribution_AddOverlay 'Implicit through control ("Telemetry")
    End Sub

    ''' <summary>
    ''' Predefined distributions supply their stored definition. Otherwise the main input's editable
    ''' definition is matched to the new function name. If that throws, defaults are used with the
    ''' main input's date formatting. Each overlay shares the main input's formula index and has an
    ''' empty segment.
    ''' </summary>
    Private Sub AddOverlay(ByVal p_FunctionName As String)
        Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord
        If inputRecord Is Nothing Then Exit Sub

        Dim modelInput As Main.UnscannedModelInput = Nothing

        If g_Context.PredefinedDistributions.ContainsItem(p_FunctionName) Then
            Dim distributionDefinition = g_Context.PredefinedDistributions.Item(p_FunctionName).Definition(True)
            modelInput = New Main.UnscannedModelInput(g_Context, m_Cell, New TextSegment(), distributionDefinition, inputRecord.Input.InputIndexInFormula, False)
        Else
            Try
                Dim distributionDefinition = inputRecord.Input.ConstructEditableDefinition().Match(p_FunctionName)
                modelInput = New Main.UnscannedModelInput(g_Context, m_Cell, New TextSegment(), distributionDefinition.ExcelFunction, inputRecord.Input.InputIndexInFormula, False)
            Catch ex As Exception 'Only if null
                Dim defaultDistribution = Main.RiskDistributionDefaults.DefaultSimple(g_Context, p_FunctionName, True,
                                                                                 inputRecord.Input.UseDateFormatting)
                modelInput = New Main.UnscannedModelInput(g_Context, m_Cell, New TextSegment(), defaultDistribution, inputRecord.Input.InputIndexInFormula, False)
            End Try
        End If
        inputRecord.Overlays.Add(modelInput)
        UpdateDialog(UpdateDialogMode.Full)
        m_DistPanel.SelectDistribution(inputRecord.Overlays.Count)
        g_Context.Telemetry.RecordEvent_DefineDistribution_AddOverlay 'Implicit through control ("Telemetry")
    End Sub

    Private Sub View_ClearOverlays() Handles m_View.ClearOverlays
        Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord
        If inputRecord Is Nothing Then Exit Sub

        inputRecord.Overlays.Clear()
        UpdateDialog(UpdateDialogMode.Full)
    End Sub

    ''' <summary>
    ''' Clearing overlays and the stored graph string, then dropping the manager, makes
    ''' UpdateDialog_Graph build a fresh default graph. It then saves that graph's serialization to
    ''' the record again.
    ''' </summary>
    Private Sub View_ResetSettingsToDefaults() Handles m_View.ResetSettingsToDefaults
        Try
            Dim inputRecord As Main.DefineDistributionInputRecord = Me.ActiveInputRecord
            If inputRecord Is Nothing Then Exit Sub
            inputRecord.Overlays.Clear()

            inputRecord.SetGraphSerializationString(Nothing, False)
            If m_GraphManager IsNot Nothing Then
                m_GraphControl.Graph = Nothing
                m_GraphManager.Dispose()
            End If
            m_GraphManager = Nothing
            UpdateDialog(UpdateDialogMode.Full)
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToResetTheGraph"))
        End Try
    End Sub

#End Region

#Region "Distribution selector view event handlers"

    Private Sub DistSelector_DistributionChoiceMade(ByVal p_DistFunctionName As String) Handles m_DistSelector.DistributionChoiceMade
        ChangeDistributionType(p_DistFunctionName)
    End Sub

    Private Sub DistSelector_SelectedDistributionChanged(p_FunctionName As String) Handles m_DistSelector.SelectedDistributionChanged
        If m_PreventEvents Then Exit Sub
        UpdateDialog(UpdateDialogMode.Full)
    End Sub
    Private Sub m_DistSelector_SelectedCategoryChanged(p_Category As Risk.Main.RiskFunctions.Category) Handles m_DistSelector.SelectedCategoryChanged
        If m_PreventEvents Then Exit Sub
        UpdateDialog(UpdateDialogMode.Full)
    End Sub


    Private Sub View_DistributionSelected(p_DistFunctionName As String) Handles m_View.DistributionSelected
        ChangeDistributionType(p_DistFunctionName)
    End Sub

    ''' <summary>
    ''' Replaces the current selection, or appends when there is none. Prompting is enabled, so a
    ''' RiskMakeInput choice asks whether to wrap the whole formula.
    ''' </summary>
    Private Sub ChangeDistributionType(p_DistFunctionName As String)
        If m_PreventEvents Then Exit Sub

        Try
            AddNewDistributionToFormulaSegment(p_DistFunctionName, If(m_FormulaSelection IsNot Nothing, m_FormulaSelection.FormulaSegment, New TextSegment()), True)
            UpdateDialog(UpdateDialogMode.Full)
        Catch ex As Exception
            g_Context.DisplayAppException(
                ex, Localizer.Message("UnableToChangeDistribution"))
        End Try
    End Sub

#End Region

#Region "Graph event handlers"

    Private Sub GraphControl_GraphChange(sender As Object, e As EventArgs) Handles m_GraphControl.GraphChange
        ' The GraphChangeEvent mode refreshes everything except the graph that raised the event.
        If Not m_PreventEvents Then UpdateDialog(UpdateDialogMode.GraphChangeEvent)
    End Sub

    Private Sub GraphControl_ChartInExcelRequest(sender As Object, e As EventArgs) Handles m_GraphControl.ChartInExcelRequest
        ' Runs while the dialog is temporarily closed. The callout is hidden during charting, and
        ' the edited cell is reselected afterwards so the dialog reopens next to it.
        Dim chartInExcel = Sub()
                               Try
                                   m_Callout.ManuallyHidden = True
                                   m_GraphControl.Graph.ChartInExcelInteractive(Form)
                               Catch ex As Exception
                                   g_Context.DisplayAppException(ex, Localizer.Message("ChartInExcelFailed"))
                               Finally
                                   XLRange.SetAsSelection(m_Cell)
                                   m_Callout.ManuallyHidden = False
                               End Try
                           End Sub
        CloseTemporarily(chartInExcel)
    End Sub

    Private Sub View_AddInputToLibrary() Handles m_View.AddInputToLibrary
        Try
            Dim predefDist As New Main.PredefinedDistribution(g_Context,
                                         g_Context.PredefinedDistributions.GetUnusedDefaultName(), False)
            ' The library entry gets the text of the current selection and an unused default name.
            ' The predefined distribution dialog then lets the user adjust it.
            predefDist.Definition(True) = m_FormulaSelection.FormulaSegment.TextSubstring(m_Formula)
            predefDist.Description = Localizer.MiscText("PredefinedDistributionDefaultDescription") 'Blank descriptions are annoying
            PredefinedDistributionDialogController.Display(predefDist)
        Catch ex As Exception
            g_Context.DisplayAppException(
              ex, Localizer.Message("UnableToAddItem"))
        End Try
    End Sub

    ''' <summary>
    ''' The window closes only when p_ActuallyCloseWindow ends up True. A failed write, or a
    ''' rejected error result, returns early and keeps the dialog open. Read-only cells skip the
    ''' write unless they are SRA model cells.
    ''' </summary>
    Private Sub View_HandleDialogOK(ByRef p_ActuallyCloseWindow As Boolean) Handles m_View.HandleDialogOK
        p_ActuallyCloseWindow = False

        If Not m_View.Configuration.IsReadOnly OrElse m_View.Configuration.IsSRAModelCell Then
            Try
                XLRange.SetFormulaXLocal(g_Context, m_Cell, m_Formula)
            Catch ex As Exception
                g_Context.DisplayFormMessage(Form, Localizer.Message("UnableToWriteFormula"))
                Exit Sub
            End Try

            ' If the user declines an error result, the original formula is restored before
            ' returning, so the cell is not left holding the failed attempt.
            If XLApplication.IsExcelErrorValue(m_Cell.Value) Then
                If Not g_Context.DisplayAppYesNoQuery(Localizer.Message("ThisFormulaGeneratesError"), DisplayAlertsOffQueryAction.UseDefault) Then
                    'Replace the formula if they click no, because the attempted write will usually clear it or replace it with an unparsable version
                    XLRange.SetFormulaXLocal(g_Context, m_Cell, m_OriginalFormula)
                    Exit Sub
                End If
            End If

            'turn off date formatting if the user isn't using it to avoid the situation where the formatted cell has 40202 in it
            '(date format with a number in it), and the user selects Use Date Formatting = false.  Now City Under Water, which
            'is using functions on a date format instead of numbers.  Also, turn date formatting on when the user uses it
            Try
                ' Only top-level inputs (InputDepth 0) decide date formatting. A date-formatted
                ' cell with none of them using dates has its format cleared, and the reverse case
                ' gets a date format.
                Dim cellIsFormattedAsDate = Dtools.RiskCellIsFormattedAsDate(m_Cell)
                Dim distHasDateFormat = False
                For Each diRecord In m_SerializationRecord.InputRecords
                    If diRecord.InputDepth = 0 Then
                        If diRecord.Input.UseDateFormatting Then
                            distHasDateFormat = True
                            Exit For
                        End If
                    End If
                Next
                'we are going to leave the dates as dates (Instead of introducing serial numbers into the cell and unhelpful formats)
                If cellIsFormattedAsDate And Not distHasDateFormat Then
                    m_Cell.NumberFormat = ""
                ElseIf Not (cellIsFormattedAsDate) And distHasDateFormat Then
                    'Later releases may have more than two types of dates.  Soo if localization occurs you might have to deal with that.
                    m_Cell.NumberFormat = "m/d/yyyy"
                End If
            Catch ex As Exception
                'currently we silently fail on behavior that is not critical
                Exit Try
            End Try
        End If

        Try
            ' Telemetry failures are only logged, so they cannot stop the dialog from closing.
            Dim serialTakenFromSerializationRecord As New List(Of String)
            Dim isMakeInput As Boolean = False
            For Each ir As Main.DefineDistributionInputRecord In m_SerializationRecord.InputRecords
                serialTakenFromSerializationRecord.Add(ir.Input.FunctionName)
                If ir.Input.Definition.Parameterization.DistributionType = DT.Core.FitLib.DistributionType.MakeInput Then
                    isMakeInput = True
                End If
            Next
            g_Context.Telemetry.RecordEvent_DefineDistribution_AddEdit(serialTakenFromSerializationRecord) 'Implicit through control ("Telemetry")
            If isMakeInput Then g_Context.Telemetry.RecordEventSimple("RiskMakeInput", "AddEdit")
        Catch ex As Exception
            g_Context.DebugLog.WriteText("Error writing telemetry: " & ex.Message)
        End Try

        p_ActuallyCloseWindow = True
    End Sub

#End Region

#Region "Private helper functions"

    Private Function TextSegmentFromToken(ByVal p_Token As ParsedExcelFormula.Token) As TextSegment
        Return New TextSegment(p_Token.Position.Start, p_Token.Length)
    End Function

    ''' <summary>
    ''' A picked cell must be a single cell in the same workbook as m_Cell, with at least one
    ''' distribution input. Its first input must also be editable, since both callbacks use
    ''' Inputs(0).
    ''' </summary>
    Private Function ExcelDistributionSelectionValidationCallback(ByVal p_Range As Range) As Boolean
        If XLRange.ContainsMultipleCells(p_Range) Then
            g_Context.DisplayFormError(Form, Localizer.Message("ChooseSingleCell"))
            Return False
        End If

        Dim cellWorkbook As Workbook = XLRange.ParentWorkbook(m_Cell)
        Dim rangeWorkbook As Workbook = XLRange.ParentWorkbook(p_Range)
        If Not XLWorkbook.Equivalent(cellWorkbook, rangeWorkbook) Then
            g_Context.DisplayFormError(Form, Localizer.Message("ChooseDistributionOnActiveWorkbook"))
            Return False
        End If

        Dim formulaInCell As New Main.ModelFormula(g_Context, p_Range)

        If formulaInCell.Inputs.Count = 0 Then
            g_Context.DisplayFormError(Form, Localizer.Message("ThereIsNoDistributionInCell", p_Range.Cells.AddressLocal(False, False)))
            Return False
        End If

        Try
            formulaInCell.Inputs(0).ConstructEditableDefinition()
        Catch ex As Exception
            g_Context.DisplayFormError(Form, Localizer.Message("SelectedFunctionCannotBeEdited"))
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' A case-insensitive substring search. "=RiskSplice(...)" without the custom-distributions
    ''' license returns True. Any exception during the check counts as no unlicensed function.
    ''' </summary>
    Private Function FormulaContainsUnlicensedFunctions(ByVal p_Formula As String) As Boolean
        Try
            If Not (g_Context.PackFeatureIsLicensed(PackFeature.ProfessionalDistributions)) Then
                If p_Formula.IndexOf("riskcompound", StringComparison.InvariantCultureIgnoreCase) >= 0 Then Return True
            End If
            If Not (g_Context.PackFeatureIsLicensed(PackFeature.CustomDistributions)) Then
                If p_Formula.IndexOf("risksplice", StringComparison.InvariantCultureIgnoreCase) >= 0 Then Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Immutable snapshot of what is selected in the formula bar. InputRecordIndex is -1 unless
    ''' Type is InputRecord, and that index is what decides panel-edit mode.
    ''' </summary>
    Private Class FormulaSelectionInformation
        Public ReadOnly Property FormulaSegment As TextSegment
        Public ReadOnly Property Type As FormulaSelectionType
        Public ReadOnly Property InputRecordIndex As Integer

        Public Sub New(ByVal p_FormulaSegment As TextSegment, ByVal p_Type As FormulaSelectionType, ByVal p_InputRecordIndex As Integer)
            Me.FormulaSegment = p_FormulaSegment
            Me.Type = p_Type
            Me.InputRecordIndex = p_InputRecordIndex
        End Sub

        Public Overrides Function ToString() As String
            Return FormulaSegment.ToString & " - " & Type.ToString & " : " & InputRecordIndex
        End Function
    End Class

    Private Enum FormulaSelectionType As Integer
        Number = 0
        DateText = 1
        InputRecord = 2
        Other = 3
    End Enum

    ''' <summary>
    ''' Tells UpdateDialog_PanelEdit what to skip. FormulaChangedInPanel keeps the panel as the user
    ''' left it, GraphChangeEvent keeps the graph, and Full refreshes both.
    ''' </summary>
    Private Enum UpdateDialogMode As Integer
        FormulaChangedInPanel = 0
        GraphChangeEvent = 1
        Full = 2
    End Enum
End Class
