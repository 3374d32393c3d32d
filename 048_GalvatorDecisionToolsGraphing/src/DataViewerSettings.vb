' Holds the settings of a data viewer: which summary-grid columns are visible, their widths, two
' percentile levels, graph serialization strings and the variables chosen for the overlay and
' trend/boxplot graphs. Construction layers three sources in order: built-in values, then an
' application-wide defaults string that covers the summary column configuration only, then a
' per-data-set row in a hidden workbook sheet found by tag range and signature.
' WriteDataSetSerialization saves that row. It stores only the values that differ from a fresh
' instance built from the same application defaults, and it clears the row when nothing differs.
' The UI members build and refresh a DataGridView whose column indexes equal the enum values.
Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DecisionTools.Core
Imports Microsoft.Office.Interop
Imports System.Windows.Forms

Partial Public Class DataViewerSettings
    Implements ICloneable, IDisposable

    'Local Constants
    Const HIDDEN_SHEET_NAME As String = "_Galvator_DataViewerSettings"
    Const MAX_NUM_ENTRIES As Integer = 1024
    ''' <summary>
    ''' Column A of these rows is scanned for tag-range formulas, so the hidden sheet holds at most
    ''' 1024 per-data-set entries, and an entry's position in the scanned array is its sheet row
    ''' minus one.
    ''' </summary>
    Const CHECK_RANGE As String = "A1:A1024"
    Const INTERNAL_DEFAULT_SUMMARY_COLUMN_CONFIGURATION_DEFINITION As String = "DVF1:7247,.05,.95"
    ''' <summary>
    ''' Unscaled width for every summary column; ConfigureSummaryViewGridColumns multiplies stored
    ''' widths by the form's DPI factor.
    ''' </summary>
    Const DEFAULT_COLUMN_WIDTH As Integer = 80
    ''' <summary>
    ''' Caps how many variables the lazily built default overlay list holds.
    ''' </summary>
    Const OVERLAY_DEFAULT_NUM_CURVES As Integer = 4
    ''' <summary>
    ''' Caps the lazily built default trend/boxplot list.
    ''' </summary>
    Const SUMMARY_TREND_DEFAULT_NUM_CURVES As Integer = 500

    'Private data
    Private m_DataSet As DataSet
    ''' <summary>
    ''' Range whose address keys this object's row in the hidden sheet; when Nothing, nothing is
    ''' read from or written to the workbook.
    ''' </summary>
    Private m_SerializationTagRange As Excel.Range
    ''' <summary>
    ''' Stored in column 2 of the row. Reading needs an exact match, while writing finds the row by
    ''' address alone and overwrites whatever signature was there.
    ''' </summary>
    Private m_SerializaionSignature As String
    ''' <summary>
    ''' Kept so WriteDataSetSerialization can build a defaults-only instance to compare against.
    ''' </summary>
    Private m_ApplicationDefaultsBlob As String

    'Summary View Settings
    Private m_SummaryViewColumnVisibility() As Boolean = New Boolean(DataViewerSummaryColumn.Count_) {}
    ''' <summary>
    ''' P1 and P2 are fractions, e.g. 0.05, shown as percentages in the grid headers.
    ''' </summary>
    Private m_SummaryViewP1 As Double
    Private m_SummaryViewP2 As Double
    Private m_SummaryViewColumnWidths() As Integer = New Integer(DataViewerSummaryColumn.Count_) {}

    'Graphing Settings
    Private m_OverlayGraphSerialization As String
    Private m_TrendGraphSerialization As String
    Private m_BoxplotGraphSerialization As String
    ''' <summary>
    ''' Nothing means no list was chosen yet; the property getters then build and cache a default
    ''' list from the data set.
    ''' </summary>
    Private m_OverlayGraphVariables As List(Of DataVariable)
    Private m_TrendAndBoxplotGraphVariables As List(Of DataVariable)

    'Constructor
    Public Sub New(ByVal p_DataSet As DataSet, _
                   ByVal p_SerializationTagRange As Excel.Range, _
                   ByVal p_SerializaionSignature As String, _
                   ByVal p_ApplicationDefaultsBlob As String)

        'Capture the parameters
        m_DataSet = p_DataSet
        m_SerializationTagRange = p_SerializationTagRange
        m_SerializaionSignature = p_SerializaionSignature
        m_ApplicationDefaultsBlob = p_ApplicationDefaultsBlob

        'Initialize things to internal defaults
        SetToInternalDefaults()

        ' Any exception from either reader, such as a wrong version prefix or a non-numeric field,
        ' discards both layers, including application defaults already applied, and falls back to
        ' built-in values.
        Try
            'Set the parameters from the internally defined default settings
            If (p_ApplicationDefaultsBlob <> "") Then
                ReadApplicationDefaultsSerializationBlob(p_ApplicationDefaultsBlob)
            End If

            'Have an opportunity for per-DataSet settings to override the defaults
            If (p_SerializationTagRange IsNot Nothing) Then
                ' Runs after the application defaults so that a matching hidden-sheet row
                ' overrides them; the signature must equal column 2 of that row or the row is
                ' ignored.
                ReadDataSetSerialization(p_DataSet, p_SerializationTagRange, p_SerializaionSignature)
            End If
        Catch
            'Scary exception. Revert to safe values
            SetToInternalDefaults()
        End Try

    End Sub

    ''' <summary>
    ''' Also the recovery state after a failed read, so it must assign every settings field. Graph,
    ''' Minimum, Mean, Maximum, StdDev, P1, P2 and Count start visible, and every other slot starts
    ''' hidden.
    ''' </summary>
    Private Sub SetToInternalDefaults()
        '*********************
        'Summary View Settings
        '*********************
        Dim i As Integer
        For i = 0 To DataViewerSummaryColumn.Count_
            m_SummaryViewColumnVisibility(i) = False
        Next
        m_SummaryViewColumnVisibility(DataViewerSummaryColumn.Graph) = True
        m_SummaryViewColumnVisibility(DataViewerSummaryColumn.Minimum) = True
        m_SummaryViewColumnVisibility(DataViewerSummaryColumn.Mean) = True
        m_SummaryViewColumnVisibility(DataViewerSummaryColumn.Maximum) = True
        m_SummaryViewColumnVisibility(DataViewerSummaryColumn.StdDev) = True
        m_SummaryViewColumnVisibility(DataViewerSummaryColumn.P1) = True
        m_SummaryViewColumnVisibility(DataViewerSummaryColumn.P2) = True
        m_SummaryViewColumnVisibility(DataViewerSummaryColumn.Count) = True
        m_SummaryViewP1 = 0.05
        m_SummaryViewP2 = 0.95
        For i = 0 To DataViewerSummaryColumn.Count_
            m_SummaryViewColumnWidths(i) = DEFAULT_COLUMN_WIDTH
        Next
    
        '**************
        'Graphing state
        '**************
        m_OverlayGraphSerialization = ""
        m_TrendGraphSerialization = ""
        m_BoxplotGraphSerialization = ""
        ' Nothing rather than an empty list, so the getters build their defaults on first use.
        m_OverlayGraphVariables = Nothing
        m_TrendAndBoxplotGraphVariables = Nothing
    End Sub

