' Builds the Insert menu of risk functions for one category. ConstructMenu creates a menu with
' localized strings and passes it to FillFunctionMenu, which walks the category's function list
' and adds one command per function. For each name, FillFunctionMenu works out a display name, a
' description, an insertion string and a command identifier suffix, taking them either from a
' predefined distribution or from the function's own descriptions. It then maps some insertion
' strings onto another name that serves as the command's image, and adds a license note and
' enabled state for licensed categories or functions. Any function whose processing throws is
' silently left out, and the loop moves on to the next one.
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' Generation of additional menus in the Risk Manager
''' </summary>
Friend Class InsertFunctionMenu
	Public Shared Function ConstructMenu(ByVal p_Category As RiskFunctions.Category) As GeneralizedMenu
		Dim subMenu As New GeneralizedMenu(g_Context.CreateStringServer(LocalizedStringCategory.RiskManager, "RibbonMenu_Insert"))
		FillFunctionMenu(subMenu, p_Category)
		Return subMenu
	End Function

	''' <summary>
	''' Introduce a series of commands allowing the insertion of risk functions, assigning unique IDs as required.
	''' </summary>
	''' <param name="p_SubMenu">Menu to fill</param>
	''' <param name="p_Category">Subset of functions to introduce</param>
	Private Shared Function FillFunctionMenu(ByVal p_SubMenu As GeneralizedMenu, ByVal p_Category As RiskFunctions.Category) As Boolean
		' Each pass is wrapped in Try so that one failing lookup drops only that entry rather than
		' the whole menu.
		For Each functionName As String In RiskFunctions.List(g_Context, p_Category)
			Try
				Dim isEnabled As Boolean = True

				' Predefined distributions are looked up only for these four distribution
				' categories; in any other category, a name that matches a predefined distribution
				' is treated as an ordinary function.
				Dim showPredefinedDistributions As Boolean = p_Category = RiskFunctions.Category.DistributionsAll OrElse p_Category = RiskFunctions.Category.CustomDistributions OrElse p_Category = RiskFunctions.Category.StudioDistributions OrElse p_Category = RiskFunctions.Category.GenerateDistributions
				Dim displayName As String
				Dim description As String
				Dim insertString As String
				Dim messageIdentifierSuffix As String ' suffix of the command identifier for this function.

				' This function may represent a predefined distribution (a pre-configured distribution with a
				' possibly complex insertion name).
				If showPredefinedDistributions AndAlso g_Context.PredefinedDistributions.ContainsItem(functionName) Then
					Dim predefinedDistribution As PredefinedDistribution = g_Context.PredefinedDistributions(functionName)
					displayName = functionName
					description = predefinedDistribution.Definition(True) & ControlChars.CrLf & ControlChars.CrLf & predefinedDistribution.Description
					insertString = predefinedDistribution.FunctionName
					' The suffix is the item's position in the predefined collection, so the item
					' at index 3 gets the identifier "RiskCommand_InsertFunction_Predefined3";
					' reordering that collection changes the identifiers.
					messageIdentifierSuffix = "Predefined" & g_Context.PredefinedDistributions.IndexOf(functionName)
				Else
					' Names are normalized to carry the "Risk" prefix (e.g. "Normal" becomes
					' "RiskNormal"), and the prefixed name is then used for description lookup,
					' insertion string and identifier alike.
					If Not functionName.StartsWith("Risk", StringComparison.InvariantCultureIgnoreCase) Then functionName = "Risk" & functionName
					Dim domainDescription As String = RiskFunctions.FunctionDomainDescription(g_Context, functionName, False)
					description = If(domainDescription Is Nothing, "", domainDescription & ControlChars.CrLf & ControlChars.CrLf)
					' RiskOutputSixSigma is displayed as RiskOutput plus a localized suffix and
					' borrows RiskOutput's description, while its insertion string and identifier
					' stay "RiskOutputSixSigma".
					If functionName = "RiskOutputSixSigma" Then
						displayName = "RiskOutput " & p_SubMenu.StringServer.ResourceString("SixSigmaSuffix")
						description &= RiskFunctions.FunctionDescription(g_Context, "RiskOutput", False, False)
					Else
						' Here the description is replaced rather than appended, so the domain
						' text is dropped. RiskAutoVary gets no entry of its own; instead the
						' RiskVary entry keeps "RiskVary" as its display name but uses
						' "RiskAutoVary" as its insertion string and identifier.
						If p_Category = RiskFunctions.Category.StatisticsAll Then
							If functionName.Equals("RiskAutoVary", StringComparison.InvariantCultureIgnoreCase) Then
								Continue For
							Else
								displayName = functionName
								description = RiskFunctions.FunctionDescription(g_Context, functionName, False, False, RiskFunctions.Category.StatisticsAll)
								If functionName.Equals("RiskVary", StringComparison.InvariantCultureIgnoreCase) Then
									functionName = "RiskAutoVary"
								End If
							End If
						Else
							displayName = functionName
							description &= RiskFunctions.FunctionDescription(g_Context, functionName, False, False)
						End If
					End If
					insertString = functionName
					messageIdentifierSuffix = functionName
				End If

				' "Alt" is removed before "AltD": "RiskNormalAlt" becomes "RiskNormal", and
				' "RiskNormalAltD" does not end in "Alt", so it passes the first call unchanged
				' and loses "AltD" on the second.
				insertString = StringUtil.RemoveTrailingString(insertString, "Alt")
				insertString = StringUtil.RemoveTrailingString(insertString, "AltD")

				' From here on, insertString is used only as the command's image path, so these
				' cases show another function's image (or "None") for functions that are mapped
				' elsewhere.
				Select Case insertString
					Case "RiskMakeInput"
						insertString = "None"
						Exit Select
					Case "RiskSimTable"
						insertString = "None"
						Exit Select
					Case "RiskBurr12"
						insertString = "RiskGamma"
						Exit Select
					Case "RiskCauchy"
						insertString = "RiskStudent"
						Exit Select
					Case "RiskDagum"
						insertString = "RiskGamma"
						Exit Select
					Case "RiskFatigueLife"
						insertString = "RiskLogLogistic"
						Exit Select
					Case "RiskFrechet"
						insertString = "RiskGamma"
						Exit Select
					Case "RiskHypSecant"
						insertString = "RiskLogistic"
						Exit Select
					Case "RiskKumaraswamy"
						insertString = "RiskPERT"
						Exit Select
					Case "RiskReciprocal"
						insertString = "RiskExpon"
						Exit Select
				End Select

				' Whole categories are gated by a single license feature; in any other category,
				' only the function names listed below get a note and a license check, and all
				' other entries stay enabled with no note.
				Select Case p_Category
					Case RiskFunctions.Category.DistributionsAll
						description &= g_Context.CommonString(CommonString.LicenseReqdString)
						isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.DT_SimulationModelExploration)
						Exit Select
					Case RiskFunctions.Category.FittingFunctions
						description &= g_Context.CommonString(CommonString.LicenseReqdString)
						isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.DistributionFitting)
						Exit Select
					Case RiskFunctions.Category.StatisticsSixSigma
						description &= g_Context.CommonString(CommonString.LicenseReqdString)
						isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.Rt_CustomDistributionDefinitions)
						Exit Select
					Case RiskFunctions.Category.Reporting
						description &= g_Context.CommonString(CommonString.LicenseReqdString)
						isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.Rt_StatisticalReports_Other)
						Exit Select
					Case Else
						' For predefined distributions, functionName is the display name, so these
						' cases match only ordinary functions.
						Select Case functionName.ToLowerInvariant()
							Case "risksplice"
								description &= g_Context.CommonString(CommonString.LicenseReqdString)
								isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.Rt_MVD_Montecarlo_ScenarioAnalysis)
								Exit Select
							Case "riskcompound"
								description &= g_Context.CommonString(CommonString.LicenseReqdString)
								isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.Rt_CompoundDistributions)
								Exit Select
							Case "riskoutputsixsigma"
								description &= g_Context.CommonString(CommonString.LicenseReqdString)
								isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.Rt_CustomDistributionDefinitions)
								Exit Select
							Case "risksimtable"
								description &= g_Context.CommonString(CommonString.LicenseReqdString)
								isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.DT_ScenarioAnalysis)
								Exit Select
							Case "riskcurrentsim"
								description &= g_Context.CommonString(CommonString.LicenseReqdString)
								isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.DT_ScenarioAnalysis)
								Exit Select
							Case "riskfit"
								description &= g_Context.CommonString(CommonString.LicenseReqdString)
								isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.DistributionFitting)
								Exit Select
							Case "riskcopula"
								description &= g_Context.CommonString(CommonString.LicenseReqdString)
								isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.Cc_OtherCopulas)
								Exit Select
							Case "risksixsigma"
								description &= g_Context.CommonString(CommonString.LicenseReqdString)
								isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.Rt_CustomDistributionDefinitions)
								Exit Select
							Case "risksrapercentcomplete"
								description &= g_Context.CommonString(CommonString.LicenseReqdString)
								isEnabled = g_Context.PackFeatureIsLicensed(PackFeature.XLprojectIsLicensed)
								Exit Select
						End Select
						Exit Select
				End Select

				' The uppercased insertion string becomes the image path, while the identifier
				' combines the fixed prefix with the suffix chosen above.
				p_SubMenu.AddCommand(Nothing, "RiskCommand_InsertFunction_" & messageIdentifierSuffix, displayName, description, False, isEnabled, True, False, "", Nothing).ImagePath = UCase(insertString)
			Catch ex As Exception
			End Try
		Next functionName
		' The result is always True, whatever entries were skipped.
		Return True
	End Function
End Class
