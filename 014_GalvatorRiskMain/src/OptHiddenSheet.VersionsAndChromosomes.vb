Option Strict Off
Option Explicit On

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core.ProductLimits
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class OptHiddenSheet

#Region "Model Properties related to Model / App Versioning and Compatibility"
    Public Property ModelCreationVersion() As ProductVersion
        Get
            Try
                ' Any read or parse failure falls back to the version of the running product.
                Return New ProductVersion(XLRange.CellToString(m_ExcelWorksheet(UTILITY_CREATION_VERSION_CELL)), 0) ' 0 is ok here
            Catch ex As Exception
                'wow: compat issue; sometimes this was set as a Version, sometimes as an Int...
                Return CType(m_Context, ProductContext).Version
            End Try
        End Get
        Set(ByVal value As ProductVersion)
            ' The leading apostrophe makes Excel store the version as text, so a value such as
            ' "6.0" is not turned into a number.
            m_ExcelWorksheet(UTILITY_CREATION_VERSION_CELL).Value = "'" & value.VersionString
        End Set
    End Property

    Public Property ModelRequiredVersion() As ProductVersion
        Get
            Try
                Return New ProductVersion(XLRange.CellToString(m_ExcelWorksheet(UTILITY_REQUIRED_VERSION_CELL)), 0) ' 0 is ok here
            Catch ex As Exception
                ' An unreadable cell means the model needs no more than the first release,
                ' 1.0.0.0.
                Return FirstReleasedProgramVersion
            End Try
        End Get
        Set(ByVal Value As ProductVersion)
            m_ExcelWorksheet(UTILITY_REQUIRED_VERSION_CELL).Value = "'" & Value.VersionString
        End Set
    End Property

    Public Property ModelRecommendedVersion() As ProductVersion
        Get
            Try
                Return New ProductVersion(XLRange.CellToString(m_ExcelWorksheet(UTILITY_RECOMMENDED_VERSION_CELL)), 0)
            Catch ex As Exception
                Return FirstReleasedProgramVersion
            End Try
        End Get
        Set(ByVal Value As ProductVersion)
            m_ExcelWorksheet(UTILITY_RECOMMENDED_VERSION_CELL).Value = "'" & Value.VersionString
        End Set
    End Property

    Public Property ModelLastModifiedByVersion() As ProductVersion
        Get
            Try
                Return New ProductVersion(XLRange.CellToString(m_ExcelWorksheet(UTILITY_LAST_MODIFIED_BY_VERSION_CELL)), 0)
            Catch ex As Exception
                ' Callers must handle Nothing when this cell cannot be read.
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As ProductVersion)
            m_ExcelWorksheet(UTILITY_LAST_MODIFIED_BY_VERSION_CELL).Value = "'" & Value.VersionString
        End Set
    End Property
#End Region

#Region "Other Model-specific Properties"
    'only applies to this excel instance only... it's either true or false, and this property is here just to make sure that we don't pop it up more than once per instance (per model)
    Public Property GeneticAlgorithmDiscreteVariableWarningShown() As Boolean
        Get
            Return XLRange.CellToBoolean(m_ExcelWorksheet(UTILITY_GENETIC_ALGORITHM_DISCRETE_VARIABLE_WARNING_SHOWN), False)
        End Get
        Set(ByVal value As Boolean)
            m_ExcelWorksheet(UTILITY_GENETIC_ALGORITHM_DISCRETE_VARIABLE_WARNING_SHOWN).Value = value
        End Set
    End Property

    Public Property ColorOptimizationCellsCalled() As Boolean
        Get
            Return XLRange.CellToBoolean(m_ExcelWorksheet(UTILITY_COLOR_OPTIMIZATION_CELLS_CALLED), False)
        End Get
        Set(ByVal value As Boolean)
            m_ExcelWorksheet(UTILITY_COLOR_OPTIMIZATION_CELLS_CALLED).Value = value
        End Set
    End Property

    Public Property ConstraintSolver_NumLHStratifications() As Integer
        Get
            ' CInt rounds halves to even, so a stored 2.5 reads as 2.
            Return CInt(XLRange.CellToDouble(m_ExcelWorksheet(UTILITY_SOLVER_NUM_LH_STRATIFICATIONS)))
        End Get
        Set(ByVal value As Integer)
            m_ExcelWorksheet(UTILITY_SOLVER_NUM_LH_STRATIFICATIONS).Value = value
        End Set
    End Property

    Public Property ConstraintSolver_AdjustableCellTotal() As Double
        Get
            Return XLRange.CellToDouble(m_ExcelWorksheet(UTILITY_SOLVER_ADJUSTABLE_CELL_TOTAL))
        End Get
        Set(ByVal value As Double)
            m_ExcelWorksheet(UTILITY_SOLVER_ADJUSTABLE_CELL_TOTAL).Value = value
        End Set
    End Property
