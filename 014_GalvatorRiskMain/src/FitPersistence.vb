Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil


''' <summary>
''' Reads and writes fit definitions in a hidden worksheet. The header values sit in column B of
''' rows 1 to 4 and row 9 (the count), the column titles are in row 10, and there is one definition
''' per row from row 11 on.
''' </summary>
Friend Class FitPersistence

    Friend Const HIDDEN_SHEET_NAME As String = "_@RISKFitInformation"
    ''' <summary>
    ''' Definition i (counting from 1) lives in sheet row i + 10, so the first one sits in row 11,
    ''' just below the titles.
    ''' </summary>
    Private Const DEFINITION_ROW_OFFSET As Integer = 10

    Public Shared Sub DeleteHiddenSheetIfExists(p_Workbook As Workbook)
        If XLWorksheet.Exists(p_Workbook, HIDDEN_SHEET_NAME) Then
            XLWorksheet.DeleteSilently(CType(p_Workbook.Worksheets(HIDDEN_SHEET_NAME), Worksheet))
        End If
    End Sub

    Public Shared Function ScanFitDefinitions(p_Context As RiskContext, p_Workbook As Workbook) As List(Of FitDefinition)
        Try
            p_Context.DebugLog.WriteText("FitPersistence.ScanForFitDefinitions: " & p_Workbook.Name, True)
            Dim serversv As New StringServer(LocalizedStringCategory.Formulas, "FitPersistence", p_Context.Language)

            Dim lst As New List(Of FitDefinition)

            '  Find the hidden sheet
            Dim sheet As Worksheet = XLWorkbook.Worksheet(p_Workbook, HIDDEN_SHEET_NAME)
            If sheet Is Nothing Then
                '  It doesn't exist - we're done
                Return lst
            End If
            p_Context.DebugLog.WriteText("Found hidden sheet", False)

            '  Validate that this version of the ProductContext can understand the 
            '  serialization format of the fit definitions

            Dim StrReq As String = Trim(CStr(sheet.Range("B2").Value))
            ' A blank version cell is treated as 0.0.0, so any running version passes the check
            ' for it.
            If StrReq = "" Then StrReq = "0.0.0"
            Dim ReqVersion As New ProductVersion(StrReq, 0)

            Dim StrMod As String = Trim(CStr(sheet.Range("B3").Value))
            If StrMod = "" Then StrMod = "0.0.0"
            Dim ModifiedVersion As New ProductVersion(StrMod, 0)

            ' When the sheet requires a newer version, nothing is read and an empty list is
            ' returned after the message.
            If p_Context.Version < ReqVersion Then
                'Task 21305 Added notification when file has newer data than an old ProductContext can read
                p_Context.DisplayAppMessage(serversv.ResourceString("UnreadableDataInNewFormat", p_Workbook.Name, Nothing, Nothing), False, Nothing)
                Return lst
            End If
            ' This is only a warning; the definitions are still read after the message.
            If p_Context.Version < ModifiedVersion Then
                'Task 21305 Added notification when file has newer features that an old ProductContext can read simply because it will lose the feature when saved.
                p_Context.DisplayAppMessage(serversv.ResourceString("UnsupportedFeaturesInNewDataFormat", p_Workbook.Name, Nothing, Nothing), False, Nothing)
            End If

            ' An empty count cell converts to 0, so the loop does not run.
            Dim numItems As Integer = CInt(sheet.Range("B9").Value)
            p_Context.DebugLog.WriteText("numItems = " & CStr(numItems), False)

            For i = 1 To numItems
                Dim sheetrow As Range = sheet.Rows(i + DEFINITION_ROW_OFFSET)
                '  If there is a GUID in the first cell, the row contains a fit definition
                If Not String.IsNullOrEmpty(XLRange.Cell(sheetrow, 1).Value) Then
                    ' A row that fails to parse is dropped, and the remaining rows are still read.
                    Try
                        Dim fitdef As New FitDefinition(p_Context, sheetrow)
                        lst.Add(fitdef)
                    Catch ex As Exception
                        ' continue as well as we can
                    End Try
                End If
            Next

            Return lst

        Finally
            ' Runs on every exit, including the early returns and exceptions.
            p_Context.DebugLog.WriteCloseIndent()
        End Try
    End Function


    Public Shared Sub SaveFitDefinitions(p_Context As RiskContext, p_Workbook As Workbook, p_FitDefintions As IEnumerable(Of FitDefinition))
        Dim serversv As New StringServer(LocalizedStringCategory.Formulas, "FitPersistence", p_Context.Language)

        ' Adding or deleting the hidden sheet needs an unprotected workbook structure, so this
        ' check comes before any change.
        If p_Workbook.ProtectStructure Then
            Throw New PalDisplayableException(serversv.ResourceString("ProtectedWorkbookError", p_Workbook.Name, Nothing, Nothing))
        End If

        ' Find the hidden sheet
        Dim sheet As Worksheet = XLWorkbook.Worksheet(p_Workbook, HIDDEN_SHEET_NAME)

        ' With no definitions, the hidden sheet is removed rather than kept with a zero count.
        If p_FitDefintions Is Nothing OrElse p_FitDefintions.Count = 0 Then
            ' Find the hidden sheet and delete it.
            If sheet Is Nothing Then Return
            XLWorksheet.DeleteSilently(sheet)
            Return
        End If

        ' The interface state is changed only after the empty-list path, so that path has nothing
        ' to restore.
        Dim istate As InterfaceState = XLApplication.SetInterfaceState(
             p_Context.ExcelApplication, serversv.ResourceString("ProgressMessage", p_Workbook.Name, Nothing, Nothing), True, False, True, True, True, False)

        ' This is a working copy, so the caller's collection is left unchanged. Matched
        ' definitions are removed from it as their rows are rewritten, which leaves only the new
        ' ones.
        Dim remainingfitdefinitions As New List(Of FitDefinition)(p_FitDefintions)

        Try
            If sheet Is Nothing Then
                sheet = CreateHiddenSheet(p_Context, p_Workbook)
            End If

            'Check for Batch Fit, Bootstrap, or fixed parameter definitions - if any exist, use the new storage method, else use the old storage method
            Dim batchfit As Boolean = False
            ' If any one definition uses batch fit, fixed parameters or bootstrap, the whole sheet
            ' is marked 6.0.0.
            For Each FitDef In remainingfitdefinitions
                If FitDef.BatchFit = True Then batchfit = True : Exit For
                If FitDef.FixedParametersEnabled = True Then batchfit = True : Exit For 'Fixed parameters features need to be saved in only the new persistence method
                If FitDef.BootstrapEnabled = True Then batchfit = True : Exit For
            Next
            If batchfit = True Then
                sheet.Range("B3").Value = "6.0.0" 'The new persistence format
            Else
                sheet.Range("B3").Value = "5.0.0" 'The old persistence format
            End If

            Dim defCount As Integer = CInt(sheet.Range("B9").Value)

            '  First delete the (now superseded) previous definitions in the range
            '  Do this bottom-up to reduce moves
            For i = defCount To 1 Step -1
                Dim sheetrow As Range = sheet.Rows(i + DEFINITION_ROW_OFFSET)
                Dim guid As String = XLRange.Cell(sheetrow, 1).Value
                Dim found As FitDefinition = Nothing

                For Each fd In remainingfitdefinitions
                    If fd.GUID = guid Then
                        found = fd
                        Exit For
                    End If
                Next

                ' A stored row whose GUID matches no current definition is deleted. The rows below
                ' it shift up, but the loop runs bottom-up, so only rows already visited move.
                If found Is Nothing Then
                    sheetrow.Delete(XlDeleteShiftDirection.xlShiftUp)
                    defCount -= 1
                Else
                    found.SerializeToPersistenceRow(sheetrow)
                    ' Each definition is written at most once, and only the unmatched ones are
                    ' appended.
                    remainingfitdefinitions.Remove(found)
                End If
            Next

            ' Then add any new formats to the end of the definition range
            For Each fd In remainingfitdefinitions
                defCount += 1
                ' defCount now counts only the kept rows, so new rows follow them with no gap. For
                ' example, with 5 stored, 2 deleted and 1 new, the new one goes to row 14 (3 + 1 +
                ' 10) and the count becomes 4.
                Dim sheetrow As Range = sheet.Rows(defCount + DEFINITION_ROW_OFFSET)
                fd.SerializeToPersistenceRow(sheetrow)
            Next

            ' Written only after every row is serialized; an exception skips it.
            sheet.Range("B9").Value = defCount

            '  This is the last format set to persist.  Wait until now to record it in case there was an error
            '  restoring a particular format, and the format is unset.
            sheet.Range("B4").Value = p_Context.Version.VersionString(False)

        Finally
            ' Restores Excel's interface settings even when serializing throws.
            If Not istate Is Nothing Then
                istate.Restore(p_Context.ExcelApplication, False)
                istate = Nothing
            End If
        End Try

    End Sub

    Private Shared Function CreateHiddenSheet(p_Context As RiskContext, p_Workbook As Workbook) As Worksheet
        ' Excel places the added sheet before the active sheet.
        Dim sheet As Worksheet = DirectCast(p_Workbook.Worksheets.Add(Count:=1), Worksheet)
        sheet.Name = HIDDEN_SHEET_NAME
        sheet.Visible = XlSheetVisibility.xlSheetHidden
        sheet.Columns.ColumnWidth = 25
        sheet.Range("A1").Value = "Created By Version"
        sheet.Range("B1").Value = p_Context.Version.VersionString(False)
        sheet.Range("A2").Value = "Required Version"
        sheet.Range("B2").Value = "5.0.0"
        sheet.Range("A3").Value = "Recommended Version"
        sheet.Range("B3").Value = "5.0.0"
        sheet.Range("A4").Value = "Modified By Version"
        sheet.Range("B4").Value = p_Context.Version.VersionString(False)
        sheet.Range("A9").Value = "Count"
        ' A new sheet starts with zero definitions; the caller fills the rows and updates the
        ' count.
        sheet.Range("B9").Value = "0"

        '  This is the first (and all) column titles
        sheet.Range("A10").Value = "GUID"
        sheet.Range("B10").Value = "Name"
        sheet.Range("C10").Value = "Range"
        sheet.Range("D10").Value = "CRC"
        sheet.Range("E10").Value = "Options"
        sheet.Range("F10").Value = "Comp. Graph Serialization"
        sheet.Range("G10").Value = "PP Graph Serialization"
        sheet.Range("H10").Value = "QQ Graph Serialization"
        sheet.Range("I10").Value = "Unsued"
        sheet.Range("J10").Value = "Fixed Params"
        sheet.Range("K10").Value = "Bootstrap Options"
        sheet.Range("L10").Value = "BootstrapParamGraphSerialization"
        sheet.Range("M10").Value = "BatchFit Options"
        sheet.Range("N10").Value = "BootstrapGOFGraphSerialization"
        sheet.Range("O10").Value = "FitSelector"

        Return sheet
    End Function

End Class
