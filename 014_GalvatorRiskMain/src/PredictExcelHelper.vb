' Reads and writes Predict integration data on worksheets through workbook defined names. Each
' name's string value is a local cell reference, which is resolved against the sheet and then read
' as text, as typed values, as cell addresses or as the header cell just above.
' FillCostAnalysisData gathers these reads into a CostAnalysisData upload payload.
' WriteUploadMetadata stores the server's reply back into the named cells. The shared GetXLSheet
' and GetXLNames locate a tagged sheet and list the names each kind of sheet carries.
Imports System.Runtime.CompilerServices
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports System.Linq

Public Class PredictExcelHelper

    ''' <summary>
    ''' Defined-name keys. GetXLSheet compares the text held by PREDICT_SHEET with an enum member
    ''' name, while the other names each point at the cell or range that holds one piece of data.
    ''' </summary>
    Public Const PREDICT_SHEET As String = "__Predict_Sheet"
    Public Const PREDICT_DATASOURCE_HOST As String = "__Predict_DataSource_Host"
    Public Const PREDICT_DATASOURCE_USER As String = "__Predict_DataSource_User"
    Public Const PREDICT_DATASOURCE_USERNAME As String = "__Predict_DataSource_Username"
    Public Const PREDICT_DATASOURCE_PASSWORD As String = "__Predict_DataSource_Password"
    Public Const PREDICT_DATASOURCE_ETAG As String = "__Predict_DataSource_ETag"
    Public Const PREDICT_DATASOURCE_COSTUNITID As String = "__Predict_DataSource_CostUnitId"
    Public Const PREDICT_DATASOURCE_FOLDERID As String = "__Predict_DataSource_FolderId"
    Public Const PREDICT_DATASOURCE_FOLDERNAME As String = "__Predict_DataSource_FolderName"
    Public Const PREDICT_DATASOURCE_LASTUPLOADDATE As String = "__Predict_DataSource_LastUploadDate"
    Public Const PREDICT_DATASOURCE_LASTUPLOADCOMMENT As String = "__Predict_DataSource_LastUploadComment"
    Public Const PREDICT_COL_MEAN As String = "__Predict_Col_Mean"
    Public Const PREDICT_COL_OUTPUT As String = "__Predict_Col_Output"
    Public Const PREDICT_COL_CONFIDENCE1 As String = "__Predict_Col_Confidence1"
    Public Const PREDICT_COL_CONFIDENCE2 As String = "__Predict_Col_Confidence2"
    Public Const PREDICT_COL_CONFIDENCE3 As String = "__Predict_Col_Confidence3"
    Public Const PREDICT_COL_HAPPENS As String = "__Predict_Col_Happens"
    Public Const PREDICT_COL_COMBINEDCOSTIMPACT As String = "__Predict_Col_CombinedCostImpact"
    Public Const PREDICT_HEADER_PERCENTILE1 As String = "__Predict_Header_Percentile1"
    Public Const PREDICT_HEADER_PERCENTILE2 As String = "__Predict_Header_Percentile2"
    Public Const PREDICT_HEADER_PERCENTILE3 As String = "__Predict_Header_Percentile3"
    Public Const PREDICT_FORMULAS_REWRITTEN As String = "__Predict_Formulas_Rewritten"

    ''' <summary>
    ''' Host and user name come from the sheet, with the user read through the USERNAME name. The
    ''' password is taken from the caller, not from a cell.
    ''' </summary>
    Public Function ReadLoginData(ws As Worksheet, password As String) As PredictLoginData
        Return New PredictLoginData With {
            .Host = ReadXLNameValue(ws, PREDICT_DATASOURCE_HOST),
            .User = ReadXLNameValue(ws, PREDICT_DATASOURCE_USERNAME),
            .Password = password
        }
    End Function

    ''' <summary>
    ''' Builds the upload payload from the cost analysis sheet. Element 0 of each confidence, mean
    ''' and output array becomes the current values and element 1 the target values. Any further
    ''' cells are ignored.
    ''' </summary>
    Public Function FillCostAnalysisData(p_Context As RiskContext,
                                         ws As Worksheet) As PredictJSON.CostAnalysisData
        Dim l_conf1Arr As Double() = ReadXLNameValues(Of Double)(p_Context, ws, PREDICT_COL_CONFIDENCE1)
        Dim l_conf2Arr As Double() = ReadXLNameValues(Of Double)(p_Context, ws, PREDICT_COL_CONFIDENCE2)
        Dim l_conf3Arr As Double() = ReadXLNameValues(Of Double)(p_Context, ws, PREDICT_COL_CONFIDENCE3)
        Dim l_meanArr As Double() = ReadXLNameValues(Of Double)(p_Context, ws, PREDICT_COL_MEAN)
        ' Output carries cell addresses such as "D12" rather than the cells' values.
        Dim l_outputArr As String() = GetRangeValuesWithAddress(ws, PREDICT_COL_OUTPUT)

        Dim l_comment As String = ReadXLNameValue(ws, PREDICT_DATASOURCE_LASTUPLOADCOMMENT)
        Dim l_etag As String = ReadXLNameValue(ws, PREDICT_DATASOURCE_ETAG)
        Dim l_unitId As String = ReadXLNameValue(ws, PREDICT_DATASOURCE_COSTUNITID)
        Dim l_folderName As String = ReadXLNameValue(ws, PREDICT_DATASOURCE_FOLDERNAME)
        Dim l_folderId As String = ReadXLNameValue(ws, PREDICT_DATASOURCE_FOLDERID)

        ' Each header is the number in the cell above the range's first cell, shown as a
        ' percentage. For example, 0.75 above gives "75%", and an empty cell gives the Double
        ' default 0 and so "0%".
        Dim l_conf1Header As String = $"{ReadXLNameValueAbove(Of Double)(p_Context, ws, PREDICT_COL_CONFIDENCE1) * 100}%"
        Dim l_conf2Header As String = $"{ReadXLNameValueAbove(Of Double)(p_Context, ws, PREDICT_COL_CONFIDENCE2) * 100}%"
        Dim l_conf3Header As String = $"{ReadXLNameValueAbove(Of Double)(p_Context, ws, PREDICT_COL_CONFIDENCE3) * 100}%"

        ' A missing name yields Nothing, and a single-cell range has Length 1. Both are rejected
        ' here so that the indexing at 0 and 1 below cannot fail.
        If New Array() {l_conf1Arr, l_conf2Arr, l_conf3Arr, l_meanArr, l_outputArr}.Any(
            Function(arr As Array) arr Is Nothing OrElse arr.Length < 2) Then
            Throw New InvalidOperationException(
                p_Context.ResourceString(LocalizedStringCategory.XL, "PredictIntegrationCommands_ErrorConfidenceColumns"))
        End If

        Dim cad As New PredictJSON.CostAnalysisData With {
            .etag = l_etag,
            .comments = l_comment,
            .folderName = l_folderName,
            .folderId = l_folderId,
            .unitId = l_unitId,
            .confidenceHeaders = New List(Of String) From {l_conf1Header, l_conf2Header, l_conf3Header},
            .current = New PredictJSON.CostAnalysisConfidence With {.confidence1 = l_conf1Arr(0),
                 .confidence2 = l_conf2Arr(0),
                 .confidence3 = l_conf3Arr(0),
                 .mean = l_meanArr(0),
                 .output = l_outputArr(0)
            },
            .target = New PredictJSON.CostAnalysisConfidence With {.confidence1 = l_conf1Arr(1),
                 .confidence2 = l_conf2Arr(1),
                 .confidence3 = l_conf3Arr(1),
                 .mean = l_meanArr(1),
                 .output = l_outputArr(1)
            }
        }
        Return cad
    End Function

    ''' <summary>
    ''' Stores the etag and comment returned by the server and stamps the upload time. Each of the
    ''' three names must exist, because WriteXLNameValue throws otherwise.
    ''' </summary>
    Public Sub WriteUploadMetadata(ws As Worksheet, response As PredictJSON.CostAnalysisData)
        WriteXLNameValue(ws, PREDICT_DATASOURCE_ETAG, response.etag)
        WriteXLNameValue(ws, PREDICT_DATASOURCE_LASTUPLOADCOMMENT, response.comments)
        WriteXLNameValue(ws, PREDICT_DATASOURCE_LASTUPLOADDATE, DateTime.Now.ToString()) ' use current locale
    End Sub

    ''' <summary>
    ''' Returns Nothing when the name is absent or the referenced cell is empty.
    ''' </summary>
    Public Function ReadXLNameValue(ws As Worksheet, name As String) As String
        Dim cellRef As String = XLWorksheet.DefinedNameGetStringValue(ws, name, Nothing)
        If cellRef Is Nothing Then Return Nothing
        Return XLRange.FromLocalString(cellRef, ws).Value2?.ToString()
    End Function

    ''' <summary>
    ''' Converts each cell of the named range to T, in the range's enumeration order. An empty cell
    ''' yields Nothing, which for a value type such as Double becomes 0. Any failure, such as a bad
    ''' reference or a value that cannot be converted, is rethrown as a localized
    ''' InvalidOperationException without the inner exception.
    ''' </summary>
    Public Function ReadXLNameValues(Of T)(p_Context As RiskContext, ws As Worksheet, name As String) As T()
        Try
            Dim cellRef As String = XLWorksheet.DefinedNameGetStringValue(ws, name, Nothing)
            If cellRef Is Nothing Then Return Nothing
            Return XLRange.FromLocalString(cellRef, ws).
                Cast(Of Range).
                Select(Function(cell) If(cell.Value2 Is Nothing, Nothing, CType(Convert.ChangeType(cell.Value2, GetType(T)), T))).
                ToArray()
        Catch ex As Exception
            Throw New InvalidOperationException(p_Context.ResourceString(LocalizedStringCategory.XL, "PredictIntegrationCommands_ErrorConvertingValue"))
        End Try

    End Function

    ''' <summary>
    ''' Reads the cell directly above the top-left cell of the named range and converts it to T. A
    ''' range starting in row 1 has no cell above, so it throws. A missing name or an empty cell
    ''' above returns Nothing, the default of T.
    ''' </summary>
    Public Function ReadXLNameValueAbove(Of T)(p_Context As RiskContext, ws As Worksheet, name As String) As T
        Dim cellRef As String = XLWorksheet.DefinedNameGetStringValue(ws, name, Nothing)
        If cellRef Is Nothing Then Return Nothing
        Dim r As Range = CType(XLRange.FromLocalString(cellRef, ws).Cells(1, 1), Range)

        If r.Row = 1 Then
            Throw New InvalidOperationException(p_Context.ResourceString(LocalizedStringCategory.XL, "PredictIntegrationCommands_ErrorConvertingValue"))
        End If

        Dim rAbove As Range = r.Offset(-1, 0)
        If rAbove.Value IsNot Nothing Then
            Try
                Return CType(Convert.ChangeType(rAbove.Value, GetType(T)), T)
            Catch ex As Exception
                Throw New InvalidOperationException(p_Context.ResourceString(LocalizedStringCategory.XL, "PredictIntegrationCommands_ErrorConvertingValue"))
            End Try
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns each cell's relative A1 address without dollar signs, so a name on B3:B4 gives
    ''' {"B3", "B4"}. Returns Nothing if the name is absent.
    ''' </summary>
    Public Function GetRangeValuesWithAddress(ws As Worksheet, name As String) As String()
        Dim cellRef As String = XLWorksheet.DefinedNameGetStringValue(ws, name, Nothing)
        If cellRef Is Nothing Then Return Nothing
        Return XLRange.FromLocalString(cellRef, ws).
            Cast(Of Range)().
            Select(Function(cell) cell.Address(False, False, XlReferenceStyle.xlA1)).
            ToArray()
    End Function

    ''' <summary>
    ''' Unlike the readers, a missing name raises an error here instead of being skipped, and the
    ''' message is a fixed English string.
    ''' </summary>
    Public Sub WriteXLNameValue(ws As Worksheet, name As String, value As String)
        Dim cellRef As String = XLWorksheet.DefinedNameGetStringValue(ws, name, Nothing)
        If cellRef Is Nothing Then Throw New InvalidOperationException($"Named range '{name}' not found")
        XLRange.FromLocalString(cellRef, ws).Value2 = value
    End Sub

    ''' <summary>
    ''' Returns the first worksheet whose PREDICT_SHEET name holds text exactly equal to the enum
    ''' member's name, such as "CostAnalysis", compared case-sensitively. Returns Nothing if no
    ''' sheet matches.
    ''' </summary>
    Public Shared Function GetXLSheet(p_WB As Workbook, p_PredictSheet As PredictIntegrationSheet) As Worksheet
        For Each ws As Worksheet In p_WB.Worksheets
            Dim sheetName As String = XLWorksheet.DefinedNameGetStringValue(ws, PREDICT_SHEET, Nothing)
            If Not String.IsNullOrEmpty(sheetName) AndAlso sheetName.Equals(p_PredictSheet.ToString()) Then Return ws
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Lists the defined names a sheet of the given kind carries: twelve for cost analysis, and the
    ''' same two for the impact and what-if sheets. Any other enum value throws.
    ''' </summary>
    Public Shared Function GetXLNames(p_PredictSheet As PredictIntegrationSheet) As IEnumerable(Of String)
        Dim l_namesList As New List(Of String)()
        Select Case p_PredictSheet
            Case PredictIntegrationSheet.CostAnalysis
                l_namesList.AddRange(New String() {PREDICT_DATASOURCE_ETAG, PREDICT_DATASOURCE_FOLDERID, PREDICT_DATASOURCE_HOST, PREDICT_DATASOURCE_USERNAME, PREDICT_COL_OUTPUT, PREDICT_COL_MEAN, PREDICT_COL_CONFIDENCE1, PREDICT_COL_CONFIDENCE2, PREDICT_COL_CONFIDENCE3, PREDICT_HEADER_PERCENTILE1, PREDICT_HEADER_PERCENTILE2, PREDICT_HEADER_PERCENTILE3})
            Case PredictIntegrationSheet.ImpactOnConfidence, PredictIntegrationSheet.WhatIfAnalysis
                l_namesList.AddRange(New String() {PREDICT_COL_HAPPENS, PREDICT_COL_COMBINEDCOSTIMPACT})
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(p_PredictSheet))
        End Select

        Return l_namesList
    End Function

End Class