#Region " IDispoable Support "

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The disposing flag is not consulted; both paths only drop references. With the tag range
        ' gone, a later WriteDataSetSerialization returns at once.
        If Not Me.disposedValue Then
            ' Force the null-ness so it will crash in the unlikely event that something
            ' is trying to use this DataViewerSettings object after it was disposed.
            m_DataSet = Nothing
            m_SerializationTagRange = Nothing
        End If

        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    Public Shadows Function Clone() As DataViewerSettings
        Return CType(Me.CloneInternal(), DataViewerSettings)
    End Function

    ''' <summary>
    ''' MemberwiseClone copies field references only, so the clone shares the visibility and width
    ''' arrays, the variable lists and the COM range with the original; a visibility change made
    ''' through one shows in both.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

    '**************************
    'Application Defaults State
    '**************************

    'Assemble the application-defaullts serialization string
    Friend ReadOnly Property ApplicationDefaultsSerializationBlob() As String
        Get
            ' Only visibility and the two percentiles belong to the application defaults; widths
            ' and graph settings are stored per data set only.
            Return SummaryColumnConfigurationSerializationString()
        End Get
    End Property
    Private Sub ReadApplicationDefaultsSerializationBlob(ByVal s As String)
        ReadSummaryColumnConfigurationSerializationString(s)
    End Sub

    '******************************
    'DataSet-Specific State Storage
    '******************************
    Public Sub WriteDataSetSerialization()
        If (m_SerializationTagRange Is Nothing) Then
            'There is no Serialization Tag Range so there is nowhere to write the data.
            Exit Sub
        End If

        Try
            'If the current situation exactly captures the
            'application defaults, then no per-DataSet settings
            'need to be (explicitly) recorded. Check for this situation first.
            Dim newSummaryColumnSerialization As String = SummaryColumnConfigurationSerializationString()
            Dim newSummaryColumnWidthsSerialization As String = SummaryColumnWidthsSerializationString()
            Dim newOverlayGraphSerialization As String = m_OverlayGraphSerialization
            Dim newTrendGraphSerialization As String = m_TrendGraphSerialization
            Dim newBoxPlotSerialization As String = m_BoxplotGraphSerialization
            Dim newOverlayGraphListSerialization As String = OverlayGraphVariablesListSerializationString()
            Dim newTrendAndBoxPlotGraphListSerialization As String = TrendAndBoxplotGraphVariablesListSerializationString()
            ' A fresh instance with no tag range holds exactly the built-in values plus the
            ' application defaults. Its list getters build default variable lists from the same
            ' data set, and so do this object's getters when no list was chosen, so lists that
            ' were never chosen compare equal and are blanked.
            Dim ds As New DataViewerSettings(m_DataSet, Nothing, "", m_ApplicationDefaultsBlob)
            ' Each setting that equals the default is blanked so only real differences are stored;
            ' e.g. if only P1 moved from 0.05 to 0.1, the summary string is kept and the widths
            ' and both lists become empty.
            If (ds.SummaryColumnConfigurationSerializationString() = newSummaryColumnSerialization) Then
                newSummaryColumnSerialization = ""
            End If
            If (ds.SummaryColumnWidthsSerializationString() = newSummaryColumnWidthsSerialization) Then
                newSummaryColumnWidthsSerialization = ""
            End If
            If ds.OverlayGraphVariablesListSerializationString = newOverlayGraphListSerialization Then
                newOverlayGraphListSerialization = ""
            End If
            If ds.TrendAndBoxplotGraphVariablesListSerializationString = newTrendAndBoxPlotGraphListSerialization Then
                newTrendAndBoxPlotGraphListSerialization = ""
            End If
            ' True when no setting differs from the defaults. The three graph strings are compared
            ' with "" directly because a defaults-only instance leaves them empty.
            Dim removeHiddenSheetEntriesCase As Boolean = (newSummaryColumnSerialization = "") And _
                                                          (newSummaryColumnWidthsSerialization = "") And _
                                                          (m_OverlayGraphSerialization = "") And _
                                                          (m_TrendGraphSerialization = "") And _
                                                          (m_BoxplotGraphSerialization = "") And _
                                                          (newOverlayGraphListSerialization = "") And _
                                                          (newTrendAndBoxPlotGraphListSerialization = "")


            ' Looked up without creating it, so a workbook that never needs per-data-set settings
            ' never gets the hidden sheet.
            Dim serializationSheet As Excel.Worksheet = GetHiddenWorksheet(CType(m_SerializationTagRange.Worksheet.Parent, Excel.Workbook), False)
            If serializationSheet Is Nothing Then
                'The serialization worksheet doesn't exist.
                'If we don't need to write any values, just return.
                'Otherwise, create the hidden worksheet
                If removeHiddenSheetEntriesCase Then
                    'No application defaults mode AND local settings match application defaults.
                    'Nothing to write.
                    Exit Sub
                End If
                serializationSheet = GetHiddenWorksheet(CType(m_SerializationTagRange.Worksheet.Parent, Excel.Workbook), True)
            End If

            'Find a row in the serialization worksheet where the first column matches 
            'the serialization tag range
            Dim serializationSheetRow As Integer = _
                FindSerializationMatchRow(serializationSheet, m_SerializationTagRange)
            ' The lookup here ignores the signature, so an existing row for the same range is
            ' reused and its signature is overwritten even when the stored one differs.
            If serializationSheetRow = 0 Then
                'This range (A1Address and SheetName) does not yet have any entry 
                'in the hidden sheet
                If removeHiddenSheetEntriesCase Then
                    'No application defaults mode AND local settings match application defaults.
                    'Nothing to write.
                    Exit Sub
                End If
                ' First of the scanned rows whose column A does not resolve to a range; 0 means
                ' all 1024 are in use.
                serializationSheetRow = FindUnusedRow(serializationSheet)
                If serializationSheetRow = 0 Then
                    'There are no more available rows in the hidden util sheet -- too many entries
                    'have been recorded.
                    'For now, just let it slide
                    Exit Sub
                End If
            End If

            ' Rows(n) is 1-based, matching the i + 1 that the row finders return.
            Dim serializationSheetRowRange As Excel.Range = CType(serializationSheet.Rows(serializationSheetRow), Excel.Range)

            'Clear the contents of the row -- this will make writing simpler
            serializationSheetRowRange.ClearContents()
            ' In the defaults-only case the cleared row stays empty, which removes this range's
            ' entry.
            If removeHiddenSheetEntriesCase = False Then
                'Write in all of the serialized values. 
                CType(serializationSheetRowRange.Cells(1), Excel.Range).Formula = "=" & ExcelUtil.WorksheetQualificationPrefix(m_SerializationTagRange.Worksheet) & m_SerializationTagRange.Address
                ' The column layout is shared with ReadDataSetSerialization: 2 signature, 3
                ' summary configuration, 4 widths, 5 to 7 the overlay, trend and boxplot graph
                ' strings, 8 and 9 the two variable-ID lists.
                CType(serializationSheetRowRange.Cells(2), Excel.Range).Value = m_SerializaionSignature
                CType(serializationSheetRowRange.Cells(3), Excel.Range).Value = newSummaryColumnSerialization
                CType(serializationSheetRowRange.Cells(4), Excel.Range).Value = newSummaryColumnWidthsSerialization
                CType(serializationSheetRowRange.Cells(5), Excel.Range).Value = m_OverlayGraphSerialization
                CType(serializationSheetRowRange.Cells(6), Excel.Range).Value = m_TrendGraphSerialization
                CType(serializationSheetRowRange.Cells(7), Excel.Range).Value = m_BoxplotGraphSerialization
                CType(serializationSheetRowRange.Cells(8), Excel.Range).Value = newOverlayGraphListSerialization
                CType(serializationSheetRowRange.Cells(9), Excel.Range).Value = newTrendAndBoxPlotGraphListSerialization
            End If

            'All done 
            'Release COM Objects
            serializationSheetRowRange = Nothing
        Catch e As Exception
            'Suppress the exception -- this method does not have the ability
            'to report errors. If there were in-memory changes to the DataViewerSettings
            'in this object, then those changes live only in memory until a DataViewer
            'session does a "Properties..." operation.
        End Try

    End Sub

    ''' <summary>
    ''' Applies a stored row only when both the tag range and the signature match. Empty summary or
    ''' width cells leave the earlier values, because those readers return early on an empty string.
    ''' Empty graph cells give empty graph settings. A bad list is absorbed inside
    ''' ReadGraphListFromSerializationString, while a bad summary or width field throws and sends
    ''' the constructor back to built-in defaults.
    ''' </summary>
    Private Sub ReadDataSetSerialization(ByVal p_DataSet As Galvator.DecisionTools.Core.DataSet, _
                                         ByVal p_SerializationTagRange As Excel.Range, _
                                         ByVal p_SerializationMatchString As String)
        Dim serializationSheet As Excel.Worksheet = GetHiddenWorksheet(CType(p_SerializationTagRange.Worksheet.Parent, Excel.Workbook), False)
        If serializationSheet Is Nothing Then
            'No serialization sheet contains the serialization range -- nothing to do
            Exit Sub
        End If
        Dim serializationSheetRow As Integer = FindSerializationMatchRow(serializationSheet, p_SerializationTagRange, p_SerializationMatchString)
        If serializationSheetRow = 0 Then
            'No matching serialization range with matching serialization tag
            Exit Sub
        End If

        'We have a matching tag range and matching serialization tag, deserialize the
        'new settings

        '*******************
        'Summary view config
        '*******************
        ReadSummaryColumnConfigurationSerializationString(CStr(CType(CType(serializationSheet.Rows(serializationSheetRow), Excel.Range).Cells(3), Excel.Range).Value))
        ReadSummaryColumnWidthsSerializationString(CStr(CType(CType(serializationSheet.Rows(serializationSheetRow), Excel.Range).Cells(4), Excel.Range).Value))

        '*************
        'Graphing View
        '*************
        m_OverlayGraphVariables = ReadGraphListFromSerializationString(p_DataSet, CStr(CType(CType(serializationSheet.Rows(serializationSheetRow), Excel.Range).Cells(8), Excel.Range).Value))
        m_TrendAndBoxplotGraphVariables = ReadGraphListFromSerializationString(p_DataSet, CStr(CType(CType(serializationSheet.Rows(serializationSheetRow), Excel.Range).Cells(9), Excel.Range).Value))
        m_OverlayGraphSerialization = CStr(CType(CType(serializationSheet.Rows(serializationSheetRow), Excel.Range).Cells(5), Excel.Range).Value)
        m_TrendGraphSerialization = CStr(CType(CType(serializationSheet.Rows(serializationSheetRow), Excel.Range).Cells(6), Excel.Range).Value)
        m_BoxplotGraphSerialization = CStr(CType(CType(serializationSheet.Rows(serializationSheetRow), Excel.Range).Cells(7), Excel.Range).Value)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the sheet is absent and p_CreateIfDoesntExist is False.
    ''' </summary>
    Private Function GetHiddenWorksheet(ByVal p_Workbook As Excel.Workbook, ByVal p_CreateIfDoesntExist As Boolean) As Excel.Worksheet
        Dim ws As Excel.Worksheet = ExcelUtil.WorksheetGetSafe(p_Workbook, HIDDEN_SHEET_NAME)

        If (ws Is Nothing) And p_CreateIfDoesntExist Then
            'Don't know what to do about the fact
            'that this will fail on a protected workbook
            ws = CType(p_Workbook.Worksheets.Add, Excel.Worksheet)
            ws.Name = HIDDEN_SHEET_NAME
            ' xlSheetHidden keeps the sheet off the tab bar, but the user can still unhide it
            ' through Excel's interface.
            ws.Visible = Excel.XlSheetVisibility.xlSheetHidden
        End If

        Return ws
    End Function

    ''' <summary>
    ''' Reads the formulas of A1:A1024 in one call. Returns the 1-based row of the first formula
    ''' that resolves to a range equivalent to p_TagRange, or 0; e.g. a match at array index 4 gives
    ''' row 5. When p_MatchString is given, only that first match is checked against column 2, and a
    ''' differing signature returns 0 without looking further down.
    ''' </summary>
    Private Function FindSerializationMatchRow(ByVal p_HiddenSheet As Excel.Worksheet, ByVal p_TagRange As Excel.Range, Optional ByVal p_MatchString As String = Nothing) As Integer
        Dim checkRange As Excel.Range = p_HiddenSheet.Range(CHECK_RANGE)
        Dim matchString() As String = ExcelUtil.RangeGet1DFormulaArray(checkRange)
        FindSerializationMatchRow = 0
        Dim i As Integer
        For i = 0 To matchString.Length - 1
            Dim r As Excel.Range = ExcelUtil.RangeFromString(matchString(i), p_HiddenSheet)
            If ExcelUtil.RangesAreEquivalent(r, p_TagRange) Then
                FindSerializationMatchRow = i + 1
                Exit For
            End If
        Next

        If FindSerializationMatchRow = 0 Then
            'No match in the A1Address column
            Exit Function
        End If
        'Optional serializaion signature must also match
        If Not (p_MatchString Is Nothing) Then
            Dim sig As String = CStr(CType(CType(p_HiddenSheet.Rows(FindSerializationMatchRow), Excel.Range).Cells(2), Excel.Range).Value)
            If sig <> p_MatchString Then
                FindSerializationMatchRow = 0
                Exit Function
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the 1-based row of the first scanned row whose column-A formula does not resolve to
    ''' a range, or 0 when every row holds one; WriteDataSetSerialization then skips saving without
    ''' error.
    ''' </summary>
    Private Function FindUnusedRow(ByVal p_HiddenSheet As Excel.Worksheet) As Integer
        Dim checkRange As Excel.Range = p_HiddenSheet.Range(CHECK_RANGE)
        Dim matchString() As String = ExcelUtil.RangeGet1DFormulaArray(checkRange)
        FindUnusedRow = 0
        Dim i As Integer
        For i = 0 To matchString.Length - 1
            Dim r As Excel.Range = ExcelUtil.RangeFromString(matchString(i), p_HiddenSheet)
            If r Is Nothing Then
                FindUnusedRow = i + 1
                Exit Function
            End If
        Next
    End Function

    '*************
    ' Summary View
    '*************
    Friend Function SummaryColumnConfigurationSerializationString() As String
        ' Encodes visibility as a bit mask, with bit n set when column n is visible, followed by
        ' the two percentiles. E.g. only columns 0 and 3 visible with P1 0.1 and P2 0.9 gives 1 +
        ' 8 = 9 and "DVF1:9,.1,.9". Str always writes '.' plus a leading space that Trim removes,
        ' so the text does not depend on the locale, and Val reads it back the same way. The
        ' Integer mask holds bits up to 30.
        Dim visibility As Integer = 0
        Dim Which As Integer
        For Which = 0 To DataViewerSummaryColumn.Count_
            If (m_SummaryViewColumnVisibility(Which)) Then
                visibility += CType(Math.Pow(2, Which), Integer)
            End If
        Next
        SummaryColumnConfigurationSerializationString = "DVF1:" & _
                                                        CStr(visibility) & _
                                                        "," & Trim(Str(m_SummaryViewP1)) & _
                                                        "," & Trim(Str(m_SummaryViewP2))
    End Function
    ''' <summary>
    ''' Expects the format written by SummaryColumnConfigurationSerializationString; successive
    ''' GetNextSubString calls pull the version tag, the mask and the two percentiles in order. An
    ''' empty string keeps the current values.
    ''' </summary>
    Private Sub ReadSummaryColumnConfigurationSerializationString(ByVal s As String)
        If (s = "") Then
            Exit Sub
        End If

        'Check the vision string for this version
        Dim vString As String = StringUtil.GetNextSubString(s, ":")
        ' Any other prefix throws, which the constructor turns into a reset to built-in defaults.
        If (vString <> "DVF1") Then
            Throw New InvalidOperationException("Bad Serialization String")
        End If

        'First field is visibility
        Dim visibility As Integer = CInt(StringUtil.GetNextSubString(s, ","))
        Dim Which As Integer
        For Which = 0 To DataViewerSummaryColumn.Count_
            ' Bit test: with mask 9, column 0 (9 And 1) and column 3 (9 And 8) become visible and
            ' every other slot becomes hidden, so all slots are overwritten, not merged.
            m_SummaryViewColumnVisibility(Which) = CBool(visibility And CInt(Math.Pow(2, Which)))
        Next

        'Next two fields are p1 and p2
        m_SummaryViewP1 = Val(StringUtil.GetNextSubString(s, ","))
        m_SummaryViewP2 = Val(StringUtil.GetNextSubString(s, ","))
    End Sub

    ''' <summary>
    ''' Writes all Count_ + 1 widths, slot 0 included, as unscaled integers joined by commas, e.g.
    ''' "80,80,80" for three slots at the default.
    ''' </summary>
    Friend Function SummaryColumnWidthsSerializationString() As String
        SummaryColumnWidthsSerializationString = ""
        Dim Which As Integer
        For Which = 0 To DataViewerSummaryColumn.Count_
            If Which > 0 Then
                SummaryColumnWidthsSerializationString &= ","
            End If
            SummaryColumnWidthsSerializationString &= CStr(m_SummaryViewColumnWidths(Which))
        Next
    End Function
    ''' <summary>
    ''' Needs a numeric field for every slot; an empty or non-numeric field makes CInt throw, and
    ''' during construction that resets everything to built-in defaults.
    ''' </summary>
    Private Sub ReadSummaryColumnWidthsSerializationString(ByVal s As String)
        If (s = "") Then
            Exit Sub
        End If
        Dim Which As Integer
        For Which = 0 To DataViewerSummaryColumn.Count_
            m_SummaryViewColumnWidths(Which) = CInt(StringUtil.GetNextSubString(s, ","))
        Next
    End Sub

    '************
    'Graphing View
    '************
    Friend Function OverlayGraphVariablesListSerializationString() As String
        ' Goes through the property, not the field, so a list that was never chosen is first
        ' replaced by the cached default.
        Return GraphListSerializationString(OverlayGraphVariables)
    End Function
    Friend Function TrendAndBoxplotGraphVariablesListSerializationString() As String
        Return GraphListSerializationString(TrendAndBoxplotGraphVariables)
    End Function
    ''' <summary>
    ''' Writes the count followed by each variable ID, e.g. two variables with IDs a and b give
    ''' "2,a,b".
    ''' </summary>
    Private Function GraphListSerializationString(ByVal p_List As List(Of DataVariable)) As String
        If (p_List Is Nothing) Then
            Return ""
        End If
        GraphListSerializationString = CStr(p_List.Count)
        Dim dv As DataVariable
        For Each dv In p_List
            GraphListSerializationString &= "," & dv.ID
        Next
    End Function
    ''' <summary>
    ''' Returns Nothing for an empty string, an unknown ID or any parse error, so the caller falls
    ''' back to a default list rather than a partial one. The leading count only sizes the list; the
    ''' loop reads IDs until GetNextSubString yields an empty field.
    ''' </summary>
    Private Function ReadGraphListFromSerializationString(ByVal p_DataSet As DataSet, ByVal p_Serialization As String) As List(Of DataVariable)
        If (p_Serialization = "") Then
            Return Nothing
        End If
        Try
            Dim count As Integer = CInt(StringUtil.GetNextSubString(p_Serialization, ","))
            Dim l As New List(Of DataVariable)(count)
            While True
                'ID List ends with a trailing comma
                Dim nextID As String = StringUtil.GetNextSubString(p_Serialization, ",")
                If nextID = "" Then
                    'All done
                    Exit While
                End If
                Dim dv As DataVariable = p_DataSet.ItemByID(nextID)
                If (dv Is Nothing) Then
                    'Something's wrong -- give up with no list
                    Return Nothing
                End If
                l.Add(dv)
            End While

            'If we get here -- all is well
            Return l
        Catch
            'Abandom everthing and give up
            Return Nothing
        End Try
    End Function

#Region " State Accessors "
    ' Summary View state accessors
    '*******************************
    Default Friend Property SummaryViewColumnVisible(ByVal p_WhichColumn As DataViewerSummaryColumn) As Boolean
        Get
            ' This is the default property, so settings(column) reads or sets a column's
            ' visibility. The enum value is the array index, and values outside 0 to Count_ throw
            ' IndexOutOfRangeException.
            Return m_SummaryViewColumnVisibility(p_WhichColumn)
        End Get
        Set(ByVal Value As Boolean)
            m_SummaryViewColumnVisibility(p_WhichColumn) = Value
        End Set
    End Property

    Friend ReadOnly Property SummaryViewNumVisibleColumns() As Integer
        Get
            ' Counts every visible slot, the Graph column included.
            Dim numVisible As Integer = 0
            Dim Which As Integer
            For Which = 0 To DataViewerSummaryColumn.Count_
                If m_SummaryViewColumnVisibility(Which) Then
                    numVisible += 1
                End If
            Next
            Return numVisible
        End Get
    End Property

    Friend Property SummaryViewColumnWidth(ByVal p_WhichColumn As DataViewerSummaryColumn) As Integer
        Get
            ' ConfigureSummaryViewGridColumns applies this value after DPI scaling, so a width
            ' taken from a scaled grid column must be divided by that factor before it is stored
            ' here.
            Return m_SummaryViewColumnWidths(p_WhichColumn)
        End Get
        Set(ByVal Value As Integer)
            m_SummaryViewColumnWidths(p_WhichColumn) = Value
        End Set
    End Property

    Friend Property SummaryViewP1() As Double
        Get
            ' No range check is made; PercentileDisplayText shows the value times 100.
            Return m_SummaryViewP1
        End Get
        Set(ByVal Value As Double)
            m_SummaryViewP1 = Value
        End Set
    End Property

    Friend Property SummaryViewP2() As Double
        Get
            Return m_SummaryViewP2
        End Get
        Set(ByVal Value As Double)
            m_SummaryViewP2 = Value
        End Set
    End Property

    '***************
    ' Graph state accessors
    '***************
    Friend Property OverlayGraphSerialization() As String
        Get
            ' The graph strings are held and written to the hidden sheet as given, and are only
            ' compared with "" to decide whether a row is needed.
            Return m_OverlayGraphSerialization
        End Get
        Set(ByVal Value As String)
            m_OverlayGraphSerialization = Value
        End Set
    End Property

    Friend Property TrendGraphSerialization() As String
        Get
            Return m_TrendGraphSerialization
        End Get
        Set(ByVal Value As String)
            m_TrendGraphSerialization = Value
        End Set
    End Property

    Friend Property BoxplotSerialization() As String
        Get
            Return m_BoxplotGraphSerialization
        End Get
        Set(ByVal Value As String)
            m_BoxplotGraphSerialization = Value
        End Set
    End Property

    Friend Property OverlayGraphVariables() As List(Of DataVariable)
        Get
            ' Lazy default: the first read builds up to four variables from m_DataSet and caches
            ' them, so this getter has a side effect, and later reads return the same list object
            ' until a setter replaces it.
            If (m_OverlayGraphVariables Is Nothing) Then
                m_OverlayGraphVariables = DefaultListOfGraphingVariables(m_DataSet, OVERLAY_DEFAULT_NUM_CURVES)
            End If
            Return m_OverlayGraphVariables
        End Get
        Set(ByVal Value As List(Of DataVariable))
            ' Assigning Nothing restores the lazy default on the next read.
            m_OverlayGraphVariables = Value
        End Set
    End Property

    Friend Property TrendAndBoxplotGraphVariables() As List(Of DataVariable)
        Get
            If (m_TrendAndBoxplotGraphVariables Is Nothing) Then
                ' Same lazy default as the overlay list, capped at 500 variables.
                m_TrendAndBoxplotGraphVariables = DefaultListOfGraphingVariables(m_DataSet, SUMMARY_TREND_DEFAULT_NUM_CURVES)
            End If
            Return m_TrendAndBoxplotGraphVariables
        End Get
        Set(ByVal Value As List(Of DataVariable))
            m_TrendAndBoxplotGraphVariables = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes the number-format category of the data set's first variable, then keeps, in data-set
    ''' order, each variable of that category whose snapshot is non-empty. If the first variable's
    ''' own snapshot is empty, it is left out but still decides the category.
    ''' </summary>
    Private Function DefaultListOfGraphingVariables(ByVal p_DataSet As DataSet, ByVal p_MaxCount As Integer) As List(Of DataVariable)
        Dim l As New List(Of DataVariable)
        Dim desiredNumberFormatCategory As NumberFormatCategory = p_DataSet.Item(0).ParsedNumberFormat.Category
        For Each dv As DataVariable In p_DataSet
            If dv.ParsedNumberFormat.Category = desiredNumberFormatCategory Then
                If dv.DataSnapshot.Count <> 0 Then
                    l.Add(dv)
                    ' The check runs after each add, so with the positive caps passed here the
                    ' list never exceeds p_MaxCount; with fewer qualifying variables it is simply
                    ' shorter, possibly empty.
                    If l.Count = p_MaxCount Then
                        Exit For
                    End If
                End If
            End If
        Next

        Return l
    End Function
