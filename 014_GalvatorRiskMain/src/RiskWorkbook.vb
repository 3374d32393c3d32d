' Wraps one Excel workbook and keeps its per-workbook risk state: the function-swap state and
' results-storage settings held in workbook defined names, two in-memory lists of serialization
' records, a map from native simulation cells to live Excel ranges, and a list of fit definitions.
' Callers change records through the indexed BrowseRecord and DistributionRecord properties, which
' cap list size and drop default-state records. PersistSerializationRecordsToWorkbook rebuilds a
' hidden sheet from those lists, and ReadSerializationRecordsFromWorkbook replaces the lists from
' that sheet after a version check. The writers share one ByRef cursor cell that each advances
' past its own block. SimModelMapSetup fills the cell map after a run and SimModelMapClear empties
' it; HasSimulationResults reports which of the two states the map is in.
Imports System
Imports System.Collections.Generic
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel

''' <summary>
''' Contains RISK-specific properties that are applied on a per-workbook basis.
''' </summary>
''' <remarks>
''' <para>
''' For example, list of output locations.
''' </para>
''' <para>
''' If you are looking for a  per-cell grain (for example "this cell is an input, this cell is an output") - then look at *cell* signatures in RiskSignature :: RiskSigniture, RiskSigOutput etc
''' </para>
''' </remarks>
Partial Public Class RiskWorkbook
    Private m_OptimizerModel As OptModelInWorkbook
    Private m_Context As RiskContext
    ''' <summary>
    ''' Names of the sheet holding stored simulation data and of the defined names for its run GUID,
    ''' storage location and external file path; the GUID name is set at worksheet scope on that
    ''' sheet, the other two at workbook scope.
    ''' </summary>
    Private Const SIMULATION_DATA_WORKSHEET_NAME As String = "rsklibSimData"
    Private Const SIMULATION_DATA_SIMULATION_GUID_DEFINED_NAME As String = "RskLibSimDataGUID"
    Private Const SIMULATION_DATA_STORAGE_LOCATION_DEFINED_NAME As String = "RiskSimulationResultsStorageLocation"
    Private Const SIMULATION_DATA_EXTERNAL_FILE_PATH_DEFINED_NAME As String = "RiskSimulationResultsExternalFilePath"

    ''' <summary>
    ''' The current sheet is the only one read back, but both the current and the legacy sheet are
    ''' deleted before every persist, so a stale copy under either name never survives a write.
    ''' </summary>
    Private Const SERIALIZATION_WORKSHEET_NAME As String = "RiskSerializationData8"
    Private Const SERIALIZATION_LEGACY_WORKSHEET_NAME As String = "RiskSerializationData"
    Private Const SERIALIZATION_HEADER_DEFINED_NAME As String = "SerializationHeader"
    Private Const SERIALIZATION_BROWSE_RECORDS_DEFINED_NAME As String = "BrowseRecords"
    Private Const SERIALIZATION_DISTRIBUTION_RECORDS_DEFINED_NAME As String = "DistributionRecords"
    ''' <summary>
    ''' Read together by FunctionSwapState: the defined name holds the text state, and the mere
    ''' presence of the hidden sheet signals a partial swap.
    ''' </summary>
    Private Const SWAP_STATE_DEFINED_NAME As String = "RiskSwapState"
    Private Const SWAP_HIDDEN_SHEET As String = "RiskSwappedFuncs"
    ''' <summary>
    ''' Public so other code can name this sheet; IsInternalWorksheet counts it as internal.
    ''' </summary>
    Public Const PALUTIL_HIDEEN_SHEET As String = "_PalUtilTempWorksheet"

    ''' <summary>
    ''' On read, the major version must equal this value exactly; the minor version is written to
    ''' the header but never checked.
    ''' </summary>
    Private Const SERIALIZATION_MAJOR_VERSION As Integer = 4
    Private Const SERIALIZATION_MINOR_VERSION As Integer = 0



    ''' <summary>
    ''' The two list caps are enforced by dropping the tail entry after an insert at the front; the
    ''' model-map cap counts only mapped cells and restarts for each worksheet.
    ''' </summary>
    Private Const MAX_NUM_BROWSE_RECORDS As Integer = 1024
    Private Const MAX_NUM_DISTRIBUTION_RECORDS As Integer = 256
    Private Const MAX_MODEL_MAP_CELLS_PER_WORKSHEET As Integer = 50000

    ''' <summary>
    ''' Get/Set The Excel workbook that this RiskWorkbook instance is "wrapping"
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Workbook() As Excel.Workbook
        Get
            Return m_Workbook
        End Get
    End Property

    Public ReadOnly Property UniqueID As String
        Get
            Return m_UniqueID
        End Get
    End Property

    Public ReadOnly Property OptimizerModel As OptModelInWorkbook
        Get
            Return m_OptimizerModel
        End Get
    End Property

    ''' <summary>
    ''' The integer ID becomes a string with a "WB" prefix (3 gives "WB3"); the string server built
    ''' here supplies every localized message this class raises or shows.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, p_Workbook As Excel.Workbook, p_UniqueID As Integer)
        m_Context = p_Context
        m_Workbook = p_Workbook
        m_UniqueID = "WB" & p_UniqueID
        m_OptimizerModel = New OptModelInWorkbook(p_Context, p_Workbook)
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.ApplicationMessage, "RiskWorkbook")
    End Sub

    Private m_Workbook As Excel.Workbook
    Private m_UniqueID As String
    Private m_StringServer As StringServer

