' Setup helpers for an optimization run, all working through the shared m_Context and its
' OptRunInfo. ConstructConstraintTable turns a worksheet range into a flat array of Doubles,
' optionally mapping schedule terms to EvLib codes. InitializeLog fills OptRunInfo.ConstraintInfo
' from the atomic constraints and hands it, with the chromosome info, to EvLib to create the log,
' so that array must be built first. PreOptimizationValidationWithoutOptModelInWorkbook rejects
' shared workbooks. GetRangeEffectiveMinMax computes the bounds an adjustable cell may take, and
' clears OptRunInfo.OriginalAdjustableCellValuesAreOK when the current cell value breaks them.
Imports Galvator.Evolver.Main
Imports Galvator.DT.Core
Imports Galvator.DT.Core.EvLib
Imports Galvator.DT.XLUtil

Partial Public Class OptimizationRunServer

#Region "Private member variables"

#End Region

#Region "Private helpers"

#Region "Conversion"
       ''' <summary>
       ''' Converts from an Excel workbook range to an array of constraints
       ''' </summary>
       ''' <param name="theRange">the range to convert</param>
       ''' <param name="constraintValues">the array to fill in with constraint values</param>
       ''' <param name="translateScheduleCodes">whether we should look to
       ''' translate "at" to 4 </param>
       ''' <remarks></remarks>
       Private Sub ConstructConstraintTable(ByRef theRange As Microsoft.Office.Interop.Excel.Range, _
           ByRef constraintValues() As Double, ByVal translateScheduleCodes As Boolean)

           Dim r As Microsoft.Office.Interop.Excel.Range
           ' CountLarge covers every cell of the range, including blanks, so the array gets
           ' exactly one slot per cell in the order For Each visits them.
           Dim count As Int32 = theRange.Cells.CountLarge
           Dim index As Int32
           Dim cellValue As Double
           Dim success As Boolean = False
           ' On an empty range the caller's array is left as it was, not resized to zero.
           If count = 0 Then
               Return
           End If
           ReDim constraintValues(count - 1)
           For Each r In theRange
               ' Each term is checked first as the English literal and then as its localized
               ' resource string, so either spelling gives the same EvLib code.
               If translateScheduleCodes Then
                   ' Translate "at" into the integer value 4; the term may or may not be localized
                   ' to the current language
                   Dim cellText As String = XLRange.CellToString(r)
                   ' This is set True before the match, so any text that matches no term falls
                   ' through to the numeric handling below. When translation is off it stays at
                   ' its initial False and every cell is read as a number.
                   success = True
                   Select Case cellText
                       Case "with"
                           cellValue = EvLib.EV_SCHEDULE_A_AT_SAME_TIME_AS_B ' SCH_WITH
                       Case m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2445_ScheduleConstraintTerm_With")
                           cellValue = EvLib.EV_SCHEDULE_A_AT_SAME_TIME_AS_B ' SCH_WITH
                       Case "not with"
                           cellValue = EvLib.EV_SCHEDULE_A_NOT_AT_SAME_TIME_AS_B ' SCH_NOTWITH
                       Case m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2446_ScheduleConstraintTerm_NotWith")
                           cellValue = EvLib.EV_SCHEDULE_A_NOT_AT_SAME_TIME_AS_B ' SCH_NOTWITH
                       Case "before"
                           cellValue = EvLib.EV_SCHEDULE_A_BEFORE_B ' SCH_BEFORE
                       Case m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2447_ScheduleConstraintTerm_Before")
                           cellValue = EvLib.EV_SCHEDULE_A_BEFORE_B ' SCH_BEFORE
                       Case "at"
                           cellValue = EvLib.EV_SCHEDULE_A_AT_TIME_B ' SCH_AT
                       Case m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2448_ScheduleConstraintTerm_At")
                           cellValue = EvLib.EV_SCHEDULE_A_AT_TIME_B ' SCH_AT
                       Case "not after"
                           cellValue = EvLib.EV_SCHEDULE_A_AT_SAME_TIME_OR_BEFORE_B ' SCH_NOTAFTER
                       Case m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2449_ScheduleConstraintTerm_NotAfter")
                           cellValue = EvLib.EV_SCHEDULE_A_AT_SAME_TIME_OR_BEFORE_B ' SCH_NOTAFTER
                       Case "not before"
                           cellValue = EvLib.EV_SCHEDULE_A_AT_SAME_TIME_OR_AFTER_B ' SCH_NOTBEFORE
                       Case m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2450_ScheduleConstraintTerm_NotBefore")
                           cellValue = EvLib.EV_SCHEDULE_A_AT_SAME_TIME_OR_AFTER_B ' SCH_NOTBEFORE
                       Case "not at"
                           cellValue = EvLib.EV_SCHEDULE_A_NOT_AT_TIME_B ' SCH_NOTAT
                       Case m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2451_ScheduleConstraintTerm_NotAt")
                           cellValue = EvLib.EV_SCHEDULE_A_NOT_AT_TIME_B ' SCH_NOTAT
                       Case "after"
                           cellValue = EvLib.EV_SCHEDULE_A_AFTER_B ' SCH_AFTER
                       Case m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2452_ScheduleConstraintTerm_After")
                           cellValue = EvLib.EV_SCHEDULE_A_AFTER_B ' SCH_AFTER
                       Case Else
                           success = False
                   End Select
               End If
               ' Blank cells become the empty-entry marker rather than zero. Any other non-numeric
               ' text aborts the whole conversion with a displayable message.
               If Not success Then
                   If XLRange.IsEmpty(r) Then
                       cellValue = EvLib.EV_TABLE_ENTRY_EMPTY ' SCH_UNDEFINED
                   Else
                       If Not XLRange.CellIsConvertibleToDouble(r) Then
                           Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2101_ErrorMessage_InvalidConstraints"))
                       End If
                       cellValue = XLRange.CellToDouble(r)
                   End If
               End If
               ' The index starts at zero and moves once per cell, keeping array positions aligned
               ' with cell order.
               constraintValues(index) = cellValue
               index += 1
           Next r
       End Sub
