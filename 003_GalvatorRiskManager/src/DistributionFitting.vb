Imports System.Windows.Forms
Imports Galvator.Risk.Main.FitDefinition
Imports Galvator.Risk.Main.FitInput
Imports Galvator.Risk.Main.FitResult
Imports Galvator.Risk.Main.FitResultCollection
Imports Galvator.DT.Core.StringExt
Imports Galvator.DT.XLUtil.XLApplication
Imports Galvator.DT.XLUtil.XLRange
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core.StringServer
Imports Galvator.DT.Core
Imports Galvator.Risk.Main

''' <summary>
''' Shared entry points that start, rerun or review distribution fits, working on the active
''' workbook's selection and its fit definitions.
''' </summary>
Public Class DistributionFitting
    Public Shared Sub StartNewInteractiveFit(p_BatchFit As Boolean)
        g_ExcelInterface.StopBrowsingResults(False)

        ' We need to tidy up any references to blank fit definitions.
        RemoveDeadFitDefinitions()

        ' The default name is worked out after the range on purpose. The non-batch namer takes the
        ' range ByRef and may trim a text header off it, and the selection, the reuse lookup and
        ' the new definition below must all see the trimmed range.
        Dim defaultRange As Microsoft.Office.Interop.Excel.Range = DetermineDefaultDataRange(p_BatchFit)
        Dim defaultName As String = If(p_BatchFit, DetermineDefaultName_BatchFit(defaultRange), DetermineDefaultName_NonBatchFit(defaultRange))

        SetAsSelection(defaultRange, False)

        Dim fitDefinition As FitDefinition = Nothing

        If defaultRange IsNot Nothing Then
            ' A definition already covering this exact range is offered for reuse instead of
            ' creating a second one.
            fitDefinition = g_Context.KnownWorkbooks.Item(g_ExcelApplication.activeWorkbook).FitDefinitionByRange(defaultRange)
        End If

        If fitDefinition IsNot Nothing Then
            Dim msg As String = If(p_BatchFit,
                                   StringServer.ResourceString("ExistingBatchFitMessage", fitDefinition.Name, Nothing, Nothing),
                                   StringServer.ResourceString("ExistingFitMessage", fitDefinition.Name, Nothing, Nothing))

            ' Yes keeps the existing definition and No drops it so a new one is built below.
            ' Cancel abandons the command, and any other result keeps the existing one.
            Select Case g_Context.DisplayAppYesNoCancelQuery(msg, DT.CoreUI.DisplayAlertsOffQueryAction.ReturnCancel, Nothing)
                Case DialogResult.Cancel
                    Return
                Case DialogResult.Yes
                Case DialogResult.No
                    fitDefinition = Nothing
            End Select
        End If

        Dim addFitToCollection As Boolean

        If fitDefinition Is Nothing Then
            ' With no selection, the new definition belongs to the active workbook.
            Dim dataWorkbook As Microsoft.Office.Interop.Excel.Workbook = If(defaultRange Is Nothing, g_ExcelApplication.activeWorkbook, defaultRange.ParentWorkbook)

            fitDefinition = New FitDefinition(g_Context, p_BatchFit, dataWorkbook, defaultRange, False)

            If defaultRange IsNot Nothing Then
                ' A text first cell with more rows below it is taken as a header. The date test
                ' then looks at the first value under it. A batch range still carries its header
                ' row here because only the non-batch namer trims it.
                If IsTextValue(defaultRange.Cell(1).value) AndAlso defaultRange.Rows.Count > 1 Then
                    ' Row orientation
                    fitDefinition.ValuesAreDates = DateUtil.IsNonNumericDate(defaultRange.Cell(2, 1).value)
                Else
                    ' Column orientation
                    fitDefinition.ValuesAreDates = DateUtil.IsNonNumericDate(defaultRange.Cell(1).value)
                End If
            End If

            If Not String.IsNullOrEmpty(defaultName) Then
                fitDefinition.Name = defaultName
            End If

            ' Only a new definition is added to the workbook, and only once the dialog confirms
            ' the fit.
            addFitToCollection = True
        Else
            addFitToCollection = False
        End If

        PerformFitInteractively(fitDefinition, addFitToCollection)
    End Sub

    ''' <summary>
    ''' Returns Nothing when nothing is selected. Otherwise it keeps only the first area, and a
    ''' selection flagged IsLarge is cut to its first cell. A multi-cell selection is returned as it
    ''' is. A single cell grows to its current region, narrowed to the selected column for a
    ''' non-batch fit.
    ''' </summary>
    Private Shared Function DetermineDefaultDataRange(p_BatchFit As Boolean) As Microsoft.Office.Interop.Excel.Range
        Dim defaultRange As Microsoft.Office.Interop.Excel.Range = XLApplication.SelectionRange(g_ExcelApplication)

        ' Make sure it is a single area.
        If defaultRange Is Nothing Then Return defaultRange

        If defaultRange.Areas.Count > 1 Then
            defaultRange = defaultRange.Areas(1)
        End If

        If defaultRange.IsLarge Then
            defaultRange = defaultRange.Cells(1)
        End If

        If defaultRange.ContainsMultipleCells Then
            ' Use the multiple-cell selection as it is.
            Return defaultRange
        End If

        ' At this point we basically have single cell.
        ' If the selection is on an empty cell, then the current region
        ' will extend in the direction(s) necessary to select the block
        ' of data surrounding the cell.
        Dim selectionColumn As Integer = defaultRange.Column

        Try
            ' If CurrentRegion throws, the single cell itself is used.
            defaultRange = defaultRange.CurrentRegion
        Catch ex As Exception
            ' If the current selection is a table just accept it.
            Return defaultRange
        End Try

        If Not p_BatchFit Then
            ' If we are doing a single fit, the user may have selected
            ' multiple columns of data with the values of interest not
            ' in the first column, so we will assume they want the
            ' column they originally selected.

            defaultRange = defaultRange.Columns(selectionColumn - defaultRange.Column + 1)
        End If

        Return defaultRange
    End Function

    ''' <summary>
    ''' Returns Nothing for no range, a single row or an unknown workbook. A text cell directly
    ''' above the range wins and leaves the range untouched. Otherwise a text first cell of a
    ''' one-column range becomes the name and is cut from the range.
    ''' </summary>
    Private Shared Function DetermineDefaultName_NonBatchFit(ByRef p_DefaultRange As Microsoft.Office.Interop.Excel.Range) As String
        If p_DefaultRange Is Nothing Then
            Return Nothing
        End If

        Dim wb As RiskWorkbook

        If p_DefaultRange.Rows.Count <= 1 Then
            Return Nothing
        End If

        wb = g_Context.KnownWorkbooks.Item(p_DefaultRange.ParentWorkbook)
        If wb Is Nothing Then Return Nothing

        ' Single area selected.
        ' If we are selecting data from a column, see if there is a
        ' text header that could make a nice name for this fit.
        If p_DefaultRange.Row > 1 Then
            Dim cellValue As Object = p_DefaultRange.Cell(1, 1).Offset(-1, 0).value
            If IsTextValue(cellValue) Then
                Return wb.MakeUniqueFitName(CStr(cellValue), True)
            End If
        End If

        If p_DefaultRange.Columns.Count = 1 Then
            Dim cellValue As Object = p_DefaultRange.Cell(1, 1).value
            If IsTextValue(cellValue) Then
                ' If the header is text, then the rest of the selection should be the values.
                p_DefaultRange = p_DefaultRange.Resize(p_DefaultRange.Rows.Count - 1).Offset(1)
                Return wb.MakeUniqueFitName(CStr(cellValue), True)
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Batch names never come from headers. A unique name is built from the resource default, and
    ''' only when the range has more than one row.
    ''' </summary>
    Private Shared Function DetermineDefaultName_BatchFit(ByRef p_DefaultRange As Microsoft.Office.Interop.Excel.Range) As String
        If p_DefaultRange Is Nothing Then
            Return Nothing
        End If

        If p_DefaultRange.Rows.Count <= 1 Then
            Return Nothing
        End If

        Dim defaultName As String

        Dim wb As RiskWorkbook = g_Context.KnownWorkbooks.Item(p_DefaultRange.ParentWorkbook)
        If wb Is Nothing Then Return Nothing

        defaultName = wb.MakeUniqueFitName(StringServer.ResourceString("DefaultBatchFitName", Nothing, Nothing, Nothing), False)
        Return defaultName
    End Function

    ''' <summary>
    ''' Nothing, numbers and non-numeric dates are not text, so an empty, numeric or date cell is
    ''' never taken as a header or a name.
    ''' </summary>
    Private Shared Function IsTextValue(p_Value As Object) As Boolean
        If p_Value Is Nothing Then Return False

        If IsNumeric(p_Value) Then Return False

        If DateUtil.IsNonNumericDate(p_Value) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Throws when no known workbook holds a definition with this GUID. The definition already
    ''' exists, so it is not added again.
    ''' </summary>
    Public Shared Sub StartExistingInteractiveFit(p_FitMetaGuid As String)
        Dim existingFitDef As FitDefinition = g_Context.KnownWorkbooks.FitDefinitionByMetaGUID(p_FitMetaGuid)
        If existingFitDef Is Nothing Then
            Throw New Exception("Unable to locate the fit definition.")
        End If

        PerformFitInteractively(existingFitDef, False)
    End Sub

    ''' <summary>
    ''' Only a PerformFit answer goes on to fit. Delete removes the definition, and every other
    ''' answer returns without adding anything. Because of this, cancelling a new definition never
    ''' leaves it in the workbook.
    ''' </summary>
    Friend Shared Sub PerformFitInteractively(p_FitDefinition As FitDefinition, p_AddFitToCollection As Boolean, Optional p_ParentForm As Windows.Forms.Form = Nothing)
        Dim fitInput As FitInput = Nothing

        If p_FitDefinition.DataRange IsNot Nothing Then
            SetAsSelection(p_FitDefinition.DataRange, False)
        End If

        Dim dlgResult = FitDefinitionDialogController.Display(p_FitDefinition, fitInput, p_ParentForm)
        Select Case dlgResult
            Case FitDefinitionDialogController.FitDefinitionDialogResult.DeleteFitDefinition
                ' Delete this fit definition.
                g_Context.KnownWorkbook(p_FitDefinition.ExcelWorkbook).FitDefinitionDelete(p_FitDefinition)
                Return
            Case FitDefinitionDialogController.FitDefinitionDialogResult.PerformFit
                ' This is a good thing, so we'll break out and do the fit.
            Case FitDefinitionDialogController.FitDefinitionDialogResult.Cancel,
                     FitDefinitionDialogController.FitDefinitionDialogResult.ValidationFailedBeforeDisplaying
                ' get out no matter what.
                Return
            Case Else
                Return
        End Select

        If p_AddFitToCollection Then g_Context.KnownWorkbook(p_FitDefinition.ExcelWorkbook).FitDefinitionAdd(p_FitDefinition)

        ' A batch fit opens no result window here. A single fit shows its results at once.
        If p_FitDefinition.BatchFit Then
            ' To actually get here from Interactive Fit, user must have picked
            ' a range that contains more than one column.
            p_FitDefinition.PerformBatchFit()
            g_Context.Telemetry.RecordEvent_Fit_RunBatch()
        Else
            Dim fitResults As FitResultCollection = p_FitDefinition.PerformFit(False, fitInput, Nothing)
            Dim fitResultWindow As New FitResultWindowController(fitResults)
            fitResultWindow.Display(Nothing)
            g_Context.Telemetry.RecordEvent_Fit_RunSingle()
        End If
    End Sub

    ''' <summary>
    ''' Review a fit that exists in a worksheet cell.
    ''' </summary>
    ''' <param name="p_Cell">The cell that contains the formula with the fit.</param>
    Public Shared Sub ReviewRiskFitDistributionFunction(p_Cell As Microsoft.Office.Interop.Excel.Range)
        Dim fitResults As FitResultCollection

        ' First, let's generate the fit results for this range.
        fitResults = New FitDefinition(g_Context, CStr(p_Cell.Formula), p_Cell).PerformFit()

        Dim fitResultWindow As New FitResultWindowController(fitResults)
        fitResultWindow.Display(Nothing)
    End Sub

    Public Shared Sub DisplayFitManager()
        FitManagerDialogController.Display()
    End Sub

    ''' <summary>
    ''' Runs on every known workbook, not only the active one.
    ''' </summary>
    Public Shared Sub RemoveDeadFitDefinitions()
        For Each wb In g_Context.KnownWorkbooks
            wb.RemoveDeadFitDefinitions()
        Next
    End Sub

    ''' <summary>
    ''' A new string server is created on each access.
    ''' </summary>
    Private Shared ReadOnly Property StringServer As Galvator.DT.Core.StringServer
        Get
            Return g_Context.CreateStringServer(LocalizedStringCategory.LinkedFit, "FitCommand")
        End Get
    End Property

    ''' <summary>
    ''' Returns either batch or non-batch definitions, never both, taken from every known workbook.
    ''' </summary>
    Public Shared Function GetFitDefinitionsInAllOpenWorkbooks(p_BatchFits As Boolean) As List(Of Risk.Main.FitDefinition)
        Dim fitDefinitions As New List(Of Risk.Main.FitDefinition)

        For Each workbook In g_Context.KnownWorkbooks
            For Each fitDefinition As Galvator.Risk.Main.FitDefinition In workbook.FitDefinitions
                If fitDefinition.BatchFit = p_BatchFits Then
                    fitDefinitions.Add(fitDefinition)
                End If
            Next
        Next

        Return fitDefinitions
    End Function
End Class