#Region "SRASettings"
    ''' <summary>
    ''' Held as an untyped object; nothing in this class reads or interprets it.
    ''' </summary>
    Private m_SRASettings As Object
    Public Property SRASettings As Object
        Get
            Return m_SRASettings
        End Get
        Set(value As Object)
            m_SRASettings = value
        End Set
    End Property

#End Region 'SRASettings


#Region "FunctionSwap"

    ''' <summary>
    ''' Getter: if the hidden swap sheet exists the result is Partial, whatever the defined name
    ''' says. Otherwise "TRUE" gives SwapOut, "FALSE" gives SwapIn, and any other or missing value
    ''' gives None; upper-casing makes "true" match too. The setter accepts only SwapOut and SwapIn
    ''' and throws for Partial or None, so this property cannot clear the state.
    ''' </summary>
    Public Property FunctionSwapState As FunctionSwapState
        Get
            Dim l_SwapReferenceSheetExists As Boolean = XLWorksheet.Exists(Workbook, SWAP_HIDDEN_SHEET)
            Dim l_SwapState As String = XLWorkbook.DefinedNameGetStringValue(Workbook, SWAP_STATE_DEFINED_NAME, String.Empty).ToUpperInvariant()
            Select Case l_SwapState
                Case "FALSE"
                    Return If(l_SwapReferenceSheetExists, Risk.Main.FunctionSwapState.Partial, Risk.Main.FunctionSwapState.SwapIn)
                Case "TRUE"
                    Return If(l_SwapReferenceSheetExists, Risk.Main.FunctionSwapState.Partial, Risk.Main.FunctionSwapState.SwapOut)
                Case Else
                    Return If(l_SwapReferenceSheetExists, Risk.Main.FunctionSwapState.Partial, Risk.Main.FunctionSwapState.None)
            End Select
        End Get
        Set(value As FunctionSwapState)
            Select Case value
                Case Risk.Main.FunctionSwapState.SwapOut
                    XLWorkbook.DefinedNameSetStringValue(Workbook, SWAP_STATE_DEFINED_NAME, "TRUE")
                Case Risk.Main.FunctionSwapState.SwapIn
                    XLWorkbook.DefinedNameSetStringValue(Workbook, SWAP_STATE_DEFINED_NAME, "FALSE")
                Case Else
                    Throw New ArgumentOutOfRangeException
            End Select
        End Set
    End Property

#End Region

    ''' <summary>
    ''' An unsaved workbook has an empty Path, so the file goes on the Desktop under the full
    ''' workbook name, for example Book1 gives Book1.RSK5. A saved workbook keeps its folder with
    ''' the extension replaced, for example Plan.xlsx gives Plan.RSK5 beside it.
    ''' </summary>
    Public ReadOnly Property DefaultExternalSimFilePath As String
        Get
            If Workbook.Path = "" Then
                Return Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\" & Workbook.Name & ".RSK5"
            Else
                Return Workbook.Path & "\" & System.IO.Path.GetFileNameWithoutExtension(Workbook.Name) & ".RSK5"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Getter: the user preference is only the fallback, and the location stored in the workbook
    ''' wins when present. A stored path is read only for external-file storage; other locations
    ''' report the default path. Setter: the location is written as its integer value, and the path
    ''' name is deleted for non-external storage so an old path cannot be read back later. The
    ''' setter writes to value.Workbook, not necessarily the wrapped workbook.
    ''' </summary>
    Public Property SimulationDataStorageSettings As SimulationDataStorageSettings
        Get
            Dim l_Location As ResultsStorage = m_Context.Preferences.ResultsStorage
            If l_Location = ResultsStorage.NeverSave Then l_Location = ResultsStorage.SaveInWorkbook 'We no longer want to allow DataView final calculation to be set to "None"
            ' The stored defined-name text is converted back to the enum; the coerced preference,
            ' passed as an integer, is the default when the name is absent.
            l_Location = CType(XLWorkbook.DefinedNameGetStringValue(m_Workbook, SIMULATION_DATA_STORAGE_LOCATION_DEFINED_NAME, CInt(l_Location)), ResultsStorage)
            Dim l_FilePath As String
            If l_Location = ResultsStorage.SaveToExternalFile Then
                l_FilePath = XLWorkbook.DefinedNameGetStringValue(m_Workbook, SIMULATION_DATA_EXTERNAL_FILE_PATH_DEFINED_NAME, DefaultExternalSimFilePath)
            Else
                l_FilePath = DefaultExternalSimFilePath
            End If
            ' The native context must be a SimLibContext for this cast; its size estimator is
            ' handed to the settings object.
            Return New SimulationDataStorageSettings(m_Workbook, l_Location, l_FilePath, CType(m_Context.NativeContext, SimLibContext).EstimateResultsFileSize)
        End Get
        Set(value As SimulationDataStorageSettings)
            XLWorkbook.DefinedNameSetStringValue(value.Workbook, SIMULATION_DATA_STORAGE_LOCATION_DEFINED_NAME, CInt(value.Location), False)
            If value.Location = ResultsStorage.SaveToExternalFile Then
                XLWorkbook.DefinedNameSetStringValue(value.Workbook, SIMULATION_DATA_EXTERNAL_FILE_PATH_DEFINED_NAME, value.ExternalFileName, False)
            Else
                XLWorkbook.DefinedNameDeleteIfExists(value.Workbook, SIMULATION_DATA_EXTERNAL_FILE_PATH_DEFINED_NAME)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Deleting sheets needs an unprotected workbook structure, so a protected one is refused with
    ''' a localized message before anything is removed. The current serialization sheet is left in
    ''' place.
    ''' </summary>
    Public Sub SimulationDataRemoveFromWorkbook()
        If m_Workbook.ProtectStructure Then Throw New InvalidOperationException(m_StringServer.ResourceString("Message_CannotClearSettingsOnProtectedWorkbook"))
        Dtools.DeleteRskLibDataFromWorkbook(m_Workbook)

        'Not technically "sim data", but the AI related information
        XLWorkbook.DeleteWorksheetIfExists(m_Workbook, SERIALIZATION_LEGACY_WORKSHEET_NAME)
        XLWorkbook.DeleteWorksheetIfExists(m_Workbook, "_atRiskAI")
    End Sub

    ''' <summary>
    ''' Nothing means there are no results, so any stored data is removed. Otherwise data is written
    ''' only when the stored GUID differs from this run's GUID, which skips a rewrite when the same
    ''' results are saved again.
    ''' </summary>
    Public Sub SimulationDataWriteToWorkbook(p_Results As SimulationResults)
        'We long grappled with what to do with our historical execution order weirdness. 
        'For reference:
        '       SimulationResults
        '           Read method still only canonically represent the most recent run
        '           Writes now save *all* results data, not just the most recent run
        'See the header in SimulationResults for more information

        If p_Results Is Nothing Then
            Dtools.DeleteRskLibDataFromWorkbook(m_Workbook)
        Else
            'Don't bother to write the data if the existing data has a matching GUID
            '(This means that somebody loaded the RSK, calculated the workbook, then saved the RSK - not uncommon)
            If Not SimulationDataExistsInWorkbook(p_Results.SimulationGUID) Then
                Dtools.WriteRsklibDataIntoWorkbook(m_Workbook)
                ' Stamps the run GUID on the sheet the previous call wrote, which is what the GUID
                ' comparison in SimulationDataExistsInWorkbook later reads.
                XLWorksheet.DefinedNameSetStringValue(m_Workbook.Worksheets(SIMULATION_DATA_WORKSHEET_NAME), SIMULATION_DATA_SIMULATION_GUID_DEFINED_NAME, p_Results.SimulationGUID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns true if this workbook appears to contain data from a call to SaveSimulation()
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SimulationDataExistsInWorkbook(Optional p_SpecificSimulationGUID As String = Nothing) As Boolean
        ' No data sheet means no data. With no GUID given, the sheet alone counts; with a GUID,
        ' the stored GUID must match it exactly.
        Dim l_Sheet As Excel.Worksheet = XLWorkbook.Worksheet(m_Workbook, SIMULATION_DATA_WORKSHEET_NAME)
        If l_Sheet Is Nothing Then Return False
        If p_SpecificSimulationGUID Is Nothing Then Return True
        Return XLWorksheet.DefinedNameGetStringValue(l_Sheet, SIMULATION_DATA_SIMULATION_GUID_DEFINED_NAME, "") = p_SpecificSimulationGUID
    End Function


    ''' <summary>
    ''' If 'True', we do not bother to do writing serialization records where not needed (for help performance *significantly*)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property UserDeclineSaveResultsForSimulationGUID As String
    
#Region "SerializationRecords"

    ''' <summary>
    ''' With True only dead records are dropped from each list; with False both lists are emptied.
    ''' The workbook sheet is not touched.
    ''' </summary>
    Public Sub ClearSerializationRecords(p_RemoveOnlyDeadRecords As Boolean)
        ClearBrowseRecords(p_RemoveOnlyDeadRecords)
        ClearDistributionRecords(p_RemoveOnlyDeadRecords)
    End Sub

    ''' <summary>
    ''' Looks the sheet up by name and deletes it only if found, so calling this when neither sheet
    ''' exists does nothing.
    ''' </summary>
    Private Sub DeleteSerializationWorksheet(Optional ByVal p_LegacyWorksheet As Boolean = False)
        Dim l_Sht As Excel.Worksheet
        If p_LegacyWorksheet Then
            l_Sht = XLWorksheet.FromName(m_Workbook, SERIALIZATION_LEGACY_WORKSHEET_NAME)
        Else
            l_Sht = XLWorksheet.FromName(m_Workbook, SERIALIZATION_WORKSHEET_NAME)
        End If
        If Not l_Sht Is Nothing Then
            XLWorksheet.DeleteSilently(l_Sht)
        End If
    End Sub

    ''' <summary>
    ''' The old sheets are removed first, so when both lists are empty the workbook ends with no
    ''' serialization sheet at all. Layout from A1: a 3-row header, a blank row, then each non-empty
    ''' block as one header row, one row per record and a blank row. With 2 browse records the
    ''' header fills rows 1 to 3, the browse header is row 5, the records are rows 6 and 7, and the
    ''' distribution block starts at row 9.
    ''' </summary>
    Public Sub PersistSerializationRecordsToWorkbook()
        DeleteSerializationWorksheet(False)
        DeleteSerializationWorksheet(True)
        If m_BrowseRecords.Count = 0 And m_DistributionRecords.Count = 0 Then Exit Sub
        Dim l_Sheet As Excel.Worksheet = XLWorksheet.Create(m_Workbook)
        l_Sheet.Name = SERIALIZATION_WORKSHEET_NAME
        l_Sheet.Columns.ColumnWidth = 25
        ' Hidden so the records sheet does not show among the user's sheets.
        l_Sheet.Visible = Excel.XlSheetVisibility.xlSheetHidden
        Dim l_CurrentCell As Excel.Range = l_Sheet.Range("A1")
        WriteSerializationHeader(l_CurrentCell)
        If m_BrowseRecords.Count > 0 Then WriteBrowseRecords(l_CurrentCell)
        If m_DistributionRecords.Count > 0 Then WriteDistributionRecords(l_CurrentCell)
    End Sub

    Private Sub WriteSerializationHeader(ByRef p_CurrentCell As Excel.Range)
        ' The 3x2 block gets a defined name so the reader can find it anywhere; the reader takes
        ' the major and minor versions from column 2 of rows 2 and 3.
        Dim l_Range As Excel.Range = XLRange.Resize(p_CurrentCell, 3, 2)
        XLRange.CreateDefinedName(l_Range, SERIALIZATION_HEADER_DEFINED_NAME)

        XLRange.Cell(l_Range, 1, 1).Value = "Written By Version"
        XLRange.Cell(l_Range, 1, 2).Value = m_Context.Version.VersionString
        XLRange.Cell(l_Range, 2, 1).Value = "Serialization Major Version"
        XLRange.Cell(l_Range, 2, 2).Value = SERIALIZATION_MAJOR_VERSION
        XLRange.Cell(l_Range, 3, 1).Value = "Serialization Minor Version"
        XLRange.Cell(l_Range, 3, 2).Value = SERIALIZATION_MINOR_VERSION
        ' Moves the shared cursor past the 3 header rows plus one blank row, from A1 to A5.
        p_CurrentCell = XLRange.Offset(p_CurrentCell, l_Range.Rows.Count + 1, 0)
    End Sub

    Public Sub ReadSerializationRecordsFromWorkbook()
        m_Context.DebugLog.WriteText("RiskWorkbook.ReadSerializationRecordsFromWorkbook")
        ' Both in-memory lists are fully cleared first, so after this call they hold only what the
        ' sheet holds, and nothing when there is no sheet.
        ClearSerializationRecords(False)
        Dim l_Sheet As Excel.Worksheet = XLWorksheet.FromName(m_Workbook, SERIALIZATION_WORKSHEET_NAME)
        If Not l_Sheet Is Nothing Then
            Dim l_HeaderRange As Excel.Range = XLWorksheet.DefinedNameGetRange(l_Sheet, SERIALIZATION_HEADER_DEFINED_NAME)
            If l_HeaderRange Is Nothing Then Throw New PalDisplayableException(m_StringServer.ResourceString("Message_UnableToLocateSerializationHeader"))
            ' Both header values are converted with CInt, so a cell that is not numeric throws
            ' instead of passing the version check.
            Dim l_MajorVersion As Integer = CInt(XLRange.Cell(l_HeaderRange, 2, 2).Value)
            Dim l_MinorVersion As Integer = CInt(XLRange.Cell(l_HeaderRange, 3, 2).Value)
            ' Both newer and older major versions are refused with a displayable message; only an
            ' exact match goes on to read records.
            If l_MajorVersion > SERIALIZATION_MAJOR_VERSION Then Throw New PalDisplayableException(m_StringServer.ResourceString("Message_SerializationInfoIsNewerThanThisVersion"))
            If l_MajorVersion < SERIALIZATION_MAJOR_VERSION Then Throw New PalDisplayableException(m_StringServer.ResourceString("Message_SerializationInfoIsOlderThanThisVersion"))

            ' Each record block is optional: a missing defined name just leaves that list empty.
            Dim l_BrowseRecordsRange As Excel.Range = XLWorksheet.DefinedNameGetRange(l_Sheet, SERIALIZATION_BROWSE_RECORDS_DEFINED_NAME)
            If Not l_BrowseRecordsRange Is Nothing Then ReadBrowseRecords(l_BrowseRecordsRange)

            Dim l_DistributionRecordsRange As Excel.Range = XLWorksheet.DefinedNameGetRange(l_Sheet, SERIALIZATION_DISTRIBUTION_RECORDS_DEFINED_NAME)
            If Not l_DistributionRecordsRange Is Nothing Then ReadDistributionRecords(l_DistributionRecordsRange)
        End If
    End Sub


    Public Sub ClearBrowseRecords(p_RemoveOnlyDeadRecords As Boolean)
        ' With no current results there is nothing to judge records against, so a dead-only
        ' request also clears everything.
        If (Not p_RemoveOnlyDeadRecords) Or (m_Context.SimulationResults Is Nothing) Then
            m_BrowseRecords.Clear()
        Else
            Dim l_CurrentSimCount As Integer = m_Context.SimulationResults.NumSimulations
            ' Walks backward so RemoveAt does not shift unvisited items. A record is dead when its
            ' simulation index exceeds the current count or its cell is gone; with 3 simulations,
            ' index 4 is removed and index 3 is kept.
            For l_Index As Integer = m_BrowseRecords.Count - 1 To 0 Step -1
                Dim l_Key As DynamicModelReference = m_BrowseRecords(l_Index).Item1
                If l_Key.SimIndex > l_CurrentSimCount OrElse Not l_Key.CellIsValid Then 'If ok, then leave the sim index alone, because this is the more accurate way to record which *workbook* (it is not per Excel Application, but the "RiskWorkbook" internal object
                    m_BrowseRecords.RemoveAt(l_Index)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Getter: linear search by key equality, returning Nothing when absent. Setter: a record in
    ''' its default state counts as Nothing, so assigning it removes the entry. An existing key is
    ''' replaced in place and keeps its position; a new key goes to the front. The list therefore
    ''' runs newest first, and once it passes 1024 entries the tail entry at index 1024 is dropped.
    ''' Assigning Nothing removes only the first match.
    ''' </summary>
    Default Public Property [BrowseRecord](ByVal p_Reference As DynamicModelReference) As BrowseSerializationRecord
        'Support for removing a BrowseSerializationRecord if its matching item in the Browse collection is removed and therefore has a nothing value.
        Get
            For Each l_Item As Tuple(Of DynamicModelReference, BrowseSerializationRecord) In m_BrowseRecords
                If l_Item.Item1.Equals(p_Reference) Then Return l_Item.Item2
            Next
            Return Nothing
        End Get
        Set(ByVal value As BrowseSerializationRecord)
            If (Not value Is Nothing) AndAlso (value.InDefaultState) Then value = Nothing
            Dim l_Tuple As Tuple(Of DynamicModelReference, BrowseSerializationRecord) = New Tuple(Of DynamicModelReference, BrowseSerializationRecord)(p_Reference, value)
            If Not value Is Nothing Then
                For l_Index As Integer = 0 To m_BrowseRecords.Count - 1
                    If m_BrowseRecords(l_Index).Item1.Equals(p_Reference) Then
                        m_BrowseRecords(l_Index) = l_Tuple
                        Return
                    End If
                Next
                m_BrowseRecords.Insert(0, l_Tuple)
                If m_BrowseRecords.Count > MAX_NUM_BROWSE_RECORDS Then m_BrowseRecords.RemoveAt(MAX_NUM_BROWSE_RECORDS)
            Else
                For l_Index As Integer = 0 To m_BrowseRecords.Count - 1
                    If m_BrowseRecords(l_Index).Item1.Equals(p_Reference) Then
                        m_BrowseRecords.RemoveAt(l_Index)
                        Return
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the two-argument Equals so the caller decides whether a match must also agree on
    ''' simulation; every matching entry is removed, walking backward so indices stay valid.
    ''' </summary>
    Friend Sub ClearMatchingBrowseRecords(p_Reference As DynamicModelReference, p_AllSimulations As Boolean)
        For l_Index As Integer = m_BrowseRecords.Count - 1 To 0 Step -1
            If m_BrowseRecords(l_Index).Item1.Equals(p_Reference, p_AllSimulations) Then m_BrowseRecords.RemoveAt(l_Index)
        Next
    End Sub

    ''' <summary>
    ''' Called only when the list is non-empty. It writes the header row at the cursor, then names
    ''' one whole row per record as the BrowseRecords block.
    ''' </summary>
    Private Sub WriteBrowseRecords(ByRef p_CurrentCell As Excel.Range)
        BrowseSerializationRecord.WriteWritePersistenceHeaderRow(p_CurrentCell.EntireRow)
        p_CurrentCell = XLRange.Offset(p_CurrentCell, 1, 0)
        Dim l_Range As Excel.Range = XLRange.Resize(p_CurrentCell.EntireRow, m_BrowseRecords.Count).EntireRow
        XLRange.CreateDefinedName(l_Range, SERIALIZATION_BROWSE_RECORDS_DEFINED_NAME)
        For l_RecordIndex As Integer = 0 To m_BrowseRecords.Count - 1
            Dim l_RowRange As Excel.Range = l_Range.Rows(l_RecordIndex + 1)
            Dim l_Key As DynamicModelReference = m_BrowseRecords(l_RecordIndex).Item1
            Dim l_Record As BrowseSerializationRecord = m_BrowseRecords(l_RecordIndex).Item2

            ' Column A holds the key as a formula, which ReadBrowseRecords parses back into a
            ' DynamicModelReference; the record itself fills the rest of the row.
            XLRange.Cell(l_RowRange, 1, 1).Formula = l_Key.ExcelPersistenceFormula(True)

            l_Record.PersistToWorkbook(l_RowRange)
        Next
        ' Leaves the cursor one blank row below the last record, ready for the next block.
        p_CurrentCell = XLRange.Offset(p_CurrentCell, l_Range.Rows.Count + 1, 0)
    End Sub

    ''' <summary>
    ''' Rows are appended in sheet order, which keeps the newest-first order they were written in. A
    ''' row whose key cannot be rebuilt is skipped, and any exception on a row is swallowed so one
    ''' bad row does not stop the rest from loading.
    ''' </summary>
    Private Sub ReadBrowseRecords(p_Range As Excel.Range)
        Dim l_Sheet As Excel.Worksheet = XLRange.ParentWorksheet(p_Range)
        For Each l_RowRange As Excel.Range In p_Range.Rows
            Try
                Dim l_Cell As Excel.Range = XLRange.Cell(l_RowRange, 1, 1)
                Dim l_Key As DynamicModelReference = DynamicModelReference.CreateFromExcelPersistenceFormula(m_Context, l_Sheet, l_Cell.Formula)
                If l_Key Is Nothing Then
                    Continue For
                End If
                Dim l_BSR As BrowseSerializationRecord = New BrowseSerializationRecord(m_Context, l_RowRange)
                Dim l_Tuple As Tuple(Of DynamicModelReference, BrowseSerializationRecord) = New Tuple(Of DynamicModelReference, BrowseSerializationRecord)(l_Key, l_BSR)
                m_BrowseRecords.Add(l_Tuple)
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Removes all distribution serialization records from the workbook irrespective of whether they are dead or alive.
    ''' </summary>
    ''' <remarks>
    ''' Some records may be no longer needed as the cell containing the distribution function they refer to may no longer contain a distribution function.
    ''' These can be safely removed without affecting the state of the serialization model.
    ''' </remarks>
    Public Sub ClearDistributionRecords(p_RemoveOnlyDeadRecords As Boolean)
        If Not p_RemoveOnlyDeadRecords Then
            m_DistributionRecords.Clear()
        Else
            For l_Index As Integer = m_DistributionRecords.Count - 1 To 0 Step -1
                If Not m_DistributionRecords(l_Index).IsStillValid Then m_DistributionRecords.RemoveAt(l_Index)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Getter: returns the first still-valid record for an equivalent cell and clears its cached
    ''' information before handing it out. Setter: first removes every invalid record and every
    ''' record for the same cell, so each cell keeps at most one record. A non-default record is
    ''' then inserted at the front, and past 256 entries the tail is dropped; Nothing or a
    ''' default-state record leaves the cell without a record.
    ''' </summary>
    Public Property DistributionRecord(p_Cell As Excel.Range) As DefineDistributionSerializationRecord
        Get
            For Each l_Record As DefineDistributionSerializationRecord In m_DistributionRecords
                If l_Record.IsStillValid Then
                    If XLRange.Equivalent(l_Record.Cell, p_Cell) Then
                        l_Record.ClearCachedInformation()
                        Return l_Record
                    End If
                End If
            Next
            Return Nothing
        End Get
        Set(record As DefineDistributionSerializationRecord)
            If (Not record Is Nothing) AndAlso (record.InDefaultState) Then record = Nothing
            For l_Index As Integer = m_DistributionRecords.Count - 1 To 0 Step -1
                If Not m_DistributionRecords(l_Index).IsStillValid OrElse XLRange.Equivalent(m_DistributionRecords(l_Index).Cell, p_Cell) Then
                    m_DistributionRecords.RemoveAt(l_Index)
                End If
            Next
            If Not record Is Nothing Then
                m_DistributionRecords.Insert(0, record)
                If m_DistributionRecords.Count > MAX_NUM_DISTRIBUTION_RECORDS Then m_DistributionRecords.RemoveAt(MAX_NUM_DISTRIBUTION_RECORDS)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same block layout as the browse block, minus the key column; each record writes its own
    ''' whole row. Called only when the list is non-empty.
    ''' </summary>
    Private Sub WriteDistributionRecords(ByRef p_CurrentCell As Excel.Range)
        DefineDistributionSerializationRecord.WriteWritePersistenceHeaderRow(p_CurrentCell.EntireRow)
        p_CurrentCell = XLRange.Offset(p_CurrentCell, 1, 0)
        Dim l_Range As Excel.Range = XLRange.Resize(p_CurrentCell.EntireRow, m_DistributionRecords.Count).EntireRow
        XLRange.CreateDefinedName(l_Range, SERIALIZATION_DISTRIBUTION_RECORDS_DEFINED_NAME)
        For l_Index As Integer = 0 To m_DistributionRecords.Count - 1
            Dim l_ThisRange As Excel.Range = l_Range.Rows(l_Index + 1)
            m_DistributionRecords(l_Index).PersistToWorkbook(l_ThisRange)
        Next
        p_CurrentCell = XLRange.Offset(p_CurrentCell, l_Range.Rows.Count + 1, 0)
    End Sub

    ''' <summary>
    ''' No validity check is done here; each row becomes a record through its constructor, and a row
    ''' that fails to construct is silently skipped.
    ''' </summary>
    Private Sub ReadDistributionRecords(p_Range As Excel.Range)
        Dim l_Sheet As Excel.Worksheet = XLRange.ParentWorksheet(p_Range)
        For Each l_RowRange As Excel.Range In p_Range.Rows
            Try
                Dim l_Record As DefineDistributionSerializationRecord = New DefineDistributionSerializationRecord(m_Context, l_RowRange)
                m_DistributionRecords.Add(l_Record)
            Catch
            End Try
        Next
    End Sub

