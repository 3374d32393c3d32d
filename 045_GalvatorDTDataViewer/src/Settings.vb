' Holds the data viewer's per-data-set settings and saves them in a hidden worksheet of the
' workbook that owns the tag range. The settings are summary table column visibility, widths and
' P1/P2 values, four opaque graph serialization strings and two graph variable lists. The
' constructor builds them in layers: internal defaults, then the application defaults blob, then
' the hidden-sheet row whose column A formula points at the tag range and whose column B holds the
' matching signature. WriteDataSetSerialization blanks every value that equals what a fresh
' defaults-only instance would produce, and it clears the row when nothing is left. The graph
' variable lists stay Nothing until they are first read, when they default to the first usable
' variables of the data set.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

Imports XL = Microsoft.Office.Interop.Excel

'===========================================================================================================
Public Class Settings
    Implements ICloneable
    Implements IDisposable
    '-------------------------------------------------------------------------------------------------------
    Public Const HIDDEN_SHEET_NAME = "_Galvator_DataViewerSettings"
    Private Const MAX_NUM_ENTRIES = 1024
    ''' <summary>
    ''' Only the first 1024 rows of column A are scanned, both when matching a tag and when looking
    ''' for a free row, so the sheet can hold at most 1024 saved data sets.
    ''' </summary>
    Private Const CHECK_RANGE = "A1:A1024"
    '-------------------------------------------------------------------------------------------------------
    Private Const INTERNAL_DEFAULT_SUMMARY_COLUMN_CONFIGURATION_DEFINITION = "DVF1:7247,.05,.95"
    Private Const DEFAULT_COLUMN_WIDTH = 80
    Private Const OVERLAY_DEFAULT_NUM_CURVES = 3
    Private Const SUMMARY_TREND_DEFAULT_NUM_CURVES = 500
    '-------------------------------------------------------------------------------------------------------
    Private m_Context As WinFormsProductContext
    Private m_DataSet As DataSet
    ''' <summary>
    ''' Cell or range on a user worksheet that identifies the data set. Nothing turns off both
    ''' reading and writing, and that is how the defaults-only comparison instance in
    ''' WriteDataSetSerialization is built.
    ''' </summary>
    Private m_SerializationTagRange As XL.Range
    ''' <summary>
    ''' Stored in column B beside the tag reference. Reading needs an exact match, but writing does
    ''' not check it.
    ''' </summary>
    Private m_SerializaionSignature As String
    ''' <summary>
    ''' Kept so WriteDataSetSerialization can rebuild the defaults to compare against. It uses the
    ''' summary column configuration format.
    ''' </summary>
    Private m_DefaultSettingsBlob As String
    ''' <summary>
    ''' The four graph serialization strings are stored and returned as they are; this class never
    ''' parses them.
    ''' </summary>
    Private m_OverlayGraphSerialization As String
    Private m_TrendGraphSerialization As String
    Private m_BoxplotGraphSerialization As String
    Private m_LetterValueGraphSerialization As String
    ''' <summary>
    ''' Nothing means "use the default list", which the property getters build lazily from the data
    ''' set.
    ''' </summary>
    Private m_OverlayGraphVariables As List(Of DataVariable)
    Private m_TrendAndBoxplotGraphVariables As List(Of DataVariable)
    Private m_TableFields As DataViewerSummaryFieldInfoCollection
    '-------------------------------------------------------------------------------------------------------
    Public Sub New(
            p_Context As WinFormsProductContext,
            p_DataSet As DataSet,
            p_SerializationTagRange As XL.Range,
            p_SerializaionSignature As String,
            p_DefaultSettingsBlob As String)
        '---------------------------------------------------------------------------------------------------
        m_Context = p_Context
        m_DataSet = p_DataSet
        m_SerializationTagRange = p_SerializationTagRange
        m_SerializaionSignature = p_SerializaionSignature
        m_DefaultSettingsBlob = p_DefaultSettingsBlob
        '---------------------------------------------------------------------------------------------------
        SetToInternalDefaults()
        ' Order matters: internal defaults come first so any missing piece falls back to them,
        ' then the application blob, then the data-set row, each overriding the one before.
        Try
            If (Not String.IsNullOrEmpty(p_DefaultSettingsBlob)) Then ReadApplicationDefaultsSerializationBlob(s:=p_DefaultSettingsBlob)
            If (p_SerializationTagRange IsNot Nothing) Then ReadDataSetSerialization(p_DataSet:=p_DataSet, p_SerializationTagRange:=p_SerializationTagRange, p_SerializationMatchString:=p_SerializaionSignature)
        Catch
            ' Any parse or Excel failure discards everything read so far, including the
            ' application defaults, and leaves the plain internal defaults.
            SetToInternalDefaults()
        End Try
    End Sub
    '---------------------------------------------------------------------------------------------------
    Private Sub SetToInternalDefaults()
        '-----------------------------------------------------------------------------------------------
        m_TableFields = New DataViewerSummaryFieldInfoCollection(
            "Summary",
            "Summary",
            m_Context)
        '-----------------------------------------------------------------------------------------------
        m_OverlayGraphSerialization = ""
        m_TrendGraphSerialization = ""
        m_BoxplotGraphSerialization = ""
        m_LetterValueGraphSerialization = ""
        ' Nothing rather than an empty list, so the getters later rebuild the default variable
        ' lists.
        m_OverlayGraphVariables = Nothing
        m_TrendAndBoxplotGraphVariables = Nothing
    End Sub
    '-------------------------------------------------------------------------------------------------------
#Region "IDisposable Support"
    Private m_DisposedValue As Boolean ' To detect redundant calls
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.m_DisposedValue Then
            ' Releases the data set and Excel range references. Afterwards
            ' WriteDataSetSerialization returns without writing, because the tag range is Nothing.
            m_DataSet = Nothing
            m_SerializationTagRange = Nothing
        End If
        m_DisposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' MemberwiseClone copies every field by reference, so a clone shares the data set, the tag
    ''' range and the graph variable List objects with the original. Only the table field collection
    ''' gets its own clone, so column visibility and width edits stay separate.
    ''' </summary>
    Public Function Clone() As Settings
        Dim result As Settings
        result = DirectCast(CloneInternal(), Settings)
        result.m_TableFields = DirectCast(m_TableFields.Clone(), DataViewerSummaryFieldInfoCollection)
        Return result
    End Function
    '-------------------------------------------------------------------------------------------------------
