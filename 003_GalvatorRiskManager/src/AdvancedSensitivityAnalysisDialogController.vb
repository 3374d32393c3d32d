' Runs the modal setup dialog for an advanced sensitivity analysis and answers the requests the
' dialog raises while it is open. Display creates the view and controller, and DisplayDialog loads
' the settings into the view, shows it next to the monitored cell, and copies the edited settings
' back only on OK. Through events, the view can open the input group editor, the Excel range
' selector, a callout on the monitored cell, and base value resolution. Base values are worked out
' lazily and memoized in two dictionaries that share one key, so a cache hit returns the value and
' the formatter that were stored together. The callout is closed in a Finally block, so this
' happens even if the dialog throws.
Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports System.Windows.Forms

''' <summary>
''' Controller for the IAdvancedSensitivityAnalysisDialog
''' </summary>
Friend Class AdvancedSensitivityAnalysisDialogController
    Inherits DialogController

    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses below receive this dialog's events once the
    ''' constructor assigns it.
    ''' </summary>
    Private WithEvents m_View As IAdvancedSensitivityAnalysisDialog
    ''' <summary>
    ''' Holds at most one callout at a time. UpdateCallout replaces or closes it, and it is Nothing
    ''' while no callout is shown.
    ''' </summary>
    Private m_Callout As CellCallout = Nothing


    ''' <summary>
    ''' Maps a pair of (external A1 address of the input cell, distribution position) to its
    ''' resolved base value. For example, a cell-based input on "[Book1]Sheet1!$B$3" uses the key
    ''' (that address, 0), while its 2nd distribution uses (that address, 2). NaN results are cached
    ''' as well. The cache lives as long as this controller, which covers one showing of the dialog.
    ''' </summary>
    Private m_BaseValuesCache As Dictionary(Of Tuple(Of String, Integer), Double)

    ''' <summary>
    ''' Holds the number formatter resolved with each entry of m_BaseValuesCache, under the same key.
    ''' </summary>
    Private m_NumberFormattersCache As Dictionary(Of Tuple(Of String, Integer), DistributionNumberFormatter)

    ''' <summary>
    ''' Private constructor - clients must call the static Display() method to create
    ''' and display a new instance.
    ''' </summary>
    Private Sub New(ByVal p_Dialog As AdvancedSensitivityAnalysisDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
        m_BaseValuesCache = New Dictionary(Of Tuple(Of String, Integer), Double)()
        m_NumberFormattersCache = New Dictionary(Of Tuple(Of String, Integer), DistributionNumberFormatter)()
    End Sub

    ''' <summary>
    ''' Creates a new instance of this controller and displays it modally.
    ''' </summary>
    Public Shared Sub Display(ByRef p_Settings As AdvSensitivityAnalysisSetup, ByRef p_SaveSetting As Boolean, ByRef p_PerformAnalysis As Boolean)
        Using view As New AdvancedSensitivityAnalysisDialog(g_Context)
            Dim controller As New AdvancedSensitivityAnalysisDialogController(view)
            controller.DisplayDialog(p_Settings, p_SaveSetting, p_PerformAnalysis)
        End Using
    End Sub
    ''' <summary>
    ''' p_Settings is edited in place. Clearing AnalysisNames on non-continuous groups happens
    ''' before display, so it persists even when the user cancels.
    ''' </summary>
    Private Sub DisplayDialog(ByRef p_Settings As AdvSensitivityAnalysisSetup, ByRef p_SaveSetting As Boolean, ByRef p_PerformAnalysis As Boolean)
        Try
            For Each group In p_Settings.Inputs
                If group.VariationMethod <> AdvSensitivityAnalysisSetup.VariationMethodEnum.Continuous Then
                    group.AnalysisNames = Nothing
                End If
            Next

            m_View.SetDialogState(p_Settings)

            ' Display dialog
            Dim formPos As FormPosition = Nothing
            If p_Settings.CellToMonitor IsNot Nothing Then
                ' The numeric arguments are passed through unchanged. When no cell is monitored,
                ' formPos stays Nothing and the placement is left to DisplayModalDialog.
                formPos = XLRange.AutoFormPosition(p_Settings.CellToMonitor, Form, True, 100, 25, Nothing)
            End If

            Select Case DirectCast(g_Context, AddinContext).DisplayModalDialog(Me, Nothing, formPos)
                Case DialogResult.OK
                    m_View.GetDialogState(p_Settings)
                    ' If ActionToPerform matches neither case, both flags keep the values the
                    ' caller passed in.
                    Select Case m_View.ActionToPerform
                        Case IAdvancedSensitivityAnalysisDialog.Action.SaveAndExit
                            p_SaveSetting = True
                            p_PerformAnalysis = False
                        Case IAdvancedSensitivityAnalysisDialog.Action.PerformAnalysis
                            p_SaveSetting = True
                            p_PerformAnalysis = True
                    End Select
                Case DialogResult.Cancel
                    p_SaveSetting = False
                    p_PerformAnalysis = False
                Case Else
                    ' Only OK and Cancel are expected. Any other result raises an error instead of
                    ' being treated as a cancel.
                    Throw New ArgumentOutOfRangeException("IAdvancedSensitivityAnalysisDialog returned value")
            End Select
        Finally
            ' Passing Nothing never opens a new callout, and it asks UpdateCallout to close the
            ' open one when its anchor is not equivalent to Nothing.
            UpdateCallout(Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' A NaN value means "not yet resolved". Groups with a known BaseValue, and inputs with a known
    ''' ResolvedBaseValue, are skipped, so repeated requests from the view only compute the missing
    ''' values. If the cell is Nothing, the address part of the key is Nothing.
    ''' </summary>
    Private Sub ResolveBaseValues(ByVal p_Groups As IEnumerable(Of AdvSensitivityAnalysisSetup.InputGroup))
        For Each group As AdvSensitivityAnalysisSetup.InputGroup In p_Groups
            If Double.IsNaN(group.BaseValue) Then
                For Each input As AdvSensitivityAnalysisSetup.AnalysisInput In group.SingleInputs
                    If Double.IsNaN(input.ResolvedBaseValue) Then
                        ' If we have already calculated the base value of this row/distribution, lookup the result in the cache.
                        Dim cacheKey As New Tuple(Of String, Integer)(input.Cell?.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, True), If(group.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput, 0, input.DistributionPosition)) ' A template cell's "base value" is the same across all a row's distributions (since the same value is going into all of them), so we can use 0 as a sentinel value and calculate the base value only once

                        Dim value As Double
                        ' On a hit the formatter lookup cannot fail, because both dictionaries are
                        ' written together below.
                        If m_BaseValuesCache.TryGetValue(cacheKey, value) Then
                            input.ResolvedBaseValue = value
                            input.NumberFormatter = m_NumberFormattersCache(cacheKey)
                        Else
                            ' This row/distribution's base value has not been calculated before. Calculate and store it.
                            If group.InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput Then
                                ' If it is a template cell, its base value is read from the cell.
                                input.ResolvedBaseValue = BaseValueForCell(input.Cell)

                                ' The number formatter is cached with the value, so a cache
                                ' hit gets it as well.
                                input.NumberFormatter = NumberFormatterForCell(input.Cell)
                            Else
                                ' For a distributon, its base value is calculated from the distribution function.
                                input.ResolvedBaseValue = BaseValueForDistribution(input, input.NumberFormatter)
                            End If
                            ' A failure that returns NaN is cached too, so that key is not retried
                            ' while this dialog is open.
                            m_BaseValuesCache(cacheKey) = input.ResolvedBaseValue
                            m_NumberFormattersCache(cacheKey) = input.NumberFormatter
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' If Value2 cannot be converted (text, or a multi-cell array), the result is NaN. An empty
    ''' cell gives Nothing, which CDbl turns into 0.
    ''' </summary>
    Private Function BaseValueForCell(ByVal p_Cell As Microsoft.Office.Interop.Excel.Range) As Double
        Try
            Return CDbl(p_Cell.Value2)
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function
    Private Function NumberFormatterForCell(ByVal p_Cell As Microsoft.Office.Interop.Excel.Range) As DistributionNumberFormatter
        ' The formatter takes only the category and currency placement from the cell's format
        ' string, and the value argument is NaN.
        Dim excelFormat As String = p_Cell.NumberFormat.ToString()
        Dim parsedFormat = New ParsedExcelNumberFormat(excelFormat)
        Return New DistributionNumberFormatter(DirectCast(Context, ProductContext), Double.NaN, parsedFormat.Category, parsedFormat.CurrencySymbol, parsedFormat.CurrencySymbolAfterText)
    End Function
    ''' <summary>
    ''' Turns the risk function into its PDF form and translates it from local syntax to US syntax.
    ''' It then evaluates it through a temporary worksheet-level name that is removed right after
    ''' Evaluate. An Excel error value leaves the result as NaN, and any exception returns NaN with
    ''' p_NumberFormatter untouched.
    ''' </summary>
    Private Function BaseValueForDistribution(ByVal p_Input As AdvSensitivityAnalysisSetup.AnalysisInput, ByRef p_NumberFormatter As DistributionNumberFormatter) As Double
        Try
            ' Evaluate the distribution formula.
            Dim formula As String = FunctionUtilities.ResolveRiskFunctionIntoPDFFunction(g_Context, p_Input.FormulaLocal, True, p_Input.Cell, True)
            formula = DirectCast(g_Context, AddinContext).ExcelLocalization.TranslateFormula(formula, TranslateFormulaMode.LocalToUS)
            Dim ws As Microsoft.Office.Interop.Excel.Worksheet = XLRange.ParentWorksheet(p_Input.Cell)
            ' RiskDoingEvaluate returns the previous state, and the Finally block restores it, so
            ' an enclosing evaluation keeps its own setting.
            Dim x As Boolean = Dtools.RiskDoingEvaluate(True)
            Dim result As Double = Double.NaN
            Try
                ws.Names.Add("riskAdvToolsEvaluateDistribution", , , , , , , "=" & formula)
                Dim evaluatedResult = ws.Evaluate("riskAdvToolsEvaluateDistribution")
                ws.Names.Item("riskAdvToolsEvaluateDistribution").Delete()
                If Not XLApplication.IsExcelErrorValue(evaluatedResult) Then
                    result = CDbl(evaluatedResult)
                End If
            Finally
                Dtools.RiskDoingEvaluate(x)
            End Try

            ' DistributionPosition is passed minus one, so position 1 becomes index 0 here.
            Dim unscanned As New UnscannedModelInput(g_Context, p_Input.Cell, Nothing, formula, p_Input.DistributionPosition - 1, False)
            p_NumberFormatter = unscanned.NumberFormatter

            Return result
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function

    Private Sub DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs) Handles m_View.DisplayExcelRangeSelector
        MyBase.CloseTemporarilyToDisplayRangeSelector(p_Args)
    End Sub

    ''' <summary>
    ''' Keeps the existing callout when the new cell is equivalent to its anchor. Otherwise it
    ''' closes the callout and opens one on the new cell. For example, A1 shown followed by B2
    ''' requested closes A1's callout and opens one on B2, while A1 requested again changes nothing.
    ''' </summary>
    Private Sub UpdateCallout(ByVal p_CellToMonitor As Microsoft.Office.Interop.Excel.Range) Handles m_View.UpdateCallout
        If m_Callout IsNot Nothing AndAlso Not XLRange.Equivalent(m_Callout.AnchorCell, p_CellToMonitor) Then
            m_Callout.Close()
            m_Callout = Nothing
        End If
        If m_Callout Is Nothing AndAlso p_CellToMonitor IsNot Nothing Then
            m_Callout = New CellCallout(DirectCast(g_Context, AddinContext), p_CellToMonitor, Form)
        End If
    End Sub

    Private Sub AddInputGroup(ByRef p_InputGroup As AdvSensitivityAnalysisSetup.InputGroup) Handles m_View.AddInputGroup
        ' Clearing the reference makes the input dialog create a fresh group. On cancel, the view
        ' gets Nothing back, meaning no group was added.
        p_InputGroup = Nothing
        AdvancedSensitivityInputDialogController.Display(p_InputGroup, Form)
    End Sub

    Private Sub EditInputGroup(ByRef p_InputGroup As AdvSensitivityAnalysisSetup.InputGroup) Handles m_View.EditInputGroup
        ' The existing group is edited. On cancel the input dialog sets the reference to Nothing,
        ' so the view receives Nothing rather than the unchanged group.
        AdvancedSensitivityInputDialogController.Display(p_InputGroup, Form)
    End Sub

    Private Sub RequestedBaseValues(ByVal p_Groups As IEnumerable(Of AdvSensitivityAnalysisSetup.InputGroup)) Handles m_View.RequestedBaseValues
        ResolveBaseValues(p_Groups)
    End Sub
End Class
