' Tracks one RiskWorkbook wrapper per open Excel workbook that the add-in processes, and routes
' per-cell and per-result record lookups to the wrapper that owns the cell's workbook. Update
' keeps the list in step with Excel by adding newly visible user workbooks and pruning closed
' ones. The constructor runs it once, so later lookups can find the workbooks open at start-up.
' Every lookup goes through IndexOf, which matches by object identity. DynamicModelReference ties
' a cell to a result type, function index and simulation index, and converts to and from
' simulation results and a "ModelRef(...)" formula text that can be stored on a worksheet.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.Simulation.Excel

''' <summary>
'''     The collection of workbooks the Risk add-in knows about
''' </summary>
Partial Public Class RiskWorkbookCollection
    ''' <summary>
    ''' Set once by the constructor. It supplies the Excel application, the add-in workbook and the
    ''' debug log that Update and CanProcessWorkbook rely on.
    ''' </summary>
    Private m_Context As RiskContext

#Region "Constructor"

    ''' <summary>
    '''     Make new collection based on the current state of the Excel Application
    ''' </summary>
    Public Sub New(p_Context As RiskContext)
        m_Context = p_Context
        ' Reset before Update because Update hands out wrapper IDs from this counter, so the first
        ' workbook added gets ID 0.
        m_UniqueIDCounter = 0
        ' Runs the full scan. Every processable open workbook is added, and the removal pass then
        ' finds nothing to prune because each wrapper it just added is still open.
        Update(False)
    End Sub

#End Region

