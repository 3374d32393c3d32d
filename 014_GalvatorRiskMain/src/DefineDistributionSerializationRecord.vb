Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

Public Class DefineDistributionInputRecord
	Private m_Parent As DefineDistributionSerializationRecord
	Private m_Input As ModelInput
	Private m_InputDepth As Integer
	Private m_GraphSerializationString As String
	''' <summary>
	''' Only the current graph string is persisted; the baseline exists in memory only.
	''' </summary>
	Private m_GraphSerializationBaseline As String
	Private m_Overlays As New List(Of ModelInput)

	''' <summary>
	''' Construct a DefineDistributionInputRecord for use in a Monitoring spreadsheet.
	''' </summary>
	''' <param name="p_Parent">The DefineDistributionSerializationRecord to which this record belongs</param>
	''' <param name="p_Input">An UnscannedModelInput representing this input</param>
	''' <param name="p_InputDepth">The conditional depth of this input</param>
	Public Sub New(p_Parent As DefineDistributionSerializationRecord, p_Input As UnscannedModelInput, p_InputDepth As Integer)
		m_Parent = p_Parent
		m_Input = p_Input
		m_InputDepth = p_InputDepth
	End Sub

	''' <summary>
	''' Construct a DefineDistributionInputRecord from persisted information
	''' </summary>
	''' <param name="p_Parent">The DefineDistributionSerializationRecord to which this record belongs</param>
	Public Sub New(p_Parent As DefineDistributionSerializationRecord, p_PersistenceRange As Microsoft.Office.Interop.Excel.Range)
		m_Parent = p_Parent
		ReadPersistenceInformation(p_PersistenceRange)
	End Sub

	''' <summary>
	''' Returns the ModelInput that this Record represents
	''' </summary>
	''' <returns>The ModelInput that this Record represents</returns>
	Public ReadOnly Property Input As ModelInput
		Get
			Return m_Input
		End Get
	End Property

	Public ReadOnly Property InputDepth As Integer
		Get
			Return m_InputDepth
		End Get
	End Property

	Public ReadOnly Property Overlays As List(Of ModelInput)
		Get
			Return m_Overlays
		End Get
	End Property

	Public ReadOnly Property GraphSerializationString As String
		Get
			Return m_GraphSerializationString
		End Get
	End Property

	Public Sub ClearCachedInformation()
		' Rebuilds the input and every overlay from their stored location and function text,
		' so nothing held by the old objects survives. Depth and graph string are kept.
		m_Input = New UnscannedModelInput(m_Input.Context, m_Input.Cell, m_Input.FormulaSegment, m_Input.LocalFunction, m_Input.InputIndexInFormula, m_Input.IsTimeSeries)
		Dim l_NewOverlays As New List(Of ModelInput)
		For Each l_Overlay As ModelInput In m_Overlays
			Dim l_NewOverlay As UnscannedModelInput = New UnscannedModelInput(l_Overlay.Context, l_Overlay.Cell, l_Overlay.FormulaSegment, l_Overlay.LocalFunction, l_Overlay.InputIndexInFormula, l_Overlay.IsTimeSeries)
			l_NewOverlays.Add(l_NewOverlay)
		Next
		m_Overlays = l_NewOverlays
	End Sub

	Public Sub CopyUserCustomizations(p_SourceRecord As DefineDistributionInputRecord)
		' The source's overlay list is assigned by reference, so both records now share one
		' List; a change through either one shows in both. The baseline string is not copied.
		m_Overlays = p_SourceRecord.Overlays
		m_GraphSerializationString = p_SourceRecord.GraphSerializationString
	End Sub

	Public Sub SetGraphSerializationString(p_SerializationString As String, p_IsBaseline As Boolean)
		If p_IsBaseline Then
			m_GraphSerializationBaseline = p_SerializationString
			' Setting a new baseline discards any current customization.
			m_GraphSerializationString = Nothing
		Else
			' A non-baseline string equal to the baseline is stored as Nothing. A graph left
			' at its baseline therefore counts as default in InDefaultState and persists as
			' "".
			If m_GraphSerializationBaseline IsNot Nothing AndAlso p_SerializationString IsNot Nothing AndAlso m_GraphSerializationBaseline = p_SerializationString Then
				p_SerializationString = Nothing
			End If
			m_GraphSerializationString = p_SerializationString
		End If
	End Sub


	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' PERSISTENCE METHODS
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private Sub PersistModelInput(p_Cell As Microsoft.Office.Interop.Excel.Range, p_Input As ModelInput)
		' Stores four fields separated by ChrW(1): segment start, segment length, input index
		' and local function text. The reader splits on the same character, so the function
		' text must not contain it.
		p_Cell.Value = p_Input.FormulaSegment.Start & ChrW(1) & p_Input.FormulaSegment.Length & ChrW(1) & p_Input.InputIndexInFormula & ChrW(1) & p_Input.LocalFunction
	End Sub

	Private Function ReadPersistedModelInput(p_PersistenceCell As Microsoft.Office.Interop.Excel.Range) As UnscannedModelInput
		Dim l_Parts As String() = CStr(p_PersistenceCell.Value).Split(ChrW(1))
		Dim l_SegmentStart As Integer = CInt(l_Parts(0))
		Dim l_SegmentLength As Integer = CInt(l_Parts(1))
		Dim l_InputIndexInFormula As Integer = CInt(l_Parts(2))
		Dim l_LocalFunction As String = l_Parts(3)
		' The time-series flag is not among the stored fields, so every input read back has it
		' False. Context and Cell come from the parent, so the parent's m_Cell must be set
		' before any input record is read.
		Return New UnscannedModelInput(m_Parent.Context, m_Parent.Cell, New TextSegment(l_SegmentStart, l_SegmentLength), l_LocalFunction, l_InputIndexInFormula, False)
	End Function


	Friend Sub PersistToWorkbook(p_PersistenceRange As Microsoft.Office.Interop.Excel.Range)
		PersistModelInput(XLRange.Cell(p_PersistenceRange, 1), m_Input)
		XLRange.Cell(p_PersistenceRange, 2).Value = m_InputDepth
		' Null and empty strings are both written as "".
		XLRange.Cell(p_PersistenceRange, 3).Value = If(String.IsNullOrEmpty(m_GraphSerializationString), "", m_GraphSerializationString)
		' Column 4 is a placeholder; ReadPersistenceInformation skips it.
		XLRange.Cell(p_PersistenceRange, 4).Value = "Reserved"
		XLRange.Cell(p_PersistenceRange, 5).Value = m_Overlays.Count
		For l_index As Integer = 0 To m_Overlays.Count - 1
			' Overlays start at column 6 of the 20-column block, so only 15 of them fit before
			' running into the next record's block.
			PersistModelInput(XLRange.Cell(p_PersistenceRange, 6 + l_index), m_Overlays(l_index))
		Next
	End Sub

	Private Sub ReadPersistenceInformation(p_PersistenceRange As Microsoft.Office.Interop.Excel.Range)
		m_Input = ReadPersistedModelInput(XLRange.Cell(p_PersistenceRange, 1))
		m_InputDepth = CInt(XLRange.Cell(p_PersistenceRange, 2).Value)
		m_GraphSerializationString = CStr(XLRange.Cell(p_PersistenceRange, 3).Value)

		Dim l_NumOverlays As Integer = CInt(XLRange.Cell(p_PersistenceRange, 5).Value)
		For ll_Index As Integer = 0 To l_NumOverlays - 1
			m_Overlays.Add(ReadPersistedModelInput(XLRange.Cell(p_PersistenceRange, 6 + ll_Index)))
		Next
	End Sub

End Class


Partial Public Class DefineDistributionSerializationRecord
	Private m_Context As RiskContext
	Private m_Cell As Microsoft.Office.Interop.Excel.Range
	Private m_LocalFormula As String

	Private m_InputRecords As New List(Of DefineDistributionInputRecord)

	Private Const PERSISTENCE_COLUMN_CELL_REFERENCE As Integer = 1
	Private Const PERSISTENCE_COLUMN_RESERVED_A As Integer = 2
	Private Const PERSISTENCE_COLUMN_RESERVED_B As Integer = 3
	Private Const PERSISTENCE_COLUMN_RECORD_COUNT As Integer = 4
	Private Const PERSISTENCE_COLUMN_RECORD_FIRST_INPUT_RECORD As Integer = 5

	Private Const PERSISTENCE_NUM_COLUMNS_PER_INPUT_RECORD As Integer = 20

	Public Overrides Function ToString() As String
		' A sheet-local A1 address, unlike the external address that PersistToWorkbook stores.
		Return m_Cell.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)
	End Function

	''' <summary>
	''' Create a new DefineDistributionSerializationRecord from persisted information
	''' </summary>
	''' <param name="p_Context">The RiskContext to which this record relates</param>
	''' <param name="p_PersistenceRow">The Excel range from which to read the persistence information</param>
	Public Sub New(p_Context As RiskContext, p_PersistenceRow As Microsoft.Office.Interop.Excel.Range)
		' m_Context must be set first, because reading resolves the cell through
		' m_Context.ExcelApplication.
		m_Context = p_Context
		ReadPersistenceInformation(p_PersistenceRow)
	End Sub

	''' <summary>
	''' Create a new DefineDistributionSerializationRecord from a spreadsheet cell that contains one or more Define Distributions
	''' </summary>
	''' <param name="p_Context">The RiskContext to which this record relates</param>
	''' <param name="p_Cell">The Excel range containing the Define Distribution formula</param>
	''' <param name="p_ParsedFormula">The ParsedExcelFormula derived from the Define Distribution formula</param>
	Public Sub New(p_Context As RiskContext, p_Cell As Microsoft.Office.Interop.Excel.Range, p_ParsedFormula As ParsedExcelFormula, p_FindPersistedRecord As Boolean)
		m_Context = p_Context
		m_Cell = p_Cell
		' Segments below are measured in p_ParsedFormula.Formula, which still includes the
		' leading "=", so segment starts count that character.
		m_LocalFormula = StringUtil.RemoveLeadingString(p_ParsedFormula.Formula, "=")

		For l_index As Integer = 0 To p_ParsedFormula.RiskDistributionFunctions.Length - 1
			Dim l_InputFunction As ParsedExcelFormula.RiskDistributionFunction = p_ParsedFormula.RiskDistributionFunctions(l_index)
			Dim l_InputSegment As New TextSegment(l_InputFunction.Token.Position.Start, l_InputFunction.Token.Length)
			' l_index is the function's position among the formula's distribution functions
			' and is stored as InputIndexInFormula.
			Dim l_Input As New UnscannedModelInput(m_Context, m_Cell, l_InputSegment, l_InputSegment.TextSubstring(p_ParsedFormula.Formula), l_index, False)
			Dim l_Depth As Integer = ParsedExcelFormulaHelper.DepthOfToken(p_ParsedFormula, l_InputFunction.Token, ParsedExcelFormula.Token.TokenTypes.RiskDistributionFunction)
			Dim l_InputRecord As New DefineDistributionInputRecord(Me, l_Input, l_Depth)
			m_InputRecords.Add(l_InputRecord)
		Next

		If p_FindPersistedRecord Then
			Dim l_ExistingRecord As DefineDistributionSerializationRecord = p_Context.KnownWorkbooks.DistributionRecord(p_Cell)
			If l_ExistingRecord IsNot Nothing Then
				MapSerializationInformation(l_ExistingRecord)
			End If
		End If

	End Sub

	Public Sub ClearCachedInformation()
		For Each l_InputRecord As DefineDistributionInputRecord In m_InputRecords
			l_InputRecord.ClearCachedInformation()
		Next
	End Sub


	Public ReadOnly Property Context As RiskContext
		Get
			Return m_Context
		End Get
	End Property

	Public ReadOnly Property Cell As Microsoft.Office.Interop.Excel.Range
		Get
			Return m_Cell
		End Get
	End Property

	Public ReadOnly Property InputRecords As IEnumerable(Of DefineDistributionInputRecord)
		Get
			Return m_InputRecords
		End Get
	End Property

	Public ReadOnly Property IsStillValid As Boolean
		Get
			' The Nothing check short-circuits before ItemStillExists is called.
			Return m_Cell IsNot Nothing AndAlso XLApplication.ItemStillExists(m_Cell)
		End Get
	End Property

	Public ReadOnly Property InDefaultState As Boolean
		Get
			For Each l_InputRecord As DefineDistributionInputRecord In m_InputRecords
				' A whitespace-only graph string counts as default.
				If Not String.IsNullOrWhiteSpace(l_InputRecord.GraphSerializationString) Then Return False
				If l_InputRecord.Overlays.Count > 0 Then Return False
			Next
			Return True
		End Get
	End Property

	''' <summary>
	''' Map serialization information from the specified source to this record.
	''' 
	''' Although complex, this method has two primary objectives:
	'''	1) If all of the inputs defined in the p_Source still exist within this new record,
	'''		then this function will successfully map the serialization information to them
	'''		even if they have been added, removed, rearranged, etc.
	'''	2) This function can handle changes to the sum input from the Simulation Statistics and SAHelper.
	'''		c.f. specifically the p_ReplacedSegment parameter and the associated code.
	''' 
	''' If you change this method, bear in mind the following:
	'''		* The number of Define Distribution formulas in the original and new formulas will normally be the same
	'''		* The order in which the Define Distributions appear in the original and new formulas will normally be the same
	''' </summary>
	''' <param name="p_Source">The DefineDistributionSerialiationRecord from which to map</param>
	''' <param name="p_ReplacedSegment">If SimStatistics changed the sum input to SUM, this contains the segment of the ORIGINAL formula that was replaced. Otherwise, an empty input.</param>
	Public Sub MapSerializationInformation(p_Source As DefineDistributionSerializationRecord, p_ReplacedSegment As TextSegment)

		Dim l_SourceInputs As IEnumerable(Of DefineDistributionInputRecord) = p_Source.InputRecords

		' Easiest case - nothing was replaced, or the inputs still match one to one
		If p_ReplacedSegment.IsEmpty OrElse l_SourceInputs.Count = m_InputRecords.Count Then

			' Copy them across by position
			For index As Integer = 0 To l_SourceInputs.Count - 1
				' Indexes m_InputRecords by source position, so this relies on the new record
				' having at least as many inputs as the source.
				m_InputRecords(index).CopyUserCustomizations(l_SourceInputs(index))
			Next
			Return

		End If

		' Hmmm. They're not the same. We have to go through a more complex parsing process.
		' At this point, if SimStatistics modified the formula, the number of new inputs will be one less
		' than the number of source (i.e. original) inputs
		Dim l_DifferenceInInputCount As Integer = m_InputRecords.Count - l_SourceInputs.Count

		For index As Integer = 0 To l_SourceInputs.Count - 1

			Dim l_TextSegment As TextSegment = l_SourceInputs(index).Input.FormulaSegment
			If l_TextSegment.Start < p_ReplacedSegment.Start Then

				' OK - this input comes earlier in the formula than anything that may have changed
				m_InputRecords(index).CopyUserCustomizations(l_SourceInputs(index))

			ElseIf l_TextSegment.Start > p_ReplacedSegment.Finish Then
				' OK - these input come AFTER the replaced segment, so - assuming the number of
				' input changed through a replacement - should appear l_DifferenceInInputCount records before
				' the same record in the new formula.
				Dim l_TargetIndex As Integer = m_InputRecords.Count - 1 - (l_SourceInputs.Count - 1 - index)
				m_InputRecords(l_TargetIndex).CopyUserCustomizations(l_SourceInputs(index))
			ElseIf l_DifferenceInInputCount >= 0 AndAlso l_TextSegment.Start = p_ReplacedSegment.Start Then
				' Finally, is this our input? I.e. did it start where the replacement happened?
				' Or does it just contain it?
				If l_SourceInputs(index).Input.FormulaSegment.Start = p_ReplacedSegment.Start Then
					m_InputRecords(index).CopyUserCustomizations(l_SourceInputs(index))
				End If
			End If
		Next
	End Sub

	Public Sub MapSerializationInformation(p_Source As DefineDistributionSerializationRecord)
		' A single input on each side is copied without any matching.
		If p_Source.InputRecords.Count = 1 And Me.InputRecords.Count = 1 Then
			' Special case - simplest case of all.
			Me.InputRecords(0).CopyUserCustomizations(p_Source.InputRecords(0))
			Return
		End If

		' We traverse the list of new records
		Dim l_Workingset As New List(Of DefineDistributionInputRecord)(p_Source.InputRecords)

		' First of all, we eliminate any records whose serialisation records are of no interest to us
		For l_IRIndex As Integer = l_Workingset.Count - 1 To 0 Step -1
			Dim l_IR As DefineDistributionInputRecord = l_Workingset(l_IRIndex)
			' Records with no graph string and no overlays carry nothing to copy, and dropping
			' them stops them from claiming a destination.
			If String.IsNullOrEmpty(l_IR.GraphSerializationString) AndAlso l_IR.Overlays.Count = 0 Then
				l_Workingset.RemoveAt(l_IRIndex)
			End If
		Next

		If l_Workingset.Count <> 0 Then
			' We now try to find a record in p_Source that has the same:
			' Location; AND Name.

			' If this fails, we MAY try for a record with the same location and function
			' Depending, most likely, on the nature of the difference between the formulae

			For Each l_DestRecord As DefineDistributionInputRecord In Me.InputRecords
				For l_SourceIndex As Integer = 0 To l_Workingset.Count - 1
					Dim l_SourceRecord As DefineDistributionInputRecord = l_Workingset(l_SourceIndex)
					If IsMatchingRecord(l_DestRecord, l_SourceRecord) Then
						l_DestRecord.CopyUserCustomizations(l_SourceRecord)
						' Each source record can supply at most one destination. Exit For must
						' follow RemoveAt straight away, because the loop bound was fixed
						' before the list shrank.
						l_Workingset.RemoveAt(l_SourceIndex)
						Exit For
					End If
				Next
			Next
		End If

	End Sub

	Private Function IsMatchingRecord(p_SourceRecord As DefineDistributionInputRecord, p_DestRecord As DefineDistributionInputRecord) As Boolean
		Dim l_SourceInput As ModelInput = p_SourceRecord.Input
		Dim l_DestInput As ModelInput = p_DestRecord.Input

		' Do the two inputs have the same name AND folder?
		If Not l_SourceInput.DefaultNameInUse AndAlso Not l_DestInput.DefaultNameInUse AndAlso l_SourceInput.Name(True) = l_DestInput.Name(True) Then
			Return True
		End If

		' If not, are they in the same location?
		If p_SourceRecord.InputDepth <> p_DestRecord.InputDepth Then
			Return False
		End If

		' so, assuming they're in the same location, we give a bit more slack on this - they're only made to be
		' in the same location if their NAMES are the same (which they're not) AND they have the same local function
		' and finally - actually, is it a perfect match? i.e. equal
		If l_SourceInput.LocalFunction = l_DestInput.LocalFunction Then Return True

		' OK - so they're not exactly the same. Are they in the same position and are the same type of funciton
		If l_SourceInput.InputIndexInFormula = l_DestInput.InputIndexInFormula AndAlso l_SourceInput.LocalFunction.Split("("c)(0) = l_DestInput.LocalFunction.Split("("c)(0) Then Return True

		Return False
	End Function


	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' PERSISTENCE METHODS
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

	''' <summary>
	''' Write the Header Row
	''' </summary>
	''' <param name="p_PersistenceRow">The Excel range to which the persistence information is to be written</param>
	Public Shared Sub WriteWritePersistenceHeaderRow(p_PersistenceRow As Microsoft.Office.Interop.Excel.Range)
		XLRange.Cell(p_PersistenceRow, 1, PERSISTENCE_COLUMN_CELL_REFERENCE).Value = "Distribution Record"
		XLRange.Cell(p_PersistenceRow, 1, PERSISTENCE_COLUMN_RESERVED_A).Value = ""
		XLRange.Cell(p_PersistenceRow, 1, PERSISTENCE_COLUMN_RESERVED_B).Value = "Reserved"
		XLRange.Cell(p_PersistenceRow, 1, PERSISTENCE_COLUMN_RECORD_COUNT).Value = "Record Count"
		XLRange.Cell(p_PersistenceRow, 1, PERSISTENCE_COLUMN_RECORD_FIRST_INPUT_RECORD).Value = "Inputs"
	End Sub

	''' <summary>
	''' Write the DefineDistributionSerializationRecord to the persistence workbook
	''' </summary>
	''' <param name="p_PersistenceRow">The Excel range to which the persistence information is to be written</param>
	Friend Sub PersistToWorkbook(p_PersistenceRow As Microsoft.Office.Interop.Excel.Range)
		' Written as a formula with an external address so the reference names its workbook
		' and sheet, and Excel adjusts it when the target cell moves.
		XLRange.Cell(p_PersistenceRow, 1, PERSISTENCE_COLUMN_CELL_REFERENCE).Formula = "=" & m_Cell.Address(ReferenceStyle:=Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, External:=True)
		XLRange.Cell(p_PersistenceRow, 1, PERSISTENCE_COLUMN_RECORD_COUNT).Value = m_InputRecords.Count
		For ll_Index As Integer = 0 To m_InputRecords.Count - 1
			m_InputRecords(ll_Index).PersistToWorkbook(InputRecordSubRange(p_PersistenceRow, ll_Index))
		Next
	End Sub

	Friend Sub ReadPersistenceInformation(p_PersistenceRow As Microsoft.Office.Interop.Excel.Range)
		' Must stay ahead of the loop below, because each input record takes its Cell from
		' this record while reading. The address is taken from the cell's Formula text, not
		' its value, so column 1 must hold the formula written by PersistToWorkbook.
		m_Cell = m_Context.ExcelApplication.Range(XLRange.Cell(p_PersistenceRow, 1).Formula)
		' Literal 4 and literal 1 above must stay equal to PERSISTENCE_COLUMN_RECORD_COUNT and
		' PERSISTENCE_COLUMN_CELL_REFERENCE, which PersistToWorkbook uses.
		Dim l_NumEntries As Integer = CInt(XLRange.Cell(p_PersistenceRow, 4).Value)
		For ll_Index As Integer = 0 To l_NumEntries - 1
			Dim l_SerializationRecord As New DefineDistributionInputRecord(Me, InputRecordSubRange(p_PersistenceRow, ll_Index))
			m_InputRecords.Add(l_SerializationRecord)
		Next
	End Sub

	Private Function InputRecordSubRange(p_PersistenceRow As Microsoft.Office.Interop.Excel.Range, p_RecordIndex As Integer) As Microsoft.Office.Interop.Excel.Range
		' Each input record owns a 20-column block starting at column 5. Record 0 spans
		' columns 5 to 24, and record 1 spans columns 25 to 44.
		Dim l_FirstCell As Microsoft.Office.Interop.Excel.Range = XLRange.Cell(p_PersistenceRow, 1, PERSISTENCE_COLUMN_RECORD_FIRST_INPUT_RECORD + PERSISTENCE_NUM_COLUMNS_PER_INPUT_RECORD * p_RecordIndex)
		Dim l_LastCell As Microsoft.Office.Interop.Excel.Range = XLRange.Cell(p_PersistenceRow, 1, PERSISTENCE_COLUMN_RECORD_FIRST_INPUT_RECORD + PERSISTENCE_NUM_COLUMNS_PER_INPUT_RECORD * (p_RecordIndex + 1) - 1)
		Return XLRange.ParentWorksheet(p_PersistenceRow).Range(l_FirstCell, l_LastCell)
	End Function
End Class
