Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing

''' <summary>
''' An abstract collection of samples of multiple process variables.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class DataSet
    Inherits CollectionBase
    ''' <summary>
    ''' The minimum number of samples a dataset must have.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MIN_NUM_SAMPLES As Integer = 5
    ''' <summary>
    ''' The maximum number of samples a dataset can have.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MAX_NUM_SAMPLES As Integer = 1048576 ' 2^20 (1m).
    ''' <summary>
    ''' The maximum number of variables a dataset can have.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MAX_NUM_VARIABLES As Integer = 4096

    ''' <summary>
    ''' Makes a new data snapshot for the specified variable.
    ''' </summary>
    ''' <param name="p_VariableIndex">The index of the data variable of interest.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected MustOverride Function MakeDataSnapshot(ByVal p_VariableIndex As Integer) As DataSnapshot

    ''' <summary>
    ''' Gets the correlation coefficient for the two iVariables specified.
    ''' </summary>
    ''' <param name="p_VariableIndex1">The index of the first data variable of interest.</param>
    ''' <param name="p_VariableIndex2">The index of the second data variable of interest.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function GetCorrelationCoefficient(ByVal p_VariableIndex1 As Integer, ByVal p_VariableIndex2 As Integer) As Double

    ''' <summary>
    ''' Changes to this flag during the life of the collection
    ''' are ignored.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const DEBUG_DISABLE_CACHE As Boolean = False
    ''' <summary>
    ''' The snapshot cache is keyed "DSS_&lt;index&gt;" and kept in order of use. Position 1
    ''' holds the least recently requested snapshot and the last position holds the most recent.
    ''' </summary>
    Private m_CachedSnapshots As Collection = New Collection
    Private m_MaximumCacheSize As Integer

    Public Sub New(ByVal p_ExclusionMode As DataExclusionMode, ByVal p_CorrelationCalculationMethod As XLUtil.CorrelationCalculationMethod, _
        Optional ByVal p_MaximumCacheSize As Integer = 25)
        ' The count passed to CollectionBase is only the starting capacity of the variable
        ' list. The snapshot cache limit is enforced separately, in GetDataSnapshot.
        MyBase.New(p_MaximumCacheSize)

        m_MaximumCacheSize = p_MaximumCacheSize
        ' This overload always allows variables to be paired.
        m_VariableCanBePaired = True

    End Sub

    Private m_VariableCanBePaired As Boolean
    Public Sub New(ByVal p_ExclusionMode As DataExclusionMode, ByVal p_CorrelationCalculationMethod As XLUtil.CorrelationCalculationMethod, _
                   ByVal p_VariablesCanBePaired As Boolean, Optional ByVal p_MaximumCacheSize As Integer = 25)
        MyBase.New(p_MaximumCacheSize) 'pre-allocates the collection
        m_MaximumCacheSize = p_MaximumCacheSize
        m_VariableCanBePaired = p_VariablesCanBePaired
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal p_Index As Integer) As DataVariable
        Get
            ' Indexes are zero-based, matching DataVariable.Index. An index outside 0 to Count
            ' - 1 throws from the underlying list.
            Return InnerList(p_Index)
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached snapshot for the variable, or builds a new one, and moves it to the
    ''' most recent position. With a limit of 25, requesting a 26th distinct variable evicts the
    ''' one that has gone longest without a request. With a limit of zero or less, the snapshot
    ''' is still returned but is evicted at once, so every call builds a new one.
    ''' </summary>
    Public Function GetDataSnapshot(ByVal p_VariableIndex As Integer) As DataSnapshot
        Dim result As DataSnapshot = Nothing
        Dim keyName As String = "DSS_" & p_VariableIndex
        If m_CachedSnapshots.Contains(keyName) Then
            result = CType(m_CachedSnapshots.Item(keyName), DataSnapshot)
            ' Collection has no move operation, so a cache hit is removed here and re-added
            ' below to become the most recent entry.
            m_CachedSnapshots.Remove(keyName)
        End If
        If IsNothing(result) Then result = MakeDataSnapshot(p_VariableIndex)
        m_CachedSnapshots.Add(result, keyName)
        If m_CachedSnapshots.Count > m_MaximumCacheSize Then
            ' Collection is 1-based, so item 1 is the oldest entry. Removing one entry per
            ' call is enough because each call adds at most one.
            m_CachedSnapshots.Remove(1)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Indicates whether the variable with the specified p_VariableIndex should be omitted from the
    ''' data view (on a per-variable basis, typically due to all the samples being absent).
    ''' </summary>
    ''' <param name="p_VariableIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Friend Overridable Function VariableShouldBeSuppressed(ByVal p_VariableIndex As Integer) As Boolean
        ' This builds a new snapshot on every call and neither reads nor fills the cache.
        ' Derived classes can override it with a cheaper test.
        Return MakeDataSnapshot(p_VariableIndex).Statistics.NumValuesUsedForStatistics = 0
    End Function

    ''' <summary>
    ''' Returns the number of variables that will be shown.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NumUnsuppressedVariables() As Integer
        Dim result As Integer = 0
        ' VariableShouldBeSuppressed is called once per variable, so the base implementation
        ' builds one snapshot per variable on every call.
        For p_VariableIndex As Integer = 0 To InnerList.Count - 1
            If Not VariableShouldBeSuppressed(p_VariableIndex) Then
                result += 1
            End If
        Next
        Return result
    End Function

    Public Overloads ReadOnly Property ItemByID(ByVal p_ID As String) As DataVariable
        Get
            ' This is a linear scan. If several variables share an ID, the first in index
            ' order is returned, and Nothing is returned when none match.
            For Each p_Variable As DataVariable In Me
                If p_Variable.ID = p_ID Then
                    Return p_Variable
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property VariablesCanBePaired() As Boolean
        Get
            Return m_VariableCanBePaired
        End Get
    End Property

    ''' <summary>
    ''' The name of the DataSet for display purposes. Not guaranteed to be unique except for Excel DataSets.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride ReadOnly Property DisplayName() As String

End Class

''' <summary>
''' A DataVariable keeps no samples of its own. Its statistics come from the parent DataSet by
''' index, through the parent's snapshot cache.
''' </summary>
Public Class DataVariable
    Private m_Parent As DataSet
    Private m_Index As Integer
    Private m_Name As String
    'A unique identifier used to map this variable onto other stuff.
    Private m_ID As String
    Private m_ExcelNumberFormat As String
    Private m_ParsedNumberFormat As XLUtil.ParsedExcelNumberFormat
    Private m_DistributionNumberFormatter As Core.DistributionNumberFormatter
    ''' <summary>
    ''' Creates a new DataVariable.
    ''' </summary>
    ''' <param name="p_Parent">The DataSet containing this DataVariable.</param>
    ''' <param name="p_Index">The index of this DataVariable in the Parent DataSet.</param>
    ''' <param name="p_Name">The name of this DataVariable</param>
    ''' <param name="p_ExcelNumberFormat">The number format of this DataVariable, as stored in an Excel cell, if the parent DataSet is an ExcelDataSet.</param>
    ''' <param name="p_ID">A unique identifier to connect this variable to other objects. If unspecified, one will be generated.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p_Parent As DataSet, ByVal p_Index As Integer, ByVal p_Name As String, _
                   Optional ByVal p_ExcelNumberFormat As String = "", Optional ByVal p_ID As String = "")
        m_Parent = p_Parent
        m_Index = p_Index
        m_Name = p_Name
        ' Trimming makes a whitespace-only format count as empty, which selects the plain
        ' fallback path in FormatDistributedValue.
        m_ExcelNumberFormat = Trim(p_ExcelNumberFormat)
        If p_ID = "" Then
            ' The generated ID is "_DV_" followed by the random integer in hexadecimal; for
            ' example, 255 gives "_DV_FF".
            m_ID = "_DV_" & Hex(MathUtil.RandomInteger(0, 2000000000))
        Else
            m_ID = p_ID
        End If
    End Sub

    Public ReadOnly Property Parent() As DataSet
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Return m_Index
        End Get
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Public ReadOnly Property ID() As String
        Get
            Return m_ID
        End Get
    End Property

    Public ReadOnly Property ExcelNumberFormat() As String
        Get
            Return m_ExcelNumberFormat
        End Get
    End Property

    Public ReadOnly Property ParsedNumberFormat() As XLUtil.ParsedExcelNumberFormat
        Get
            If IsNothing(m_ParsedNumberFormat) Then
                ' The format is parsed once, on first use. The format string can't change
                ' after construction, so the cached parse stays valid.
                m_ParsedNumberFormat = New XLUtil.ParsedExcelNumberFormat(m_ExcelNumberFormat)
            End If
            Return m_ParsedNumberFormat
        End Get
    End Property

    ''' <summary>
    ''' Gets the DistributionNumberFormatter appropriate to this data variable.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' The ExcelNumberFormat of this variable must be specified to be able to retrieve the value via this indexer.
    ''' </remarks>
    Default Public ReadOnly Property DistributionNumberFormatter(ByVal p_Context As Core.ProductContext) As Core.DistributionNumberFormatter
        Get
            ' The formatter is built once, from the context and value span seen on the first
            ' call. Later calls return the same formatter whatever context they pass.
            If IsNothing(m_DistributionNumberFormatter) Then
                Dim snapshot As DataSnapshot = DataSnapshot
                ' For example, samples from 2.5 to 12.5 give a span of 10. The span is 0 when
                ' every sample is equal.
                Dim p_ValueSpan As Double = snapshot.Statistics.Maximum - snapshot.Statistics.Minimum
                m_DistributionNumberFormatter = _
                    New Core.DistributionNumberFormatter(p_Context, p_ValueSpan, ParsedNumberFormat.Category, ParsedNumberFormat.CurrencySymbol, ParsedNumberFormat.CurrencySymbolAfterText)
            End If
            Return m_DistributionNumberFormatter
        End Get
    End Property

    Public ReadOnly Property DataSnapshot() As DataSnapshot
        Get
            ' This goes through the parent's cache, so a snapshot evicted there is rebuilt
            ' here.
            Return m_Parent.GetDataSnapshot(m_Index)
        End Get
    End Property

    ''' <summary>
    ''' True if a variable should be omitted from display (ie no samples).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Suppressed() As Boolean
        Get
            ' This delegates to the parent so that a derived DataSet's override of the test
            ' applies.
            Return m_Parent.VariableShouldBeSuppressed(m_Index)
        End Get
    End Property

    ''' <summary>
    ''' Formats a sampled value from this data variable's distribution using the
    ''' DistributionNumberFormatter appropriate to this variable for the appropriate
    ''' context.
    ''' </summary>
    ''' <param name="p_Context">The Product Context to use when formatting the distributed value.</param>
    ''' <param name="p_Value">The value to format.</param>
    ''' <param name="p_IsDifferenceValue">True indicates this value represents a difference on the distribution, otherwise it false.</param>
    ''' <returns></returns>
    ''' <remarks>All DataViewer controls delegate their formatting to this method.</remarks>
    Public Overridable Function FormatDistributedValue(ByVal p_Context As Core.ProductContext, ByVal p_Value As Double, Optional ByVal p_IsDifferenceValue As Boolean = False) As String
        Dim s As String
        Dim ds As DataSnapshot = Me.DataSnapshot
        Dim valueRange As Double = ds.Statistics.Maximum - ds.Statistics.Minimum
        'If this variable's range of sampled values is zero, no number formatter is really appropriate,
        '  but we must fall back on something that is guaranteed to give us something sensible in those cases.
        If Me.ExcelNumberFormat = "" Then
            ' Differences are formatted with the date flag off, even when the samples are
            ' dates.
            If p_IsDifferenceValue Then
                s = Core.FormatUtil.FormatDistributedValue(p_Value, valueRange, False, Language.English)
            Else
                s = Core.FormatUtil.FormatDistributedValue(p_Value, valueRange, ds.ValuesAreDates, Language.English)
            End If
        Else
            ' This uses the default indexed property DistributionNumberFormatter, which keeps
            ' the formatter built for the first context it was given.
            s = Me(p_Context).FormatDistributedValue(p_Value, p_IsDifferenceValue, True)
        End If
        Return s
    End Function

End Class
