' Builds default distribution formula text for Excel cells, either as a fixed sample for a
' distribution type or as a formula centred on a given number or date. A function name is first
' resolved to a distribution type and a parameterization mode. A US-syntax template is then chosen
' and its tokens are filled from the value. When an alternate parameterization is requested, the
' text is loaded into native distribution handles and rebuilt in the user's default alternate
' form. Date formulas also have the arguments classed as dates swapped for Excel date functions
' and are flagged with RiskIsDate. Optional static values go inside the outer call, and local
' formula syntax is applied last, so every earlier step works on US-format text.
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil

''' <summary>
''' Holds only shared functions and one private structure, and keeps no state between calls.
''' </summary>
Public Class RiskDistributionDefaults

   ''' <summary>
   ''' Returns string for simple numeric/date distribution Excel formula string
   ''' </summary>
   ''' <param name="p_Context">Current Risk context</param>
   ''' <param name="p_DistFunctionName">Function parameters for distribution</param>
   ''' <param name="p_LocalFormat">Use local Excel formatting</param>
   ''' <param name="p_DateFormat"> Is date distribution?</param>
   Public Overloads Shared Function DefaultSimple(p_Context As RiskContext, p_DistFunctionName As String,
                                                  p_LocalFormat As Boolean, p_DateFormat As Boolean) As String
       ' A date request is centred on today's date in the program culture and a numeric one on
       ' zero; neither passes a static value.
       If p_DateFormat Then
           Return ReplacementForDate(p_Context, p_DistFunctionName, DateTimeFunction.TodayInProgramCulture, p_LocalFormat)
       Else
           Return ReplacementForNumber(p_Context, p_DistFunctionName, 0, p_LocalFormat)
       End If

   End Function

   ''' <summary>
   ''' Returns a fixed sample formula for a distribution type that does not depend on any cell
   ''' value; each sample is written in US syntax and is translated only at the end if p_LocalFormat
   ''' is set.
   ''' </summary>
   Public Overloads Shared Function DefaultNumeric(p_Context As RiskContext, p_DistributionType As DistributionType,
                                                   p_LocalFormat As Boolean) As String

       Dim strResult As String

       Select Case p_DistributionType
           Case DistributionType.Beta : strResult = "RiskBeta(2,2)"
           Case DistributionType.BetaGeneral : strResult = "RiskBetaGeneral(2,2,0,1)"
           Case DistributionType.BetaSubj : strResult = "RiskBetaSubj(0,3,4,10)"
           Case DistributionType.Binomial : strResult = "RiskBinomial(5,.5)"
           Case DistributionType.Burr12 : strResult = "RiskBurr12(0,1,2,2)"
           Case DistributionType.Cauchy : strResult = "RiskCauchy(0,1)"
           Case DistributionType.Compound : strResult = "RiskCompound(RiskGeomet(.5),RiskLognorm(1,1))"
           Case DistributionType.ChiSq : strResult = "RiskChiSq(5)"
           Case DistributionType.Cumul : strResult = "RiskCumul(0,5,{1;2;3;4},{.2;.4;.7;.8})"
           Case DistributionType.CumulD : strResult = "RiskCumulD(0,5,{1;2;3;4},{.8;.7;.4;.2})"
           Case DistributionType.Dagum : strResult = "RiskDagum(0,1,2,2)"
           Case DistributionType.Discrete : strResult = "RiskDiscrete({1;2;3;4},{2;1;2;1})"
           Case DistributionType.DUniform : strResult = "RiskDUniform({1;2;3;4})"
           Case DistributionType.Erf : strResult = "RiskErf(1)"
           Case DistributionType.Erlang : strResult = "RiskErlang(2,1)"
           Case DistributionType.Expon : strResult = "RiskExpon(1)"
           Case DistributionType.ExtValue : strResult = "RiskExtValue(1,1)"
           Case DistributionType.FatigueLife : strResult = "RiskFatigueLife(0,1,2)"
           Case DistributionType.Frechet : strResult = "RiskFrechet(0,1,2)"
           Case DistributionType.Gamma : strResult = "RiskGamma(2,1)"
           Case DistributionType.General : strResult = "RiskGeneral(0,5,{1;2;3;4},{2;1;2;1})"
           Case DistributionType.Geomet : strResult = "RiskGeomet(.5)"
           Case DistributionType.Histogram : strResult = "RiskHistogrm(0,5,{1;2;3;4})"
           Case DistributionType.Hypergeo : strResult = "RiskHypergeo(3,3,6)"
           Case DistributionType.HypSecant : strResult = "RiskHypSecant(0,1)"
           Case DistributionType.IntUniform : strResult = "RiskIntUniform(1,8)"
           Case DistributionType.InvGauss : strResult = "RiskInvGauss(1,1)"
           Case DistributionType.JohnsonSB : strResult = "RiskJohnsonSB(1,1,0,1)"
           Case DistributionType.JohnsonSU : strResult = "RiskJohnsonSU(1,1,0,3)"
           Case DistributionType.JohnsonMoments : strResult = "RiskJohnsonMoments(0,1,0,3)"
           Case DistributionType.Kumaraswamy : strResult = "RiskKumaraswamy(2,2,0,1)"
           Case DistributionType.Logistic : strResult = "RiskLogistic(0,1)"
           Case DistributionType.Loglogistic : strResult = "RiskLoglogistic(0,5,5)"
           Case DistributionType.Lognorm : strResult = "RiskLognorm(1,1)"
           Case DistributionType.Lognorm2 : strResult = "RiskLognorm2(0,1)"
           Case DistributionType.Negbin : strResult = "RiskNegBin(1,.5)"
           Case DistributionType.Normal : strResult = "RiskNormal(0,1)"
           Case DistributionType.Pareto : strResult = "RiskPareto(2,1)"
           Case DistributionType.Pareto2 : strResult = "RiskPareto2(3,3)"
           Case DistributionType.Pearson5 : strResult = "RiskPearson5(3,3)"
           Case DistributionType.Pearson6 : strResult = "RiskPearson6(2,5,1)"
           Case DistributionType.PERT : strResult = "RiskPert(0,4,10)"
           Case DistributionType.Poisson : strResult = "RiskPoisson(1)"
           Case DistributionType.Rayleigh : strResult = "RiskRayleigh(1)"
           Case DistributionType.Reciprocal : strResult = "RiskReciprocal(1,2)"
           Case DistributionType.Resample : strResult = "RiskResample(1,{1,2,3,4,5})"
           Case DistributionType.Splice : strResult = "RiskSplice(RiskNormal(0,1),RiskNormal(1,2),1)"
           Case DistributionType.Student : strResult = "RiskStudent(6)"
           Case DistributionType.Triang : strResult = "RiskTriang(-2,0,3)"
           Case DistributionType.Trigen : strResult = "RiskTrigen(0,1,4,10,90)"
           Case DistributionType.Uniform : strResult = "RiskUniform(-1,1)"
           Case DistributionType.Weibull : strResult = "RiskWeibull(2,1)"
           Case DistributionType.Vary : strResult = "RiskVary(10,-10,10,0,5,""Uniform"")"
           Case DistributionType.Bernoulli : strResult = "RiskBernoulli(.5)"
           Case DistributionType.DoubleTriang : strResult = "RiskDoubleTriang(-2,0,3,.4)"
           Case DistributionType.ExtValueMin : strResult = "RiskExtValueMin(1,1)"
           Case DistributionType.F : strResult = "RiskF(3,3)"
           Case DistributionType.Laplace : strResult = "RiskLaplace(0,1)"
           Case DistributionType.Levy : strResult = "RiskLevy(0,1)"
           Case DistributionType.MakeInput : strResult = "RiskMakeInput(RiskNormal(0,1)*35)"

           ' Any type without a sample here, DistributionType.None included, is rejected with
           ' ArgumentOutOfRangeException instead of getting an empty formula.
           Case Else : Throw New ArgumentOutOfRangeException("DistributionType")
       End Select

       ' Translation runs after the text is complete, so that all the sample strings can stay in
       ' US form.
       If p_LocalFormat Then
           strResult = p_Context.ExcelLocalization.TranslateFormula(strResult, XLUtil.TranslateFormulaMode.USToLocal)
       End If

       Return strResult

   End Function

   ''' <summary>
   ''' Builds a formula for the named distribution centred on p_NumberToReplace, so the value
   ''' already in a cell stays near the middle of the new distribution. It throws ArgumentException
   ''' for unknown names, or for alternate parameters on a type that does not allow them.
   ''' p_StaticValue, when given and not NaN, is added as a RiskStatic argument.
   ''' </summary>
   Public Shared Function ReplacementForNumber(p_Context As RiskContext, p_DistFunctionName As String,
                                               p_NumberToReplace As Double, p_LocalFormat As Boolean,
                                               Optional p_StaticValue As Object = Nothing) As String

       Dim altMode As AlternateParameterMode = AlternateParameterMode.NotUsed
       ' PDFGetIDAndParameterization reports through altMode whether the name asks for an
       ' alternate parameterization and which kind; pdfId is the distribution type the name maps
       ' to.
       Dim pdfId As DistributionType = PDFGetIDAndParameterization(p_DistFunctionName, altMode)

       If pdfId = DistributionType.None Then
           Throw New ArgumentException("Unrecognized distribution function.")
       End If
       ' This check runs before any template is chosen, so an unsupported request never reaches
       ' the native conversion below.
       If altMode <> AlternateParameterMode.NotUsed And Not PDFAltParamsAllowed(pdfId) Then
           Throw New ArgumentException("Distibution doesn't support alternate parameters")
       End If

       Dim N As Double = p_NumberToReplace
       ' The spread is a tenth of the value's magnitude, so negative values still get a positive
       ' spread: N=-50 gives 5.
       Dim numSpread As Double = Math.Abs(N) / 10
       ' Zero has no magnitude to scale, so a fixed spread of 10 keeps the scale arguments
       ' positive; N=0 then gives Mn=-10, Mx=10, Mid2=6, Mid4=2 and LogSigma=1.263.
       If numSpread = 0 Then numSpread = 10                        ' N=0 SPREAD=10
       ' LogSigma is used only by the Lognorm2 template, and it is rounded to three decimals
       ' before being written.
       Dim LogSigma As Double = Math.Round(Math.Log(numSpread / (Math.Sqrt(2) * 2)), 3)
       Dim NminusSpread As Double = N - numSpread
       Dim NplusSpread As Double = N + numSpread
       ' Mid2 and Mid4 lie 80% and 60% of the way from Mn to Mx; for N=50 (spread 5) they are 53
       ' and 51, which gives RiskBetaSubj(45,53,51,55).
       Dim Mid2 As Double = 0.2 * NminusSpread + 0.8 * NplusSpread
       Dim Mid4 As Double = 0.4 * NminusSpread + 0.6 * NplusSpread

       Dim repFunc As String = Nothing
       ' Template tokens: %N% is the value, %S% the spread, %Mn% and %Mx% the value minus and plus
       ' the spread, and %NM1% and %NP1% the value minus and plus one. Types with fixed shapes
       ' ignore the value entirely.
       Select Case pdfId
           Case DistributionType.Beta : repFunc = "RiskBeta(2,2)"
           Case DistributionType.BetaGeneral : repFunc = "RiskBetaGeneral(2,2,%Mn%,%Mx%)"
           Case DistributionType.BetaSubj : repFunc = "RiskBetaSubj(%Mn%,%Mid2%,%Mid4%,%Mx%)"
           Case DistributionType.Binomial : repFunc = "RiskBinomial(10,.5)"
           Case DistributionType.ChiSq : repFunc = "RiskChiSq(5)"
           ' Cumul, General and CumulD build their x array inline from N-0.5, N and N+0.5 inside
           ' the bounds N-1 and N+1; for N=50 that is {49.5,50,50.5} between 49 and 51.
           Case DistributionType.Cumul : repFunc = "RiskCumul(%NM1%,%NP1%,{" & StringUtil.DoubleToInvariantText(N - 0.5) & "," & StringUtil.DoubleToInvariantText(N) & "," & StringUtil.DoubleToInvariantText(N + 0.5) & "},{.1,.5,.9})"
           Case DistributionType.Discrete : repFunc = "RiskDiscrete({%NM1%,%N%,%NP1%},{.3,.4,.3})"
           Case DistributionType.DUniform : repFunc = "RiskDUniform({%NM1%,%N%,%NP1%})"
           Case DistributionType.Erf : repFunc = "RiskErf(1)"
           ' RiskShift(%N%) moves these distributions by the value; the shift is removed again
           ' further down when N is written as 0.
           Case DistributionType.Erlang : repFunc = "RiskErlang(2,%S%,RiskShift(%N%))"
           Case DistributionType.Expon : repFunc = "RiskExpon(%S%,RiskShift(%N%))"
           Case DistributionType.ExtValue : repFunc = "RiskExtValue(%N%,%S%)"
           Case DistributionType.Gamma : repFunc = "RiskGamma(2,%S%,RiskShift(%N%))"
           Case DistributionType.General : repFunc = "RiskGeneral(%NM1%,%NP1%,{" & StringUtil.DoubleToInvariantText(N - 0.5) & "," & StringUtil.DoubleToInvariantText(N) & "," & StringUtil.DoubleToInvariantText(N + 0.5) & "},{2,3,2})"
           Case DistributionType.Geomet : repFunc = "RiskGeomet(.5)"
           Case DistributionType.Histogram : repFunc = "RiskHistogrm(%NM1%,%NP1%,{.1,.2,.4,.2,.1})"
           Case DistributionType.Hypergeo : repFunc = "RiskHypergeo(10,20,30)"
           Case DistributionType.IntUniform : repFunc = "RiskIntUniform(0,10)"
           Case DistributionType.InvGauss : repFunc = "RiskInvGauss(%S%,%S%,RiskShift(%N%))"
           Case DistributionType.JohnsonSB : repFunc = "RiskJohnsonSB(2,2,%Mn%,%Mx%)"
           Case DistributionType.JohnsonSU : repFunc = "RiskJohnsonSU(-2,2,%N%,%S%)"
           Case DistributionType.JohnsonMoments : repFunc = "RiskJohnsonMoments(%N%,%S%,1,4)"
           Case DistributionType.Logistic : repFunc = "RiskLogistic(%N%,%S%)"
           Case DistributionType.Loglogistic : repFunc = "RiskLogLogistic(%N%,%S%,3)"
           Case DistributionType.Lognorm : repFunc = "RiskLognorm(%S%,%S%,RiskShift(%N%))"
           Case DistributionType.Lognorm2 : repFunc = "RiskLognorm2(%LS%,1,RiskShift(%N%))"
           Case DistributionType.Negbin : repFunc = "RiskNegbin(5,.5)"
           Case DistributionType.Normal : repFunc = "RiskNormal(%N%,%S%)"
           Case DistributionType.Pareto : repFunc = "RiskPareto(10,1)"
           Case DistributionType.Pareto2 : repFunc = "RiskPareto2(1,10)"
           Case DistributionType.Pearson5 : repFunc = "RiskPearson5(3,%S%,RiskShift(%N%))"
           Case DistributionType.Pearson6 : repFunc = "RiskPearson6(2,5,%S%,RiskShift(%N%))"
           Case DistributionType.PERT : repFunc = "RiskPert(%Mn%,%N%,%Mx%)"
           Case DistributionType.Poisson : repFunc = "RiskPoisson(1)"
           Case DistributionType.Rayleigh : repFunc = "RiskRayleigh(%S%,RiskShift(%N%))"
           Case DistributionType.Student : repFunc = "RiskStudent(6)"
           Case DistributionType.Triang : repFunc = "RiskTriang(%Mn%,%N%,%Mx%)"
           Case DistributionType.Trigen : repFunc = "RiskTrigen(%Mn%,%N%,%Mx%,10,90)"
           Case DistributionType.Uniform : repFunc = "RiskUniform(%Mn%,%Mx%)"
           Case DistributionType.Weibull : repFunc = "RiskWeibull(2,%S%,RiskShift(%N%))"
           ' For a zero value under the RelativeDifference range type, a fourth argument of 1 is
           ' written; otherwise only the value and the -10 to 10 range are given.
           Case DistributionType.Vary : If p_NumberToReplace = 0 And p_Context.WhatIfAnalysisSettings.RangeType = RiskVaryRangeType.RelativeDifference Then repFunc = "RiskVary(%N%,-10,10,1)" Else repFunc = "RiskVary(%N%,-10,10)"
           Case DistributionType.CumulD : repFunc = "RiskCumulD(%NM1%,%NP1%,{" & StringUtil.DoubleToInvariantText(N - 0.5) & "," & StringUtil.DoubleToInvariantText(N) & "," & StringUtil.DoubleToInvariantText(N + 0.5) & "},{.9,.5,.1})"
           Case DistributionType.Compound : repFunc = "RiskCompound(RiskPoisson(10),RiskLognorm(1000,100))"
           Case DistributionType.Splice : repFunc = "RiskSplice(RiskNormal(0,1),RiskNormal(1,2),1)"
           Case DistributionType.Resample : repFunc = "RiskResample(1,{1,2,3,4,5})"
           Case DistributionType.F : repFunc = "RiskF(3,3)"
           Case DistributionType.Bernoulli : repFunc = "RiskBernoulli(.5)"
           Case DistributionType.DoubleTriang : repFunc = "RiskDoubleTriang(%Mn%,%N%,%Mx%,.4)"
           Case DistributionType.ExtValueMin : repFunc = "RiskExtValueMin(%N%,%S%)"
           Case DistributionType.Laplace : repFunc = "RiskLaplace(%N%,%S%)"
           Case DistributionType.Levy : repFunc = "RiskLevy(%N%,1)"
           Case DistributionType.HypSecant : repFunc = "RiskHypSecant(%N%,%S%)"
           Case DistributionType.Dagum : repFunc = "RiskDagum(%N%, 1, 2, 2)"
           Case DistributionType.Burr12 : repFunc = "RiskBurr12(%N%, 1, 2, 2)"
           Case DistributionType.Kumaraswamy : repFunc = "RiskKumaraswamy(2,2,%Mn%,%Mx%)"
           Case DistributionType.Cauchy : repFunc = "RiskCauchy(%N%,%S%)"
           Case DistributionType.FatigueLife : repFunc = "RiskFatigueLife(%N%,%S%,2)"
           Case DistributionType.Frechet : repFunc = "RiskFrechet(%N%,%S%,2)"
           Case DistributionType.Reciprocal : repFunc = "RiskReciprocal(1,2)"
           Case DistributionType.MakeInput : repFunc = "RiskMakeInput(RiskNormal(%N%,%S%)*20)"
           ' Types with no template here throw, even if they passed the name checks above.
           Case Else : Throw New ArgumentException("Unrecognized Distribution Function Name")
       End Select

       Dim funcToInsert As String = repFunc
       ' No token's text contains another token, so the order of these replacements does not
       ' change the result. Numbers are written as invariant text because the formula is still in
       ' US syntax.
       funcToInsert = Replace(funcToInsert, "%N%", StringUtil.DoubleToInvariantText(N))
       funcToInsert = Replace(funcToInsert, "%S%", StringUtil.DoubleToInvariantText(numSpread))
       funcToInsert = Replace(funcToInsert, "%LS%", StringUtil.DoubleToInvariantText(LogSigma))
       funcToInsert = Replace(funcToInsert, "%Mn%", StringUtil.DoubleToInvariantText(NminusSpread))
       funcToInsert = Replace(funcToInsert, "%Mx%", StringUtil.DoubleToInvariantText(NplusSpread))
       funcToInsert = Replace(funcToInsert, "%Mid2%", StringUtil.DoubleToInvariantText(Mid2))
       funcToInsert = Replace(funcToInsert, "%Mid4%", StringUtil.DoubleToInvariantText(Mid4))
       funcToInsert = Replace(funcToInsert, "%NP1%", StringUtil.DoubleToInvariantText(N + 1))
       funcToInsert = Replace(funcToInsert, "%NM1%", StringUtil.DoubleToInvariantText(N - 1))
       ' Drops a zero shift, so a value of 0 gives RiskExpon(10) instead of
       ' RiskExpon(10,RiskShift(0)); this only matches when N is written exactly as 0.
       funcToInsert = Replace(funcToInsert, ",RiskShift(0)", "")

       ' The centred formula is first built in standard form and then converted, so the alternate
       ' form is derived from the same distribution.
       If altMode <> AlternateParameterMode.NotUsed Then
           ' The user's default alternate parameterization for this type serves as the template;
           ' if there is none, the request cannot be met and fails with a general Exception.
           Dim userAltParamsStr As String = RiskFunctions.UserDefaultAltParameterization(p_Context, pdfId, False)
           If userAltParamsStr Is Nothing Then
               Throw New Exception("Could not determine default parameterization.")
           End If
           ' This is true when a descending-percentile request meets a template containing ALTD(,
           ' or an ascending request meets one containing ALT(, compared in upper case. The
           ' converter then switches the mode and turns each percentile p into 1-p.
           Dim reversePercentileSense As Boolean = ((altMode = AlternateParameterMode.CumDesPercentiles And userAltParamsStr.ToUpper().Contains("ALTD(")) OrElse
                                                    (altMode = AlternateParameterMode.CumAscPercentiles And userAltParamsStr.ToUpper().Contains("ALT(")))
           funcToInsert = ConvertDistributionToAlternateParameterization(funcToInsert, userAltParamsStr, reversePercentileSense)
       End If

       ' p_StaticValue may be a number or text; a numeric NaN adds nothing, while text is inserted
       ' as given.
       If p_StaticValue IsNot Nothing Then
           Dim staticValueStr As String = Nothing
           ' IsNumeric also accepts numeric strings, which are then converted to Double and
           ' written as invariant text.
           If IsNumeric(p_StaticValue) Then
               Dim staticValue As Double = p_StaticValue
               If Not Double.IsNaN(staticValue) Then staticValueStr = StringUtil.DoubleToInvariantText(staticValue)
           Else
               staticValueStr = p_StaticValue
           End If
           If staticValueStr IsNot Nothing Then
               ' The closing parenthesis of the outer call is taken off so RiskStatic lands inside
               ' it: RiskNormal(50,5) with a static value of 50 becomes
               ' RiskNormal(50,5,RiskStatic(50)).
               funcToInsert = StringUtil.RemoveTrailingString(funcToInsert, ")")
               funcToInsert += ",RiskStatic(" & staticValueStr & "))"
           End If
       End If

       ' Localization comes last, so every earlier string operation sees US syntax.
       If p_LocalFormat Then funcToInsert = p_Context.ExcelLocalization.TranslateFormula(funcToInsert, XLUtil.TranslateFormulaMode.USToLocal)

       Return funcToInsert

   End Function

   ''' <summary>
   ''' Records one date-valued argument found in a parsed distribution. Position is its argument
   ''' slot, or -1 for the shift factor, and Value is the number read before placeholders overwrite
   ''' it.
   ''' </summary>
   Private Structure DateArgumentInfo
       Public Property Position As Integer
       Public Property Value As Double
   End Structure

   ''' <summary>
   ''' Rewrites a standard-form formula into the parameterization described by
   ''' p_AlternateParameterization. It loads both into native distribution handles, fills each used
   ''' slot of the alternate one from the original, and reads back the formula text. Both handles
   ''' are released in Finally, even if parsing throws.
   ''' </summary>
   Private Shared Function ConvertDistributionToAlternateParameterization(p_OriginalDistribution As String, p_AlternateParameterization As String, p_ReversePercentileSense As Boolean) As String
       Dim alternateFunc As String
       Dim origDist As IntPtr
       Dim altDist As IntPtr
       Try
           origDist = DistNew()                          'create distribution from original value
           DistSetRiskFunction(origDist, p_OriginalDistribution, False)
           altDist = DistNew()
           ' The template may contain x as an argument; it is turned into 0 so the template
           ' parses, and the slots are then filled from the original below.
           p_AlternateParameterization = Replace(p_AlternateParameterization, ",x", ",0")
           DistSetRiskFunction(altDist, p_AlternateParameterization, False)
           ' This is read from the parsed template, not taken from p_ReversePercentileSense: in
           ' ascending-percentile mode, each percentile p is evaluated at 1-p of the original.
           Dim reversePercentileSense As Boolean = DistGetAltParamsMode(altDist) = AlternateParameterMode.CumAscPercentiles
           ' Ten slots are scanned, and slots reported as Unused are skipped.
           For i As Integer = 0 To 9
               Dim origParamType As Galvator.DT.Core.FitLib.AlternateParameterType
               Dim origParamUsingX As Double
               Dim origParamPercentile As Double
               DistGetAltParam(altDist, i, origParamType, origParamUsingX, origParamPercentile)
               Select Case origParamType
                   Case Galvator.DT.Core.FitLib.AlternateParameterType.Unused : Continue For
                   ' A location slot takes the x value that the original returns for probability
                   ' 0.
                   Case Galvator.DT.Core.FitLib.AlternateParameterType.Location : DistSetAltParam(altDist, i, Galvator.DT.Core.FitLib.AlternateParameterType.Location, DistPToX(origDist, 0, True), 1.01E+300)
                   Case Galvator.DT.Core.FitLib.AlternateParameterType.Percentile
                       If reversePercentileSense Then
                           origParamUsingX = DistPToX(origDist, 1.0 - origParamPercentile, True)  'if needed, flip the sense of percentile
                       Else
                           ' A percentile slot keeps the template's percentile and takes its x
                           ' from the original, so a percentile of .1 gets the original's x at .1,
                           ' or at .9 when flipped.
                           origParamUsingX = DistPToX(origDist, origParamPercentile, True)
                       End If
                       DistSetAltParam(altDist, i, Galvator.DT.Core.FitLib.AlternateParameterType.Percentile, origParamUsingX, origParamPercentile)
                   ' Any other non-negative slot type is used as an argument index, and the
                   ' original's value at that index is copied over.
                   Case Is >= 0
                       DistSetAltParam(altDist, i, origParamType, DistGetArg(origDist, origParamType), 1.01E+300)
               End Select
           Next
           ' When the caller asked for the opposite sense, the mode is switched and each
           ' percentile p becomes 1-p with its x kept: an x stored at .1 is then labelled .9 in
           ' the other mode.
           If p_ReversePercentileSense Then
               DistSetAltParamsMode(altDist, If(reversePercentileSense, AlternateParameterMode.CumDesPercentiles, AlternateParameterMode.CumAscPercentiles))

               For i As Integer = 0 To 9
                   Dim tempType As Galvator.DT.Core.FitLib.AlternateParameterType
                   Dim tempX As Double
                   Dim tempPercentile As Double
                   DistGetAltParam(altDist, i, tempType, tempX, tempPercentile)
                   If tempType = Galvator.DT.Core.FitLib.AlternateParameterType.Percentile Then
                       DistSetAltParam(altDist, i, Galvator.DT.Core.FitLib.AlternateParameterType.Percentile, tempX, 1.0 - tempPercentile)
                   End If
               Next

           End If
           ' The text is read back while both handles are still alive.
           alternateFunc = DistGetRiskFunction(altDist)
       Finally
           If origDist <> IntPtr.Zero Then DistFree(origDist) : origDist = IntPtr.Zero
           If altDist <> IntPtr.Zero Then DistFree(altDist) : altDist = IntPtr.Zero
       End Try

       Return alternateFunc

   End Function


   ''' <summary>
   ''' Replaces each argument classed as a date, and any nonzero shift, with an Excel date function
   ''' call. Those arguments are set to distinct numeric markers, the native library renders the
   ''' formula, and the markers' text is then replaced. The handle is freed in Finally.
   ''' </summary>
   Private Shared Function ConvertUSDefaultDistributionFunctionToUseDateFunctions(p_SourceFunction As String) As String
       Dim dist As IntPtr = DistNew()
       Try
           DistSetRiskFunction(dist, p_SourceFunction, False)
           Dim id As DistributionType = DistGetID(dist)
           ' With alternate parameters, the slot types decide which values are dates, not the core
           ' argument positions.
           Dim hasAlternate As Boolean = DistGetAltParamsMode(dist) <> AlternateParameterMode.NotUsed

           'Enumerate all the argument values that represent dates.
           Dim dateArgs As New List(Of DateArgumentInfo)
           Dim totalCoreArgs As Integer = PDFGetArgCount(id)
           ' Alternate forms that use an extra location parameter have one more slot than the core
           ' argument count.
           Dim additionalArgs As Integer = If(hasAlternate, If(PDFAltParamsUseAdditionalLocationParameter(id), 1, 0), 0)
           For argIndex As Integer = 0 To totalCoreArgs + additionalArgs - 1
               Dim isDateArg As Boolean = False
               If hasAlternate Then
                   Dim paramType As Galvator.DT.Core.FitLib.AlternateParameterType
                   Dim x As Double
                   Dim p As Double
                   DistGetAltParam(dist, argIndex, paramType, x, p)
                   Select Case paramType
                       ' Location and percentile slots hold x values, so they are always treated
                       ' as dates; other positive slot types are dates when their core argument
                       ' is.
                       Case Galvator.DT.Core.FitLib.AlternateParameterType.Location : isDateArg = True
                       Case Galvator.DT.Core.FitLib.AlternateParameterType.Percentile : isDateArg = True
                       Case Is > 0 : isDateArg = PDFGetArgDateUsage(id, paramType) = ArgumentDateUsage.DateValue
                       Case Else : isDateArg = False
                   End Select
               Else
                   isDateArg = PDFGetArgDateUsage(id, argIndex) = ArgumentDateUsage.DateValue
               End If

               If isDateArg Then
                   Dim argInfo As New DateArgumentInfo
                   With argInfo
                       .Position = argIndex
                       ' Values are captured here, before the markers below overwrite the
                       ' arguments.
                       .Value = TranslateFromFitLibDouble(DistGetArg(dist, argIndex))
                   End With
                   dateArgs.Add(argInfo)
               End If
           Next

           'Also enumerate the shift value because a shift of dates is still a date
           Dim shift As Double = DistGetShiftFactor(dist)
           ' Only a nonzero shift is recorded, with Position -1 to tell it apart from the argument
           ' slots.
           If shift <> 0.0 Then
               Dim argInfo As New DateArgumentInfo
               With argInfo
                   .Position = -1
                   .Value = shift
               End With
               dateArgs.Add(argInfo)
           End If

           For sourceIndex As Integer = 0 To dateArgs.Count - 1
               Dim argInfo As DateArgumentInfo = dateArgs(sourceIndex)
               If argInfo.Position >= 0 Then
                   ' Each date gets its own marker, -98765400 plus its list index, so each
                   ' marker's rendered text maps back to exactly one entry.
                   DistSetArg(dist, argInfo.Position, -98765400 + sourceIndex)
               ElseIf argInfo.Position = -1 Then
                   DistSetShiftFactor(dist, -98765400 + sourceIndex)
               End If
           Next

           'Get the distribution in its default form
           Dim defaultFunc As String = DistGetRiskFunction(dist)

           'Replace all placeholder args with their Excel DateTime function
           For sourceIndex As Integer = 0 To dateArgs.Count - 1
               Dim argInfo As DateArgumentInfo = dateArgs(sourceIndex)
               ' The marker number is converted to text implicitly for the search, and each
               ' occurrence is replaced by a US date function built from the stored value.
               defaultFunc = defaultFunc.Replace(-98765400 + sourceIndex, DateTimeFunction.USFunctionFromDate(DateTime.FromOADate(argInfo.Value)))
           Next

           Return defaultFunc
       Finally
           ' dist is released on every path, a parse failure included.
           DistFree(dist)
       End Try

   End Function


   ''' <summary>
   ''' Builds a date-valued formula for the named distribution, centred on p_DateToReplace, with the
   ''' same name checks as ReplacementForNumber. The template is filled from the date's serial
   ''' value, optionally converted to the user's alternate parameterization, rewritten to use date
   ''' functions and flagged with RiskIsDate(TRUE). A static date, if given, is added last.
   ''' </summary>
   Public Shared Function ReplacementForDate(p_Context As RiskContext, p_DistFunctionName As String,
                                             p_DateToReplace As Date, p_LocalFormat As Boolean,
                                             Optional p_StaticValue As Date? = Nothing) As String
       Dim altMode As AlternateParameterMode = AlternateParameterMode.NotUsed
       Dim pdfId As DistributionType = PDFGetIDAndParameterization(p_DistFunctionName, altMode)

       If pdfId = DistributionType.None Then
           Throw New ArgumentException("Unrecognized distribution function.")
       End If

       If altMode <> AlternateParameterMode.NotUsed And Not PDFAltParamsAllowed(pdfId) Then
           Throw New ArgumentException("Distibution doesn't support alternate parameters")
       End If

       Dim datePlaceholder As String
       ' Tokens: _DV_ is the exact serial value including the time and _DVRD_ its whole day.
       ' _DVMnRD_ is n days earlier rounded down and _DVPnRU_ is n days later rounded up. XARRAY
       ' stands for a three-point date array.
       Select Case pdfId
           Case DistributionType.Beta : datePlaceholder = "RiskBeta(2,2,RiskShift(_DV_))"
           Case DistributionType.ChiSq : datePlaceholder = "RiskChiSq(5,RiskShift(_DV_))"
           Case DistributionType.BetaGeneral : datePlaceholder = "RiskBetaGeneral(2,2,_DVM3RD_,_DVP3RU_)"
           Case DistributionType.BetaSubj : datePlaceholder = "RiskBetaSubj(_DVM3RD_,_DVP2RU_,_DVP1RU_,_DVP3RU_)"
           ' Binomial, Hypergeo, NegBin and Poisson are shifted by the whole day _DVRD_ instead of
           ' the exact serial value.
           Case DistributionType.Binomial : datePlaceholder = "RiskBinomial(5,.5,RiskShift(_DVRD_))"
           Case DistributionType.Compound : datePlaceholder = "RiskCompound(RiskGeomet(0.5), RiskLognorm(1, 1), RiskShift(_DV_))"
           Case DistributionType.Cumul : datePlaceholder = "RiskCumul(_DVM4RD_,_DVP4RU_,{XARRAY},{.2,.6,.7})"
           Case DistributionType.CumulD : datePlaceholder = "RiskCumulD(_DVM4RD_,_DVP4RU_,{XARRAY},{.8,.4,.3})"
           Case DistributionType.Discrete : datePlaceholder = "RiskDiscrete({XARRAY},{.2,.5,.3})"
           Case DistributionType.DUniform : datePlaceholder = "RiskDUniform({XARRAY})"
           Case DistributionType.Erf : datePlaceholder = "RiskErf(.5,RiskShift(_DV_))"
           Case DistributionType.Erlang : datePlaceholder = "RiskErlang(2,1,RiskShift(_DV_))"
           Case DistributionType.Expon : datePlaceholder = "RiskExpon(2,RiskShift(_DV_))"
           Case DistributionType.ExtValue : datePlaceholder = "RiskExtValue(_DV_,1)"
           Case DistributionType.Gamma : datePlaceholder = "RiskGamma(2,1,RiskShift(_DV_))"
           Case DistributionType.General : datePlaceholder = "RiskGeneral(_DVM4RD_,_DVP4RU_,{XARRAY},{2,5,3})"
           Case DistributionType.Geomet : datePlaceholder = "RiskGeomet(.5,RiskShift(_DV_))"
           Case DistributionType.Histogram : datePlaceholder = "RiskHistogrm(_DVM3RD_,_DVP3RU_,{1;3;4;5;3;2})"
           Case DistributionType.Hypergeo : datePlaceholder = "RiskHypergeo(5,7,12,RiskShift(_DVRD_))"
           Case DistributionType.IntUniform : datePlaceholder = "RiskIntUniform(_DVM3RD_,_DVP3RU_)"
           Case DistributionType.InvGauss : datePlaceholder = "RiskInvGauss(2,2,RiskShift(_DV_))"
           Case DistributionType.JohnsonMoments : datePlaceholder = "RiskJohnsonMoments(_DV_,2,0,3)"
           Case DistributionType.JohnsonSB : datePlaceholder = "RiskJohnsonSB(1,1,_DVM3RD_,_DVP3RU_)"
           Case DistributionType.JohnsonSU : datePlaceholder = "RiskJohnsonSU(1,1,_DV_,1)"
           Case DistributionType.Logistic : datePlaceholder = "RiskLogistic(_DV_,1)"
           Case DistributionType.Loglogistic : datePlaceholder = "RiskLogLogistic(_DV_,5,5)"
           Case DistributionType.Lognorm : datePlaceholder = "RiskLognorm(2,2,RiskShift(_DV_))"
           Case DistributionType.Lognorm2 : datePlaceholder = "RiskLognorm2(0,1,RiskShift(_DV_))"
           Case DistributionType.Negbin : datePlaceholder = "RiskNegBin(1,.5,RiskShift(_DVRD_))"
           Case DistributionType.Normal : datePlaceholder = "RiskNormal(_DV_,2)"
           Case DistributionType.Pareto : datePlaceholder = "RiskPareto(3,3,RiskShift(_DV_))"
           Case DistributionType.Pareto2 : datePlaceholder = "RiskPareto2(3,3,RiskShift(_DV_))"
           Case DistributionType.Pearson5 : datePlaceholder = "RiskPearson5(3,4,RiskShift(_DV_))"
           Case DistributionType.Pearson6 : datePlaceholder = "RiskPearson6(2,5,3,RiskShift(_DV_))"
           Case DistributionType.PERT : datePlaceholder = "RiskPert(_DVM3RD_,_DV_,_DVP3RU_)"
           Case DistributionType.Poisson : datePlaceholder = "RiskPoisson(2,RiskShift(_DVRD_))"
           Case DistributionType.Rayleigh : datePlaceholder = "RiskRayleigh(2,RiskShift(_DV_))"
           Case DistributionType.Resample : datePlaceholder = "RiskResample(1,{XARRAY})"
           Case DistributionType.Splice : datePlaceholder = "RiskSplice(RiskNormal(_DVM2RD_,1),RiskNormal(_DVP2RU_,2),_DVP1RU_)"
           Case DistributionType.Student : datePlaceholder = "RiskStudent(6,RiskShift(_DV_))"
           Case DistributionType.Triang : datePlaceholder = "RiskTriang(_DVM3RD_,_DV_,_DVP3RU_)"
           Case DistributionType.Trigen : datePlaceholder = "RiskTrigen(_DVM3RD_,_DV_,_DVP3RU_,10,90)"
           Case DistributionType.Uniform : datePlaceholder = "RiskUniform(_DVM3RD_,_DVP3RU_)"
           Case DistributionType.Weibull : datePlaceholder = "RiskWeibull(2,3,RiskShift(_DV_))"
           Case DistributionType.Vary : datePlaceholder = "RiskVary(_DV_,-10,10,1,5,""Uniform"")"
           Case DistributionType.F : datePlaceholder = "RiskF(3,3,RiskShift(_DV_))"
           Case DistributionType.Bernoulli : datePlaceholder = "RiskBernoulli(.5,RiskShift(_DV_))"
           Case DistributionType.DoubleTriang : datePlaceholder = "RiskDoubleTriang(_DVM3RD_,_DV_,_DVP3RU_,.4)"
           Case DistributionType.ExtValueMin : datePlaceholder = "RiskExtValueMin(_DV_,1)"
           Case DistributionType.Laplace : datePlaceholder = "RiskLaplace(_DV_,2)"
           Case DistributionType.Levy : datePlaceholder = "RiskLevy(_DV_,1)"
           Case DistributionType.HypSecant : datePlaceholder = "RiskHypSecant(_DV_,2)"
           Case DistributionType.Dagum : datePlaceholder = "RiskDagum(_DV_,1,2,2)"
           Case DistributionType.Burr12 : datePlaceholder = "RiskBurr12(_DV_,1,2,2)"
           Case DistributionType.Kumaraswamy : datePlaceholder = "RiskKumaraswamy(2,2,_DVM3RD_,_DVP3RU_)"
           Case DistributionType.Cauchy : datePlaceholder = "RiskCauchy(_DV_,2)"
           Case DistributionType.FatigueLife : datePlaceholder = "RiskFatigueLife(_DV_,2,2)"
           Case DistributionType.Frechet : datePlaceholder = "RiskFrechet(_DV_,2,2)"
           Case DistributionType.Reciprocal : datePlaceholder = "RiskReciprocal(1,2,RiskShift(_DV_))"
           Case DistributionType.MakeInput : datePlaceholder = "RiskMakeInput(RiskNormal(_DV_,2))"
           Case Else : Throw New ArgumentException("Unrecognized Distribution Function Name")
       End Select

       Dim datePlaceholderDateValue As Double = p_DateToReplace.ToOADate()
       Dim datePlaceHolderP As Double = datePlaceholderDateValue
       ' Int rounds toward negative infinity, so -Int(-x) is the ceiling: for serial 45000.25,
       ' M3RD is Int(44997.25)=44997 and P3RU is -Int(-45003.25)=45004.
       Dim datePlaceholderDay0 As Double = Int(datePlaceholderDateValue)
       Dim datePlaceholderDayM1RD As Double = Int(datePlaceholderDateValue - 1)
       Dim datePlaceholderDayP1RU As Double = -Int(-(datePlaceholderDateValue + 1))
       Dim datePlaceholderDayM2RD As Double = Int(datePlaceholderDateValue - 2)
       Dim datePlaceholderDayP2RU As Double = -Int(-(datePlaceholderDateValue + 2))
       Dim datePlaceholderDayM3RD As Double = Int(datePlaceholderDateValue - 3)
       Dim datePlaceholderDayP3RU As Double = -Int(-(datePlaceholderDateValue + 3))
       Dim datePlaceholderDayM4RD As Double = Int(datePlaceholderDateValue - 4)
       Dim datePlaceholderDayP4RU As Double = -Int(-(datePlaceholderDateValue + 4))

       Dim dateFunc As String = datePlaceholder
       ' XARRAY has to be expanded first because it introduces other tokens; for serial 45000.25
       ' it becomes 44997,45000,45004.
       dateFunc = Replace(dateFunc, "XARRAY", "_DVM3RD_,_DVRD_,_DVP3RU_")
       ' Only _DV_ keeps its fraction and is written as invariant text; the remaining tokens are
       ' whole numbers written with CStr, and since none contains another token their order does
       ' not matter.
       dateFunc = Replace(dateFunc, "_DV_", StringUtil.DoubleToInvariantText(datePlaceHolderP))
       dateFunc = Replace(dateFunc, "_DVRD_", CStr(datePlaceholderDay0))
       dateFunc = Replace(dateFunc, "_DVM1RD_", CStr(datePlaceholderDayM1RD))
       dateFunc = Replace(dateFunc, "_DVP1RU_", CStr(datePlaceholderDayP1RU))
       dateFunc = Replace(dateFunc, "_DVM2RD_", CStr(datePlaceholderDayM2RD))
       dateFunc = Replace(dateFunc, "_DVP2RU_", CStr(datePlaceholderDayP2RU))
       dateFunc = Replace(dateFunc, "_DVM3RD_", CStr(datePlaceholderDayM3RD))
       dateFunc = Replace(dateFunc, "_DVP3RU_", CStr(datePlaceholderDayP3RU))
       dateFunc = Replace(dateFunc, "_DVM4RD_", CStr(datePlaceholderDayM4RD))
       dateFunc = Replace(dateFunc, "_DVP4RU_", CStr(datePlaceholderDayP4RU))

       ' As with numbers, the alternate conversion runs on the filled numeric formula, before any
       ' date function appears, so the native library parses plain serial values.
       If altMode <> AlternateParameterMode.NotUsed Then
           Dim userAltParamsStr As String = RiskFunctions.UserDefaultAltParameterization(p_Context, pdfId, False)
           If userAltParamsStr Is Nothing Then
               Throw New Exception("Could not determine default parameterization.")
           End If
           Dim reversePercentileSense As Boolean = ((altMode = AlternateParameterMode.CumDesPercentiles And userAltParamsStr.ToUpper().Contains("ALTD(")) OrElse
                                                    (altMode = AlternateParameterMode.CumAscPercentiles And userAltParamsStr.ToUpper().Contains("ALT(")))
           dateFunc = ConvertDistributionToAlternateParameterization(dateFunc, userAltParamsStr, reversePercentileSense)
       End If

       ' This runs after any alternate conversion, so the date functions also replace the x values
       ' computed there for location and percentile slots.
       dateFunc = ConvertUSDefaultDistributionFunctionToUseDateFunctions(dateFunc)
       ' The last character, the outer closing parenthesis, is replaced so the date flag sits
       ' inside the call.
       dateFunc = dateFunc.Substring(0, dateFunc.Length - 1) & ",RiskIsDate(TRUE))"

       If p_StaticValue.HasValue Then
           ' The static date is added the same way, after RiskIsDate, and written as a US date
           ' function.
           dateFunc = dateFunc.Substring(0, dateFunc.Length - 1) & ",RiskStatic(" & DateTimeFunction.USFunctionFromDate(p_StaticValue.Value) & "))"
       End If

       ' Only now is the text moved to local syntax, because the date functions were produced in
       ' US form.
       If p_LocalFormat Then dateFunc = p_Context.ExcelLocalization.TranslateFormula(dateFunc, XLUtil.TranslateFormulaMode.USToLocal)

       Return dateFunc

   End Function

End Class
