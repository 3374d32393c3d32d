' Wraps one statistic or sensitivity function result from a worksheet, tying a native result item
' to its parent simulation results and to one simulation index. Properties fetch data on demand:
' the function's own Excel cell and localized name are cached on first read, while the target cell
' is looked up through the parent's native results by target type and index. FormattedValue picks
' a formatting class from the function name with its leading RISK removed. For distributed classes
' it scales the formatting by the spread between the target's 1st and 99th percentiles. Any
' failure or empty text becomes the context's N/A string, and a small holder class pairs a filter
' with a cell and function index.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.Excel
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core.StringUtil
Imports Galvator.DT.Core.DoubleUtil
Imports Galvator.DT.Core.FormatUtil
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.ParseExcelFormula.ParsedExcelFormula

''' <summary>
''' Describes a RISK function on a worksheet which gathers statistics and/or sensitivity information about a target cell.
''' </summary>
Public Class SimulatedStatFunction

    ''' <summary>
    ''' Supplies the context, the native results collections, simulation names and address
    ''' formatting; the constructor rejects Nothing, so every later dereference assumes it is set.
    ''' </summary>
    Private m_Parent As SimulationResults
    Private m_Category As StatFunctionCategory
    ''' <summary>
    ''' Source of the formula text, own cell, target type and index, units, date flag and
    ''' per-simulation values; the constructor also requires it to be non-Nothing.
    ''' </summary>
    Private m_NativeItem As IExcelCellRefFuncWithRunResults
    Private m_ItemIndex As Integer
    ''' <summary>
    ''' Selects which entry of each Sims collection is read, for this item and for its target; it is
    ''' stored without any range check.
    ''' </summary>
    Private m_SimIndex As Integer

    ''' <summary>
    ''' Lazy caches for Name and ExcelCell; each stays Nothing until its property is first read.
    ''' </summary>
    Private m_Name As String
    Private m_Cell As Range

    ''' <summary>
    ''' Only the parent and native item are validated; the category and both indices are stored
    ''' exactly as given.
    ''' </summary>
    Public Sub New(ByVal p_Parent As SimulationResults, ByVal p_Category As StatFunctionCategory, ByVal p_NativeItem As IExcelCellRefFuncWithRunResults, ByVal p_ItemIndex As Integer, ByVal p_SimIndex As Integer)
        If p_Parent Is Nothing Then
            Throw New ArgumentNullException("Parent")
        End If
        If p_NativeItem Is Nothing Then
            Throw New ArgumentNullException("NativeItem")
        End If

        m_Parent = p_Parent
        m_Category = p_Category
        m_ItemIndex = p_ItemIndex

        m_NativeItem = p_NativeItem
        m_SimIndex = p_SimIndex
    End Sub

    Public ReadOnly Property Parent As SimulationResults
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Context As RiskContext
        Get
            Return m_Parent.Context
        End Get
    End Property

    Public ReadOnly Property Category As StatFunctionCategory
        Get
            Return m_Category
        End Get
    End Property

    Public ReadOnly Property ItemIndex As Integer
        Get
            Return m_ItemIndex
        End Get
    End Property

    Public ReadOnly Property SimulationIndex As Integer
        Get
            Return m_SimIndex
        End Get
    End Property

    Public ReadOnly Property SimulationName As String
        Get
            Return m_Parent.SimulationName(m_SimIndex)
        End Get
    End Property

    Public ReadOnly Property NativeItem As IExcelCellRefFuncWithRunResults
        Get
            Return m_NativeItem
        End Get
    End Property

    Public ReadOnly Property LocalFunction As String
        Get
            Return m_NativeItem.FormulaLocal
        End Get
    End Property

    ''' <summary>
    ''' Taken from the first parsed risk function, and drives both DetermineFormattingClass and the
    ''' HasErrors exemptions.
    ''' </summary>
    Public ReadOnly Property FunctionName As String
        Get
            Return RiskFunction.Name
        End Get
    End Property

    ''' <summary>
    ''' If GetLocalizedName returns Nothing, the cache stays empty and the lookup repeats on the
    ''' next read.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            If m_Name Is Nothing Then
                m_Name = ModelStatFunction.GetLocalizedName(Me.Context, Me.RiskFunction, Me.ExcelCell)
            End If
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property ExcelCell As Range
        Get
            If m_Cell Is Nothing Then
                ' Resolved from the native cell's fully qualified address against the context's
                ' Excel application, then reused for the object's lifetime.
                m_Cell = XLRange.FromFullyQualifiedString(m_NativeItem.Cell.FullyQualifiedAddress, Me.Context.ExcelApplication)
            End If
            Return m_Cell
        End Get
    End Property

    ''' <summary>
    ''' As the Default property, instance(qualification) yields the address text of this function's
    ''' own cell, not of its target.
    ''' </summary>
    Default Public ReadOnly Property ExcelCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
        Get
            Return m_Parent.NativeCellAddressDisplayText(m_NativeItem.Cell, p_Qualification)
        End Get
    End Property

    Protected ReadOnly Property RiskFunction As RiskFunction
        Get
            ' Only the first risk function in the local formula is considered, and the formula
            ' must parse to at least one.
            Return m_NativeItem.ParsedFormulaLocal.RiskFunctions(0)
        End Get
    End Property

    Public ReadOnly Property UnitsLabel As String
        Get
            Return m_NativeItem.Units
        End Get
    End Property

    Public ReadOnly Property FormatAsDate As Boolean
        Get
            Return (m_NativeItem.DateFlag = TriBool.yes)
        End Get
    End Property

    ''' <summary>
    ''' Builds a target label: a blank name is replaced by localized text around the target's cell
    ''' address when the flag is True, and "..." marks several targets, so a name of "Profit" with
    ''' three target indices reads "Profit...".
    ''' </summary>
    Public ReadOnly Property TargetName(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
        Get
            ' This local is not the cached m_Name field; the field is left untouched.
            Dim l_Name As String = m_NativeItem.Name
            If p_ReplaceBlankNamesWithCellAddress AndAlso String.IsNullOrWhiteSpace(l_Name) Then
                Dim l_CellAddress As String = TargetCellAddressDisplayText(ExcelCellAddressQualification.Cell)
                ' If the target cell cannot be found, the blank name is kept; when that name is
                ' Nothing, no "..." is appended either.
                If Not (l_CellAddress Is Nothing) Then
                    l_Name = Context.ResourceString(LocalizedStringCategory.Results, "SimulatedStatFunction_DisplayedCellAddress", l_CellAddress)
                End If
            End If
            If Me.TargetIsMultiple AndAlso Not (l_Name Is Nothing) Then l_Name &= "..."

            Return l_Name
        End Get
    End Property

    Public ReadOnly Property TargetCell As Range
        Get
            ' Convert target native to Excel cell in block protected by exception handler,
            ' in case referenced cell is now gone.
            Try
                Return m_Parent.ConvertNativeCellToExcelCell(Me.TargetNativeCell)
            Catch
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property TargetCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
        Get
            Dim l_NativeCell As Cell = Me.TargetNativeCell
            If Not (l_NativeCell Is Nothing) Then
                Return m_Parent.NativeCellAddressDisplayText(l_NativeCell, p_Qualification)
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property TargetIsMultiple As Boolean
        Get
            ' CType to the concrete CellRefFunc throws InvalidCastException for any native item of
            ' another type; two or more target indices count as multiple.
            Return CType(m_NativeItem, Simulation.Excel.CellRefFunc).TargetIndices.Length > 1
        End Get
    End Property

    ''' <summary>
    ''' Maps the target type to one of the parent's three collections and reads the entry at
    ''' TargetIndex; any other type yields Nothing, which TargetCellAddressDisplayText passes on as
    ''' Nothing.
    ''' </summary>
    Private ReadOnly Property TargetNativeCell As Cell
        Get
            Select Case m_NativeItem.TargetType
                Case SampleDataType.Output
                    Return CType(m_Parent.NativeResults.Outputs(m_NativeItem.TargetIndex), Simulation.Excel.Output).Cell
                Case SampleDataType.Input
                    Return CType(m_Parent.NativeResults.Inputs(m_NativeItem.TargetIndex), Simulation.Excel.Input).Cell
                Case SampleDataType.CellRefFuncTarget
                    Return CType(m_Parent.NativeResults.CellRefFuncTargets(m_NativeItem.TargetIndex), Simulation.Excel.CellRefFuncTarget).Cell
            End Select
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Value As Double
        Get
            ' NaN here means no usable result, which FormattedValue shows as N/A and HasErrors
            ' inspects.
            Return m_NativeItem.Sims(m_SimIndex).Value
        End Get
    End Property

    Public ReadOnly Property FormattedValue As String
        Get
            ' The whole body is guarded, so any exception, including the one raised for empty text
            ' below, produces the N/A string instead of propagating.
            Try
                Dim f_Result As String
                Dim l_Value As Double = Me.Value
                If Double.IsNaN(l_Value) Then
                    Return Context.CommonString(CommonString.NA)
                End If

                Select Case DetermineFormattingClass()
                    Case StatFormattingClass.DistributedValue, StatFormattingClass.DistributedDistance

                        ' May be NaN when the target cannot be found or its percentiles fail; it
                        ' is passed to the formatter unchanged.
                        Dim l_Range As Double = Me.DetermineDistributedRange()
                        Dim l_Formatter As DistributionNumberFormatter
                        If m_NativeItem.DateFlag = TriBool.yes Then
                            ' Date values always display numeric or localized, numeric formats and never ordinal, when shown as statfunction values
                            l_Formatter = New DistributionNumberFormatter(Context, l_Range, NumberFormatCategory.Number, "", False)
                        Else
                            ' Non-date targets borrow the category and currency placement from the
                            ' target cell's Excel number format; a Nothing target cell throws here
                            ' and ends in N/A.
                            Dim l_ParsedFmt As New ParsedExcelNumberFormat(Me.TargetNativeCell.NumberFormat)
                            l_Formatter = New DistributionNumberFormatter(Context, l_Range, l_ParsedFmt.Category, l_ParsedFmt.CurrencySymbol, l_ParsedFmt.CurrencySymbolAfterText)
                        End If

                        ' The Boolean flags distance-class statistics, such as STDDEV or RANGE, to
                        ' the formatter; the class is recomputed from the function name for this
                        ' test.
                        f_Result = l_Formatter.FormatDistributedValue(l_Value, DetermineFormattingClass() = StatFormattingClass.DistributedDistance, True)

                    Case StatFormattingClass.DistributedVariance
                        f_Result = FormatVarianceValue(l_Value, Context.Language)

                    Case StatFormattingClass.PercentageValue
                        ' Uses fixed arguments, including a zero range, so the target cell's own
                        ' number format plays no part here.
                        f_Result = FormatDistributedValue(l_Value, 0, NumberFormatCategory.Percentage, Context.Language, True, "$", False)

                    Case StatFormattingClass.PercentileValue
                        f_Result = FormatPercentileLabel(l_Value)

                    Case StatFormattingClass.UnitlessValue
                        ' A value that IsIntegerDoubleValue accepts, such as 3.0, uses "N0"; one
                        ' like 1.23456 uses "N4".
                        Dim l_DataFormat As String = If(IsIntegerDoubleValue(l_Value), "N0", "N4")
                        f_Result = FormatSimpleValue(l_Value, False, Context.Language, l_DataFormat)

                    ' Reached by the None class, which covers sensitivity functions and any
                    ' unlisted name, so Excel's own evaluation of the local formula in this cell
                    ' supplies the text.
                    Case Else
                        ' For formats Risk doesn't apply reliably, simply use the formatting from Excel itself
                        If ExcelCell IsNot Nothing Then
                            f_Result = ModelScan.EvaluateFormula(Context, ExcelCell, LocalFunction, True)
                        Else
                            ' Assigns a Double to a String through implicit conversion, which uses
                            ' the current culture.
                            f_Result = l_Value
                        End If

                End Select
                ' Empty text counts as a failure, so callers get N/A rather than a blank.
                If String.IsNullOrEmpty(f_Result) Then
                    Throw New InvalidOperationException()
                End If
                Return f_Result
            Catch ex As Exception
                Return Context.CommonString(CommonString.NA)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads the target's sample results for this simulation and returns the 99th minus the 1st
    ''' percentile. For example, percentiles of 10 and 110 give a range of 100. An unmatched target
    ''' type or any exception, such as a bad index, gives NaN.
    ''' </summary>
    Private Function DetermineDistributedRange() As Double
        Try
            Dim l_Value As SampleSimResults = Nothing
            Select Case m_NativeItem.TargetType
                Case SampleDataType.Output
                    l_Value = m_Parent.NativeResults.Outputs(m_NativeItem.TargetIndex).Sims(m_SimIndex)
                Case SampleDataType.Input
                    l_Value = m_Parent.NativeResults.Inputs(m_NativeItem.TargetIndex).Sims(m_SimIndex)
                Case SampleDataType.CellRefFuncTarget
                    l_Value = m_Parent.NativeResults.CellRefFuncTargets(m_NativeItem.TargetIndex).Sims(m_SimIndex)
            End Select

            If l_Value Is Nothing Then Return Double.NaN

            ' Range is based on 98% worthwhile spread
            Return l_Value.PtoX(PercentileMethod.ObservationNumberedClosestToNP, 0.99) - l_Value.PtoX(PercentileMethod.ObservationNumberedClosestToNP, 0.01)
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function

    Private Function DetermineFormattingClass() As StatFormattingClass
        ' Upper-cases the name and strips a leading "RISK", so "RiskStdDev" becomes "STDDEV" and
        ' maps to DistributedDistance. Names not listed, such as "DATADA", fall to None and so to
        ' Excel's own formatting.
        Select Case FunctionName.ToUpperInvariant().RemoveLeadingString("RISK")
            Case "CIMEAN"
                Return StatFormattingClass.DistributedDistance
            Case "COEFFOFVARIATION"
                Return StatFormattingClass.PercentageValue
            Case "CONVERGENCELEVEL"
                Return StatFormattingClass.UnitlessValue
            Case "CORREL"
                Return StatFormattingClass.UnitlessValue
            Case "DATA"
                Return StatFormattingClass.DistributedValue
            Case "KURTOSIS"
                Return StatFormattingClass.UnitlessValue
            Case "MAX"
                Return StatFormattingClass.DistributedValue
            Case "MEAN"
                Return StatFormattingClass.DistributedValue
            Case "MEANABSDEV"
                Return StatFormattingClass.DistributedDistance
            Case "MIN"
                Return StatFormattingClass.DistributedValue
            Case "MODE"
                Return StatFormattingClass.DistributedValue
            Case "PERCENTILE"
                Return StatFormattingClass.DistributedValue
            Case "PERCENTILED"
                Return StatFormattingClass.DistributedValue
            Case "PTOX"
                Return StatFormattingClass.DistributedValue
            Case "QTOX"
                Return StatFormattingClass.DistributedValue
            Case "RANGE"
                Return StatFormattingClass.DistributedDistance
            Case "SEMISTDDEV"
                Return StatFormattingClass.DistributedDistance
            Case "SEMIVARIANCE"
                Return StatFormattingClass.DistributedVariance
            Case "SENSITIVITY"
                Return StatFormattingClass.None
            Case "SENSITIVITYSTATCHANGE"
                Return StatFormattingClass.None
            Case "SKEWNESS"
                Return StatFormattingClass.UnitlessValue
            Case "STDDEV"
                Return StatFormattingClass.DistributedDistance
            Case "STDERROFMEAN"
                Return StatFormattingClass.DistributedDistance
            Case "TARGET"
                Return StatFormattingClass.PercentileValue
            Case "TARGETD"
                Return StatFormattingClass.PercentileValue
            Case "VARIANCE"
                Return StatFormattingClass.DistributedVariance
            Case "XTOP"
                Return StatFormattingClass.PercentileValue
            Case "XTOQ"
                Return StatFormattingClass.PercentileValue
            Case "JOINTPROB2DIM"
                Return StatFormattingClass.PercentageValue
            Case "JOINTPROBMULTIDIM"
                Return StatFormattingClass.PercentageValue
            Case "CP"
                Return StatFormattingClass.UnitlessValue
            Case "CPK"
                Return StatFormattingClass.UnitlessValue
            Case "CPKLOWER"
                Return StatFormattingClass.UnitlessValue
            Case "CPKUPPER"
                Return StatFormattingClass.UnitlessValue
            Case "CPM"
                Return StatFormattingClass.UnitlessValue
            Case "DPM"
                Return StatFormattingClass.UnitlessValue
            Case "K"
                Return StatFormattingClass.UnitlessValue
            Case "LOWERXBOUND"
                Return StatFormattingClass.DistributedValue
            Case "PNC"
                Return StatFormattingClass.UnitlessValue
            Case "PNCLOWER"
                Return StatFormattingClass.UnitlessValue
            Case "PNCUPPER"
                Return StatFormattingClass.UnitlessValue
            Case "PPMLOWER"
                Return StatFormattingClass.UnitlessValue
            Case "PPMUPPER"
                Return StatFormattingClass.UnitlessValue
            Case "SIGMALEVEL"
                Return StatFormattingClass.UnitlessValue
            Case "UPPERXBOUND"
                Return StatFormattingClass.DistributedValue
            Case "YV"
                Return StatFormattingClass.UnitlessValue
            Case "ZLOWER"
                Return StatFormattingClass.UnitlessValue
            Case "ZMIN"
                Return StatFormattingClass.UnitlessValue
            Case "ZUPPER"
                Return StatFormattingClass.UnitlessValue
            Case Else
                Return StatFormattingClass.None
        End Select
    End Function

    Public Overrides Function ToString() As String
        ' Combines this function's own address, qualified with AutoWorkbook, and its local
        ' formula, for example for debugging or lists.
        Return Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.AutoWorkbook) & ": " & Me.LocalFunction
    End Function

    ''' <summary>
    ''' Only a NaN value can count as an error; for the data and sensitivity functions listed below,
    ''' a missing value is expected, so False is returned.
    ''' </summary>
    Public ReadOnly Property HasErrors As Boolean
        Get
            If Double.IsNaN(Me.Value) Then
                Select Case Me.FunctionName.ToUpperInvariant().RemoveLeadingString("RISK")
                    Case "DATADA", "SENSITIVITYDA", "SENSITIVITYSTATCHANGEDA", "SENSITIVITY", "SENSITIVITYSTATCHANGE"
                        ' Errors or lack of simulated value indicating problems with targets are generally expected here, so don't treat them as actually being 'errors'
                        Return False
                    Case Else
                        Return True
                End Select
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Enumerated values describing the default formatting class for a result statistical function
    ''' </summary>
    Private Enum StatFormattingClass
        ''' <summary>
        ''' DistributedValue and DistributedDistance use the target's spread and number format,
        ''' DistributedVariance and PercentageValue use dedicated helpers, PercentileValue uses a
        ''' percentile label, UnitlessValue uses plain numbers, and None defers to Excel's
        ''' evaluation of the formula.
        ''' </summary>
        DistributedValue
        DistributedDistance
        DistributedVariance
        PercentageValue
        PercentileValue
        UnitlessValue
        None
    End Enum

End Class

''' <summary>
''' Holds a filter, a cell and a function index exactly as given, with no validation and no
''' behaviour of its own.
''' </summary>
Friend Class StoredFilter

    Private m_Filter As Filter
    Private m_Cell As Range
    Private m_FunctionIndex As Integer

    ''' <summary>
    ''' The p_FunctionalIndex argument is exposed as FunctionIndex.
    ''' </summary>
    Public Sub New(ByVal p_Filter As Filter, ByVal p_Cell As Range, ByVal p_FunctionalIndex As Integer)
        m_Filter = p_Filter
        m_Cell = p_Cell
        m_FunctionIndex = p_FunctionalIndex
    End Sub

    Public ReadOnly Property Filter As Filter
        Get
            Return m_Filter
        End Get
    End Property

    Public ReadOnly Property Cell As Range
        Get
            Return m_Cell
        End Get
    End Property

    Public ReadOnly Property FunctionIndex As Integer
        Get
            Return m_FunctionIndex
        End Get
    End Property

End Class
