' Holds the settings of one input group for an advanced sensitivity analysis: which cells or
' distribution functions are varied, how they are varied, and what each run is called. It exposes
' those settings to .NET and COM/VBA callers. One constructor fills in defaults and the other
' imports an internal InputGroup; ToInternalObject builds a new InputGroup back from the fields.
' The two directions map the auto base-value marker to and from NaN, and cell-based positions to
' and from 0 and 1, so settings round-trip. Validate is separate from conversion and checks that
' the fields needed by the chosen variation method are present.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' AutoDual puts this class's interface on COM, so VBA reaches array-valued settings through the
''' _GetArray/_SetArray methods rather than the .NET array properties.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskAdvSensInput

#Region " Constants "

    ''' <summary>
    ''' AddInputReference rejects a 21st reference, and the importing constructor also caps the
    ''' number of analysis names it reads at this count.
    ''' </summary>
    Private Const MAX_NUM_INPUT_REFERENCES As Integer = 20
    ''' <summary>
    ''' Upper bound checked by the VariationNumSteps setter; the lower bound there is 2.
    ''' </summary>
    Private Const MAX_NUM_STEPS As Integer = 20

    ''' <summary>
    ''' Marker stored in m_BaseValue for an automatic base value; equality with it is tested in
    ''' BaseValue and ToInternalObject, which sends it to the internal object as NaN.
    ''' </summary>
    Friend Const RISK_AUTO_BASE_VALUE As Double = 1.01E+300

#End Region

#Region " Private Structures "

    ''' <summary>
    ''' One referenced cell per entry; this is a structure, so reading it from the list gives a copy
    ''' and changing that copy leaves the list entry as it was.
    ''' </summary>
    Private Structure InputReferenceInformation
        Public Property Cell As Microsoft.Office.Interop.Excel.Range
        Public Property AlternateName As String
        ''' <summary>
        ''' 1 or greater, as AddInputReference requires; cell-based inputs use 1 here and 0 in the
        ''' internal object.
        ''' </summary>
        Public Property FunctionPosition As Integer
    End Structure

#End Region