#End Region

#Region "Log creation and initialization"
	Private Sub InitializeLog()
		Dim myConstraintType As Integer
		Dim model As OptModelInMemory = m_Context.OptRunInfo.CurrentOptModel
		' The ReDim is skipped when there are no atomic constraints, so ConstraintInfo keeps
		' whatever it held before and the loop adds nothing.
		If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
			ReDim m_Context.OptRunInfo.ConstraintInfo(m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1)
		End If
		For i As Int32 = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
			Dim opc As OptAtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(i)
			' Hard constraints are recorded as 0 and every other constraint type as 1.
			If opc.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
				myConstraintType = 0
			Else
				myConstraintType = 1
			End If
			With m_Context.OptRunInfo.ConstraintInfo(i)
				.Name = opc.AtomicDescription
				.HardOrSoft = myConstraintType
				.ReportedAsNumber = opc.ReportedAsNumber
			End With
		Next i
		' Any nonzero return from the log creation is turned into an exception naming both this
		' method and the EvLib call.
		Dim ret As Int32 = EvLib.EvLogCreateWVB(m_Context, model.Results.ReportInformation.LogPath, m_Context.OptRunInfo.ChromosomeInfo, m_Context.OptRunInfo.ConstraintInfo, 64)
		If ret <> 0 Then
			EvLib.ThrowEvLibException(m_Context, "InitializeLog", "EvLogCreateWVB", ret)
		End If
		' Only the local reference is released; the model stays reachable through OptRunInfo.
		model = Nothing
	End Sub
