' Helpers for the optimization progress watcher. They place a form on the screen that holds the
' given window handle, turn an objective value into a count of constraints met, and map watcher
' options to localized captions through the product context's resource strings. One of them builds
' a checkable DevExpress menu item for a recalculation option.
Imports System.Reflection
Imports DevExpress.Utils.Menu
Imports Galvator.DT.Core
Imports Galvator.Evolver.Main

Module Utilities
	Public Function DefaultFormLocation(p_ExcelHwnd As IntPtr, p_FormHeight As Integer) As Point
		' The working area leaves out the taskbar. Subtracting the form height aligns the form's
		' bottom edge with the bottom of that area. For example, a bottom of 1040 and a height of
		' 300 give Y = 740.
		Dim l_ScreenBounds = Screen.FromHandle(p_ExcelHwnd).WorkingArea
		Return New Point(l_ScreenBounds.Left, l_ScreenBounds.Bottom - p_FormHeight)
	End Function
	Public Function ConstraintSolver_ObjFuncValToDisplayString(p_Value As Double, p_AsAPhrase As Boolean) As String
		Dim l_Value As Double
		' An exact -1.001E+300, either infinity, or NaN all return the infeasible/unbounded text
		' instead of a count.
		If p_Value = CType(-1.001E+300, Double) _
			Or p_Value >= CType(Double.PositiveInfinity, Double) _
			Or p_Value <= CType(Double.NegativeInfinity, Double) _
			OrElse Double.IsNaN(p_Value) Then
			Return g_ProductContext.CommonString(CommonString.InfeasibleAndOrUnbounded)
		Else
			' We used to use the actual objective function value in ZOpt when there were constraints.
			' This was when each constraint was assigned a penalty - either a soft or hard penalty.
			'
			' However we now just quote the number of constraints met.
			l_Value = Math.Truncate(p_Value)
			' Truncation goes toward zero, so 2.9 becomes 2. Case 0 and Case Else share the plural
			' resource key, and only exactly 1 gets the singular one. Without a phrase, every
			' branch returns just the truncated number.
			Select Case l_Value
				Case 0
					If p_AsAPhrase Then
						Return g_ProductContext.ResourceString(LocalizedStringCategory.Evolver, "OptWatcher_Utilities_MultipleConstraintsMet", l_Value)
					Else
						Return CStr(l_Value)
					End If
				Case 1
					If p_AsAPhrase Then
						Return g_ProductContext.ResourceString(LocalizedStringCategory.Evolver, "OptWatcher_Utilities_OneConstraintMet", l_Value)
					Else
						Return CStr(l_Value)
					End If
				Case Else
					If p_AsAPhrase Then
						Return g_ProductContext.ResourceString(LocalizedStringCategory.Evolver, "OptWatcher_Utilities_MultipleConstraintsMet", l_Value)
					Else
						Return CStr(l_Value)
					End If
			End Select
		End If
	End Function

	Public Function WatcherLogTrialsToDisplayString(p_Value As WatcherLogTrials, p_Context As ProductContext) As String
		Select Case p_Value
			Case WatcherLogTrials.AllTrials
				Return p_Context.ResourceString(LocalizedStringCategory.Evolver, "OptWatcher_Utilities_LogTrials_AllTrials")
			Case WatcherLogTrials.ProgressSteps
				Return p_Context.ResourceString(LocalizedStringCategory.Evolver, "OptWatcher_Utilities_LogTrials_ProgressSteps")
			Case Else
				' The parameter name is read by reflection, so the exception reports "p_Value".
				Throw New ArgumentOutOfRangeException(MethodBase.GetCurrentMethod.GetParameters(0).Name)
		End Select
	End Function
	Public Function CreateShowExcelRecalculationsMenuItem(ByVal p_Context As ProductContext, ByVal p_ProgressInformation As OptProgressInformation, ByVal p_Option As OptimizerShowRecalculations, ByVal p_Handler As EventHandler,
														  Optional ByVal p_BeginGroup As Boolean = False) As DXMenuItem
		Dim l_Caption = ShowExcelRecalculationsToDisplayString(p_Context, p_Option),
			l_Checked = p_Option = p_ProgressInformation.ShowExcelRecalculations
		Return New DXMenuCheckItem(l_Caption, l_Checked, Nothing, p_Handler) With {.BeginGroup = p_BeginGroup}
	End Function

	Public Function ShowExcelRecalculationsToDisplayString(p_Context As DT.Core.ProductContext, ByVal p_Option As OptimizerShowRecalculations) As String
		Select Case p_Option
			Case OptimizerShowRecalculations.ShowRecalcBest
				Return p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_ShowExcelRecalculationsOption_RecalculateEveryNewBestTrial")
			Case OptimizerShowRecalculations.ShowRecalcOn
				Return p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_ShowExcelRecalculationsOption_RecalculateEveryTrial")
			Case OptimizerShowRecalculations.ShowRecalcOff
				Return p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_ShowExcelRecalculationsOption_DoNotUpdate")
			' Unlike WatcherLogTrialsToDisplayString, an unrecognized option yields an empty
			' caption instead of throwing.
			Case Else
				Return ""
		End Select
	End Function
End Module
