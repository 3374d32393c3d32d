Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main


' Tagging the class with the Serializable attribute so it will null out the private variable
<Serializable>
<ComVisible(True)>
<ClassInterface(ClassInterfaceType.AutoDispatch)>
Public Class OptWatcherConfiguration

#Region " Private member variables "
    ''' <summary>
    ''' Kept out of serialization, so a deserialized copy starts with no cached formatter and
    ''' builds a new one on its first EFConstrainedCellNumberFormatter call.
    ''' </summary>
    <NonSerialized> Private m_EFConstraintCellNumberFormatter As DT.XLUtil.OptimizationNumberFormatter
#End Region ' Private member variables

#Region " Properties "
    Public Property ExcelHwnd As IntPtr
    Public Property ExcelProcessID As Integer
    Public Property LogPath As String
    Public Property NumConstraints As Integer
    Public Property OptimizationStartedFromGUI As Boolean
    Public Property PopulationSize As Integer
    Public Property Runtime_TrialCount As Double
    Public Property Runtime_Milliseconds As Double
    Public Property PopHandle As Integer
    Public Property WatermarkedGraphs As Boolean
    Public Property WatermarkText As String

    ''' <summary>
    ''' True = Set by the user in the GUI
    ''' False = Determined internally by counting the cells and groups
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ConstraintSolverMode As Boolean

    ''' <summary>
    ''' Return the collection of all the changing cells in the model
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AllAdjustableCellNames As New List(Of String)

    ''' <summary>
    ''' Starts as an empty list, so count-based loops see zero items until it is filled. A
    ''' caller can still assign Nothing through the setter.
    ''' </summary>
    Public Property AllAdjustableCells_IsInteger As New List(Of Boolean)
    Public Property AllAdjustableCells_IsDate As New List(Of Boolean)

    Public Property AdjustableGroupCount As Integer

    ''' <summary>
    ''' AdjustableGroupCount is a separately stored value and is not computed from the length of
    ''' this list.
    ''' </summary>
    Public Property AdjustableGroupSolvingMethods As New List(Of Integer)
    ''' <summary>
    ''' One for each cell.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AllAdjustableCellNumberFormat As New List(Of String)

    ''' <summary>
    ''' Added for NumberFormat reporting
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TargetCellNumberFormat As String
    Public Property TargetCellValuesTreatedAsDates As Boolean
    Public Property OptimizationEngine As OptimizerEngine
    Public Property ProgressGraphPath As String
    Public Property DebugLocalization As Boolean

    ' --------------------------------------------------
    '  Constraints Data 
    '
    ' --------------------------------------------------
    '   Info on a single constraint, not IsAll
    Public Property AllConstraints_IsDate As New List(Of Boolean)

    Public Property AllConstraints_NumberFormat As New List(Of String)
    ' The watcher window shared with the simulation optimizer reads these. An Evolver target and its constraints are
    ' plain cell values: not distributed, with the Value statistic, unless the run server sets otherwise.
    Public Property TargetIsDistributed As Boolean
    Public Property TargetDistributionStatistic As OptimizerStatistic = OptimizerStatistic.Value
    Public Property AllConstraints_DistributionStatistic As New List(Of OptimizerStatistic)
    Public Property AllConstraints_IsDistributed As New List(Of Boolean)
    Public Property AllConstraints_DistributedRange As New List(Of Double)
    Public Property AnalysisType As OptimizerAnalysisType

    ' -------------------------------------------------------
    '
    '   Information for a single EngFin constraint
    '
    '   We need to store this separately in case there are more than 1 EF constraint
    '   defined for the analysis.
    '
    Public Property EFConstraintDisplayFormula_LHSide As String

    ''' <summary>
    ''' The number of unique constraining values for this constraint
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EFConstrainingValues As Integer
    Public Property EFCollectionOfConstrainingValues_OptimizationOrder_Final As New List(Of Double)
    Public Property EFCollectionOfConstrainingValues_OptimizationOrder_Initial As New List(Of Double)
    Public Property EFOperator_Cached As OptimizerConstraintOperator
    Public Property RuntimeGoalType As OptimizerGoalType
    Public Property RuntimeTargetValue As Double
    Public Property EFConstraintFormula As String

    ''' <summary>
    ''' String representation of the current optimization goal (where the goal is each formula)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OptimizationObjectiveStr As String
    ''' <summary>
    ''' Does the EFConstrained Cell's value have a date flag?
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EFConstrainedCellValuesTreatedAsDates As Boolean
    ''' <summary>
    ''' Read by EFConstrainedCellNumberFormatter only when it first builds its cached formatter.
    ''' </summary>
    Public Property EFConstraintCellNumberFormat As String

    ''' <summary>
    ''' The NumberFormat string to be used when showing the EFConstrainedCell's value in a report.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EFConstrainedCellNumberFormatForReporting_ShortIfDate As String

    ''' <summary>
    ''' The numeric format in English, of the cell. Not localized.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property EFConstrainedCellNumberFormatForReporting_ShortIfDate_ForcedEnglish As String

    ' =========================================================
    '
    '   Added to support O5 with constraints
    '
    ' =========================================================

    Public Property ConstraintSolver_HardConstraintsCount As Integer
    ''' <summary>
    ''' ConstraintSolver_HardConstraintsCount is stored on its own and is not read from these
    ''' lists. The item accessors index these lists directly.
    ''' </summary>
    Public Property ConstraintSolver_HardConstraintsDescription As New List(Of String)
    Public Property ConstraintSolver_HardConstraintsFormula As New List(Of String)

    Public Property ShowExcelRecalcuations As OptimizerShowRecalculations