#Region "Public Workbook Collection Properties and Methods"

    ''' <summary>
    '''     Iterate over the member workbooks
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of RiskWorkbook)
        ' Enumerates the live list. This is what lets SimModelMapClear use For Each over Me. Under
        ' List(Of T) rules, changing the list during that loop (for example by calling Update)
        ' invalidates the enumerator.
        Return m_List.GetEnumerator()
    End Function

    ''' <summary>
    '''     How many workbooks
    ''' </summary>
    ReadOnly Property Count As Integer
        Get
            Return m_List.Count
        End Get
    End Property

    ''' <summary>
    '''     Collection contains the RiskWorkbook wrapper for a given Excel Workbook
    ''' </summary>
    ''' <param name="p_Workbook">   the workbook in question </param>
    Public Function Contains(p_Workbook As Excel.Workbook) As Boolean
        ' Matches by reference identity (Is), not by workbook name, using a linear scan.
        For Each RWb As RiskWorkbook In m_List
            If RWb.Workbook Is p_Workbook Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    '''     Returns the index of the RiskWorkbook wrapper of the given Excel Workbook
    ''' </summary>
    ''' <param name="p_Workbook">   the workbook in question </param>
    ''' <returns>   the index, or -1 </returns>
    Public Function IndexOf(p_Workbook As Excel.Workbook) As Integer
        ' Returns the first match. Update adds a wrapper only for a workbook that Contains does
        ' not already find, so each workbook has at most one.
        For I As Integer = 0 To m_List.Count - 1
            If m_List(I).Workbook Is p_Workbook Then
                Return I
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    '''     Find the RiskWorkbook wrapper of the given Excel Workbook
    ''' </summary>
    ''' <param name="p_Workbook">   the workbook in question </param>
    ''' <returns>   the wrapper, or Nothing </returns>
    Public Function Item(p_Workbook As Excel.Workbook) As RiskWorkbook
        ' Returning early keeps a Nothing argument from matching a wrapper whose Workbook is
        ' Nothing.
        If p_Workbook Is Nothing Then
            Return Nothing
        End If
        Dim Index As Integer = IndexOf(p_Workbook)
        If Index < 0 Then Return Nothing
        Return m_List(Index)
    End Function

    ''' <summary>
    ''' Returns the object associated with a given cell
    ''' </summary>
    ''' <param name="p_Cell">The cell in question</param>
    ''' <returns>A RiskWorkbook object or Nothing</returns>
    Public Function ItemForCell(p_Cell As Excel.Range) As RiskWorkbook
        ' Resolves the cell's parent workbook and then looks up its wrapper. A cell in a workbook
        ' that is not tracked gives Nothing.
        Dim SourceWB As Excel.Workbook = Galvator.DT.XLUtil.XLRange.ParentWorkbook(p_Cell)
        Return Item(SourceWB)
    End Function

    ''' <summary>
    '''     Does the current state of any of the workbooks require the recalc cover function?
    ''' </summary>
    ReadOnly Property HasFunctionSwappedOutWorkbook() As Boolean
        Get
            ' True as soon as any one wrapper is in the SwapOut state. An empty collection gives
            ' False.
            For Each RWb As RiskWorkbook In m_List
                If RWb.FunctionSwapState = FunctionSwapState.SwapOut Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Counts worksheets, across all tracked workbooks, whose names start with the prefix and have
    ''' at least one more character. For example, "RiskTemplate_A" (14 characters) counts, but a
    ''' sheet named exactly "RiskTemplate_" (13) does not. StartsWith is case-sensitive here, so
    ''' "risktemplate_A" is not counted.
    ''' </summary>
    ReadOnly Property NumTemplateSheets() As Integer
        Get
            Dim TemplateSheetNamePrefix As String = "RiskTemplate_"
            Dim LenTSNP As Integer = TemplateSheetNamePrefix.Length
            Dim NumTSFound As Integer = 0
            For Each RWb As RiskWorkbook In m_List
                For Each XLWS As Excel.Worksheet In RWb.Workbook.Worksheets
                    Dim LenSheetName As Integer = XLWS.Name.Length
                    If XLWS.Name.StartsWith(TemplateSheetNamePrefix) AndAlso LenSheetName > LenTSNP Then
                        NumTSFound += 1
                    End If
                Next
            Next
            Return NumTSFound
        End Get
    End Property

#End Region

#Region "Update the collection"

    ''' <summary>
    '''     Refresh the collection by looking at the current state of Excel
    '''     (Handles book opening and closing)
    ''' </summary>
    Function Update(Optional ByVal p_OnlyRemoveDeadWorkbooks As Boolean = False, Optional ByRef p_DeadWBs As List(Of RiskWorkbook) = Nothing) As Boolean
        ' ByRef and always replaced, so the caller's variable gets a new list even when nothing is
        ' removed.
        p_DeadWBs = New List(Of RiskWorkbook)()
        ' When only pruning, the adding pass is skipped and new workbooks are left for a later
        ' full Update.
        If p_OnlyRemoveDeadWorkbooks = False Then
            For Each XLWb As Excel.Workbook In m_Context.ExcelApplication.Workbooks
                ' Filtered workbooks and ones already wrapped are skipped.
                If Not CanProcessWorkbook(XLWb) Then Continue For
                If Contains(XLWb) Then Continue For
                ' The wrapper takes the current counter value, and the counter goes up afterwards.
                ' IDs are never reused within this collection's life, even after a removal.
                m_List.Add(New RiskWorkbook(m_Context, XLWb, m_UniqueIDCounter))
                m_Context.DebugLog.WriteText($"Added workbook '{XLWb.Name}' to known workbooks.  Count = {m_List.Count}", False)
                m_UniqueIDCounter += 1
            Next
        End If

        ' Ensure would be workbooks are still open
        If m_List.Count > 0 Then
            ' Sized after the adding pass. Slot i becomes True when the workbook of m_List(i) is
            ' still in Excel's Workbooks. For example, with three wrappers and Excel still holding
            ' only the workbooks of 0 and 2, the array is {True, False, True} and index 1 is
            ' removed.
            Dim OpenWbs(m_List.Count - 1) As Boolean
            For Each XLWb As Excel.Workbook In m_Context.ExcelApplication.Workbooks
                Dim index As Integer = IndexOf(XLWb)
                If index >= 0 Then
                    OpenWbs(index) = True
                End If
            Next
            Dim dirtyFlag As Boolean = False
            ' Walks backwards so that RemoveAt does not shift entries that have not been checked
            ' yet. Walking forwards, removing index 1 would move entry 2 into slot 1, out of step
            ' with OpenWbs.
            For I As Integer = m_List.Count - 1 To 0 Step -1
                If OpenWbs(I) = False Then
                    m_Context.DebugLog.WriteText($"Removed a dead workbook from known workbook list : Index = {I}", False)
                    ' Dead wrappers are added in descending index order.
                    p_DeadWBs.Add(m_List(I))
                    m_List.RemoveAt(I)
                    dirtyFlag = True
                End If
            Next
            ' True only when something was removed. Additions alone leave it False.
            Return dirtyFlag
        Else
            Return False
        End If
    End Function

    ''' <summary>
    '''     Process all workbooks that should be user workbooks
    '''     (Disregard internal and add-in workbooks; specifically skip the Risk add-in workbook, if added)
    ''' </summary>
    ''' <param name="p_Workbook">   the workbook in question </param>
    ''' <returns>True if the workbook is one Risk will process</returns>
    Private Function CanProcessWorkbook(p_Workbook As Excel.Workbook) As Boolean
        ' Used only by the adding pass. A tracked workbook whose window is later hidden stays in
        ' the list for as long as it stays open.
        If p_Workbook.IsAddin Then Return False
        If p_Workbook Is m_Context.AddinWorkbook Then Return False
        ' A workbook whose first window is hidden is treated as internal and skipped.
        If p_Workbook.Windows(1).Visible = False Then Return False
        If p_Workbook.Name = "RiskTempStartup.xlsx" Then Return False
        Return True
    End Function

#End Region

#Region "Products"

    Sub ClearStoredSimulationResults()
        For Each rwb In m_List
            ' Each workbook's failure is caught on its own, so one exception does not stop the
            ' clearing of the others.
            Try
                rwb.SimulationDataRemoveFromWorkbook()
            Catch ex As Exception
                ' Ignore exception -- this might have occurred if the add-in workbook is not visible while VBA code is running
            End Try
        Next
    End Sub

    Sub CleanUpSerializationRecords()
        For Each rwb In m_List
            ' Passes True, unlike the browse and distribution clears below. There is no Try here,
            ' so an exception from one workbook ends the loop for the rest.
            rwb.ClearSerializationRecords(True)
        Next
    End Sub

    Sub ClearBrowseRecords()
        For Each rwb In m_List
            rwb.ClearBrowseRecords(False)
        Next
    End Sub

    Sub ClearDistributionRecords()
        For Each rwb In m_List
            rwb.ClearDistributionRecords(False)
        Next
    End Sub

    Sub ClearMatchingBrowseRecords(ByVal p_Result As SimulatedResult, ByVal p_AllSimulations As Boolean)
        ' Converts the result into a cell-based reference. A result with no Excel cell, or a cell
        ' in a workbook that is not tracked, makes this a no-op.
        Dim DynRef As DynamicModelReference = DynamicModelReference.CreateFromSimResult(p_Result)
        If DynRef Is Nothing Then Return
        Dim XLWb As Excel.Workbook = Galvator.DT.XLUtil.XLRange.ParentWorkbook(DynRef.Cell)
        Dim RWb As RiskWorkbook = Item(XLWb)
        If RWb Is Nothing Then Return
        RWb.ClearMatchingBrowseRecords(DynRef, p_AllSimulations)
    End Sub

    Default Property BrowseRecord(p_SimResult As SimulatedResult) As BrowseSerializationRecord
        Get
            ' Default indexed property keyed by result. It converts to a DynamicModelReference and
            ' defers to the overload below. Setting it for a result with no Excel cell discards
            ' the value.
            Dim DynRef As DynamicModelReference = DynamicModelReference.CreateFromSimResult(p_SimResult)
            If DynRef Is Nothing Then Return Nothing
            Return BrowseRecord(DynRef)
        End Get
        Set(ByVal value As BrowseSerializationRecord)
            Dim DynRef As DynamicModelReference = DynamicModelReference.CreateFromSimResult(p_SimResult)
            If DynRef Is Nothing Then Return
            BrowseRecord(DynRef) = value
        End Set
    End Property

    Default Property BrowseRecord(p_Reference As DynamicModelReference) As BrowseSerializationRecord
        Get
            ' Routes by the reference's cell workbook. Reads for a workbook that is not tracked
            ' give Nothing, and writes are dropped.
            Dim RWb As RiskWorkbook = ItemForCell(p_Reference.Cell)
            If RWb Is Nothing Then Return Nothing
            Return RWb.BrowseRecord(p_Reference)
        End Get
        Set(ByVal value As BrowseSerializationRecord)
            Dim RWb As RiskWorkbook = ItemForCell(p_Reference.Cell)
            If RWb Is Nothing Then Return
            RWb.BrowseRecord(p_Reference) = value
        End Set
    End Property

    ''' <summary>
    '''   Given the cell argument, return a DefineDistributionBrowseRecord
    '''   This is probably used to supply a cached density function at browse time
    ''' </summary>
    Property DistributionRecord(p_Cell As Excel.Range) As DefineDistributionSerializationRecord
        Get
            ' Get and Set both resolve the owning wrapper on each call, so the cell's workbook
            ' must be tracked for a value to be stored or found.
            Dim RWb As RiskWorkbook = ItemForCell(p_Cell)
            If RWb Is Nothing Then Return Nothing
            Return RWb.DistributionRecord(p_Cell)
        End Get
        Set(value As DefineDistributionSerializationRecord)
            Dim RWb As RiskWorkbook = ItemForCell(p_Cell)
            If RWb Is Nothing Then Return
            RWb.DistributionRecord(p_Cell) = value
        End Set
    End Property

#End Region

#Region "Sim Model Map (We don't need this class anymore, but don't want to delete the methods for potential future use!)"

    Public Sub SimModelMapSetup(p_RunResults As RunResults)
        ' Clears every wrapper first, so a workbook that is absent from this run does not keep an
        ' old mapping.
        SimModelMapClear()
        For I As Integer = 0 To p_RunResults.Workbooks.Length - 1
            Dim NativeWb As Galvator.DT.Simulation.Excel.Workbook = p_RunResults.Workbooks(I)
            ' Matches each native workbook in the results to an Excel workbook by name. Names with
            ' no tracked wrapper are skipped.
            Dim RiskWb As RiskWorkbook = Me.Item(Galvator.DT.XLUtil.XLWorkbook.FromName(Me.m_Context.ExcelApplication, NativeWb.Name))
            If RiskWb Is Nothing Then Continue For
            RiskWb.SimModelMapSetup(p_RunResults, NativeWb)
        Next
    End Sub

    Public Sub SimModelMapClear()
        For Each RiskWb As RiskWorkbook In Me
            RiskWb.SimModelMapClear()
        Next
        ' Runs collection and finalizers once, after every wrapper is cleared, rather than once
        ' per workbook.
        GCUtil.CollectAndRunFinalizers()
    End Sub

    ''' <summary>
    ''' Decodes a Range.ID of the form "&lt;SimulationGUID&gt;:&lt;wb&gt;_&lt;ws&gt;_&lt;cell&gt;".
    ''' For example, "G:2_0_15", with results whose SimulationGUID is "G", gives
    ''' Workbooks(2).Worksheets(0).Cells(15). Any parse or index error is caught and gives Nothing.
    ''' </summary>
    Friend Function SimModelMapExcelCellToNativeCell(p_Results As RunResults, p_CellRange As Excel.Range) As Cell
        Try
            If p_CellRange Is Nothing Then Return Nothing
            Dim CellID As String = p_CellRange.ID
            ' In VB, Nothing compares equal to "", so the second test covers a missing ID on its
            ' own.
            If CellID Is Nothing Or CellID = "" Then Return Nothing
            ' The limit of 2 splits only at the first colon. Any later colon stays in the
            ' coordinate part, which then fails the three-part check or the integer conversion.
            Dim Parts As String() = CellID.Split(New Char() {":"c}, 2)
            If Parts.Length <> 2 Then Return Nothing
            ' An ID written by a different simulation run is rejected.
            If Parts(0) <> p_Results.SimulationGUID Then Return Nothing
            Dim NativeCoords As String() = Parts(1).Split(New Char() {"_"c})
            If NativeCoords.Length <> 3 Then Return Nothing
            Dim NativeWbIndex As Integer = CType(NativeCoords(0), Integer)
            Dim NativeWsIndex As Integer = CType(NativeCoords(1), Integer)
            Dim NativeCellIndex As Integer = CType(NativeCoords(2), Integer)
            Return p_Results.Workbooks(NativeWbIndex).Worksheets(NativeWsIndex).Cells(NativeCellIndex)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the native workbook, sheet and cell indices from the parent chain. The first wrapper
    ''' whose SimModelWorkbookNativeIndex matches does the mapping, and Nothing is returned when
    ''' none matches.
    ''' </summary>
    Friend Function SimModelMapNativeCellToExcelCell(p_NativeCell As Cell) As Excel.Range
        Dim NativeWbIndex As Integer = p_NativeCell.ParentWorksheet.ParentWorkbook.Index
        Dim NativeWsIndex As Integer = p_NativeCell.ParentWorksheet.Index
        Dim NativeCellIndex As Integer = p_NativeCell.Index
        For Each RiskWb As RiskWorkbook In m_List
            If RiskWb.SimModelWorkbookNativeIndex = NativeWbIndex Then
                Return RiskWb.SimModelMapNativeCellToExcelCell(NativeWsIndex, NativeCellIndex)
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "FitDefinition Stuff"

    Public Sub RemoveDeadFitDefinitions()
        For Each RWb As RiskWorkbook In m_List
            RWb.RemoveDeadFitDefinitions()
        Next
    End Sub


    Public ReadOnly Property FitDefinitionByMetaGUID(p_MetaGUID As String) As FitDefinition
        Get
            ' Expects "<UniqueID>_<GUID>" and splits only at the first underscore, so "3_a_b"
            ' gives "3" and "a_b". Text with no underscore yields one part, and Parts(1) then
            ' throws.
            Dim Parts As String() = p_MetaGUID.Split(New Char() {"_"c}, 2)
            Dim UniqueIDPart As String = Parts(0)
            Dim GUIDPart As String = Parts(1)
            Dim RWb As RiskWorkbook = Nothing
            ' There is no early exit, so if several wrappers share the ID, the last one in list
            ' order wins.
            For Each rwb2 As RiskWorkbook In m_List
                If rwb2.UniqueID = UniqueIDPart Then
                    RWb = rwb2
                End If
            Next
            If RWb Is Nothing Then
                Return Nothing
            End If

            Return RWb.FitDefinitionByGUID(GUIDPart)
        End Get
    End Property

    Public Function GetAllFitDefinitions() As IEnumerable(Of FitDefinition)
        ' Builds a new list in wrapper order. Adding or removing entries in it does not change any
        ' workbook's own definitions.
        Dim result As New List(Of FitDefinition)
        For Each rwb As RiskWorkbook In m_List
            result.AddRange(rwb.FitDefinitions)
        Next
        Return result
    End Function

#End Region

#Region "Private Data Members and Properties"

    ''' <summary>
    '''     The collection of workbooks
    ''' </summary>
    Private ReadOnly m_List As New List(Of RiskWorkbook)()

    ''' <summary>
    ''' Only increases and is never decremented, so removed workbooks leave gaps in the IDs.
    ''' </summary>
    Private m_UniqueIDCounter As Integer

#End Region

End Class

''' <summary>
'''     A reference to a result of statistical function(s)
''' </summary>
''' <remarks>
'''     Could be firstSim (RISKOptimizerOutput), perhaps an individual simulation result
'''     Doesn't make sense for (if ever) for a statfunction summary over all simulations
''' </remarks>
Public Class DynamicModelReference