#End Region 'SerializationRecords

    ''' <summary>
    ''' Both lists are ordered newest first once entries go through the indexed setters, and that is
    ''' the order the caps rely on when they drop the tail.
    ''' </summary>
    Private m_BrowseRecords As New List(Of Tuple(Of DynamicModelReference, BrowseSerializationRecord))
    Private m_DistributionRecords As New List(Of DefineDistributionSerializationRecord)

#Region "SimulationModelMapping"

    Public ReadOnly Property HasSimulationResults As Boolean
        Get
            ' The map index is -1 until SimModelMapSetup assigns the native workbook index, and
            ' SimModelMapClear sets it back to -1.
            Return m_SimModelMapWorkbookIndex >= 0
        End Get
    End Property

#Region "DynamicModelMapping"

    'This is represents the index of the "most recent" simulation
    'Results will be called in terms of the Workbook/Worksheet/Cell instance mapping from simulation cells to cells in Excel

    Private m_SimModelMapWorkbookIndex As Integer = -1

    Public ReadOnly Property SimModelWorkbookNativeIndex As Integer
        Get
            Return m_SimModelMapWorkbookIndex
        End Get
    End Property

    ''' <summary>
    ''' Keys have the form "sheetIndex_cellIndex", for example "2_17". Positions in the worksheet
    ''' list match native worksheet indices, and a position holds Nothing when no Excel sheet had
    ''' that name.
    ''' </summary>
    Dim m_SimModelMap As New Dictionary(Of String, Excel.Range)
    'Do **not** try and cache the simulation workbook - it is important that you get the workbook as it exists in Excel (external workbook(s) can be open and closed from macros!)
    Dim m_SimWorksheetMap As New List(Of Excel.Worksheet)

    ''' <summary>
    ''' The maps are appended to, so they are expected to be emptied by SimModelMapClear first. A
    ''' duplicate key makes Dictionary.Add throw, and the per-cell Catch swallows it, keeping the
    ''' earlier entry. Each mapped range is also tagged through its ID with the run GUID.
    ''' </summary>
    Friend Sub SimModelMapSetup(p_RunResults As Galvator.DT.Simulation.Excel.RunResults, p_NativeWorkbook As Galvator.DT.Simulation.Excel.Workbook)
        Try
            m_SimModelMapWorkbookIndex = p_NativeWorkbook.Index

            For l_SheetIndex As Integer = 0 To p_NativeWorkbook.Worksheets.Length - 1
                Dim l_SimWorksheet As Galvator.DT.Simulation.Excel.Worksheet = p_NativeWorkbook.Worksheets(l_SheetIndex)
                Dim l_SimCellCount As Integer = l_SimWorksheet.Cells.Length
                ' The sheet is added even when this lookup returns Nothing, so list positions stay
                ' aligned with native sheet indices.
                Dim l_Worksheet As Excel.Worksheet = XLWorksheet.FromName(m_Workbook, l_SimWorksheet.Name)
                Dim l_Status As String = m_StringServer.ResourceString("ExcelStatus_MappingSimulationCells", l_SimWorksheet.Name)
                m_SimWorksheetMap.Add(l_Worksheet)
                ' Output cells are always mapped. A cell with no outputs is skipped when no input
                ' saved samples or the cell has no inputs. When only some inputs saved samples, it
                ' is kept only if its formula contains RiskCollect. With 10 inputs of which 4
                ' saved samples, an input cell without RiskCollect is skipped; if all 10 saved,
                ' every input cell is mapped.
                Dim l_AllSamples As Boolean = (p_RunResults.NumInputsWithSavedSamples = 0)
                Dim l_SomeInputSamples As Boolean = (p_RunResults.NumInputsWithSavedSamples < p_RunResults.Inputs.Length)
                Dim l_AddedCount As Integer = 0
                For l_CellIndex As Integer = 0 To l_SimCellCount - 1
                    ' Updates the status bar for cell indices 0, 500, 1000 and so on: the first
                    ' message names the sheet, and later ones add progress such as 501 of N.
                    If (l_CellIndex + 1) Mod 500 = 1 Then
                        Dim l_StatusMessage As String
                        If l_CellIndex > 0 Then
                            l_StatusMessage = m_StringServer.ResourceString("ExcelStatus_MappingSimulationCellsProgress", l_SimWorksheet.Name, CStr(l_CellIndex + 1), CStr(l_SimCellCount))
                        Else
                            l_StatusMessage = m_StringServer.ResourceString("ExcelStatus_MappingSimulationCells", l_SimWorksheet.Name)
                        End If
                        XLApplication.SetStatusBar(m_Context.ExcelApplication, l_StatusMessage)
                    End If
                    Try
                        Dim l_SimCell As Galvator.DT.Simulation.Excel.Cell = l_SimWorksheet.Cells(l_CellIndex)
                        If l_SimCell.Outputs.Length = 0 Then
                            If l_AllSamples OrElse l_SimCell.Inputs.Length = 0 Then Continue For
                            If l_SomeInputSamples AndAlso Not l_SimCell.FormulaLocal.Contains("RiskCollect") Then Continue For
                        End If
                        Dim l_Key As String = CStr(l_SheetIndex) & "_" & CStr(l_CellIndex)
                        ' Resolved from the fully qualified address through the application, not
                        ' through the wrapped workbook; an address that resolves to Nothing is not
                        ' mapped.
                        Dim l_Range As Excel.Range = XLRange.FromFullyQualifiedString(l_SimCell.FullyQualifiedAddress, m_Context.ExcelApplication)
                        If Not l_Range Is Nothing Then
                            m_SimModelMap.Add(l_Key, l_Range)
                            ' Sets the Excel Range.ID to GUID:workbookIndex_key, for example
                            ' GUID:0_2_17 for workbook 0, sheet 2, cell 17.
                            l_Range.ID = p_RunResults.SimulationGUID & ":" & p_NativeWorkbook.Index & "_" & l_Key
                            l_AddedCount += 1
                            ' Only mapped cells count; after 50000 on one sheet the rest of that
                            ' sheet is skipped, and the next sheet starts again from zero.
                            If l_AddedCount >= MAX_MODEL_MAP_CELLS_PER_WORKSHEET Then Exit For
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Next
        Finally
            ' In Finally so the status bar is cleared even if the mapping throws.
            XLApplication.ClearStatusBar(m_Context.ExcelApplication)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the -1 sentinel, so HasSimulationResults becomes False, and empties both maps.
    ''' </summary>
    Friend Sub SimModelMapClear()
        m_SimModelMapWorkbookIndex = -1
        m_SimModelMap.Clear()
        m_SimWorksheetMap.Clear()
    End Sub

    Friend Function SimModelMapNativeCellToExcelCell(p_WorksheetIndex As Integer, p_CellIndex As Integer) As Excel.Range
        ' Rebuilds the same key format SimModelMapSetup used. Nothing comes back both for an
        ' unmapped cell and for a stored range that no longer exists in Excel.
        Dim l_Key As String = CStr(p_WorksheetIndex) & "_" & CStr(p_CellIndex)
        Dim l_Ret As Excel.Range = Nothing
        m_SimModelMap.TryGetValue(l_Key, l_Ret)
        If l_Ret Is Nothing Then
            Return Nothing
        ElseIf Not XLApplication.ItemStillExists(l_Ret) Then
            Return Nothing
        Else
            Return l_Ret
        End If
    End Function

    Public Function SimModelWorksheetNativeIndex(p_Worksheet As Excel.Worksheet) As Integer
        ' Returns -1 for a sheet that is not in the list; otherwise the position equals the native
        ' sheet index, because the list is built in native order.
        Return m_SimWorksheetMap.IndexOf(p_Worksheet)
    End Function

#End Region 'DynamicModelMapping

#End Region 'SimulationModelMapping

#Region "Fitting"

    Private m_FitDefinitions As New List(Of FitDefinition)

    ''' <summary>
    ''' The Nothing check covers the list being replaced by the result of ScanFitDefinitions. A
    ''' definition whose data range no longer exists is removed, walking backward so indices stay
    ''' valid.
    ''' </summary>
    Public Sub RemoveDeadFitDefinitions()
        If m_FitDefinitions Is Nothing Then Exit Sub
        For l_Index As Integer = m_FitDefinitions.Count - 1 To 0 Step -1
            If Not XLApplication.ItemStillExists(m_FitDefinitions(l_Index).DataRange) Then
                m_FitDefinitions.RemoveAt(l_Index)
            End If
        Next
    End Sub

    Public Sub ClearFitDefinitions(ByVal p_AlsoDeleteHiddenSheet As Boolean)
        m_FitDefinitions.Clear()
        If p_AlsoDeleteHiddenSheet Then FitPersistence.DeleteHiddenSheetIfExists(m_Workbook)
    End Sub

    ''' <summary>
    ''' Clear empties the old list object before it is replaced, so a caller still holding the old
    ''' FitDefinitions reference sees it empty.
    ''' </summary>
    Public Sub ScanForFitDefinitions()
        m_FitDefinitions.Clear()
        m_FitDefinitions = FitPersistence.ScanFitDefinitions(m_Context, m_Workbook)
    End Sub

    Public Sub SaveFitDefinitions()
        ' Prunes definitions whose ranges were deleted, so they are not written out.
        RemoveDeadFitDefinitions()
        FitPersistence.SaveFitDefinitions(m_Context, m_Workbook, m_FitDefinitions)
    End Sub

    ''' <summary>
    ''' Exposes the live list, not a copy, so later adds, removes and scans show through it.
    ''' </summary>
    Public ReadOnly Property FitDefinitions As IEnumerable(Of FitDefinition)
        Get
            Return m_FitDefinitions
        End Get
    End Property

    Public ReadOnly Property FitDefinitionByName(p_Name As String) As FitDefinition
        Get
            For Each l_FitDefinition As FitDefinition In m_FitDefinitions
                ' Case-insensitive text comparison; the first match wins. MakeUniqueFitName relies
                ' on this test to avoid clashes.
                If StrComp(l_FitDefinition.Name, p_Name, CompareMethod.Text) = 0 Then Return l_FitDefinition
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property FitDefinitionByGUID(p_GUID As String) As FitDefinition
        Get
            For Each l_FitDefinition As FitDefinition In m_FitDefinitions
                ' Exact, case-sensitive string equality on the GUID.
                If l_FitDefinition.GUID = p_GUID Then Return l_FitDefinition
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property FitDefinitionByRange(p_Range As Excel.Range) As FitDefinition
        Get
            For Each l_FitDefinition As FitDefinition In m_FitDefinitions
                ' Matches by range equivalence rather than object identity.
                If XLRange.Equivalent(p_Range, l_FitDefinition.DataRange) Then Return l_FitDefinition
            Next
            Return Nothing
        End Get
    End Property

    Public Sub FitDefinitionAdd(p_FitDefinition As FitDefinition)
        ' No duplicate check on name or range; use MakeUniqueFitName to get a free name first.
        m_FitDefinitions.Add(p_FitDefinition)
    End Sub

    Public Sub FitDefinitionDelete(p_FitDefinition As FitDefinition)
        m_FitDefinitions.Remove(p_FitDefinition)
    End Sub

    ''' <summary>
    ''' Trims and rejects an empty base, then turns line breaks into spaces; CRLF is replaced first
    ''' so it becomes one space, not two. It tries suffixes 1 to 9999 in order and throws if all are
    ''' taken. For base "Sales" with the flag True and "Sales" already used, the result is "Sales
    ''' 2"; with the flag False the first try is "Sales 1".
    ''' </summary>
    Public Function MakeUniqueFitName(p_BaseName As String, p_NoSuffixForFirstItem As Boolean) As String
        p_BaseName = Trim(p_BaseName)
        If p_BaseName = "" Then Throw New ArgumentException("BaseName")
        p_BaseName = p_BaseName.Replace(vbCrLf, " ")
        p_BaseName = p_BaseName.Replace(vbCr, " ")
        p_BaseName = p_BaseName.Replace(ControlChars.Lf, " ")
        For I As Integer = 1 To 9999
            Dim l_FullName As String
            If p_NoSuffixForFirstItem And I = 1 Then
                l_FullName = p_BaseName
            Else
                l_FullName = p_BaseName & " " & I
            End If
            If FitDefinitionByName(l_FullName) Is Nothing Then Return l_FullName
        Next
        Throw New InvalidOperationException(m_StringServer.ResourceString("Message_UnableToCreateFitName"))
    End Function

#End Region 'Fitting

#Region "UserPresentation"

    Public Sub DisplayWarningIfModelContainsAtRiskForProjectInformation()
        ' The check covers only the workbook-level defined name RiskMPPPath; when it exists, a
        ' localized message naming the workbook is shown.
        If XLWorkbook.DefinedNameExists(m_Workbook, "RiskMPPPath", False) Then
            Dim l_Message As String = m_StringServer.ResourceString("Message_ModelContainsAtRiskForProjectInformation", m_Workbook.Name)
            m_Context.DisplayAppMessage(l_Message)
        End If
    End Sub

#End Region 'UserPresentation

#Region "UnsortedStuff"

    ''' <summary>
    ''' Exact names and the ro_SRA_ prefix always count as internal. The ev_HiddenInfo name and the
    ''' treeCalc_, _PALNN_, _DSET_ and _STDS_ prefixes count only when the flag is True, so
    ''' "treeCalc_1" gives False by default and True with the flag.
    ''' </summary>
    Public Shared Function IsInternalWorksheet(p_Worksheet As Excel.Worksheet, Optional p_IncludeNonAtRISKSheets As Boolean = False) As Boolean
        Select Case p_Worksheet.Name 'We don't really care if the workbook is just named the same thing
            Case SIMULATION_DATA_WORKSHEET_NAME, SERIALIZATION_WORKSHEET_NAME, SERIALIZATION_LEGACY_WORKSHEET_NAME,
                SWAP_HIDDEN_SHEET,
                PALUTIL_HIDEEN_SHEET,
                "ro_HiddenInfo", "_@RISKFitInformation", "_Galvator_DataViewerSettings"
                Return True
            Case Else
                If p_Worksheet.Name.StartsWith("ro_SRA_") Then
                    Return True
                ElseIf p_IncludeNonAtRISKSheets Then
                    Select Case p_Worksheet.Name
                        Case "ev_HiddenInfo"
                            Return True
                        Case Else
                            If p_Worksheet.Name.StartsWith("treeCalc_") Then
                                Return True
                            ElseIf p_Worksheet.Name.StartsWith("_PALNN_") Then
                                Return True
                            ElseIf p_Worksheet.Name.StartsWith("_DSET_") Then
                                Return True
                            ElseIf p_Worksheet.Name.StartsWith("_STDS_") Then
                                Return True
                            Else
                                Return False
                            End If
                    End Select
                Else
                    Return False
                End If
        End Select
    End Function

#End Region 'UnsortedStuff

End Class
