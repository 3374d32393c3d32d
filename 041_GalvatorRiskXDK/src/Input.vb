' Exposes stress-analysis inputs to COM clients and converts them to and from the internal input
' groups of the analysis setup. A RiskStressInput holds up to 20 single-cell references, each with
' a distribution function position, plus either a percentile range or a substitution function.
' RiskStressInputs collects them. Loading goes through the RiskStressInputs constructor, which
' expands each internal group into one or more inputs via FromInternalObject. Saving goes through
' ToInternalObjects, which maps each input back to exactly one group. Validate checks an enabled
' input's references and percentile order.
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Galvator.DT.XLUtil

<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskStressInput

    ''' <summary>
    ''' Every instance calls CheckXDKLicense when it is created, including those built inside
    ''' FromInternalObject and RiskStressInputs.Add.
    ''' </summary>
    Public Sub New()
        CheckXDKLicense()
    End Sub

    ''' <summary>
    ''' AddInputReference enforces this cap, so it also applies when inputs are rebuilt from
    ''' internal groups.
    ''' </summary>
    Private Const MAX_NUM_INPUT_REFERENCES As Integer = 20

    Private m_Enabled As Boolean = True
    Private m_InputReferenceInfo As New List(Of InputReferenceInformation)
    Private m_StressMethod As RiskStressMethod = RiskStressMethod.PercentileRange
    ''' <summary>
    ''' The defaults 0 and 0.05 already satisfy Validate's rule that the minimum is below the
    ''' maximum.
    ''' </summary>
    Private m_PercentileMin As Double = 0
    Private m_PercentileMax As Double = 0.05
    ''' <summary>
    ''' Stays Nothing until set and is only passed on when the stress method is SubstituteFunction.
    ''' </summary>
    Private m_SubstitutionFunction As String = Nothing

    ''' <summary>
    ''' Expands one internal group into one input, or into one input per single input when
    ''' substitution functions really differ; any other variation method throws ArgumentException.
    ''' </summary>
    Friend Shared Function FromInternalObject(p_InternalInputGroup As Galvator.Risk.Main.StressAnalysisSetup.InputGroup) As List(Of RiskStressInput)

        With p_InternalInputGroup
            ' The group counts as enabled if it has no single inputs or at least one enabled one.
            ' With three singles of which one is enabled, the result is True.
            Dim singleInputsEnabled As Boolean = If(.SingleInputs.Count <> 0, .SingleInputs.Any(Function(x) x.Enabled), True)
            ' When some singles are enabled, only those are kept. When none are, all are kept, so
            ' disabled references still survive a round trip.
            Dim validSingles As IEnumerable(Of Galvator.Risk.Main.StressAnalysisSetup.AnalysisInput) = .SingleInputs.Where(Function(singleInput) singleInput.Enabled OrElse Not singleInputsEnabled)

            Dim variationMethod = .VariationMethod
            Select Case variationMethod
                Case Galvator.Risk.Main.StressAnalysisSetup.VariationMethodEnum.PercentileRange
                    Dim perCell As New RiskStressInput
                    perCell.m_Enabled = singleInputsEnabled
                    perCell.m_StressMethod = RiskStressMethod.PercentileRange
                    ' The fields are assigned directly, so the 0 to 1 range checks in the property
                    ' setters are not applied to loaded percentiles.
                    perCell.m_PercentileMin = .LowerPercentile
                    perCell.m_PercentileMax = .UpperPercentile
                    For Each singleInput In validSingles
                        perCell.AddInputReference(singleInput.Cell, singleInput.DistributionPosition)
                    Next singleInput
                    Return New List(Of RiskStressInput) From {perCell}
                Case Galvator.Risk.Main.StressAnalysisSetup.VariationMethodEnum.SubstituteFunction
                    Dim commonSubsFunction As String
                    Dim useIndividual As Boolean = .UseIndividualSubstitutionFunctions
                    If useIndividual Then
                        Dim subsVals = validSingles.Select(Function(inp) inp.SubstitutionFunctionIndividual)
                        ' FirstOrDefault yields Nothing when every individual function is empty,
                        ' and that Nothing becomes the common function.
                        commonSubsFunction = subsVals.FirstOrDefault(Function(s) Not String.IsNullOrEmpty(s))
                        ' Equal or empty individual substitution functions are treated as one common function
                        If subsVals.All(Function(s) String.IsNullOrEmpty(s) OrElse (s = commonSubsFunction)) Then
                            ' Example: "A", "", "A" collapses to one input with "A". "A", "B"
                            ' stays individual and becomes two inputs, one per cell.
                            useIndividual = False
                        End If
                    Else
                        commonSubsFunction = .SubstitutionFunction
                    End If
                    If useIndividual Then
                        ' Individual substitution functions
                        Dim inputs As New List(Of RiskStressInput)(validSingles.Count())
                        ' Each input gets one reference and its own function, because an input
                        ' stores only a single substitution function.
                        For Each singleInput In validSingles
                            Dim newCell As New RiskStressInput
                            newCell.Enabled = singleInputsEnabled
                            newCell.StressMethod = RiskStressMethod.SubstituteFunction
                            newCell.SubstitutionFunction = singleInput.SubstitutionFunctionIndividual
                            newCell.AddInputReference(singleInput.Cell, singleInput.DistributionPosition)
                            inputs.Add(newCell)
                        Next singleInput
                        Return inputs
                    Else
                        ' Common substitution function
                        Dim newCell As New RiskStressInput
                        newCell.Enabled = singleInputsEnabled
                        newCell.StressMethod = RiskStressMethod.SubstituteFunction
                        newCell.SubstitutionFunction = commonSubsFunction
                        For Each singleInput In validSingles
                            newCell.AddInputReference(singleInput.Cell, singleInput.DistributionPosition)
                        Next singleInput
                        Return New List(Of RiskStressInput) From {newCell}
                    End If
                Case Else
                    Throw New ArgumentException("Invalid variation method")
            End Select
        End With
    End Function

    ''' <summary>
    ''' A disabled input passes without checks. An enabled one needs at least one reference, and for
    ''' PercentileRange a minimum strictly below the maximum, so equal bounds throw.
    ''' </summary>
    Friend Sub Validate()
        If m_Enabled Then
            If InputReferenceCount = 0 Then Throw New Exception("No input reference set for input.")
            ' Not checked for SubstituteFunction, so an empty or Nothing function passes here.
            If m_StressMethod = RiskStressMethod.PercentileRange AndAlso m_PercentileMin >= m_PercentileMax Then Throw New Exception("PercentileMax must be greater than PercentileMin.")
        End If
    End Sub

    ''' <summary>
    ''' Builds one internal group holding a union range per worksheet, one single input per
    ''' reference, and the stress method settings.
    ''' </summary>
    Friend Function ToInternalObject() As Galvator.Risk.Main.StressAnalysisSetup.InputGroup

        Dim cells As IEnumerable(Of Excel.Range)

        ' Without this guard the list would be treated as empty. Any reference, from any sheet, is
        ' then grouped below.
        If m_InputReferenceInfo IsNot Nothing Then
            cells = m_InputReferenceInfo.Select(Function(refs) refs.Cell)
        Else
            cells = New List(Of Excel.Range)
        End If

        Dim ranges As New List(Of Excel.Range)

        ' 'Unify' contiguous ranges of input cells to single ranges
        Dim cellsByWS = cells.GroupBy(Function(cell) XLRange.ParentWorksheet(cell), Function(RangeWorksheet, g) New With {RangeWorksheet, .Group = g})
        ' Cells on different worksheets cannot be unioned, so each sheet gets its own range. Two
        ' cells on Sheet1 and one on Sheet2 give two ranges.
        For Each sheetCells In cellsByWS
            Dim inputRange As Excel.Range = Nothing
            For Each cell As Excel.Range In sheetCells.Group
                ' Starts from Nothing, so the first cell seeds the union for the sheet.
                inputRange = XLRange.Union(inputRange, cell)
            Next cell
            If inputRange IsNot Nothing Then ranges.Add(inputRange)
        Next sheetCells

        ' New AnalysisInputGroup performs actual association of function positions with addresses
        Dim sig As New Galvator.Risk.Main.StressAnalysisSetup.InputGroup(g_Context)
        With sig
            .Ranges = ranges.ToArray()
            ' Every single input takes this object's Enabled flag, and the reference order is
            ' kept.
            .SingleInputs = m_InputReferenceInfo.Select(Function(r) _
            New Galvator.Risk.Main.StressAnalysisSetup.AnalysisInput(g_Context) With {
            .Enabled = m_Enabled,
            .Cell = r.Cell,
            .DistributionPosition = r.FunctionPosition
        }).ToList()
            Select Case m_StressMethod
                Case RiskStressMethod.PercentileRange
                    .VariationMethod = Galvator.Risk.Main.StressAnalysisSetup.VariationMethodEnum.PercentileRange
                    .LowerPercentile = m_PercentileMin
                    .UpperPercentile = m_PercentileMax
                Case RiskStressMethod.SubstituteFunction
                    .VariationMethod = Galvator.Risk.Main.StressAnalysisSetup.VariationMethodEnum.SubstituteFunction
                    ' Always False, because each input carries one function. Individual functions
                    ' loaded earlier were already split into separate inputs.
                    .UseIndividualSubstitutionFunctions = False
                    .SubstitutionFunction = m_SubstitutionFunction
            End Select
        End With

        Return sig

    End Function

    Public Property Enabled() As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal Value As Boolean)
            m_Enabled = Value
        End Set
    End Property

    Public Property StressMethod() As RiskStressMethod
        Get
            Return m_StressMethod
        End Get
        Set(ByVal Value As RiskStressMethod)
            ' The value passes through CheckEnumeration.StressMethod before it is stored.
            m_StressMethod = CheckEnumeration.StressMethod(Value, "StressMethod")
        End Set
    End Property

    Public Property PercentileMin() As Double
        Get
            Return m_PercentileMin
        End Get
        Set(ByVal Value As Double)
            ' Only the 0 to 1 range is checked here. Ordering against PercentileMax is left to
            ' Validate.
            If Value < 0 Or Value > 1 Then Throw New System.ArgumentOutOfRangeException("PercentileMin")
            m_PercentileMin = Value
        End Set
    End Property

    Public Property PercentileMax() As Double
        Get
            Return m_PercentileMax
        End Get
        Set(ByVal Value As Double)
            If Value < 0 Or Value > 1 Then Throw New System.ArgumentOutOfRangeException("PercentileMax")
            m_PercentileMax = Value
        End Set
    End Property

    Public Property SubstitutionFunction() As String
        Get
            Return m_SubstitutionFunction
        End Get
        Set(ByVal Value As String)
            m_SubstitutionFunction = Value
        End Set
    End Property

    Public Sub ClearInputReferences()
        m_InputReferenceInfo.Clear()
    End Sub

    Public ReadOnly Property InputReferenceCount() As Integer
        Get
            Return m_InputReferenceInfo.Count
        End Get
    End Property

    ''' <summary>
    ''' Rejects Nothing, multi-cell ranges, positions below 1 and a 21st reference. The position
    ''' defaults to 1.
    ''' </summary>
    Public Sub AddInputReference(ByVal p_Cell As Excel.Range, Optional ByVal p_DistributionFunctionPosition As Integer = 1)
        If p_Cell Is Nothing Then Throw New ArgumentNullException("Cell")
        If XLRange.ContainsMultipleCells(p_Cell) Then Throw New ArgumentException("Cell must be a single cell.")
        If p_DistributionFunctionPosition < 1 Then Throw New ArgumentOutOfRangeException("DistributionFunctionPosition")

        If m_InputReferenceInfo.Count >= MAX_NUM_INPUT_REFERENCES Then
            Throw New InvalidOperationException("There may not be more than " & MAX_NUM_INPUT_REFERENCES & " references in the input.")
        End If

        m_InputReferenceInfo.Add(New InputReferenceInformation(p_Cell, p_DistributionFunctionPosition))
    End Sub

    Public Sub RemoveInputReference(ByVal p_Index As Integer)
        ' Converts from the root's base index to the list's zero-based index. With a base of 1,
        ' index 1 removes the first reference.
        p_Index -= g_XDKRoot.BaseIndex
        If p_Index < 0 OrElse p_Index > m_InputReferenceInfo.Count - 1 Then Throw New ArgumentOutOfRangeException("Index")
        m_InputReferenceInfo.RemoveAt(p_Index)
    End Sub

    ''' <summary>
    ''' Returns the reference through ByRef parameters, using the same base-index conversion and
    ''' bounds check as RemoveInputReference.
    ''' </summary>
    Public Sub GetInputReferenceInfo(ByVal p_Index As Integer, Optional ByRef p_Cell As Excel.Range = Nothing, Optional ByRef p_DistributionFunctionPosition As Integer = 0)
        p_Index -= g_XDKRoot.BaseIndex
        If p_Index < 0 OrElse p_Index > m_InputReferenceInfo.Count - 1 Then Throw New ArgumentOutOfRangeException("Index")
        With m_InputReferenceInfo(p_Index)
            p_Cell = .Cell
            p_DistributionFunctionPosition = .FunctionPosition
        End With
    End Sub

    ' Helper structure
    Private Structure InputReferenceInformation
        ''' <summary>
        ''' Holds the cell object as given. ToInternalObject unions these same ranges per sheet.
        ''' </summary>
        Public Property Cell As Excel.Range
        Public Property FunctionPosition As Integer
        Public Sub New(p_Cell As Excel.Range, p_FunctionPosition As Integer)
            Me.Cell = p_Cell
            Me.FunctionPosition = p_FunctionPosition
        End Sub
    End Structure

