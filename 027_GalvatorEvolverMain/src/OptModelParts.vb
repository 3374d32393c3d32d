Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core

' The Evolver's parts of the optimizer model classes whose shared base comes from 014 (compiled here by path):
' the members the Evolver settings override, and the fields of this folder's partial classes.

Partial Public Class OptEngineSettingsInMemory
	''' <summary>
	''' Together these two fields hold the seed setting: an automatic-seed flag, which starts True,
	''' and a seed value.
	''' </summary>
	Private m_RandomNumberSeedIsAuto As Boolean = True
	Private m_RandomNumberSeed As Integer = -1
End Class

Partial Public Class OptGoalInMemory
	Public Overrides Property StatisticToOptimize As OptimizerStatistic
		Get
			Return m_StatisticToOptimize
		End Get
		Set(value As OptimizerStatistic)
			m_StatisticToOptimize = value
		End Set
	End Property

	Public Overrides Property StatisticParameter As Double
		Get
			Return m_StatisticParameter
		End Get
		Set(value As Double)
			' Validation runs before the store, so a value the check rejects by throwing never
			' replaces the old one.
			StatisticParameter_Validate(value)
			m_StatisticParameter = value
		End Set
	End Property
End Class

Partial Public Class OptGoalInWorkbook
	Public Overrides Property StatisticToOptimize As OptimizerStatistic
		Get
			' Nothing is kept in this object; reads and writes go to the goal fields of the
			' workbook model returned by m_ModelInWorkbook(True).
			Return m_ModelInWorkbook(True).Goal_StatisticToOptimize
		End Get
		Set(value As OptimizerStatistic)
			m_ModelInWorkbook(True).Goal_StatisticToOptimize = value
		End Set
	End Property

	Public Overrides Property StatisticParameter As Double
		Get
			Return m_ModelInWorkbook(True).Goal_StatisticParameter
		End Get
		Set(value As Double)
			' Validated the same way as the in-memory goal before the workbook model is written.
			StatisticParameter_Validate(value)
			m_ModelInWorkbook(True).Goal_StatisticParameter = value
		End Set
	End Property
End Class