#End Region
    '-------------------------------------------------------------------------------------------------------
    Private Function CloneInternal() As Object Implements ICloneable.Clone
        Return MyBase.MemberwiseClone()
    End Function
    '-------------------------------------------------------------------------------------------------------
    Friend ReadOnly Property ApplicationDefaultsSerializationBlob As String
        Get
            ' Only the column visibility bits and the P1/P2 values make up the application
            ' defaults; widths, graph strings and variable lists are left out. The result reads
            ' back through ReadApplicationDefaultsSerializationBlob.
            Return SummaryColumnConfigurationSerializationString()
        End Get
    End Property
    '-------------------------------------------------------------------------------------------------------
    Private Sub ReadApplicationDefaultsSerializationBlob(s As String)
        ReadSummaryColumnConfigurationSerializationString(s:=s)
    End Sub
    '-------------------------------------------------------------------------------------------------------
    Public Sub WriteDataSetSerialization()
        ' Without a tag range there is nothing to key the row on, so nothing is saved. Every error
        ' below is swallowed, leaving the sheet in whatever state it reached.
        If (m_SerializationTagRange IsNot Nothing) Then
            Try
                Dim summarycolumnconfigserial As String = SummaryColumnConfigurationSerializationString()
                Dim summarycolumnwidthserial As String = SummaryColumnWidthsSerializationString()
                Dim overlayserial As String = m_OverlayGraphSerialization
                Dim trendserial As String = m_TrendGraphSerialization
                Dim boxplotserial As String = m_BoxplotGraphSerialization
                Dim overlaylistserial As String = OverlayGraphVariablesListSerializationString()
                Dim trendboxplotlistserial As String = TrendAndBoxplotGraphVariablesListSerializationString()
                Dim letterValueserial As String = m_LetterValueGraphSerialization
                ' A fresh instance with no tag range holds only the internal defaults plus the
                ' application blob, and its strings are the baseline for spotting non-default
                ' values. Its list getters rebuild the default variable lists from the same data
                ' set.
                Dim defaults As Settings = New Settings(
                    p_Context:=m_Context,
                    p_DataSet:=m_DataSet,
                    p_SerializationTagRange:=Nothing,
                    p_SerializaionSignature:="",
                    p_DefaultSettingsBlob:=m_DefaultSettingsBlob)
                ' A blanked value falls back to the defaults when the row is read back, because
                ' the readers return early or yield Nothing on an empty string. For example, if
                ' the overlay list equals the first three usable variables, it is stored empty and
                ' rebuilt on read.
                If (defaults.SummaryColumnConfigurationSerializationString() = summarycolumnconfigserial) Then summarycolumnconfigserial = ""
                If (defaults.SummaryColumnWidthsSerializationString() = summarycolumnwidthserial) Then summarycolumnwidthserial = ""
                If (defaults.OverlayGraphVariablesListSerializationString() = overlaylistserial) Then overlaylistserial = ""
                If (defaults.TrendAndBoxplotGraphVariablesListSerializationString() = trendboxplotlistserial) Then trendboxplotlistserial = ""
                ' The four graph strings are not compared against defaults; they count as blank
                ' only when empty. Nothing compares equal to "" in Visual Basic, so a string that
                ' came from an empty cell also counts as blank.
                Dim deleteserialization As Boolean = ((summarycolumnconfigserial = "") And
                                                      (summarycolumnwidthserial = "") And
                                                      (overlayserial = "") And
                                                      (trendserial = "") And
                                                      (boxplotserial = "") And
                                                      (overlaylistserial = "") And
                                                      (trendboxplotlistserial = "") And
                                                      (letterValueserial = ""))
                ' The sheet is looked up without creating it first, so a pure delete never adds a
                ' sheet to the workbook.
                Dim hiddensheet As XL.Worksheet = GetHiddenWorksheet(p_Workbook:=m_SerializationTagRange.Worksheet.Parent, p_CreateIfDoesntExist:=False)
                If (hiddensheet Is Nothing) Then
                    If (deleteserialization) Then
                        Return
                    Else
                        'create the hidden sheet if it doesn't exist
                        hiddensheet = GetHiddenWorksheet(p_Workbook:=m_SerializationTagRange.Worksheet.Parent, p_CreateIfDoesntExist:=True)
                    End If
                End If
                ' No signature is passed, so a row for this tag is reused even if its signature
                ' differs, and the write replaces that signature with the current one.
                Dim r As Integer = FindSerializationMatchRow(p_HiddenSheet:=hiddensheet,
                                                            p_TagRange:=m_SerializationTagRange)
                If (r = 0) Then
                    If (deleteserialization) Then
                        Return
                    Else
                        'locate an unused row in the table
                        r = FindUnusedRow(p_HiddenSheet:=hiddensheet)
                        ' 0 means all 1024 checked rows already hold a tag reference. The settings
                        ' are then silently not saved.
                        If (r = 0) Then Return
                    End If
                End If
                '------------------------------------------------------------------------------------------------
                Dim rr As XL.Range = hiddensheet.Rows(r)
                ' Clearing the whole row first removes stale values from earlier writes. For a
                ' delete this is all the work there is, and it also frees the row for
                ' FindUnusedRow.
                rr.ClearContents()
                If (Not deleteserialization) Then
                    ' Column A gets a formula rather than an address string, so Excel keeps it
                    ' referring to the tag range when cells move. The address is qualified with
                    ' the tag's worksheet so it resolves from the hidden sheet.
                    rr.Cells(1).Formula = "=" & XLWorksheet.QualificationPrefix(m_SerializationTagRange.Worksheet) &
                                                                     m_SerializationTagRange.Address
                    rr.Cells(1).Formula = "=" & XLWorksheet.QualificationPrefix(m_SerializationTagRange.Worksheet) &
                                                                     m_SerializationTagRange.Address
                    rr.Cells(2).Value = m_SerializaionSignature
                    rr.Cells(3).Value = summarycolumnconfigserial
                    rr.Cells(4).Value = summarycolumnwidthserial
                    rr.Cells(5).Value = overlayserial
                    rr.Cells(6).Value = trendserial
                    rr.Cells(7).Value = boxplotserial
                    rr.Cells(8).Value = overlaylistserial
                    rr.Cells(9).Value = trendboxplotlistserial
                    rr.Cells(10).Value = letterValueserial
                End If  'not delete serialization
                rr = Nothing
            Catch ex As Exception
            End Try
        End If  'serialization range non-null
    End Sub
    '-------------------------------------------------------------------------------------------------------
    Private Sub ReadDataSetSerialization(
            p_DataSet As DataSet,
            p_SerializationTagRange As XL.Range,
            p_SerializationMatchString As String)
        '---------------------------------------------------------------------------------------------------
        Dim hiddensheet As XL.Worksheet = GetHiddenWorksheet(p_Workbook:=p_SerializationTagRange.Worksheet.Parent, p_CreateIfDoesntExist:=False)
        If (hiddensheet IsNot Nothing) Then
            ' Here the signature must also match; a mismatch leaves the earlier layers in place.
            Dim r As Integer = FindSerializationMatchRow(p_HiddenSheet:=hiddensheet, p_TagRange:=p_SerializationTagRange, p_MatchString:=p_SerializationMatchString)
            If (r = 0) Then
                ' could not find matching tag/signature
            Else
                ' Each reader returns early on an empty cell, which keeps the value set by the
                ' earlier layers.
                ReadSummaryColumnConfigurationSerializationString(s:=hiddensheet.Rows(r).Cells(3).Value)
                ReadSummaryColumnWidthsSerializationString(s:=hiddensheet.Rows(r).Cells(4).Value)
                ' An empty or unresolvable list becomes Nothing, so the getter falls back to the
                ' default variables.
                m_OverlayGraphVariables = ReadGraphListFromSerializationString(p_DataSet:=p_DataSet, p_Serialization:=hiddensheet.Rows(r).Cells(8).Value)
                m_TrendAndBoxplotGraphVariables = ReadGraphListFromSerializationString(p_DataSet:=p_DataSet, p_Serialization:=hiddensheet.Rows(r).Cells(9).Value)
                ' Cell values are assigned directly. An empty cell gives Nothing, which the
                ' comparisons in this class treat like "".
                m_OverlayGraphSerialization = hiddensheet.Rows(r).Cells(5).Value
                m_TrendGraphSerialization = hiddensheet.Rows(r).Cells(6).Value
                m_BoxplotGraphSerialization = hiddensheet.Rows(r).Cells(7).Value
                m_LetterValueGraphSerialization = hiddensheet.Rows(r).Cells(10).Value
            End If  'found matching tag and signature
        End If  'hidden sheet exists
    End Sub
    '-------------------------------------------------------------------------------------------------------
    Private Function GetHiddenWorksheet(p_Workbook As XL.Workbook, p_CreateIfDoesntExist As Boolean) As XL.Worksheet
        '---------------------------------------------------------------------------------------------------
        Dim w As XL.Worksheet = XLWorksheet.FromName(p_Workbook, HIDDEN_SHEET_NAME)
        ' If the sheet is missing and creation is allowed, a new sheet is added, named and hidden.
        ' Otherwise the result can be Nothing.
        If (w Is Nothing And p_CreateIfDoesntExist) Then
            w = p_Workbook.Worksheets.Add()
            w.Name = HIDDEN_SHEET_NAME
            ' xlSheetHidden rather than xlSheetVeryHidden, so the user can still unhide the sheet
            ' from Excel.
            w.Visible = XL.XlSheetVisibility.xlSheetHidden
        End If
        GetHiddenWorksheet = w
    End Function
    '-------------------------------------------------------------------------------------------------------
    Private Function FindSerializationMatchRow(
            p_HiddenSheet As XL.Worksheet,
            p_TagRange As XL.Range,
            Optional p_MatchString As String = Nothing) As Integer
        '---------------------------------------------------------------------------------------------------
        'NOTE: p_MatchString not provided if we're checking the current serialization before deleting it
        Dim serialrows As String() = XLRange.Get1DFormulaArray(p_HiddenSheet.Range(CHECK_RANGE))
        Dim matchrow As Integer = 0
        ' Column A is read as formulas, not values, so each entry can be parsed back into the
        ' range it refers to. The entries are parsed in US English form against the hidden sheet.
        For k As Integer = 0 To serialrows.Length - 1
            ' The first row whose reference is equivalent to the tag range wins.
            If (XLRange.Equivalent(XLRange.FromUSEnglishString(serialrows(k), p_HiddenSheet), p_TagRange)) Then
                ' The array index is zero-based and sheet rows are one-based, which leaves 0 free
                ' to mean "not found".
                matchrow = k + 1
                Exit For
            End If
        Next k
        If (matchrow = 0) Then Return 0
        '---------------------------------------------------------------------------------------------------
        If p_MatchString IsNot Nothing Then
            ' Only the first tag match is checked. A later row with the same tag and the right
            ' signature is never considered.
            If (CStr(p_HiddenSheet.Rows(matchrow).Cells(2).Value) <> p_MatchString) Then Return 0
        End If
        '---------------------------------------------------------------------------------------------------
        Return matchrow
    End Function
    '-------------------------------------------------------------------------------------------------------
    Private Function FindUnusedRow(p_HiddenSheet As XL.Worksheet) As Integer
        '---------------------------------------------------------------------------------------------------
        Dim serialrows As String() = XLRange.Get1DFormulaArray(p_HiddenSheet.Range(CHECK_RANGE))
        For k As Integer = 0 To serialrows.Length - 1
            If (XLRange.FromUSEnglishString(serialrows(k), p_HiddenSheet) Is Nothing) Then Return k + 1
        Next k
        Return 0
    End Function
    '-------------------------------------------------------------------------------------------------------
    Friend Function SummaryColumnConfigurationSerializationString() As String
        ' Bit k of onoff is set when field k is visible. For example, with fields 0 and 2 visible
        ' and field 1 hidden, onoff = 1 + 4 = 5, giving "DVF1:5," followed by the P1 and P2 text.
        Dim onoff As Integer = 0
        For k As Integer = 0 To m_TableFields.Count - 1
            If (m_TableFields(k).Visible) Then
                onoff += CInt(2 ^ k)
            End If
        Next k
        Return "DVF1:" & CStr(onoff) & "," & StringUtil.DoubleToInvariantText(m_TableFields.P1Value) & "," & StringUtil.DoubleToInvariantText(m_TableFields.P2Value)
    End Function
    '-------------------------------------------------------------------------------------------------------
    Private Sub ReadSummaryColumnConfigurationSerializationString(s As String)
        If (s = "") Then Return
        ' The "DVF1" prefix marks the format, and anything else throws. The constructor turns that
        ' exception into a reset to internal defaults.
        If (StringUtil.GetNextSubString(s, ":") <> "DVF1") Then Throw New InvalidOperationException("Bad Serialization String")
        ' The text converts implicitly to Integer, so non-numeric text throws.
        Dim onoff As Integer = StringUtil.GetNextSubString(s, ",")
        For k As Integer = 0 To m_TableFields.Count - 1
            ' Every field's visibility is overwritten, and fields whose bit is clear become
            ' hidden. With onoff 5, field 0 is visible (5 And 1 = 1), field 1 is hidden (5 And 2 =
            ' 0) and field 2 is visible (5 And 4 = 4).
            m_TableFields(k).Visible = (onoff And CInt(2 ^ k)) <> 0
        Next k
        '-----------------------------------------------------------------------------------------------
        m_TableFields.P1Value = StringUtil.InvariantTextToDouble(StringUtil.GetNextSubString(s, ","))
        m_TableFields.P2Value = StringUtil.InvariantTextToDouble(StringUtil.GetNextSubString(s, ","))
    End Sub
    '-------------------------------------------------------------------------------------------------------
    Friend Function SummaryColumnWidthsSerializationString() As String
        '-----------------------------------------------------------------------------------------------
        SummaryColumnWidthsSerializationString = ""
        ' Widths are joined with commas in field order, so widths 80, 120 and 60 give "80,120,60".
        ' There is no count or prefix, so the reader depends on the same field order.
        For k As Integer = 0 To m_TableFields.Count - 1
            If (k > 0) Then SummaryColumnWidthsSerializationString += ","
            SummaryColumnWidthsSerializationString += CStr(m_TableFields(k).Width)
        Next k
    End Function
    '-------------------------------------------------------------------------------------------------------
    Private Sub ReadSummaryColumnWidthsSerializationString(s As String)
        If (s = "") Then Return
        For k As Integer = 0 To m_TableFields.Count - 1
            ' Each piece converts implicitly to the Width type. Fields are matched by position
            ' only.
            m_TableFields(k).Width = StringUtil.GetNextSubString(s, ",")
        Next k
    End Sub
    '-------------------------------------------------------------------------------------------------------
    Friend Function OverlayGraphVariablesListSerializationString() As String
        '-----------------------------------------------------------------------------------------------
        Return GraphListSerializationString(OverlayGraphVariables)
    End Function
    '-------------------------------------------------------------------------------------------------------
    Friend Function TrendAndBoxplotGraphVariablesListSerializationString() As String
        '-----------------------------------------------------------------------------------------------
        Return GraphListSerializationString(TrendAndBoxplotGraphVariables)
    End Function
    '-------------------------------------------------------------------------------------------------------
    Private Function GraphListSerializationString(p_List As List(Of DataVariable)) As String
        '-----------------------------------------------------------------------------------------------
        If (p_List Is Nothing) Then Return ""
        ' The format is the count followed by each variable ID, so two variables with IDs A and B
        ' give "2,A,B". A Nothing list gives "", which reads back as Nothing and so as the default
        ' list.
        Dim result As String = CStr(p_List.Count)
        For Each dv As DataVariable In p_List
            result += ("," & dv.ID)
        Next dv
        Return result
    End Function
    '-------------------------------------------------------------------------------------------------------
    Private Function ReadGraphListFromSerializationString(p_DataSet As DataSet, p_Serialization As String) As List(Of DataVariable)
        '-----------------------------------------------------------------------------------------------
        If (p_Serialization = "") Then Return Nothing
        '-----------------------------------------------------------------------------------------------
        Try
            ' The leading count only sizes the list. The loop reads IDs until it gets an empty
            ' piece, so "2,A,B" reads A and B and then stops.
            Dim variableCount As Integer = StringUtil.GetNextSubString(p_Serialization, ",")
            Dim result As List(Of DataVariable) = New List(Of DataVariable)(capacity:=variableCount)
            Do
                Dim varid As String = StringUtil.GetNextSubString(p_Serialization, ",")
                If (varid = "") Then Exit Do
                Dim dv As DataVariable = p_DataSet.ItemByID(varid)
                ' One ID missing from the data set discards the whole list. The caller then falls
                ' back to the default variables instead of a partial list.
                If (dv Is Nothing) Then Return Nothing
                result.Add(item:=dv)
            Loop
            Return result
        Catch
            ' Conversion failures, such as a non-numeric count, also yield Nothing rather than
            ' propagating.
            Return Nothing
        End Try
    End Function
    '-------------------------------------------------------------------------------------------------------
    Public Property DataSet As DataSet
        Get
            Return m_DataSet
        End Get
        Set(value As DataSet)
            m_DataSet = value
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------------
    Friend Property OverlayGraphSerialization As String
        Get
            Return m_OverlayGraphSerialization
        End Get
        Set(value As String)
            m_OverlayGraphSerialization = value
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------------
    Friend Property TrendGraphSerialization As String
        Get
            Return m_TrendGraphSerialization
        End Get
        Set(value As String)
            m_TrendGraphSerialization = value
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------------
    Friend Property BoxplotSerialization As String
        Get
            Return m_BoxplotGraphSerialization
        End Get
        Set(value As String)
            m_BoxplotGraphSerialization = value
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------------
    Friend Property OverlayGraphVariables As List(Of DataVariable)
        Get
            If (m_OverlayGraphVariables Is Nothing) Then
                ' The list is built once and cached, defaulting to the first three usable
                ' variables. Setting the property to Nothing makes the next read rebuild it.
                m_OverlayGraphVariables = DefaultListOfGraphingVariables(p_DataSet:=m_DataSet, p_MaxCount:=OVERLAY_DEFAULT_NUM_CURVES)
            End If
            Return m_OverlayGraphVariables
        End Get
        Set(value As List(Of DataVariable))
            m_OverlayGraphVariables = value
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------------
    Friend Property TrendAndBoxplotGraphVariables As List(Of DataVariable)
        Get
            If (m_TrendAndBoxplotGraphVariables Is Nothing) Then
                ' The trend and boxplot default takes up to 500 usable variables.
                m_TrendAndBoxplotGraphVariables = DefaultListOfGraphingVariables(p_DataSet:=m_DataSet, p_MaxCount:=SUMMARY_TREND_DEFAULT_NUM_CURVES)
            End If
            Return m_TrendAndBoxplotGraphVariables
        End Get
        Set(value As List(Of DataVariable))
            m_TrendAndBoxplotGraphVariables = value
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------------
    Friend Property LetterValueSerialization As String
        Get
            Return m_LetterValueGraphSerialization
        End Get
        Set(value As String)
            m_LetterValueGraphSerialization = value
        End Set
    End Property
    '-------------------------------------------------------------------------------------------------------
    Private Function DefaultListOfGraphingVariables(p_DataSet As DataSet, p_MaxCount As Integer) As List(Of DataVariable)
        '---------------------------------------------------------------------------------------------------
        Dim result As List(Of DataVariable) = New List(Of DataVariable)
        ' Walks the data set in its own order, skipping suppressed variables and those with no
        ' values, and stops as soon as p_MaxCount are collected. Fewer usable variables give a
        ' shorter list, which can be empty.
        For Each dv As DataVariable In p_DataSet
            If (dv.Suppressed) Then Continue For
            If (dv.DataSnapshot.Statistics.NumTotalValues <= 0) Then Continue For
            result.Add(item:=dv)
            If (result.Count = p_MaxCount) Then Exit For
        Next dv
        Return result
    End Function
    '-------------------------------------------------------------------------------------------------------
    Public ReadOnly Property TableFields As DataViewerSummaryFieldInfoCollection
        Get
            ' Returns the live collection, so callers edit visibility, widths and P1/P2 in place,
            ' and WriteDataSetSerialization later saves those edits.
            Return m_TableFields
        End Get
    End Property
    '-------------------------------------------------------------------------------------------------------
End Class