#End Region

    'this is the first version when we released the product
    Friend ReadOnly Property FirstReleasedProgramVersion() As ProductVersion
        Get
            Return New ProductVersion(1, 0, 0, 0, "") 'hardcoded but valid
        End Get
    End Property

    'in the old days (before 5.64 x86) this was in a private sheet named "Utility_Internal_ROFormulaToOptimize"
    'Now it's the cell to optimize (yes, always).
    Public ReadOnly Property CellOrFormulaToOptimize_Internal() As Excel.Range
        Get
            Return m_ExcelWorksheet(UTILITY_RO_FORMULA_TO_OPTIMIZE_CELL)
        End Get
    End Property
    ''' <summary>
    ''' This returns the same cell as CellOrFormulaToOptimize_Internal.
    ''' </summary>
    Public ReadOnly Property ROFormulaToOptimize_Internal() As Excel.Range
        Get
            Return m_ExcelWorksheet(UTILITY_RO_FORMULA_TO_OPTIMIZE_CELL)
        End Get
    End Property
    'in the old days (before 5.64 x86) this was in a private sheet named "Utility_Internal_EFCellWithFormulaToConstrain"
    'Now it's a cell (yes, always)
    Public ReadOnly Property EFCellOrFormulaToConstrain_Internal() As Excel.Range
        Get
            Return m_ExcelWorksheet(UTILITY_EF_CELL_WITH_FORMULA_TO_CONSTRAIN)
        End Get
    End Property

    Public ReadOnly Property CellToOptimize_StorageCell() As Excel.Range
        Get
            Return m_ExcelWorksheet(MODEL_GOAL_CELL_TO_OPTIMIZE_CELL)
        End Get
    End Property

    Public ReadOnly Property ROStatisticCell_Mean() As Excel.Range
        Get
            Return m_ExcelWorksheet(UTILITY_OUT_STATS_MEAN_CELL)
        End Get
    End Property
    Public ReadOnly Property ROStatisticCell_StdDev() As Excel.Range
        Get
            Return m_ExcelWorksheet(UTILITY_OUT_STATS_STD_DEV_CELL)
        End Get
    End Property
    Public ReadOnly Property ROStatisticCell_Min() As Excel.Range
        Get
            Return m_ExcelWorksheet(UTILITY_OUT_STATS_MIN_CELL)
        End Get
    End Property
    Public ReadOnly Property ROStatisticCell_Max() As Excel.Range
        Get
            Return m_ExcelWorksheet(UTILITY_OUT_STATS_MAX_CELL)
        End Get
    End Property
    Public ReadOnly Property StopFormulaCell_Internal() As Excel.Range
        Get
            Return m_ExcelWorksheet(MODEL_RUNTIME_FORMULA_CELL)
        End Get
    End Property

    Public Property ModelOldAppVersionsCompatibility() As Integer
        Get
            ' The cell is read as a number, so a blank cell reads as 0. This getter is read by
            ' Chromosomes_Description and Chromosomes_ConstraintRange.
            Return CInt(XLRange.CellToDouble(m_ExcelWorksheet(UTILITY_OLD_APP_VERSIONS_COMPATIBILITY_CELL)))
        End Get
        Set(ByVal Value As Integer)
            m_ExcelWorksheet(UTILITY_OLD_APP_VERSIONS_COMPATIBILITY_CELL).Value = Value
        End Set
    End Property

    Private Sub KeepOlderVersionsFromTouchingModel(ByVal p_RequiredVersion As ProductVersion)
        'we do not support 5.1 anymore out there (requires 5.1 customers to upgrade)
        'This is processed every time that we run the model
        Try
            ' The required version is only ever raised, never lowered. Any failure, including
            ' an unreadable cell, is swallowed, so nothing changes in that case.
            If (ModelRequiredVersion.CompareTo(p_RequiredVersion) < 0) Then
                'the model is recalculated since we change the value of a cell
                ModelOldAppVersionsCompatibility = 4
                ModelRequiredVersion = p_RequiredVersion
            End If
        Catch ex As Exception
            'do nothing for now
        End Try
    End Sub

#Region "Settings Shared across all Chromosomes"

    Private Sub Engine_GAOperatorsSetToDefault()
        Engine_GAOperatorsSelectAll()
    End Sub

    Private Sub Engine_GAOperatorsSelectAll()
        ' Every integer from 1 to ADJ_RANGE_FLAGS_COLUMN is cast to an operator and selected.
        For i As Integer = 1 To ADJ_RANGE_FLAGS_COLUMN
            Engine_GAOperatorSelect(CType(i, OptimizerOperator))
        Next
    End Sub

    'p_DefaultFormat to be used when all selected cells share the same format (both in case of a discrete range [where A1:A4 = {1;2;3;6}] as well as a non-discrete one [A5:C10])
    Public Function FormatNumberLikeRange(ByVal p_Number As Double, ByVal p_Range As Excel.Range, ByVal p_DefaultFormat As String) As String
        'go cell by cell to see if different cells have different formats... easy; it could be any of the two specified in the discrete OR non-discrete range
        'BTW, this is correct when blank cells are interleaved with other cells
        Dim l_DifferentFormats As Boolean

        ' The top-left cell sets the reference format. Blank cells are compared too, and the
        ' loop stops at the first mismatch.
        Dim l_ReferenceFormat As String = CStr(CType(p_Range.Cells(Galvator.DT.XLUtil.R1, C1), Excel.Range).NumberFormatLocal)
        For Each l_Cell As Excel.Range In p_Range.Cells
            If CStr(l_Cell.NumberFormatLocal) <> l_ReferenceFormat Then
                l_DifferentFormats = True
                Exit For
            End If
        Next

        'format now the value as they do in the cells
        Dim xcell As Excel.Range = m_ExcelWorksheet(UTILITY_NUMBER_FORMATTING_CELL) 'this one needs to be cleared out when this property returns (loosing a potential COM object wrapper in our program if we leave it uncleared)
        ' The scratch cell on the hidden sheet lets Excel render the number, and its Text is
        ' the displayed result.
        xcell.Value = p_Number
        If l_DifferentFormats Then 'let's format it with some general format (make one up).
            ' The default format goes in through NumberFormat, so it must be an English format
            ' code. The reference format was read as local text, so it goes back in through
            ' NumberFormatLocal.
            xcell.NumberFormat = p_DefaultFormat
        Else 'all the selected cells have the same format-- set the format of the temp cell to this one and format it using Excel's algorithm
            xcell.NumberFormatLocal = l_ReferenceFormat
        End If

        'Autocomplete is wrong
        Dim l_Result As String = RemoveLongSequenceOfSpaces(CStr(xcell.Text), 3)

        xcell = Nothing 'release any reference left to the COM object wrapper.

        Return l_Result
    End Function

    Private Function RemoveLongSequenceOfSpaces(ByVal s As String, ByVal p_MinSpaceCount As Integer) As String
        Dim l_Result As String
        Dim l_Left As String = Nothing
        Dim l_Right As String = Nothing

        l_Result = s
        ' This finds the longest run of spaces and removes the first run of that length
        ' entirely, rather than shrinking it to one space. For example, "12   34" (three
        ' spaces) gives i = 3, l_Pos = 3 and a right part of 7 - 3 - 3 + 1 = 2 characters, so
        ' the result is "1234". Runs shorter than p_MinSpaceCount are left alone, and so is
        ' any string holding a run longer than 100.
        For i As Integer = p_MinSpaceCount To 100
            Dim l_Spaces As String = StrDup(i, " ")
            Dim l_Pos As Integer = InStr(1, s, l_Spaces, CompareMethod.Text)
            If l_Pos <= 0 Then Exit For
            If InStr(1, s, l_Spaces & " ", CompareMethod.Text) <= 0 Then
                If l_Pos > 1 Then
                    l_Left = Left$(s, l_Pos - 1)
                End If
                If l_Pos < Len(s) Then
                    l_Right = Right$(s, Len(s) - l_Pos - i + 1)
                End If
                l_Result = l_Left & l_Right
                Exit For
            End If
        Next

        RemoveLongSequenceOfSpaces = l_Result

        Exit Function

    End Function

#End Region

#Region "Overall Chromosmes' Data"
    ''' <summary>
    ''' Column C1 of a block's first row holds the uppercase solving method key, then this
    ''' separator, then the operator count. An example is "SCHEDULE" &amp; Chr(1) &amp; "3".
    ''' </summary>
    Const CHROM_KEY_PREFIX As String = Chr(1)

    Public Property Chromosomes_Count() As Integer
        Get
            Return CInt(XLRange.CellToDouble(m_ExcelWorksheet(UTILITY_NUM_CHROMOSOMES_CELL)))
        End Get
        Set(ByVal Value As Integer)
            ' Only negative counts are rejected, and there is no upper bound.
            If Value < 0 Then
                Throw New ArgumentException("Chromosomes_Count")
            End If

            m_ExcelWorksheet(UTILITY_NUM_CHROMOSOMES_CELL).Value = Value
        End Set
    End Property

    Private Sub ValidateChromIndex(ByVal ChromIndex As Integer)
        If ChromIndex < 1 Then
            Throw New ArgumentException("ChromIndex must be >= 1")
        End If

        ' The limit is the count stored in the sheet, not the length of
        ' m_ChromosomeStartingRows.
        If ChromIndex > Chromosomes_Count Then
            Throw New InvalidOperationException("ChromIndex too big")
        End If
    End Sub

    Private Sub ValidateChromAndRangeIndices(ByVal ChromIndex As Integer, ByVal RangeIndex As Integer)
        If ChromIndex < 1 Then
            Throw New ArgumentException("ChromIndex must be >= 1")
        End If

        If ChromIndex > Chromosomes_Count Then
            Throw New InvalidOperationException("ChromIndex too big")
        End If

        If RangeIndex < 1 Then
            Throw New ArgumentOutOfRangeException("RangeIndex must be >= 1")
        End If

        ' RangeIndex is checked against the range count stored in C7 of the problem's first
        ' row.
        If RangeIndex > Chromosomes_NumRanges(ChromIndex) Then
            Throw New InvalidOperationException("RangeIndex too big")
        End If
    End Sub

    Default Public Property Chromosomes_NumOperators(ByVal ChromIndex As Integer) As Integer
        Get
            ValidateChromIndex(ChromIndex)

            Dim tmp_KeyCode As String = XLRange.CellToString(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C1)

            ' Once the key is shaved off, what is left is the operator count. A blank
            ' remainder reads as 0, but any non-numeric remainder makes CInt throw.
            StringUtil.GetNextSubString(tmp_KeyCode, CHROM_KEY_PREFIX) 'shave off the key
            If tmp_KeyCode <> "" Then
                Return CInt(tmp_KeyCode)
            Else
                'Said cell may be blank
                Return 0
            End If

        End Get
        Set(ByVal value As Integer)
            ValidateChromIndex(ChromIndex)

            Dim tmp_KeyCode As String = XLRange.CellToString(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C1)

            Dim tmp_Key As String = StringUtil.GetNextSubString(tmp_KeyCode, CHROM_KEY_PREFIX) 'shave off the key

            XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C1).Value = tmp_Key & CHROM_KEY_PREFIX & value
        End Set
    End Property

    'solving method
    Public Property Chromosomes_SolvingMethod(ByVal ChromIndex As Integer) As OptimizerSolvingMethod
        Get
            ValidateChromIndex(ChromIndex)

            Dim tmp_KeyCode As String = XLRange.CellToString(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C1)

            Dim tmp_Key As String = StringUtil.GetNextSubString(tmp_KeyCode, CHROM_KEY_PREFIX) 'shave off the key

            Return OptUtilsGeneral.SolvingMethodFromEnglishString(tmp_Key)
        End Get
        Set(ByVal value As OptimizerSolvingMethod)
            ValidateChromIndex(ChromIndex)

            ' The whole C1 cell is rewritten here, so the operator count has to be read before
            ' the method key is replaced.
            Dim tmp_NumOperators As Integer = Me.Chromosomes_NumOperators(ChromIndex) 'shave off operators, they will change
            XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C1).Value = OptUtilsGeneral.SolvingMethodToEnglishString(value).ToUpperInvariant & CHROM_KEY_PREFIX & CStr(tmp_NumOperators)
        End Set
    End Property

    'number of Ranges
    Public Property Chromosomes_NumRanges(ByVal ChromIndex As Integer) As Integer
        Get
            ValidateChromIndex(ChromIndex)

            Return CInt(XLRange.CellToDouble(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C7))
        End Get
        Set(ByVal NewValue As Integer)
            ValidateChromIndex(ChromIndex)

            XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C7).Value = NewValue
        End Set
    End Property

    'the number of worksheet rows that are needed for this chromosome
    Private ReadOnly Property Chromosomes_NumWorksheetRows(ByVal ChromIndex As Integer) As Integer
        Get
            ValidateChromIndex(ChromIndex)

            ' A block is as tall as the larger of NumOperators + 1 and NumRanges. For example,
            ' 3 operators and 2 ranges take 4 rows, and 1 operator and 5 ranges take 5 rows.
            If (Chromosomes_NumOperators(ChromIndex) + 1) <= Chromosomes_NumRanges(ChromIndex) Then
                Return Chromosomes_NumRanges(ChromIndex)
            End If

            Return Chromosomes_NumOperators(ChromIndex) + 1
        End Get
    End Property
#End Region

    Private ReadOnly Property Chromosomes_LastWorksheetRow() As Integer
        Get
            If Chromosomes_Count = 0 Then
                Return ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW
            Else
                ' The last row is the start of the last block plus its height minus 1. For
                ' example, a block starting at row 20 with 4 rows ends at row 23.
                Chromosomes_LastWorksheetRow = m_ChromosomeStartingRows(Chromosomes_Count - 1) + Chromosomes_NumWorksheetRows(Chromosomes_Count) - 1
            End If
        End Get
    End Property

    Public Sub Chromosomes_AddNewChromosome(ByVal p_SolvingMethod As OptimizerSolvingMethod, ByVal p_NumTimeBlocks As Integer, ByVal p_ConstraintRange As Excel.Range)
        ' The new start row must be found before Chromosomes_Count grows, because
        ' Chromosomes_LastWorksheetRow reads the current last block.
        Dim tmp_NewStartRow As Integer = Chromosomes_LastWorksheetRow + 1

        'start out clean
        XLRange.Cell(m_ExcelWorksheet, tmp_NewStartRow, C7).Value = 0 'EF
        XLRange.Cell(m_ExcelWorksheet, tmp_NewStartRow, C1).Value = OptUtilsGeneral.SolvingMethodToEnglishString(p_SolvingMethod).ToUpperInvariant() & CHROM_KEY_PREFIX & 0 'no operators for now

        Chromosomes_Count += 1

        ' m_ChromosomeStartingRows is zero-based, while ChromIndex is one-based. Entry i - 1
        ' holds the first row of problem i.
        ReDim Preserve m_ChromosomeStartingRows(Chromosomes_Count - 1)
        m_ChromosomeStartingRows(Chromosomes_Count - 1) = tmp_NewStartRow

        ' This has to come after the start row is stored, because the setter validates the
        ' index against the new count.
        Chromosomes_NumRanges(Chromosomes_Count) = 0 'in EF

        GAReplicateSharedSettingsForPreV6UsersIfDifferent()

        ' Time blocks are stored only for Schedule problems, and a constraint range only for
        ' Project or Schedule problems given a non-null range.
        If p_SolvingMethod = OptimizerSolvingMethod.Schedule Then
            Chromosomes_NumTimeBlocks(Chromosomes_Count) = p_NumTimeBlocks
        End If

        If (p_SolvingMethod = OptimizerSolvingMethod.Project Or p_SolvingMethod = OptimizerSolvingMethod.Schedule) AndAlso p_ConstraintRange IsNot Nothing Then
            Chromosomes_ConstraintRange_Set(Chromosomes_Count, p_ConstraintRange)
        End If
    End Sub

    Public Sub Chromosomes_Remove(ByVal ChromIndex As Integer)
        ValidateChromIndex(ChromIndex)

        'delete physically
        Dim tmp_BlockStartRow As Integer = m_ChromosomeStartingRows(ChromIndex - 1)
        ' The height has to be read before the delete, because it comes from cells inside the
        ' block.
        Dim tmp_NumWorksheetRows As Integer = Chromosomes_NumWorksheetRows(ChromIndex)
        Dim tmp_BlockEndRow As Integer = m_ChromosomeStartingRows(ChromIndex - 1) + tmp_NumWorksheetRows - 1

        ' This deletes columns 1 to 30 of the block's rows and shifts the cells below upward.
        ' Every later block moves up by tmp_NumWorksheetRows, and anything past column 30 does
        ' not move.
        m_ExcelWorksheet.Range(XLRange.Cell(m_ExcelWorksheet, tmp_BlockStartRow, C1), XLRange.Cell(m_ExcelWorksheet, tmp_BlockEndRow, 30)).Delete(Excel.XlDeleteShiftDirection.xlShiftUp)

        'go through the rest, array elements not physically
        If ChromIndex < Chromosomes_Count Then 'not the last
            ' Later entries move down one slot and their start rows drop by the deleted
            ' height. For example, starts {10, 14, 20} with problem 2 (6 rows) removed become
            ' {10, 14}.
            For i As Integer = ChromIndex To Chromosomes_Count - 1
                m_ChromosomeStartingRows(i - 1) = m_ChromosomeStartingRows(i) - tmp_NumWorksheetRows
            Next
        End If

        'and then the array
        If Chromosomes_Count = 1 Then
            ' When the last problem is removed, the array becomes Nothing.
            ' Chromosomes_LastWorksheetRow checks for a zero count before it touches the
            ' array.
            m_ChromosomeStartingRows = Nothing
        Else
            ReDim Preserve m_ChromosomeStartingRows(Chromosomes_Count - 2)
        End If

        'adjust for the Count
        Chromosomes_Count -= 1
    End Sub

#Region " Specific Chromosome (Problem Formula) Data (private) "

    '14301 - just return blank in the right model versions:)
    Public Property Chromosomes_Description(ByVal ChromIndex As Integer) As String
        Get
            ValidateChromIndex(ChromIndex)

            Dim result As String = ""

            ' In compatibility-0 models, C4 may hold a constraint range formula instead of a
            ' description, so blank is returned.
            If ModelOldAppVersionsCompatibility = 0 Then
                result = ""
            Else
                result = XLRange.CellToString(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C4)
            End If
            Return result
        End Get
        Set(ByVal NewValue As String)
            ' These are the same index checks as ValidateChromIndex, done inline.
            If ChromIndex < 1 Then
                Throw New ArgumentException("ChromIndex")
            End If

            If ChromIndex > Chromosomes_Count Then
                Throw New InvalidOperationException("ChromIndex")
            End If

            ' The apostrophe keeps a description that starts with "=" or looks like a number
            ' as plain text.
            XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C4).Value = "'" & NewValue
        End Set
    End Property

    Public ReadOnly Property Chromosomes_ConstraintRange(ByVal ChromIndex As Integer) As Excel.Range
        Get
            ValidateChromIndex(ChromIndex)

            Dim n As Integer
            ' In models whose compatibility value is 0, the constraint range of a non-Schedule
            ' problem sits in C4 rather than C6. The setter below always writes C6.
            If ModelOldAppVersionsCompatibility = 0 Then
                If Chromosomes_SolvingMethod(ChromIndex) = OptimizerSolvingMethod.Schedule Then
                    n = C6
                Else
                    n = C4
                End If
            Else
                n = C6
            End If
            ' The formula is read and parsed in US English form, the same A1 form the setter
            ' writes.
            Return XLRange.FromUSEnglishString(CStr(XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), n).Formula), m_ExcelWorksheet)
        End Get
    End Property

    Public Sub Chromosomes_ConstraintRange_Set(ByVal ChromIndex As Integer, ByVal p_Range As Excel.Range)
        ValidateChromIndex(ChromIndex)
        If p_Range Is Nothing Then
            XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C6).ClearContents()
        Else
            ' External:=True puts the workbook and sheet names into the address, so the
            ' formula points at the user's cells rather than at this hidden sheet.
            XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C6).Formula = "=" & p_Range.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, External:=True)
            'may NOT be R1C1
        End If
    End Sub

    Public Property Chromosomes_NumTimeBlocks(ByVal ChromIndex As Integer) As Integer
        Get
            ValidateChromIndex(ChromIndex)

            Return CInt(XLRange.CellToDouble(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C5))
        End Get
        Set(ByVal NewValue As Integer)
            ValidateChromIndex(ChromIndex)

            XLRange.Cell(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C5).Value = NewValue
        End Set
    End Property

    Public Property Chromosomes_AllGroupsMustBeUsed(ByVal ChromIndex As Integer) As Boolean 'we know for sure that only the Schedule problem is using this, and that one needs to call only this or an enum (user specific) to know the state
        Get
            ValidateChromIndex(ChromIndex)

            ' C5 is shared with Chromosomes_NumTimeBlocks, so a time block count of 0 reads as
            ' True here.
            Return XLRange.CellToDouble(m_ExcelWorksheet, m_ChromosomeStartingRows(ChromIndex - 1), C5) = 0
        End Get
        Set(ByVal NewValue As Boolean)
            ValidateChromIndex(ChromIndex)
            ' The stored value is inverted: True is written as 0 and False as 1.
            XLRange.Cell(m_ExcelWorksheet.Cells, m_ChromosomeStartingRows(ChromIndex - 1), 5).Value = IIf(NewValue, 0, 1)
        End Set
    End Property

#End Region

End Class