#Region "Create From Formulas"

    ''' <summary>
    ''' Parses one ModelRef or ModelOptRef call. Its arguments are the cell address as US-English
    ''' text, resolved against the persistence sheet; the reference type as an integer; the function
    ''' index; and the simulation index. For example, "ModelRef(Sheet1!$B$5,1,0,2)" gives B5 on
    ''' Sheet1, enum value 1, FuncIndex 0 and SimIndex 2.
    ''' </summary>
    Public Shared Function CreateFromExcelPersistenceFormula(p_Context As RiskContext, p_PersistenceWorksheet As Excel.Worksheet,
                                                             p_Formula As String) As DynamicModelReference
        ' Using disposes the parsed formula on every early Return as well.
        Using XLFFormula As New DT.ParseExcelFormula.ParsedExcelFormula(p_Context.NativeContext, False, p_Formula)
            ' If more than one expression part exists, give up
            If XLFFormula.Functions.Length <> 1 Then Return Nothing
            Dim XLFFunction As DT.ParseExcelFormula.ParsedExcelFormula.Function = XLFFormula.Functions(0)
            ' If function is not ModelRef or ModelOptRef, give up
            If (StrComp(XLFFunction.Name, "ModelRef", CompareMethod.Text) <> 0) AndAlso (StrComp(XLFFunction.Name, "ModelOptRef", CompareMethod.Text) <> 0) Then Return Nothing
            ' Extra arguments beyond four are accepted and ignored.
            If XLFFunction.Arguments.Length < 4 Then Return Nothing
            Dim Cell As Excel.Range = DT.XLUtil.XLRange.FromUSEnglishString(XLFFunction.Arguments(0).Text, p_PersistenceWorksheet)
            If Cell Is Nothing Then Return Nothing
            ' Non-numeric argument text makes CType throw, and nothing here catches it.
            Dim ResultType As SimulatedResultReferenceType = CType(CType(XLFFunction.Arguments(1).Text, Integer), SimulatedResultReferenceType)
            Dim FuncIndex As Integer = CType(XLFFunction.Arguments(2).Text, Integer)
            Dim SimIndex As Integer = CType(XLFFunction.Arguments(3).Text, Integer)
            Return New DynamicModelReference(Cell, ResultType, FuncIndex, SimIndex)
        End Using
    End Function

    Public Shared Function CreateListFromExcelPersistenceFormula(p_Context As RiskContext, p_PersistenceWorksheet As Excel.Worksheet, p_Formula As String) As List(Of DynamicModelReference)
        If p_Formula Is Nothing Then Return Nothing
        Dim Result As New List(Of DynamicModelReference)
        ' Splits at every "+" and parses each piece. This reverses the shared
        ' ExcelPersistenceFormula, which joins items with "+".
        Dim SingleFormulas As String() = p_Formula.Split(New Char() {"+"c})
        For Each SingleFormula As String In SingleFormulas
            Dim AddME As DynamicModelReference = CreateFromExcelPersistenceFormula(p_Context, p_PersistenceWorksheet, SingleFormula)
            If AddME Is Nothing Then
                ' All or nothing: one piece that cannot be parsed discards the whole list instead
                ' of returning part of it.
                Return Nothing
            End If
            Result.Add(AddME)
        Next
        Return Result
    End Function