#End Region

#Region " Summary View UI Support "
    'Comparable to a "View"
    '*********************

    ''' <summary>
    ''' Configures the columns of p_Grid according to this DataViewerSettings instance.
    ''' </summary>
    Friend Sub ConfigureSummaryViewGridColumns(ByVal p_Grid As DataGridView, _
                                               ByVal p_UseCumulativeDescendingPercentiles As Boolean, _
                                               ByVal p_AppContext As DecisionToolsContext)
        ' The DPI factor of the hosting form scales every stored width below.
        Dim DPIScaleFactor As Double = WinFormUtil.DPIScaleFactor(p_Grid.FindForm())
        With p_Grid
            .Columns.Clear()

            'Add the Graph column -- this will have an empty (default) name/key
            .Columns.Add(New DataGridViewImageColumn())
            ' The image column keeps its default width and cannot be resized; its slot in the
            ' width array is not applied.
            .Columns.Item(0).Name = SummaryViewColumnName(DataViewerSummaryColumn.Graph)
            .Columns.Item(0).HeaderText = SummaryViewColumnDisplayText(DataViewerSummaryColumn.Graph, p_UseCumulativeDescendingPercentiles, p_AppContext.Language)
            .Columns.Item(0).Resizable = DataGridViewTriState.False

            'Add the other columns
            Dim Which As Integer
            ' The remaining columns are text columns added in enum order 1 to Count_, so each
            ' column's index equals its enum value, the correspondence
            ' UpdateSummaryViewGridColumns relies on. Visibility is not set here, so that method
            ' has to run afterwards.
            For Which = 1 To DataViewerSummaryColumn.Count_
                Dim WhichColumn As DataViewerSummaryColumn = CType(Which, DataViewerSummaryColumn)
                .Columns.Add(SummaryViewColumnName(WhichColumn), SummaryViewColumnDisplayText(WhichColumn, p_UseCumulativeDescendingPercentiles, p_AppContext.Language))
                ' E.g. a stored width of 80 on a form with factor 1.5 gives 120 pixels; CType
                ' rounds fractional results to the nearest integer.
                .Columns.Item(Which).Width = CType(Me.m_SummaryViewColumnWidths(Which) * DPIScaleFactor, Integer)
                .Columns.Item(Which).Resizable = DataGridViewTriState.True
            Next

            .AllowUserToResizeColumns = True
        End With
    End Sub

    ''' <summary>
    ''' Must follow ConfigureSummaryViewGridColumns, which creates the named P1 and P2 columns.
    ''' Refreshes only what can change without a rebuild: the two percentile headers, whose text
    ''' depends on P1, P2 and the descending flag, and every column's visibility.
    ''' </summary>
    Friend Sub UpdateSummaryViewGridColumns(ByVal p_Grid As DataGridView, _
                                            ByVal p_UseCumulativeDescendingPercentiles As Boolean, _
                                            ByVal p_AppContext As DecisionToolsContext)
        With p_Grid
            .Columns.Item(SummaryViewColumnName(DataViewerSummaryColumn.P1)).HeaderText = SummaryViewColumnDisplayText(DataViewerSummaryColumn.P1, p_UseCumulativeDescendingPercentiles, p_AppContext.Language)
            .Columns.Item(SummaryViewColumnName(DataViewerSummaryColumn.P2)).HeaderText = SummaryViewColumnDisplayText(DataViewerSummaryColumn.P2, p_UseCumulativeDescendingPercentiles, p_AppContext.Language)

            Dim Which As Integer
            For Which = 0 To .Columns.Count - 1
                'DataViewerSummaryColumns coincide with the GridView columns
                .Columns.Item(Which).Visible = Me.SummaryViewColumnVisible(CType(Which, DataViewerSummaryColumn))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Language-independent column keys, used to find P1 and P2 again after a rebuild; any value
    ''' not listed throws EnumerationException.
    ''' </summary>
    Private Function SummaryViewColumnName(ByVal p_WhichColumn As DataViewerSummaryColumn) As String
        Select Case p_WhichColumn
            Case DataViewerSummaryColumn.Graph
                Return "Graph"
            Case DataViewerSummaryColumn.Minimum
                Return "Min"
            Case DataViewerSummaryColumn.Mean
                Return "Mean"
            Case DataViewerSummaryColumn.Maximum
                Return "Max"
            Case DataViewerSummaryColumn.Median
                Return "Median"
            Case DataViewerSummaryColumn.Mode
                Return "Mode"
            Case DataViewerSummaryColumn.StdDev
                Return "SD"
            Case DataViewerSummaryColumn.Variance
                Return "Variance"
            Case DataViewerSummaryColumn.Skewness
                Return "Skewness"
            Case DataViewerSummaryColumn.Kurtosis
                Return "Kurtosis"
            Case DataViewerSummaryColumn.P1
                Return "P1"
            Case DataViewerSummaryColumn.P2
                Return "P2"
            Case DataViewerSummaryColumn.Count
                Return "Count"
            Case Else
                Throw New EnumerationException(p_WhichColumn)
        End Select
    End Function

    ''' <summary>
    ''' Supplies the stored percentile for P1 or P2; other columns pass 0 (CDbl(Nothing)), which
    ''' ColumnDisplayText does not use for them.
    ''' </summary>
    Friend Function SummaryViewColumnDisplayText(ByVal p_WhichColumn As DataViewerSummaryColumn, _
                                                 ByVal p_UseCumulativeDescendingPercentiles As Boolean, _
                                                 ByVal p_Language As PalLanguageID) As String
        'Handles the case where P1 or P2 are altered due to UseCumulativeDescendingPercentiles
        Dim percentileValue As Double
        Select Case p_WhichColumn
            Case DataViewerSummaryColumn.P1
                percentileValue = m_SummaryViewP1
            Case DataViewerSummaryColumn.P2
                percentileValue = m_SummaryViewP2
            Case Else
                percentileValue = CDbl(Nothing)
        End Select
        SummaryViewColumnDisplayText = ColumnDisplayText(p_WhichColumn, p_UseCumulativeDescendingPercentiles, percentileValue, p_Language)
    End Function

    ''' <summary>
    ''' Turns a fraction into a percent label, flipped when descending percentiles are shown: 0.05
    ''' gives "5%", or "95%" when flipped, because 1 - 0.05 = 0.95. CStr formats with the current
    ''' culture.
    ''' </summary>
    Friend Shared Function PercentileDisplayText(ByVal p_Value As Double, ByVal p_UseCumulativeDescendingPercentiles As Boolean) As String
        If (p_UseCumulativeDescendingPercentiles) Then
            p_Value = 1.0# - p_Value
        End If
        Return (CStr(p_Value * 100.0#) & "%")
    End Function

    ''' <summary>
    ''' Shared, so headers can be produced without an instance. P1 and P2 show their percentage
    ''' instead of a word, and each other listed column takes its text from Localization in the
    ''' requested language.
    ''' </summary>
    Friend Shared Function ColumnDisplayText(ByVal p_WhichColumn As DataViewerSummaryColumn, _
                                             ByVal p_UseCumulativeDescendingPercentiles As Boolean, _
                                             ByVal p_P As Double, _
                                             ByVal p_Language As PalLanguageID) As String
        Select Case p_WhichColumn
            Case DataViewerSummaryColumn.Graph
                Return (Localization.GetCommonString(CommonString.Graph, p_Language))
            Case DataViewerSummaryColumn.Minimum
                Return (Localization.GetCommonString(CommonString.Minimum, p_Language))
            Case DataViewerSummaryColumn.Mean
                Return (Localization.GetCommonString(CommonString.Mean, p_Language))
            Case DataViewerSummaryColumn.Maximum
                Return (Localization.GetCommonString(CommonString.Maximum, p_Language))
            Case DataViewerSummaryColumn.Median
                Return (Localization.GetCommonString(CommonString.Median, p_Language))
            Case DataViewerSummaryColumn.Mode
                Return (Localization.GetCommonString(CommonString.Mode, p_Language))
            Case DataViewerSummaryColumn.StdDev
                Return (Localization.GetCommonString(CommonString.SD, p_Language))
            Case DataViewerSummaryColumn.Variance
                Return (Localization.GetCommonString(CommonString.Variance, p_Language))
            Case DataViewerSummaryColumn.Skewness
                Return (Localization.GetCommonString(CommonString.Skewness, p_Language))
            Case DataViewerSummaryColumn.Kurtosis
                Return (Localization.GetCommonString(CommonString.Kurtosis, p_Language))
            Case DataViewerSummaryColumn.P1
                Return PercentileDisplayText(p_P, p_UseCumulativeDescendingPercentiles)
            Case DataViewerSummaryColumn.P2
                Return PercentileDisplayText(p_P, p_UseCumulativeDescendingPercentiles)
            Case DataViewerSummaryColumn.Count
                Return (Localization.GetCommonString(CommonString.Count, p_Language))
            Case Else
                Throw New EnumerationException(p_WhichColumn)
        End Select
    End Function

#End Region

End Class