Partial Public Class OptConstraintInMemory
	''' <summary>
	''' Each formula is kept twice, in US form and in local form. All four start as "" rather than
	''' Nothing.
	''' </summary>
	Private m_FormulaEntryMode_Formula_US As String = ""
	Private m_FormulaEntryMode_Formula_Local As String = ""
	Private m_PenaltyFunctionFormula_US As String = ""
	Private m_PenaltyFunctionFormula_Local As String = ""
	Private m_CollectionIndex As Integer
	Private m_ConstraintType As OptimizerConstraintType
	Private m_EntryMode As OptimizerConstraintEntryMode
	Private m_Description As String
	Private m_EvaluationTime As OptimizerConstraintEvaluationTime
	Private m_Precision As Double
	Private m_Enabled As Boolean
	Private m_UseForEfficientFrontier As Boolean
	''' <summary>
	''' Efficient-frontier constraining values come from one of three sources: a minimum, a maximum
	''' and a count between them, an Excel range, or a listed count with its values.
	''' m_EF_LocationOfConstrainingValues holds the choice.
	''' </summary>
	Private m_EF_LocationOfConstrainingValues As OptimizerLocationOfEfficientFrontierConstrainingValues
	Private m_EF_MinimumConstrainingValue As Double
	Private m_EF_MaximumConstrainingValue As Double
	Private m_EF_NumberOfConstrainingValuesBetweenMinAndMax As Integer
	Private m_EF_ExcelRangeWithConstrainingValues As Range
	Private m_EF_NumberOfConstrainingValuesListed As Integer
	Private m_EF_ListOfConstrainingValues As List(Of Double)
	Private m_SimpleEntry_ConstrainedRange As Range
	Private m_SimpleEntry_LeftOperator As OptimizerConstraintOperator
	Private m_SimpleEntry_LeftRange As Range
	Private m_SimpleEntry_LeftValue As Double
	Private m_SimpleEntry_RightOperator As OptimizerConstraintOperator
	Private m_SimpleEntry_RightRange As Range
	Private m_SimpleEntry_RightValue As Double
	Private m_SimpleEntry_StatisticToConstrain As OptimizerStatistic
	Private m_SimpleEntry_StatisticParameter As Double
	''' <summary>
	''' Set when the range behind the matching field is deleted. All start False.
	''' </summary>
	Private m_ConstrainedRange_GotDeleted As Boolean = False
	Private m_LeftRange_GotDeleted As Boolean = False
	Private m_RightRange_GotDeleted As Boolean = False
	Private m_FormulaHasMissingReference As Boolean = False
	Private m_IsMetOnCurrentTrial As Boolean
	''' <summary>
	''' Back reference to the in-memory model that owns this constraint.
	''' </summary>
	Private m_ModelInMemory As OptModelInMemory

	Public Overrides Property EvaluationTime As OptimizerConstraintEvaluationTime
		Get
			Return m_EvaluationTime
		End Get
		Set(value As OptimizerConstraintEvaluationTime)
			m_EvaluationTime = value
		End Set
	End Property

	Public Overrides Property SimpleEntry_StatisticToConstrain As OptimizerStatistic
		Get
			Return m_SimpleEntry_StatisticToConstrain
		End Get
		Set(value As OptimizerStatistic)
			m_SimpleEntry_StatisticToConstrain = value
		End Set
	End Property

	Public Overrides Property SimpleEntry_StatisticParameter As Double
		Get
			Return m_SimpleEntry_StatisticParameter
		End Get
		Set(value As Double)
			m_SimpleEntry_StatisticParameter = value
		End Set
	End Property
End Class

' 014's in-memory group collection lacks the Add its base declares (CopyFrom calls it).
Partial Public Class OptAdjustableCellGroupsInMemory
	Public Overrides Function Add(p_SolvingMethod As OptimizerSolvingMethod, Optional p_Description As String = "", Optional p_NumTimeBlocks As Integer = 2, Optional p_ConstraintRange As Range = Nothing, Optional p_GroupNameRange As Range = Nothing, Optional p_AllGroupsMustBeUsed As Boolean = False) As OptAdjustableCellGroup
		' The new group's index is the collection's count before the add, so it equals its list
		' position: the first group gets 0, the second 1.
		Dim l_Group As New OptAdjustableCellGroupInMemory(m_ModelInMemory, m_Collection.Count)
		l_Group.SolvingMethod = p_SolvingMethod
		l_Group.Description = p_Description
		l_Group.NumTimeBlocks = p_NumTimeBlocks
		l_Group.ConstraintRange = p_ConstraintRange
		l_Group.GroupNameRange = p_GroupNameRange
		l_Group.AllGroupsMustBeUsed = p_AllGroupsMustBeUsed
		' The group is added only after every property is set, so the collection never holds a
		' half-set group.
		m_Collection.Add(l_Group)
		Return l_Group
	End Function
End Class

' The Evolver's edition check counts the adjustable cells of a model (Professional allows at most 250).
Partial Public Class OptAdjustableCellGroups
	''' <summary>
	''' With p_EnabledOnly False, every range is counted. With True, a range counts only if both it
	''' and its group are enabled. Ranges whose AdjustableCells is Nothing add zero. For example, an
	''' enabled group with ranges of 10 cells (enabled) and 5 cells (disabled), plus a disabled
	''' group of 3 cells, gives 10 enabled-only or 18 in all.
	''' </summary>
	Public Function CountAdjustableCells(p_EnabledOnly As Boolean) As Integer
		Dim l_Count As Integer
		For Each l_Group In Me
			For Each l_Range In l_Group.AdjustableCellRanges
				If (Not p_EnabledOnly OrElse (l_Group.Enabled AndAlso l_Range.Enabled)) AndAlso l_Range.AdjustableCells IsNot Nothing Then l_Count += CInt(l_Range.AdjustableCells.Count)
			Next
		Next
		Return l_Count
	End Function
End Class

' The fields of this folder's partial classes that their files leave out.
Partial Public Class OptFunctionOfAdjustableCells
	Private m_Context As EvolverContext
End Class

Partial Public Class OptGroupingManager
	Private m_Context As EvolverContext
End Class

Partial Public Class OptAtomicConstraint
	Private m_Context As EvolverContext
	Private m_ParentConstraint As OptConstraintInMemory
End Class

Partial Public Class OptOrderManager
	Private m_Context As EvolverContext
End Class

Partial Public Class OptProgressChecker
	Private m_Context As EvolverContext
End Class

Partial Public Class OptObjectiveFunction
	Private m_Context As EvolverContext
End Class

Partial Public Class SettingsCategory
	Private m_Context As EvolverContext
End Class

Partial Public Class OptReportInformation
	Private m_EvolverContext As EvolverContext
End Class

Partial Public Class OptResults
	Private m_Model As OptModelInMemory
End Class

Partial Public Class OptRunInfo
	''' <summary>The workbook model of the run in progress; Nothing between runs.</summary>
	Public ModelInWorkbook As OptModelInWorkbook
	''' <summary>Set when a run uses several processors; the Evolver runs on one, so it stays False.</summary>
	Public MCoreOptimization As Boolean
End Class

Partial Public Class EvolverFieldInfoStatus
	Public Const DEFAULT_WIDTH As Integer = 20
End Class

Partial Public Class OptModelInMemory
	Private m_AnalysisType As OptimizerAnalysisType = OptimizerAnalysisType.Standard
End Class

Partial Public Class OptModelInWorkbook
	Private m_HiddenSheet As OptHiddenSheet
	Private m_CurrentOptimizationModel As OptModelInMemory
End Class

Partial Public Class OptRuntimeSettingsInMemory
	Private m_Formula As String
End Class

Partial Public Class OptEFRuntimeSettingsInMemory
	Private m_EFTimeSpanUnit As OptimizerTimeSpanUnit
	Private m_EFTrialCountPerConstrainingValue, m_EFTimeSpan, m_EFProgressMaxChange, m_EFProgressTrialCount As Double
	Private m_EFTrialCountStoppingConditionEnabled, m_EFTimeSpanStoppingConditionEnabled, m_EFProgressStoppingConditionEnabled, m_EFProgressMaxChangeIsPercent As Boolean
End Class

Partial Public Class OptEFRuntimeSettingsInWorkbook
	Private m_ModelInWorkbook As OptModelInWorkbook
End Class

Partial Public Class OptMacroSettingsInMemory
	Private m_BeforeRecalculationMacroEnabled As Boolean
	Private m_BeforeRecalculationMacro As String
	Private m_AfterRecalculationMacroEnabled As Boolean
	Private m_AfterRecalculationMacro As String
End Class

Partial Public Class OptViewSettingsInMemory
	Private m_MinimizeExcelAtStart As Boolean
	Private m_ShowExcelRecalculations As OptimizerShowRecalculations
End Class

Partial Public Class OptViewSettingsInWorkbook
	Private m_ModelInWorkbook As OptModelInWorkbook
End Class

Partial Public Class OptConstraintsInWorkbook
	Private m_ModelInWorkbook As OptModelInWorkbook
End Class

Partial Public Class OptFunctionOfAdjustableCells
	''' <summary>The form 014's efficient-frontier item uses: a function owned by a constraint or by that item.</summary>
	Public Sub New(ByVal p_Context As EvolverContext, ByVal p_OQ_DecidedToNotTreatAsLinear As Boolean, ByVal p_ParentConstraint As OptAtomicConstraint, ByVal p_ParentEFConstrainedItem As OptEFConstrainedItem)
		' Chains to the five-argument constructor with Nothing between the parent constraint and
		' the efficient-frontier item.
		Me.New(p_Context, p_OQ_DecidedToNotTreatAsLinear, p_ParentConstraint, Nothing, p_ParentEFConstrainedItem)
	End Sub