End Class

<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskStressInputs
    Implements IEnumerable(Of RiskStressInput)

    ''' <summary>
    ''' Order follows loading and Add calls, and the indexer reads from it.
    ''' </summary>
    Private m_Items As New List(Of RiskStressInput)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' One internal group can yield several inputs, so Count may exceed the number of groups.
    ''' </summary>
    Friend Sub New(p_InternalInputGroups As IEnumerable(Of Galvator.Risk.Main.StressAnalysisSetup.InputGroup))
        For Each inputGroup As Galvator.Risk.Main.StressAnalysisSetup.InputGroup In p_InternalInputGroups
            m_Items.AddRange(RiskStressInput.FromInternalObject(inputGroup))
        Next
    End Sub

    Public Sub Reserved(param8 As Integer)

    End Sub

    ''' <summary>
    ''' Both overrides keep the base behaviour, so Remove matches an input by reference identity.
    ''' They are hidden from COM.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)>
    Public Overrides Function Equals(obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the given object is not in the list.
    ''' </summary>
    Friend Function Remove(ByVal p_Item As RiskStressInput) As Boolean
        Return m_Items.Remove(p_Item)
    End Function

    Private Function GetEnumerator1() As System.Collections.Generic.IEnumerator(Of RiskStressInput) Implements System.Collections.Generic.IEnumerable(Of RiskStressInput).GetEnumerator
        Return m_Items.GetEnumerator()
    End Function

    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_Items.GetEnumerator()
    End Function

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return m_Items.GetEnumerator()
    End Function

    Default Public ReadOnly Property Item(ByVal p_Index As Integer) As RiskStressInput
        Get
            ' Subtracts g_BaseIndex before reading the zero-based list, and a resulting index out
            ' of range throws from the list.
            Return m_Items.Item(p_Index - g_BaseIndex)
        End Get
    End Property

    ''' <summary>
    ''' Creates an input with default settings. A reference is added only if a cell is given, and
    ''' its position defaults to 1.
    ''' </summary>
    Public Function Add(Optional ByVal p_InputReferenceCell As Excel.Range = Nothing, Optional ByVal p_DistributionFunctionPosition As Integer = 1) As RiskStressInput
        Dim cell As New RiskStressInput
        ' The input is added to the list before its reference. An invalid cell therefore throws
        ' after the input is already stored.
        m_Items.Add(cell)
        If p_InputReferenceCell IsNot Nothing Then
            cell.AddInputReference(p_InputReferenceCell, p_DistributionFunctionPosition)
        End If
        Return cell
    End Function

    Friend Function ToInternalObjects() As List(Of Galvator.Risk.Main.StressAnalysisSetup.InputGroup)
        ' Each input maps to exactly one internal group, in list order.
        Return m_Items.Select(Function(item) item.ToInternalObject()).ToList()
    End Function

End Class