#End Region

#Region "Constructor"

    Public Sub New(p_Cell As Excel.Range, p_RefType As SimulatedResultReferenceType, p_FunctionIndex As Integer, p_SimIndex As Integer)
        ' Every field is ReadOnly, so a reference never changes after construction.
        m_Cell = p_Cell
        m_RefType = p_RefType
        m_FunctionIndex = p_FunctionIndex
        m_SimIndex = p_SimIndex
    End Sub

#End Region

#Region "Overrides"

    Public Overrides Function Equals(obj As Object) As Boolean
        Try
            ' A non-matching type makes CType throw, and the Catch turns that into False. A
            ' reference whose cell no longer exists is unequal to everything, itself included.
            Dim TestMe As DynamicModelReference = CType(obj, DynamicModelReference)
            If Not Me.CellIsValid Then Return False
            If Not TestMe.CellIsValid Then Return False
            If m_RefType <> TestMe.m_RefType Then Return False
            If m_FunctionIndex <> TestMe.m_FunctionIndex Then Return False
            If m_SimIndex <> TestMe.m_SimIndex Then Return False
            If Not DT.XLUtil.XLRange.Equivalent(Me.Cell, TestMe.Cell) Then Return False
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the override, this ignores the reference type. With the flag True it also ignores the
    ''' simulation index, so the same cell with FuncIndex 0 and sims 1 and 3 compares equal.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, p_DoNotIncludeSimNumberInComparison As Boolean) As Boolean
        Try
            Dim tObj As DynamicModelReference = CType(obj, DynamicModelReference)
            If Not Me.CellIsValid Then Return False
            If Not tObj.CellIsValid Then Return False
            If m_FunctionIndex <> tObj.FunctionIndex Then Return False

            If Not p_DoNotIncludeSimNumberInComparison Then
                If m_SimIndex <> tObj.SimIndex Then Return False
            End If

            If Not DT.XLUtil.XLRange.Equivalent(Me.Cell, tObj.Cell) Then Return False
            Return True
        Catch
            Return False
        End Try
    End Function

    Public ReadOnly Property Cell() As Excel.Range
        Get
            Return m_Cell
        End Get
    End Property

    Public ReadOnly Property FunctionIndex() As Integer
        Get
            Return m_FunctionIndex
        End Get
    End Property

    Public ReadOnly Property SimIndex() As Integer
        Get
            Return m_SimIndex
        End Get
    End Property

    Public ReadOnly Property CellIsValid() As Boolean
        Get
            ' A Nothing cell is invalid. Otherwise XLApplication.ItemStillExists decides.
            If m_Cell Is Nothing Then Return False
            Return DT.XLUtil.XLApplication.ItemStillExists(m_Cell)
        End Get
    End Property


    Public Overrides Function ToString() As String
        ' A Nothing cell prints as "#REF!". The external address form includes the workbook and
        ' sheet.
        Return "" & If(m_Cell Is Nothing, "#REF!", m_Cell.Address(, , Excel.XlReferenceStyle.xlA1, True)) & " " & m_RefType.ToString() & " FuncIndex = " & CStr(m_FunctionIndex) & " Sim = " & CStr(m_SimIndex)
    End Function

#End Region

#Region "Conversions"

    Public Shared Function CreateSimResultReferenceList(p_Items As IEnumerable(Of DynamicModelReference), p_SimulationResults As SimulationResults) As List(Of SimulatedResultReference)
        Dim result As New List(Of SimulatedResultReference)
        For Each dmr As DynamicModelReference In p_Items
            ' All or nothing: a single reference that cannot be converted makes the whole result
            ' Nothing.
            Dim simR As SimulatedResultReference? = dmr.CreateSimResultReference(p_SimulationResults)
            If Not simR.HasValue Then
                ' An item not found? No idea if this is possible, but I'm going to err 
                ' on the side of not assuming anything
                Return Nothing
            End If
            result.Add(simR.Value)
        Next
        Return result
    End Function

    ''' <summary>
    '''   Given the dynamic cell ref, look for the corresponding SimulatedResult and
    '''   return its CellRef, basically converting one class (custom DynamicCellRef) into
    '''   what a product type class might be useful in the future.
    ''' </summary>
    ''' <param name="p_SimulationResults">The collection of SimulationResult</param>
    ''' <returns>CellRef as defined in product types</returns>
    Public Function CreateSimResultReference(p_SimulationResults As SimulationResults) As SimulatedResultReference?
        ' A deleted cell gives an empty Nullable without querying the results.
        If Not Me.CellIsValid Then Return Nothing
        Return p_SimulationResults.SimulatedResultReferenceFromCell(m_Cell, m_RefType, Me.m_SimIndex, m_FunctionIndex, False)
    End Function

    Public Shared Function CreateFromSimResult(p_SimResult As SimulatedResult) As DynamicModelReference
        Dim Cell As Excel.Range = p_SimResult.ExcelCell
        If Cell Is Nothing Then Return Nothing
        Dim FuncIndex As Integer = p_SimResult.ItemIndexInCell
        Dim SimIndex As Integer = p_SimResult.SimulationIndex
        Dim Type As SimulatedResultReferenceType
        ' Compares exact runtime types, so a class derived from SimulatedInput or SimulatedOutput
        ' falls through to SimulatedCellRefFuncTarget.
        If p_SimResult.GetType Is GetType(SimulatedInput) Then
            Type = SimulatedResultReferenceType.SimulatedInput
        ElseIf p_SimResult.GetType Is GetType(SimulatedOutput) Then
            Type = SimulatedResultReferenceType.SimulatedOutput
        Else
            Type = SimulatedResultReferenceType.SimulatedCellRefFuncTarget
        End If
        Return New DynamicModelReference(Cell, Type, FuncIndex, SimIndex)
    End Function

    Public Shared Function CreateFromSimResultReference(p_SimResultReference As SimulatedResultReference, p_SimResults As SimulationResults) As DynamicModelReference
        Dim ResultType As SimulatedResultReferenceType = p_SimResultReference.Type
        Dim SourceCell As Excel.Range = Nothing
        Dim FuncIndex As Integer = 0
        ' The stat-function types resolve the function's own cell and keep FuncIndex 0.
        Select Case ResultType
            Case SimulatedResultReferenceType.SimResultFunction
                Dim summaryFunction As SimulatedStatFunction = p_SimResults.SimResultStatFunction(p_SimResultReference.ItemIndex, p_SimResultReference.SimIndex)
                If summaryFunction Is Nothing Then Return Nothing
                SourceCell = summaryFunction.ExcelCell
            Case SimulatedResultReferenceType.SixSigmaFunction
                Dim sixSigmaFunction As SimulatedStatFunction = p_SimResults.SixSigmaStatFunction(p_SimResultReference.ItemIndex, p_SimResultReference.SimIndex)
                If sixSigmaFunction Is Nothing Then Return Nothing
                SourceCell = sixSigmaFunction.ExcelCell
            Case Else
                Dim SR As SimulatedResult = p_SimResults.SimulatedResult(p_SimResultReference, -1)
                If SR Is Nothing Then Return Nothing
                SourceCell = SR.ExcelCell
                ' Only simulated or theoretical inputs keep the item's index within the cell.
                ' Every other type stores 0.
                FuncIndex = If(ResultType = SimulatedResultReferenceType.SimulatedInput OrElse ResultType = SimulatedResultReferenceType.TheoreticalInput, SR.ItemIndexInCell, 0)
        End Select
        If SourceCell Is Nothing Then Return Nothing
        Return New DynamicModelReference(SourceCell, ResultType, FuncIndex, p_SimResultReference.SimIndex)
    End Function

    Public Shared Function CreateFromSimResultReference(p_SourceReferences As List(Of SimulatedResultReference), p_SimulationResults As SimulationResults) As List(Of DynamicModelReference)
        Dim dynList As New List(Of DynamicModelReference)
        For Each rRef As SimulatedResultReference In p_SourceReferences
            Dim dynRef As DynamicModelReference = CreateFromSimResultReference(rRef, p_SimulationResults)
            ' All or nothing: the first reference that cannot be resolved makes the result
            ' Nothing.
            If dynRef Is Nothing Then Return Nothing
            dynList.Add(dynRef)
        Next
        Return dynList
    End Function

