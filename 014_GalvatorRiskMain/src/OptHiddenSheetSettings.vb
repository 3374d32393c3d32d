Imports Galvator.DT.XLUtil

' The hidden-sheet cells of the engine seed, the recalculation macros and the view settings, which the sheet lays out
' (see its layout code); the settings classes (here and the Evolver's, 027, which compiles this file) go through these.
Partial Public Class OptHiddenSheet
	''' <summary>
	''' Only a readable False turns the automatic seed off; a cell that is not empty but that
	''' CellToBoolean cannot read falls back to the True default. After any set the cell is no
	''' longer empty, so the stored Boolean decides from then on.
	''' </summary>
	Public Property Settings_RandomNumberSeedIsAuto() As Boolean
		Get
			' A new sheet leaves G8 empty (WriteDefaults writes no seed): empty means the automatic seed.
			Return m_ExcelWorksheet.Range(MODEL_SETTINGS_RANDOM_AUTO_CELL).Value Is Nothing OrElse XLRange.CellToBoolean(m_ExcelWorksheet.Range(MODEL_SETTINGS_RANDOM_AUTO_CELL), True)
		End Get
		Set(ByVal value As Boolean)
			m_ExcelWorksheet.Range(MODEL_SETTINGS_RANDOM_AUTO_CELL).Value = value
		End Set
	End Property

	Public Property Settings_RandomNumberSeed() As Integer
		Get
			' The value is read as a Double and then narrowed by CInt, which rounds half to even:
			' 12.5 gives 12 and 13.5 gives 14. A cell that cannot be read as a number gives -1. A
			' number outside the Integer range makes CInt throw an OverflowException.
			Return CInt(XLRange.CellToDouble(m_ExcelWorksheet.Range(MODEL_SETTINGS_RANDOM_SEED_CELL), -1))
		End Get
		Set(ByVal value As Integer)
			m_ExcelWorksheet.Range(MODEL_SETTINGS_RANDOM_SEED_CELL).Value = value
		End Set
	End Property

	Public Property MacroSettings_BeforeRecalculationMacroEnabled() As Boolean
		Get
			' The enabled flag and the macro name sit in separate cells, so turning the flag off
			' leaves the name in place.
			Return XLRange.CellToBoolean(m_ExcelWorksheet.Range(MODEL_MACRO_BEFORE_RECALC_ENABLED_CELL), False)
		End Get
		Set(ByVal value As Boolean)
			m_ExcelWorksheet.Range(MODEL_MACRO_BEFORE_RECALC_ENABLED_CELL).Value = value
		End Set
	End Property

	Public Property MacroSettings_BeforeRecalculationMacro() As String
		Get
			Return XLRange.CellToString(m_ExcelWorksheet.Range(MODEL_MACRO_BEFORE_RECALC_CELL), "", False)
		End Get
		Set(ByVal value As String)
			' Unlike the flag setters, which write the value straight into the cell, both macro
			' names are written through SetMacroString.
			SetMacroString(m_ExcelWorksheet.Range(MODEL_MACRO_BEFORE_RECALC_CELL), value)
		End Set
	End Property

	Public Property MacroSettings_AfterRecalculationMacroEnabled() As Boolean
		Get
			Return XLRange.CellToBoolean(m_ExcelWorksheet.Range(MODEL_MACRO_AFTER_RECALC_ENABLED_CELL), False)
		End Get
		Set(ByVal value As Boolean)
			m_ExcelWorksheet.Range(MODEL_MACRO_AFTER_RECALC_ENABLED_CELL).Value = value
		End Set
	End Property

	Public Property MacroSettings_AfterRecalculationMacro() As String
		Get
			Return XLRange.CellToString(m_ExcelWorksheet.Range(MODEL_MACRO_AFTER_RECALC_CELL), "", False)
		End Get
		Set(ByVal value As String)
			SetMacroString(m_ExcelWorksheet.Range(MODEL_MACRO_AFTER_RECALC_CELL), value)
		End Set
	End Property

	Public Property ViewSettings_MinimizeExcelAtStart() As Boolean
		Get
			Return XLRange.CellToBoolean(m_ExcelWorksheet.Range(MODEL_VIEW_MINIMIZE_EXCEL_CELL), False)
		End Get
		Set(ByVal value As Boolean)
			m_ExcelWorksheet.Range(MODEL_VIEW_MINIMIZE_EXCEL_CELL).Value = value
		End Set
	End Property

	Public Property ViewSettings_ShowExcelRecalculations() As OptimizerShowRecalculations
		Get
			' The enum is stored as its integer value and cast back with CType, which does not
			' check that the number is a defined member. A cell that cannot be read as a number
			' gives ShowRecalcOff.
			Return CType(CInt(XLRange.CellToDouble(m_ExcelWorksheet.Range(MODEL_VIEW_SHOW_RECALCS_CELL), OptimizerShowRecalculations.ShowRecalcOff)), OptimizerShowRecalculations)
		End Get
		Set(ByVal value As OptimizerShowRecalculations)
			' The setter writes the integer rather than the enum, so a later read returns the same
			' number.
			m_ExcelWorksheet.Range(MODEL_VIEW_SHOW_RECALCS_CELL).Value = CInt(value)
		End Set
	End Property
End Class