#Region " Private Members "

    ' Section 1: Input Reference
    Private m_InputType As RiskAdvSensInputType
    Private m_Enabled As Boolean
    ''' <summary>
    ''' Ordered list of at most MAX_NUM_INPUT_REFERENCES entries, indexed from outside with the base
    ''' index subtracted.
    ''' </summary>
    Private m_InputReferenceInfo As List(Of InputReferenceInformation)

    ' Section 2: Variation Method
    Private m_BaseValue As Double ' legal value or RISK_AUTO (or NaN if not set)
    Private m_VariationMethod As RiskAdvSensVariationMethod
    Private m_VariationMinimum As Double
    Private m_VariationMaximum As Double
    Private m_VariationNumSteps As Integer
    ''' <summary>
    ''' Only one of this and m_VariationPercentiles goes to the internal VariationValues, chosen by
    ''' m_VariationMethod.
    ''' </summary>
    Private m_VariationValues As Double()  ' values if VariationMethod = ValuesFromTable
    Private m_VariationPercentiles As Double()  ' percentiles if VariationMethod = DistributionPercentiles

    ' Section 3: Analysis Names
    Private m_VariationTableRange As Microsoft.Office.Interop.Excel.Range
    ''' <summary>
    ''' Read from a worksheet range when the internal group has one; otherwise copied from its name
    ''' list.
    ''' </summary>
    Private m_AnalysisNames As String()  ' optional names for each analysis run

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The defaults give seven percentile steps from 0.01 to 0.99 and a ±0.1 range for methods that
    ''' use a minimum and maximum. The input type passes through CheckEnumeration before it is
    ''' stored.
    ''' </summary>
    Friend Sub New(p_InputType As RiskAdvSensInputType)
        Me.m_InputType = CheckEnumeration.AdvSensInputType(p_InputType, "InputType")
        Me.m_InputReferenceInfo = New List(Of InputReferenceInformation)
        Me.m_Enabled = True
        Me.m_BaseValue = RISK_AUTO_BASE_VALUE
        Me.m_VariationMethod = RiskAdvSensVariationMethod.DistributionPercentiles
        Me.m_VariationPercentiles = New Double() {0.01, 0.05, 0.25, 0.5, 0.75, 0.95, 0.99}
        Me.m_VariationMinimum = -0.1
        Me.m_VariationMaximum = 0.1
        Me.m_VariationNumSteps = 7
        Me.m_FixDistributionsWhenNotStepping = False
    End Sub

    Friend Sub New(p_InternalInputGroup As Main.AdvSensitivityAnalysisSetup.InputGroup)

        With p_InternalInputGroup

            ' Section 1: Input Reference
            Me.m_InputType = .InputType
            ' The group counts as enabled if any single input is enabled. An empty input list also
            ' counts as enabled, so a group with nothing imported still reaches the
            ' empty-reference check in Validate.
            Me.m_Enabled = If(.SingleInputs.Count <> 0, .SingleInputs.Any(Function(x) x.Enabled), True)
            Me.m_InputReferenceInfo = New List(Of InputReferenceInformation)

            ' Section 2: Variation Method
            Me.m_BaseValue = If(Double.IsNaN(.BaseValue), RISK_AUTO_BASE_VALUE, .BaseValue)
            Me.m_VariationMethod = .VariationMethod
            ' NaN limits fall back to the same ±0.1 defaults the other constructor uses.
            Me.m_VariationMinimum = If(Double.IsNaN(.VariationMinimum), -0.1, .VariationMinimum)
            Me.m_VariationMaximum = If(Double.IsNaN(.VariationMaximum), 0.1, .VariationMaximum)
            ' Taken as given, without the 2 to MAX_NUM_STEPS check the VariationNumSteps setter
            ' applies.
            Me.m_VariationNumSteps = .NumSteps

            ' The internal object keeps percentiles and table values in one list, so the variation
            ' method decides which local array receives the copy; the other stays Nothing.
            If (Me.m_VariationMethod = RiskAdvSensVariationMethod.DistributionPercentiles) Then
                Me.m_VariationPercentiles = .VariationValues?.ToArray
            Else
                Me.m_VariationValues = .VariationValues?.ToArray
            End If

            ' Section 3: Analysis Names
            Me.m_VariationTableRange = .VariationTableRange
            If (.AnalysisNamesRange IsNot Nothing) Then

                ' The name count follows the range size but stops at MAX_NUM_INPUT_REFERENCES; for
                ' example, a 25-cell range yields 20 names.
                Dim n As Integer = Math.Min((.AnalysisNamesRange.Cells.Count), MAX_NUM_INPUT_REFERENCES)
                Me.m_AnalysisNames = New String(n - 1) {}
                For i As Integer = 0 To n - 1
                    Try
                        ' Excel cells are 1-based, hence i + 1. If a cell value cannot be
                        ' converted to String, the catch leaves that slot Nothing and moves on.
                        Me.m_AnalysisNames(i) = DirectCast(.AnalysisNamesRange.Cells((i + 1), Type.Missing), Excel.Range).Value2
                    Catch ex As Exception
                        ' this will not cause exceptions, but if somehow names are not strings they'll be skipped
                    End Try
                Next

            Else
                Me.m_AnalysisNames = If((.AnalysisNames Is Nothing), Nothing, .AnalysisNames.ToArray)
            End If

            Me.m_FixDistributionsWhenNotStepping = .FixDistributionsWhenNotStepping

            ' import Excel objects

            For Each obj In .SingleInputs
                ' When some inputs are enabled, only those are imported. When every input is
                ' disabled, the group is disabled and all of them are imported, so the references
                ' are kept.
                If (obj.Enabled OrElse Not Me.m_Enabled) Then
                    ' A missing alternate name becomes an empty string, and cell-based inputs get
                    ' position 1 so the position check in AddInputReference passes. Because
                    ' AddInputReference is used, more than MAX_NUM_INPUT_REFERENCES imported
                    ' inputs raise its exception out of this constructor.
                    AddInputReference(obj.Cell, (If(obj.AlternateName, "")), If((.InputType = Galvator.Risk.Main.AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput), 1, obj.DistributionPosition))
                End If
            Next

        End With

    End Sub

#End Region

#Region "Document Declaration Functions"
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1801:ReviewUnusedParameters", MessageId:="param8")> _
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub
#End Region

    ' ***************************************************************************************************
    ' * Hide some members that come from inheriting System.Object.
    ' ***************************************************************************************************

    <System.Runtime.InteropServices.ComVisible(False)> _
    Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode ' just use default
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Overrides Function Equals(obj As Object) As Boolean
        Return MyBase.Equals(obj) ' just use default
    End Function

#Region " Friend Methods "

    ''' <summary>
    ''' Does nothing for a disabled input. For an enabled one, it requires at least one reference
    ''' and the data needed by the current variation method.
    ''' </summary>
    Friend Sub Validate()
        If Me.m_Enabled Then

            ' validate input reference
            If (Me.m_InputReferenceInfo.Count = 0) Then
                Throw New InvalidOperationException("There are no cells specified in the input.")
            End If

            ' validate variation method
            Select Case Me.m_VariationMethod
                ' These three methods need a proper range, so the minimum must be strictly below
                ' the maximum; for example, -0.1 and 0.1 pass, while 0.1 and 0.1 fail.
                Case RiskAdvSensVariationMethod.PercentChangeFromBaseValue, RiskAdvSensVariationMethod.ActualChangeFromBaseValue, RiskAdvSensVariationMethod.MinMaxRange
                    ' A percent change needs a non-zero base value. The automatic marker is not
                    ' zero, so it passes here.
                    If (Me.m_VariationMethod = RiskAdvSensVariationMethod.PercentChangeFromBaseValue AndAlso Me.m_BaseValue = 0) Then
                        Throw New ArgumentException("BaseValue cannot be 0 if VariationMethod = DistributionPercentiles.", "BaseValue")
                    End If
                    If (Me.m_VariationMinimum >= Me.m_VariationMaximum) Then
                        Throw New ArgumentException("VariationMaximum must be greater than VariationMinimum.", "VariationMaximum")
                    End If
                Case RiskAdvSensVariationMethod.DistributionPercentiles
                    ' Percentiles need distribution functions, so they cannot be used with plain
                    ' cell inputs.
                    If (Me.m_InputType = RiskAdvSensInputType.CellBasedInput) Then
                        Throw New ArgumentException("VariationMethod cannot be DistributionPercentiles if InputType = CellBasedInput", "VariationMethod")
                    End If
                    If (Me.m_VariationPercentiles Is Nothing OrElse Me.m_VariationPercentiles.Count = 0) Then
                        Throw New ArgumentException("VariationPercentiles array has not been set.", "VariationPercentiles")
                    End If
                Case RiskAdvSensVariationMethod.ValuesFromTable
                    If (Me.m_VariationValues Is Nothing OrElse Me.m_VariationValues.Count = 0) Then
                        Throw New ArgumentException("VariationValues array has not been set.", "VariationValues")
                    End If
                Case RiskAdvSensVariationMethod.ValuesFromExcelRange
                    If (Me.m_VariationTableRange Is Nothing) Then
                        Throw New ArgumentNullException("VariationTableRange", "VariationTableRange has not been set.")
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Builds a new internal InputGroup from the current fields, including a per-worksheet union of
    ''' every referenced cell; it does not call Validate.
    ''' </summary>
    Friend Function ToInternalObject() As Main.AdvSensitivityAnalysisSetup.InputGroup
        ' gather ALL input ranges into a single list
        Dim allInputRanges As IEnumerable(Of Excel.Range)
        If (Me.m_InputReferenceInfo IsNot Nothing) Then
            allInputRanges = From refs In Me.m_InputReferenceInfo Select refs.Cell
        Else
            allInputRanges = New List(Of Excel.Range)
        End If

        ' group the ranges by the worksheet they're on
        Dim groupedRanges = New List(Of Excel.Range)

        ' Groups the cells by parent worksheet. For example, A1 and B2 on one sheet and C3 on
        ' another produce two unioned ranges.
        Dim q = From cell In allInputRanges Group By RangeWorksheet = XLUtil.XLRange.ParentWorksheet(cell) Into Group
        For Each Group In q
            ' union all of the ranges on a worksheet together to create a larger "area"
            Dim unionRange As Excel.Range = Nothing
            For Each rng In Group.Group
                ' The running union starts at Nothing and absorbs each cell from the same
                ' worksheet in turn.
                unionRange = XLUtil.XLRange.Union(unionRange, rng)
            Next
            If unionRange IsNot Nothing Then
                groupedRanges.Add(unionRange)
            End If
        Next

        Dim newInputGroup = New Main.AdvSensitivityAnalysisSetup.InputGroup(Globals.g_Context)

        With newInputGroup

            .Ranges = groupedRanges.ToArray
            .InputType = Me.m_InputType
            ' Each reference becomes one internal input carrying the group's single Enabled flag.
            ' Cell-based inputs get position 0, which the importing constructor turns back into 1.
            .SingleInputs = (From r In Me.m_InputReferenceInfo Select New Main.AdvSensitivityAnalysisSetup.AnalysisInput With {.Enabled = Me.m_Enabled, .Cell = r.Cell, .DistributionPosition = If((Me.m_InputType = RiskAdvSensInputType.CellBasedInput), 0, r.FunctionPosition), .AlternateName = r.AlternateName}).ToList

            ' Section 2: Variation Method
            .BaseValue = If((Me.m_BaseValue = RISK_AUTO_BASE_VALUE), [Double].NaN, Me.m_BaseValue)
            .VariationMethod = Me.m_VariationMethod
            .VariationMinimum = Me.m_VariationMinimum
            .VariationMaximum = Me.m_VariationMaximum
            .NumSteps = Me.m_VariationNumSteps

            ' The internal object has one value list, filled with percentiles or table values
            ' according to the method, and given a copy so later changes here do not reach it.
            .VariationValues = If((Me.m_VariationMethod = RiskAdvSensVariationMethod.DistributionPercentiles), Me.m_VariationPercentiles, Me.m_VariationValues)?.ToArray
            .VariationTableRange = Me.m_VariationTableRange
            ' Copied as well, so the internal group does not share this array.
            .AnalysisNames = If((Me.m_AnalysisNames Is Nothing), Nothing, Me.m_AnalysisNames.ToArray)

            .FixDistributionsWhenNotStepping = Me.m_FixDistributionsWhenNotStepping
        End With

        Return newInputGroup

    End Function

#End Region

#Region " Public Interface - Input Reference "

    Public Sub ClearInputReferences()
        Me.m_InputReferenceInfo.Clear()
    End Sub

    Public ReadOnly Property InputReferenceCount As Int32
        Get
            Return Me.m_InputReferenceInfo.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds one cell to the end of the list. The checks run in order: a null cell, a multi-cell
    ''' range, a position below 1, then a full list; the first failure throws and nothing is added.
    ''' </summary>
    Public Sub AddInputReference(p_Cell As Microsoft.Office.Interop.Excel.Range,
                                 Optional p_AlternateName As String = "",
                                 Optional p_DistributionFunctionPosition As Int32 = 1)
        If (p_Cell Is Nothing) Then
            Throw New ArgumentNullException("Cell")
        ElseIf (XLUtil.XLRange.ContainsMultipleCells(p_Cell)) Then
            Throw New ArgumentException("Cell must be a single cell.")
        ElseIf (p_DistributionFunctionPosition < 1) Then
            Throw New ArgumentException("DistributionFunctionPosition")
        ElseIf (Me.m_InputReferenceInfo.Count >= MAX_NUM_INPUT_REFERENCES) Then
            Throw New InvalidOperationException("There may not be more than " & MAX_NUM_INPUT_REFERENCES & " references in the input.")
        Else
            Dim ir As InputReferenceInformation
            ir.Cell = p_Cell
            ir.AlternateName = p_AlternateName
            ir.FunctionPosition = p_DistributionFunctionPosition
            Me.m_InputReferenceInfo.Add(ir)
        End If
    End Sub

    ''' <summary>
    ''' The index is converted from the caller's base to the 0-based list index; for example, with a
    ''' base of 1, index 1 removes the first entry. Later entries shift down one place.
    ''' </summary>
    Public Sub RemoveInputReference(p_Index As Int32)
        p_Index -= g_XDKRoot.BaseIndex
        If (p_Index < 0 OrElse p_Index > (Me.m_InputReferenceInfo.Count - 1)) Then
            Throw New ArgumentOutOfRangeException("Index")
        End If
        Me.m_InputReferenceInfo.RemoveAt(p_Index)
    End Sub

    ''' <summary>
    ''' Returns the stored cell, name and position through ByRef arguments, using the same
    ''' base-index conversion and range check as RemoveInputReference.
    ''' </summary>
    Public Sub GetInputReferenceInfo(p_Index As Int32, Optional ByRef p_Cell As Microsoft.Office.Interop.Excel.Range = Nothing,
                                     Optional ByRef p_AlternateName As String = Nothing,
                                     Optional ByRef p_DistributionFunctionPosition As Int32 = Nothing)
        p_Index -= g_XDKRoot.BaseIndex
        If (p_Index < 0 OrElse p_Index > (Me.m_InputReferenceInfo.Count - 1)) Then
            Throw New ArgumentOutOfRangeException("Index")
        Else
            Dim ir As InputReferenceInformation = Me.m_InputReferenceInfo(p_Index)
            p_Cell = ir.Cell
            p_AlternateName = ir.AlternateName
            p_DistributionFunctionPosition = ir.FunctionPosition
            ir = Nothing
        End If
    End Sub

#End Region

#Region " Public Interface - Section 1: Input Reference "

    ' Distribution(s) being analyzed for sensitivity
    Public ReadOnly Property InputType As RiskAdvSensInputType
        Get
            Return Me.m_InputType
        End Get
    End Property

    Public Property Enabled As Boolean
        Get
            Return Me.m_Enabled
        End Get
        Set(value As Boolean)
            Me.m_Enabled = value
        End Set
    End Property

#End Region

#Region " Public Interface - Section 2: Variation Method "

    ' Base Value
    Public Property BaseValue As Double
        Get
            ' The automatic marker is returned as it is; other values go through
            ' ProcessOutgoingDoubleValue.
            Return If((Me.m_BaseValue = RISK_AUTO_BASE_VALUE), Me.m_BaseValue, ProcessOutgoingDoubleValue(m_BaseValue))
        End Get
        Set(value As Double)
            ' The marker bypasses ProcessIncomingDoubleValue so the exact equality tests on it
            ' still hold.
            If (value = RISK_AUTO_BASE_VALUE) Then
                Me.m_BaseValue = value
            Else
                Me.m_BaseValue = ProcessIncomingDoubleValue(value)
            End If
        End Set
    End Property

    ' Variation Method
    Public Property VariationMethod As RiskAdvSensVariationMethod
        Get
            Return Me.m_VariationMethod
        End Get
        Set(value As RiskAdvSensVariationMethod)
            Me.m_VariationMethod = CheckEnumeration.AdvSensVariationMethod(value, "VariationMethod")
        End Set
    End Property

    Public Property VariationMinimum As Double
        Get
            Return ProcessOutgoingDoubleValue(m_VariationMinimum)
        End Get
        Set(value As Double)
            Me.m_VariationMinimum = ProcessIncomingDoubleValue(value)
        End Set
    End Property

    Public Property VariationMaximum As Double
        Get
            Return ProcessOutgoingDoubleValue(m_VariationMaximum)
        End Get
        Set(value As Double)
            Me.m_VariationMaximum = ProcessIncomingDoubleValue(value)
        End Set
    End Property

    Public Property VariationNumSteps As Int32
        Get
            Return Me.m_VariationNumSteps
        End Get
        Set(value As Int32)
            ' Accepts 2 through MAX_NUM_STEPS inclusive; for example, 1 or 21 throws and 7 is
            ' stored.
            If (value < 2 Or value > MAX_NUM_STEPS) Then
                Throw New ArgumentOutOfRangeException("VariationNumSteps")
            Else
                Me.m_VariationNumSteps = value
            End If
        End Set
    End Property

    ' Non-VBA Percentile percentiles (for input) or values (for output)
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Property VariationPercentiles As Double()
        Get
            Return Me.m_VariationPercentiles
        End Get
        Set(value As Double())
            ' Stores the array reference without the count and range checks done in
            ' VariationPercentiles_SetArray; Validate only checks that it is non-empty.
            Me.m_VariationPercentiles = value
        End Set
    End Property

    ' VBA Percentile percentiles (for input) or values (for output)
    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function VariationPercentiles_GetArray() As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> Array
        If ((Me.m_VariationPercentiles Is Nothing) OrElse (Me.m_VariationPercentiles.Count = 0)) Then
            Return Nothing
        Else
            ' A copy re-based to g_BaseIndex for COM callers; an empty or missing array comes back
            ' as Nothing.
            Return ArrayUtil.ArrayChangeBaseIndex(Me.m_VariationPercentiles, GetType([Double]), g_BaseIndex)
        End If
    End Function

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Sub VariationPercentiles_SetArray(<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef p_VariationPercentiles As Array)
        If (p_VariationPercentiles Is Nothing OrElse p_VariationPercentiles.Length = 0) Then
            Me.m_VariationPercentiles = Nothing
        Else
            Dim n As Integer = p_VariationPercentiles.Length
            ' Accepts 2 to 20 percentiles, each strictly between 0 and 1. For example, {0.05, 0.5,
            ' 0.95} passes, but any 0 or 1 throws and leaves the stored array unchanged.
            If (p_VariationPercentiles.Length < 2 Or p_VariationPercentiles.Length > 20) Then
                Throw New ArgumentException("Too few or too many values in VariationPercentiles.")
            End If
            ' Re-based to 0 so the loop and the rest of the class index from 0, whatever base the
            ' COM array used.
            Dim InternalArray As [Double]() = DirectCast(ArrayUtil.ArrayChangeBaseIndex(p_VariationPercentiles, GetType([Double]), 0), [Double]())
            For i As Integer = 0 To (UBound(InternalArray))
                If (InternalArray(i) <= 0.0 Or InternalArray(i) >= 1.0) Then
                    Throw New ArgumentOutOfRangeException("Invalid percentile.")
                End If
            Next
            Me.m_VariationPercentiles = InternalArray
        End If
    End Sub

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Sub VariationPercentiles_Clear()
        ' Throws rather than clearing; passing an empty array to VariationPercentiles_SetArray
        ' sets the field to Nothing instead.
        Throw ExceptionClearNotSupported(Nothing)
    End Sub

    ' Non-VBA values for input variation method ValuesFromTable
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Property VariationValues As Double()
        Get
            Return Me.m_VariationValues
        End Get
        Set(value As Double())
            Me.m_VariationValues = value
        End Set
    End Property

    ' VBA values for input variation method ValuesFromTable
    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function VariationValues_GetArray() As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> Array
        If (Me.m_VariationValues Is Nothing OrElse Me.m_VariationValues.Count = 0) Then Return Nothing
        Return ArrayUtil.ArrayChangeBaseIndex(Me.m_VariationValues, GetType(Double), Globals.g_BaseIndex)
    End Function

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Sub VariationValues_SetArray(<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef p_VariationValues As Array)
        If (p_VariationValues Is Nothing OrElse p_VariationValues.Length = 0) Then
            Me.m_VariationValues = Nothing
        Else
            ' Unlike percentiles, table values get no count or range checks; they are only
            ' re-based to 0.
            Me.m_VariationValues = DirectCast(ArrayUtil.ArrayChangeBaseIndex(p_VariationValues, GetType(Double), 0), Double())
        End If
    End Sub

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Sub VariationValues_Clear()
        ' Throws like VariationPercentiles_Clear; passing an empty array to
        ' VariationValues_SetArray clears the field instead.
        Throw ExceptionClearNotSupported(Nothing)
    End Sub

    ''' <summary>
    ''' Required only when VariationMethod is ValuesFromExcelRange, which Validate checks.
    ''' </summary>
    Public Property VariationTableRange As Microsoft.Office.Interop.Excel.Range
        Get
            Return Me.m_VariationTableRange
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Range)
            Me.m_VariationTableRange = value
        End Set
    End Property