#End Region

       Private Sub PreOptimizationValidationWithoutOptModelInWorkbook()
           ' if the workbook is shared, throw an exception
           Dim validationError As String = Nothing
           Dim validationErrorLog As String = Nothing
           ' A workbook open for multi-user editing is rejected before optimization starts.
           If m_Context.ExcelApplication.ActiveWorkbook.MultiUserEditing Then
               validationError = m_Context.ResourceString(LocalizedStringCategory.EvolverStrings, "EvolverApplication_S2600_ValidationError_SharedWorkbook", m_Context.ExcelApplication.ActiveWorkbook.Name)
               validationErrorLog = "This action cannot be performed because workbook """ & m_Context.ExcelApplication.ActiveWorkbook.Name & """ is opened as a shared workbook."
           End If
           If validationError IsNot Nothing Then
               ' A GUI start gets the localized, user-visible message. Any other start gets a
               ' plain exception carrying the fixed English text.
               If m_OptimizationStartedFromGUI Then
                   Throw New PalDisplayableException(validationError)
               Else
                   Throw New PalException(validationErrorLog)
               End If
           End If
       End Sub

#End Region

	Private Sub GetRangeEffectiveMinMax(ByVal inputRange As OptAdjustableCellRange, _
		ByVal p_IndexWithinRange As Int32, _
		ByVal p_AdjustableCell As Microsoft.Office.Interop.Excel.Range, _
		ByRef Min As Double, _
		ByRef Max As Double, _
		ByRef p_MinCell As Microsoft.Office.Interop.Excel.Range, _
		ByRef p_MaxCell As Microsoft.Office.Interop.Excel.Range)

           Dim highestPointOnOrBelowMax As Double
		Dim lowestPointOnOrAboveMin As Double
		Dim currentCellValue As Double
		Dim stepIndex As Int32
		With inputRange
			' A cell that cannot be read as a number gets a value beyond the positive-infinity
			' constant, so the max checks below flag it unless the max is at least that large.
			If XLRange.CellIsConvertibleToDouble(p_AdjustableCell) Then
				currentCellValue = XLRange.CellToDouble(p_AdjustableCell)
			Else
				currentCellValue = DoubleUtil.VB6PositiveInfinity * 1.1
			End If
			' Each bound comes from the cell at the same index in the bound's range when one is
			' given, otherwise from the single fixed value. The bound cell is passed back, or
			' Nothing for a fixed value.
			If .MaxRange Is Nothing Then
				highestPointOnOrBelowMax = .MaxValue
				p_MaxCell = Nothing
			Else
				highestPointOnOrBelowMax = XLRange.CellToDouble(XLRange.Cell(.MaxRange, p_IndexWithinRange))
				p_MaxCell = XLRange.Cell(.MaxRange, p_IndexWithinRange)
			End If
			If .MinRange Is Nothing Then
				lowestPointOnOrAboveMin = .MinValue
				p_MinCell = Nothing
			Else
				lowestPointOnOrAboveMin = XLRange.CellToDouble(XLRange.Cell(.MinRange, p_IndexWithinRange))
				p_MinCell = XLRange.Cell(.MinRange, p_IndexWithinRange)
			End If
			If .IsInteger Then
				' For integer variables an excluded integer bound moves one step inward, e.g. an
				' exclusive min of 2 gives 3. A non-integer bound is rounded inward instead, and
				' the exclude flag is ignored: min 2.3 gives Int(3.3) = 3, and max 4.7 gives
				' Int(4.7) = 4.
				If DoubleUtil.IsIntegerDoubleValue(lowestPointOnOrAboveMin, True) Then
					If .ExcludeMinValue Then
						Min = lowestPointOnOrAboveMin + 1
					Else
						Min = lowestPointOnOrAboveMin
					End If
				Else
					Min = Int(lowestPointOnOrAboveMin + 1)
				End If
				If DoubleUtil.IsIntegerDoubleValue(highestPointOnOrBelowMax, True) Then
					If .ExcludeMaxValue Then
						Max = highestPointOnOrBelowMax - 1
					Else
						Max = highestPointOnOrBelowMax
					End If
				Else
					Max = Int(highestPointOnOrBelowMax)
				End If
			ElseIf m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.kOptimizerEngineMultistart And .DiscreteStepSize > 0 Then
				Min = lowestPointOnOrAboveMin
				' When the max lies on a step and is excluded, the search limit drops by half a
				' step, giving the step just below it. For example, min 0, step 0.5 and exclusive
				' max 2 give a limit of 1.75, so 1.5 is expected. With a step index below 2 the
				' max is kept as is. A max that is off the grid is snapped to the largest
				' permitted step value.
				If OptUtilsGeneral.DiscreteVariable_ValueCoincidesWithAStep(lowestPointOnOrAboveMin, .DiscreteStepSize, highestPointOnOrBelowMax, stepIndex) Then
					If .ExcludeMaxValue Then
						If stepIndex >= 2 Then
							Max = OptUtilsGeneral.DiscreteVariable_GetBiggestPermittedValueInRange(lowestPointOnOrAboveMin, highestPointOnOrBelowMax - .DiscreteStepSize / 2, .DiscreteStepSize)
						Else
							Max = highestPointOnOrBelowMax
						End If
					Else
						Max = highestPointOnOrBelowMax
					End If
				Else
					Max = OptUtilsGeneral.DiscreteVariable_GetBiggestPermittedValueInRange(lowestPointOnOrAboveMin, highestPointOnOrBelowMax, .DiscreteStepSize)
				End If
			Else
				' For continuous variables an excluded bound moves inward by one representable
				' Double rather than by a fixed amount.
				If .ExcludeMinValue Then
					Min = DoubleUtil.NextDouble(lowestPointOnOrAboveMin)
				Else
					Min = lowestPointOnOrAboveMin
				End If
				If .ExcludeMaxValue Then
					Max = DoubleUtil.PreviousDouble(highestPointOnOrBelowMax)
				Else
					Max = highestPointOnOrBelowMax
				End If
			End If
			' These checks only record whether the cell's current value already fits the bounds.
			' They never change Min or Max and never throw.
			If .IsInteger Then
				If Int(currentCellValue) <> currentCellValue Then m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
			End If
			If .ExcludeMaxValue Then
				If currentCellValue >= highestPointOnOrBelowMax Then m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
			Else
				If currentCellValue > highestPointOnOrBelowMax Then m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
			End If
			If .ExcludeMinValue Then
				If currentCellValue <= lowestPointOnOrAboveMin Then m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
			Else
				If currentCellValue < lowestPointOnOrAboveMin Then m_Context.OptRunInfo.OriginalAdjustableCellValuesAreOK = False
			End If
		End With
		' Bounds that cross after rounding or stepping, for example integer bounds 2.3 to 2.7
		' giving 3 and 2, stop setup with an exception.
		If Min > Max Then Throw New PalException("Min > Max")
	End Sub

End Class
