' Carries the settings of one optimization run, such as host process details, population and
' iteration limits, adjustable cells, constraints, target, efficient-frontier values and
' constraint-solver data, in one serializable and COM-visible object. Per-cell and per-constraint
' data sit in parallel lists that are read by the same index. The _Item and _Count members give
' index-based reads for COM callers, because generic List(Of T) is not exposed to COM. The only
' derived state is a cached number formatter. It is excluded from serialization and built on first
' request.
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil

''' <summary>
''' Serializable lets the whole object, with its lists, be copied by the runtime's serializers.
''' AutoDispatch exposes the public members to late-bound COM clients through IDispatch.
''' </summary>
<Serializable, ComVisible(True), ClassInterface(ClassInterfaceType.AutoDispatch)>
Public Class OptWatcherConfiguration
    Public Property ExcelHwnd As IntPtr
    Public Property ExcelProcessID As Integer
    Public Property LogPath As String
    Public Property NumConstraints As Integer
    Public Property OptimizationStartedFromGUI As Boolean
    Public Property PopulationSize As Integer
    ''' <summary>
    ''' These are plain values with no checks. Zero or negative values are stored as given.
    ''' </summary>
    Public Property Runtime_TrialCount As Double
    Public Property Runtime_NumIterations As Integer
    Public Property Runtime_Milliseconds As Double
    Public Property PopHandle As Integer
    Public Property WatermarkedGraphs As Boolean
    Public Property WatermarkText As String
    Public Property AutoNumIterations As Boolean
    Public Property ConstraintSolverMode As Boolean

    ''' <summary>
    ''' These three lists are read by the same index, so element i of each must describe the same
    ''' cell. Callers must append to them together, because nothing here enforces equal lengths.
    ''' </summary>
    Public Property AllAdjustableCellNames As List(Of String) = New List(Of String)
    Public Property AllAdjustableCells_IsInteger As List(Of Boolean) = New List(Of Boolean)
    Public Property AllAdjustableCells_IsDate As List(Of Boolean) = New List(Of Boolean)

    Public Property AdjustableGroupCount As Integer
    ''' <summary>
    ''' The list is read by group index, but nothing ties its length to AdjustableGroupCount.
    ''' </summary>
    Public Property AdjustableGroupSolvingMethods As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' This list has its own count accessor, AllAdjustableCellNumberFormat_Count, so its length is
    ''' not assumed to match AllAdjustableCellNames.
    ''' </summary>
    Public Property AllAdjustableCellNumberFormat As List(Of String) = New List(Of String)
    Public Property TargetCellNumberFormat As String
    Public Property TargetCellValuesTreatedAsDates As Boolean
    Public Property TargetIsDistributed As Boolean
    Public Property TargetDistributionStatistic As OptimizerStatistic

    Public Property OptimizationEngine As Main.OptimizerEngine

    Public Property ProgressGraphPath As String
    Public Property DebugLocalization As Boolean

    ''' <summary>
    ''' These constraint lists are parallel by index. AllConstraints_Count reports only the length
    ''' of AllConstraints_IsDate, so every other list here needs at least that many entries for a
    ''' full loop to succeed.
    ''' </summary>
    Public Property AllConstraints_IsDate As List(Of Boolean) = New List(Of Boolean)
    Public Property AllConstraints_NumberFormat As List(Of String) = New List(Of String)
    Public Property AllConstraints_DistributionStatistic As List(Of OptimizerStatistic) = New List(Of OptimizerStatistic)
    Public Property AllConstraints_IsDistributed As List(Of Boolean) = New List(Of Boolean)
    Public Property AllConstraints_DistributedRange As List(Of Double) = New List(Of Double)


    Public Property MCoreOptimization As Boolean
    Public Property MCoreNumWorkerProcesses As Integer
    Public Property AnalysisType As Main.OptimizerAnalysisType

    Public Property EFConstraintDisplayFormula_LHSide As String
    Public Property EFConstrainingValues As Integer
    ''' <summary>
    ''' Final and Initial are separate lists read by index. Nothing here pairs their lengths with
    ''' each other or with EFConstrainingValues.
    ''' </summary>
    Public Property EFCollectionOfConstrainingValues_OptimizationOrder_Final As List(Of Double) = New List(Of Double)
    Public Property EFCollectionOfConstrainingValues_OptimizationOrder_Initial As List(Of Double) = New List(Of Double)
    Public Property EFOperator_Cached As Main.OptimizerConstraintOperator
    Public Property RuntimeGoalType As Main.OptimizerGoalType
    Public Property RuntimeTargetValue As Double
    Public Property EFConstraintFormula As String
    Public Property OptimizationObjectiveStr As String
    Public Property EFConstrainedCellValuesTreatedAsDates As Boolean
    Public Property EFConstraintCellNumberFormat As String
    Public Property EFConstrainedCellNumberFormatForReporting_ShortIfDate As String
    Public Property EFConstrainedCellNumberFormatForReporting_ShortIfDate_ForcedEnglish As String
    Public Property ConstraintSolver_HardConstraintsCount As Integer
    ''' <summary>
    ''' Description and formula entries for the same hard constraint share an index.
    ''' ConstraintSolver_HardConstraintsCount is set separately and is not derived from these lists.
    ''' </summary>
    Public Property ConstraintSolver_HardConstraintsDescription As List(Of String) = New List(Of String)
    Public Property ConstraintSolver_HardConstraintsFormula As List(Of String) = New List(Of String)

    ''' <summary>
    ''' A deserialized copy gets Nothing here, so its formatter is rebuilt on the first call to
    ''' EFConstrainedCellNumberFormatter.
    ''' </summary>
    <NonSerialized>
    Private m_EFConstraintCellNumberFormatter As DT.XLUtil.OptimizationNumberFormatter

    Public ReadOnly Property AllAdjustableCellNames_Count As Integer
        Get
            Return AllAdjustableCellNames.Count
        End Get
    End Property

    Public ReadOnly Property AllAdjustableCellNumberFormat_Count As Integer
        Get
            Return AllAdjustableCellNumberFormat.Count
        End Get
    End Property

    ''' <summary>
    ''' Each _Item accessor reads its list directly. An index outside 0 to Count-1 throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Function AllAdjustableCellNames_Item(ByVal p_Index As Integer) As String
        Return AllAdjustableCellNames.Item(p_Index)
    End Function

    Public Function AdjustableGroupSolvingMethods_Item(p_Index As Integer) As Integer
        Return AdjustableGroupSolvingMethods.Item(p_Index)
    End Function

    Public Function AllAdjustableCells_IsInteger_Item(ByVal p_Index As Integer) As Boolean
        Return AllAdjustableCells_IsInteger.Item(p_Index)
    End Function

    Public Function AllAdjustableCells_IsDate_Item(ByVal p_Index As Integer) As Boolean
        Return AllAdjustableCells_IsDate.Item(p_Index)
    End Function

    Public Function AllConstraints_IsDate_Item(ByVal p_Index As Integer) As Boolean
        Return AllConstraints_IsDate.Item(p_Index)
    End Function

    Public Function AllConstraints_NumberFormat_Item(ByVal p_Index As Integer) As String
        Return AllConstraints_NumberFormat.Item(p_Index)
    End Function

    ''' <summary>
    ''' The count comes from the date-flag list alone, for example 3 when AllConstraints_IsDate
    ''' holds three entries.
    ''' </summary>
    Public Function AllConstraints_Count() As Integer
        Return AllConstraints_IsDate.Count
    End Function

    Public Function AllConstraints_DistributionStatistic_Item(ByVal p_Index As Integer) As OptimizerStatistic
        Return AllConstraints_DistributionStatistic.Item(p_Index)
    End Function

    Public Function AllConstraints_IsDistributed_Item(ByVal p_Index As Integer) As Boolean
        Return AllConstraints_IsDistributed.Item(p_Index)
    End Function

    Public Function AllConstraints_DistributedRange_Item(ByVal p_Index As Integer) As Double
        Return AllConstraints_DistributedRange.Item(p_Index)
    End Function

    Public Function EFCollectionOfConstrainingValues_OptimizationOrder_Final_Item(ByVal p_Index As Integer) As Double
        Return EFCollectionOfConstrainingValues_OptimizationOrder_Final.Item(p_Index)
    End Function

    Public Function EFCollectionOfConstrainingValues_OptimizationOrder_Initial_Item(ByVal p_Index As Integer) As Double
        Return EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Item(p_Index)
    End Function

    ''' <summary>
    ''' The formatter is built once, using the Mean statistic, the ConstrainedCell quantity type,
    ''' and the date flag and format string as they stand at that moment. Later calls return the
    ''' same instance and ignore their p_Context argument. For example, calling with context A,
    ''' changing EFConstraintCellNumberFormat, then calling with context B still returns the
    ''' formatter built from A and the old format.
    ''' </summary>
    Public Function EFConstrainedCellNumberFormatter(p_Context As ProductContext) As DT.XLUtil.OptimizationNumberFormatter
        If (m_EFConstraintCellNumberFormatter Is Nothing) Then
            m_EFConstraintCellNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(OptimizerStatistic.Mean, p_Context, OptQuantityType.ConstrainedCell, EFConstrainedCellValuesTreatedAsDates, 100.0, EFConstraintCellNumberFormat)
        End If
        Return m_EFConstraintCellNumberFormatter
    End Function

    ''' <summary>
    ''' Uses the same index as ConstraintSolver_HardConstraintFormula_Item, so both return the two
    ''' halves of one hard constraint.
    ''' </summary>
    Public Function ConstraintSolver_HardConstraintDescription_Item(p_Index As Integer) As String
        Return ConstraintSolver_HardConstraintsDescription.Item(p_Index)
    End Function

    Public Function ConstraintSolver_HardConstraintFormula_Item(p_Index As Integer) As String
        Return ConstraintSolver_HardConstraintsFormula.Item(p_Index)
    End Function

    Public Function AllAdjustableCellNumberFormat_Item(ByVal p_Index As Integer) As String
        Return AllAdjustableCellNumberFormat.Item(p_Index)
    End Function

    ''' <summary>
    ''' This and the following auto-properties serialize like the rest, even though they are
    ''' declared after the accessor methods.
    ''' </summary>
    Public Property ConstraintSolver_FixedSeed As Boolean

    Public Property Language As Language

    Public Property HelpPath As String

End Class