#End Region

#Region "Excel Persistence Formula"

    Public Function ExcelPersistenceFormula(Optional p_IncludeEquals As Boolean = True) As String
        ' Absolute external A1 address, which CreateFromExcelPersistenceFormula resolves back
        ' through XLRange.FromUSEnglishString.
        Dim CellRef As String = m_Cell.Address(True, True, Excel.XlReferenceStyle.xlA1, True)
        Dim FunctionName As String = Nothing
        If m_RefType = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation Then
            FunctionName = "ModelOptRef"
        Else
            FunctionName = "ModelRef"
        End If
        ' The reference type is written as its integer value, so the parser can CType it back. For
        ' example, ModelRef(<address>,2,0,1) for enum value 2, FuncIndex 0 and Sim 1.
        Dim Result As String = FunctionName & "(" & CellRef & "," & CInt(m_RefType) & "," &
                               CStr(Me.m_FunctionIndex) & "," &
                               CStr(Me.m_SimIndex) & ")"
        If p_IncludeEquals Then Result = "=" & Result
        Return Result
    End Function

    Public Shared Function ExcelPersistenceFormula(p_List As List(Of DynamicModelReference)) As String
        ' Nothing or an empty list gives "" with no leading "=".
        If p_List Is Nothing OrElse p_List.Count = 0 Then Return ""
        Dim Result As String = "="
        For Each item As DynamicModelReference In p_List
            ' Invalid references are skipped rather than failing the whole text. If every item is
            ' invalid, the result is just "=".
            If item.CellIsValid Then
                Result &= item.ExcelPersistenceFormula(False) & "+"
            End If
        Next
        ' Strips the trailing "+" left by the loop.
        Result = StringUtil.RemoveTrailingString(Result, "+")
        Return Result
    End Function

#End Region

#Region "Private Data Members"

    ''' <summary>
    ''' Together these four fields are the reference's identity, and both Equals overloads compare
    ''' them.
    ''' </summary>
    Private ReadOnly m_Cell As Excel.Range

    Private ReadOnly m_RefType As SimulatedResultReferenceType
    Private ReadOnly m_FunctionIndex As Integer
    Private ReadOnly m_SimIndex As Integer


#End Region

End Class