End Class

Partial Public Class OptRuntimeSettings
	Friend Shared Sub MultiCPUCount_Validate(p_Value As Integer)
		' Allowed values are -1 and anything from 2 up. For example, 0 and 1 throw, while -1, 2
		' and 8 pass.
		If p_Value <> -1 AndAlso p_Value < 2 Then Throw New ArgumentOutOfRangeException("MultiCPUCount")
	End Sub
End Class

Partial Public Class OptUtilsGeneral
	''' <summary>
	''' The constrained part of a constraint formula. The Evolver constrains cell values, so the cell reference is
	''' the whole part; a simulation statistic has no Evolver formula.
	''' </summary>
	Public Shared Function RiskOptCreateFuncFormula(ByVal p_Context As EvolverContext, ByVal p_Statistic As OptimizerStatistic, ByVal p_Param As Double,
			ByVal p_CellRefString As String, ByVal p_ReturnInLocalFormat As Boolean, ByVal p_ForDisplayPurposesOnly As Boolean) As String
		' Value, _NotDefined and AllEqual give the cell reference unchanged. Any other statistic
		' throws PalException, so a formula built here never holds a statistic function.
		Select Case p_Statistic
			Case OptimizerStatistic.Value, OptimizerStatistic._NotDefined, OptimizerStatistic.AllEqual
				Return p_CellRefString
			Case Else
				Throw New PalException("Unexpected enum value")
		End Select
	End Function

	''' <summary>
	''' A full constraint formula from the constrained part and the bound on each side; a multi-cell constraint is
	''' wrapped in AND(...).
	''' </summary>
	Public Shared Function SimpleConstraintToFormula(p_Context As EvolverContext, ByVal p_LeftRange As String, ByVal p_LeftValue As Double,
			ByVal p_LeftOperator As OptimizerConstraintOperator, ByVal p_Statistic As OptimizerStatistic, ByVal p_StatisticParameter As Double,
			ByVal p_ConstrainedRange As String, ByVal p_RightOperator As OptimizerConstraintOperator, ByVal p_RightValue As Double,
			ByVal p_RightRange As String, ByVal p_IsSimpleMulticellConstraintWithStatistic As Boolean, ByVal p_ReturnInLocalFormat As Boolean,
			ByVal p_ForDisplayPurposesOnly As Boolean) As String
		' The constrained part is built first, then the shared builder places the two bounds and
		' their operators around it.
		Dim l_ConstrainedPart As String = RiskOptCreateFuncFormula(p_Context, p_Statistic, p_StatisticParameter, p_ConstrainedRange, p_ReturnInLocalFormat, p_ForDisplayPurposesOnly)
		Dim l_Formula As String = SimpleConstraintToFormulaShared(p_Context, p_LeftRange, p_LeftValue, p_LeftOperator, l_ConstrainedPart,
			p_RightOperator, p_RightValue, p_RightRange, p_ReturnInLocalFormat, p_ForDisplayPurposesOnly)
		' A leading "=" is removed from the shared result and put back outside the wrapper: a
		' result "=X" becomes "=AND(X)".
		If p_IsSimpleMulticellConstraintWithStatistic Then l_Formula = "=AND(" & StringUtil.RemoveLeadingString(l_Formula, "=") & ")"
		Return l_Formula
	End Function
End Class