#End Region

#Region " Computed properties "
    ' Convert this to a calculated property - no need to store this in a database.
    Public ReadOnly Property AllAdjustableCellNames_Count As Integer
        Get
            ' Always the live length of the current list, so it follows any replacement of
            ' AllAdjustableCellNames without a separate update.
            Return AllAdjustableCellNames.Count
        End Get
    End Property

    ' Set to a calculated property - no need to store this in the registry or database
    Public ReadOnly Property AllAdjustableCellNumberFormat_Count As Integer
        Get
            Return AllAdjustableCellNumberFormat.Count
        End Get
    End Property

#End Region ' Computed properties

#Region " Additional properties "
    Public Property ConstraintSolver_FixedSeed As Boolean
    Public Property Language As DT.Core.Language
    Public Property HelpPath As String
#End Region

#Region " Methods "
    ''' <summary>
    ''' Generic List(Of T) types are not usable through COM, so these item accessors and the
    ''' count members give COM callers indexed access. An index outside the list throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Function AllAdjustableCellNames_Item(p_Index As Integer) As String
        Return AllAdjustableCellNames(p_Index)
    End Function

    Public Function AdjustableGroupSolvingMethods_Item(p_Index As Integer) As Integer
        Return AdjustableGroupSolvingMethods(p_Index)
    End Function

    Public Function AllAdjustableCells_IsInteger_Item(p_Index As Integer) As Boolean
        Return AllAdjustableCells_IsInteger(p_Index)
    End Function

    Public Function AllAdjustableCells_IsDate_Item(p_Index As Integer) As Boolean
        Return AllAdjustableCells_IsDate(p_Index)
    End Function

    Public Function AllConstraints_IsDate_Item(p_Index As Integer) As Boolean
        Return AllConstraints_IsDate(p_Index)
    End Function

    Public Function AllConstraints_NumberFormat_Item(p_Index As Integer) As String
        Return AllConstraints_NumberFormat(p_Index)
    End Function

    Public Function AllConstraints_IsDistributed_Item(p_Index As Integer) As Boolean
        Return p_Index < AllConstraints_IsDistributed.Count AndAlso AllConstraints_IsDistributed(p_Index)
    End Function

    Public Function AllConstraints_DistributionStatistic_Item(p_Index As Integer) As OptimizerStatistic
        Return If(p_Index < AllConstraints_DistributionStatistic.Count, AllConstraints_DistributionStatistic(p_Index), OptimizerStatistic.Value)
    End Function

    Public Function AllConstraints_DistributedRange_Item(p_Index As Integer) As Double
        Return If(p_Index < AllConstraints_DistributedRange.Count, AllConstraints_DistributedRange(p_Index), 0.0)
    End Function

    ''' <summary>
    ''' Counts only AllConstraints_IsDate. AllConstraints_NumberFormat must hold at least as
    ''' many entries, or AllConstraints_NumberFormat_Item fails in a loop bounded by this count.
    ''' </summary>
    Public Function AllConstraints_Count() As Integer
        Return AllConstraints_IsDate.Count
    End Function

    Public Function EFCollectionOfConstrainingValues_OptimizationOrder_Final_Item(p_Index As Integer) As Double
        Return EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_Index)
    End Function

    Public Function EFCollectionOfConstrainingValues_OptimizationOrder_Initial_Item(p_Index As Integer) As Double
        Return EFCollectionOfConstrainingValues_OptimizationOrder_Initial(p_Index)
    End Function

    ''' <summary>
    ''' The formatter is built once and then reused. The date flag and the number format are
    ''' read only on the first call, and the context passed on later calls is ignored. Set both
    ''' before the first call, because later changes do not reach the returned formatter. The
    ''' field is assigned only here, so only a serialization round trip clears it.
    ''' </summary>
    Public Function EFConstrainedCellNumberFormatter(p_Context As ProductContext) As DT.XLUtil.OptimizationNumberFormatter
        If m_EFConstraintCellNumberFormatter Is Nothing Then
            m_EFConstraintCellNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(
                OptimizerStatistic.Value,
                p_Context,
                OptQuantityType.ConstrainedCell,
                EFConstrainedCellValuesTreatedAsDates,
                100,
                EFConstraintCellNumberFormat)
        End If
        Return m_EFConstraintCellNumberFormatter
    End Function

    Public Function ConstraintSolver_HardConstraintDescription_Item(p_Index As Integer) As String
        Return ConstraintSolver_HardConstraintsDescription(p_Index)
    End Function

    Public Function ConstraintSolver_HardConstraintFormula_Item(p_Index As Integer) As String
        Return ConstraintSolver_HardConstraintsFormula(p_Index)
    End Function

    Public Function AllAdjustableCellNumberFormat_Item(p_Index As Integer) As String
        Return AllAdjustableCellNumberFormat(p_Index)
    End Function

#End Region ' Methods

End Class
