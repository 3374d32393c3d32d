' Keeps the runtime progress options and three start, after-storage and finish macro hooks in
' cells of the worksheet held in m_ExcelWorksheet. Getters read through the XLRange converters,
' and setters write the cell directly. Macro names are the exception: they pass through
' SetMacroString before being stored. Each hook has its own enabled flag in a separate cell.
Imports Galvator.DT.Reporting

Partial Public Class OptHiddenSheet

    Public Property EFRuntimeSettings_ProgressMaxChangeIsPercent() As Boolean
        Get
            Return Galvator.DT.XLUtil.XLRange.CellToBoolean(m_ExcelWorksheet.Range(MODEL_EFRUNTIME_PROGRESS_CHANGE_IS_PERCENT_CELL), False)
        End Get
        Set(ByVal value As Boolean)
            m_ExcelWorksheet.Range(MODEL_EFRUNTIME_PROGRESS_CHANGE_IS_PERCENT_CELL).Value = value
        End Set
    End Property
    ''' <summary>
    ''' The getter passes Double.NaN to CellToDouble. If NaN comes back, test it with Double.IsNaN,
    ''' because NaN never compares equal to itself.
    ''' </summary>
    Public Property EFRuntimeSettings_ProgressTrialCount() As Double
        Get
            Return Galvator.DT.XLUtil.XLRange.CellToDouble(m_ExcelWorksheet.Range(MODEL_EFRUNTIME_PROGRESS_TRIAL_COUNT_CELL), Double.NaN)
        End Get
        Set(ByVal value As Double)
            m_ExcelWorksheet.Range(MODEL_EFRUNTIME_PROGRESS_TRIAL_COUNT_CELL).Value = value
        End Set
    End Property
    ''' <summary>
    ''' Excel treats a leading apostrophe as a text prefix and drops it from the cell's value. A
    ''' second apostrophe is added so the stored text keeps its own apostrophe. For example, "'Run"
    ''' is written as "''Run" and reads back as "'Run". Nothing throws ArgumentNullException before
    ''' the cell is changed.
    ''' </summary>
    Private Sub SetMacroString(ByVal p_Cell As Microsoft.Office.Interop.Excel.Range, ByVal NewValue As String)
        If (NewValue Is Nothing) Then _
             Throw New ArgumentNullException

        If (NewValue.StartsWith("'")) Then _
             NewValue = "'" & NewValue

        p_Cell.Value = NewValue
    End Sub
    ''' <summary>
    ''' The enabled flag and the macro name live in separate cells, so one can be changed without
    ''' the other.
    ''' </summary>
    Public Property MacroSettings_StartMacroEnabled() As Boolean
        Get
            Return Galvator.DT.XLUtil.XLRange.CellToBoolean(m_ExcelWorksheet.Range(MODEL_MACRO_START_ENABLED_CELL), False)
        End Get
        Set(ByVal value As Boolean)
            m_ExcelWorksheet.Range(MODEL_MACRO_START_ENABLED_CELL).Value = value
        End Set
    End Property
    Public Property MacroSettings_StartMacro() As String
        Get
            Return Galvator.DT.XLUtil.XLRange.CellToString(m_ExcelWorksheet.Range(MODEL_MACRO_START_CELL), "", False)
        End Get
        Set(ByVal value As String)
            ' All three macro-name setters share SetMacroString, so they reject Nothing and escape
            ' the apostrophe the same way.
            Call SetMacroString(m_ExcelWorksheet.Range(MODEL_MACRO_START_CELL), value)
        End Set
    End Property
    Public Property MacroSettings_AfterStorageMacroEnabled() As Boolean
        Get
            Return Galvator.DT.XLUtil.XLRange.CellToBoolean(m_ExcelWorksheet.Range(MODEL_MACRO_AFTER_STORAGE_ENABLED_CELL), False)
        End Get
        Set(ByVal value As Boolean)
            m_ExcelWorksheet.Range(MODEL_MACRO_AFTER_STORAGE_ENABLED_CELL).Value = value
        End Set
    End Property
    Public Property MacroSettings_AfterStorageMacro() As String
        Get
            Return Galvator.DT.XLUtil.XLRange.CellToString(m_ExcelWorksheet.Range(MODEL_MACRO_AFTER_STORAGE_CELL), "", False)
        End Get
        Set(ByVal value As String)
            Call SetMacroString(m_ExcelWorksheet.Range(MODEL_MACRO_AFTER_STORAGE_CELL), value)
        End Set
    End Property
    Public Property MacroSettings_FinishMacroEnabled() As Boolean
        Get
            Return Galvator.DT.XLUtil.XLRange.CellToBoolean(m_ExcelWorksheet.Range(MODEL_MACRO_FINISH_ENABLED_CELL), False)
        End Get
        Set(ByVal value As Boolean)
            m_ExcelWorksheet.Range(MODEL_MACRO_FINISH_ENABLED_CELL).Value = value
        End Set
    End Property
    Public Property MacroSettings_FinishMacro() As String
        Get
            Return Galvator.DT.XLUtil.XLRange.CellToString(m_ExcelWorksheet.Range(MODEL_MACRO_FINISH_CELL), "", False)
        End Get
        Set(ByVal value As String)
            ' The finish name follows the same escaping as the start and after-storage names.
            Call SetMacroString(m_ExcelWorksheet.Range(MODEL_MACRO_FINISH_CELL), value)
        End Set
    End Property

End Class