#End Region

#Region " Public Interface - Section 3: Analysis Names "

    ' names to use for each analysis to be run, e.g. (Analysis 1, Analysis 2, ...)
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Property AnalysisNames As String()
        Get
            Return Me.m_AnalysisNames
        End Get
        Set(value As String())
            Me.m_AnalysisNames = value
        End Set
    End Property

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function AnalysisNames_GetArray() As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> Array
        If (Me.m_AnalysisNames Is Nothing OrElse Me.m_AnalysisNames.Count = 0) Then
            Return Nothing
        Else
            ' A re-based copy for COM, or Nothing when there are no names.
            Return ArrayUtil.ArrayChangeBaseIndex(Me.m_AnalysisNames, GetType(String), g_BaseIndex)
        End If
    End Function

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Sub AnalysisNames_SetArray(<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByRef p_AnalysisNames As Array)
        If (p_AnalysisNames Is Nothing OrElse p_AnalysisNames.Length = 0) Then
            Me.m_AnalysisNames = Nothing
        Else
            ' Stored 0-based; an empty or missing array clears the names, just as
            ' AnalysisNames_Clear does.
            Me.m_AnalysisNames = DirectCast(ArrayUtil.ArrayChangeBaseIndex(p_AnalysisNames, GetType(String), 0), String())
        End If
    End Sub

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Sub AnalysisNames_Clear()
        Me.m_AnalysisNames = Nothing
    End Sub

#End Region

#Region " Public Interface - Miscellaneous "

    ' if TRUE then freeze everything sampled every iteration except for the variation being analyzed
    ' this is how PALTK handles thing.  This doesn't make sense to a new user who isn't really
    ' doing a sensitivity analysis of multiple non-correlated distributions
    '
    ' BUT it apparently has the potential to be the one enhancement to the power users who use
    ' sensitivity analysis for such things.
    Private m_FixDistributionsWhenNotStepping As Boolean

    ''' <summary>
    ''' Copied to and from the internal object by both conversion directions; Validate does not
    ''' check it.
    ''' </summary>
    Public Property FixDistributionsWhenNotStepping As Boolean
        Get
            Return Me.m_FixDistributionsWhenNotStepping
        End Get
        Set(value As Boolean)
            Me.m_FixDistributionsWhenNotStepping = value
        End Set
    End Property

#End Region

End Class
