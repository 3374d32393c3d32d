' Lists the worksheet function names of each Category and, for a single name, looks up its
' description, domain text, image, help topic, main category and default alternate-percentile
' formula. List builds name arrays from fixed groups or from the context's predefined, favorite
' and recent collections. FunctionIsInCategory and IdentifyFunctionMainCategory search those
' arrays, and FunctionDescription relies on that classification to pick its text source. Names may
' arrive with or without a leading "Risk" and with Alt or AltD suffixes, so each lookup trims them
' before matching resources. The class holds no state between calls; stored user defaults live in
' a registry store chosen by the descending-percentile preference.
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports S = Galvator.DT.Core.ObjectFormulaUtil


''' <summary>
''' Every member is Shared and receives the RiskContext it needs as a parameter, so the class is
''' never instantiated for its behaviour.
''' </summary>
Public Class RiskFunctions

#Region "Enumerations"

  ''' <summary>
  ''' Values are grouped by range: distributions from 1, statistics from 101, other function groups
  ''' from 201 and time series from 301, with None as -1 for "not given" or "not found".
  ''' </summary>
  Public Enum Category

    ''' <summary>
    ''' An invalid value for the Category parameter.
    ''' </summary>
    None = -1

    ''' <summary>
    ''' In List, All collects every fixed group handled in the final branch, including the
    ''' non-editable and non-correlatable lists, but never the predefined, favorite or recent names.
    ''' </summary>
    All = 0

    ''' <summary>
    ''' DistributionsAll is the union of the continuous, discrete, Alt, AltD and special groups in
    ''' List.
    ''' </summary>
    DistributionsAll = 1
    ' Common functions such as Normal, Uniform, Lognormal, etc
    DistributionsCommon = 2
    DistributionsContinuous = 3
    DistributionsDiscrete = 4
    DistributionsAlt = 5
    DistributionsAltD = 6
    DistributionsSpecial = 7
    ''' <summary>
    ''' Covers the continuous, discrete and special groups without any Alt or AltD names.
    ''' </summary>
    DistributionsAllStdParam = 8

    ''' <summary>
    ''' Favorites, recent and predefined names come from the context's collections instead of fixed
    ''' arrays.
    ''' </summary>
    DistributionsFavorites = 9
    DistributionsRecent = 10
    DistributionsPredefined = 11
    DistributionsFavoriteDefaults = 12

    ''' <summary>
    ''' These two groups overlap other groups and serve as membership tests through
    ''' FunctionIsInCategory rather than as browsing categories.
    ''' </summary>
    DistributionsNonEditableInUI = 13
    DistributionsNonCorrelatable = 14
    ''' <summary>
    ''' List has no branch that matches these or the next members up to 58, nor StochasticFitting,
    ''' so it returns an empty array for them.
    ''' </summary>
    StudioDistributions = 15
    GenerateDistributions = 16
    CustomDistributions = 17

    StatisticsAll = 101
    StatisticsTheoretical = 102
    StatisticsSimResult = 103
    ' Six sigma output functions
    StatisticsSixSigma = 104

    OutputFunctions = 201
    FittingFunctions = 202
    ProjectFunctions = 203
    MiscellaneousFunctions = 205
    PropertyFunctions = 206
    WhatIfAnalysisFunctions = 207
    Reporting = 208
    Constant = 209
    HybridSimOutputs = 210
    [Function] = 211

    TimeSeriesAll = 301
    TimeSeriesCommon = 302
    TimeSeriesARMA = 303
    TimeSeriesGBM = 304
    TimeSeriesARCH = 305
    TimeSeriesFavorites = 306
    TimeSeriesFavoritesDefaults = 307
    TimeSeriesRecent = 308
    StochasticFitting = 309
  End Enum

#End Region

#Region "Function Lists"

  ''' <summary>
  ''' Returns the function names for one category, sorted except for recently used lists; fixed
  ''' groups are filtered and de-duplicated by AddFunctionsToList, while context collections are
  ''' copied as given.
  ''' </summary>
  Public Shared Function List(ByVal p_Context As RiskContext, ByVal p_Category As Category) As IEnumerable(Of String)
    Dim functionNames As New List(Of String)

    ' Read once and passed to every AddFunctionsToList call; names added by AddRange below skip
    ' both the experimental filter and the duplicate check.
    Dim experimentalFunctionsEnabled As Boolean = p_Context.ExperimentalFunctionsEnabled

    If p_Category = Category.DistributionsCommon Then

      AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
        {"BetaGeneral", "Binomial", "Cumul", "Discrete", "Expon", "Gamma", "General", "Histogrm",
        "Lognorm", "Normal", "Pert", "Poisson", "Triang", "Trigen", "Uniform", "Vary", "Weibull"})

    ElseIf p_Category = Category.DistributionsFavoriteDefaults Then

      AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
        {"Binomial", "Normal", "Pert", "Triang", "Uniform", "Vary"})

    ElseIf p_Category = Category.TimeSeriesCommon Or p_Category = Category.TimeSeriesFavoritesDefaults Then

      ' TimeSeriesCommon and TimeSeriesFavoritesDefaults yield the same four names.
      AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
        {"AR1", "ARCH1", "GBM", "MA1"})

    ElseIf p_Category = Category.DistributionsPredefined Then

      'get all predefined distribution names
      functionNames.AddRange(p_Context.PredefinedDistributions.AllNames.ToArray)

    ElseIf p_Category = Category.DistributionsFavorites Then

      'get all user favorite distribution function names (will include any user renamed distributions)
      functionNames.AddRange(p_Context.FavoriteDistributions)

    ElseIf p_Category = Category.DistributionsRecent Then

      'get all user recently used distribution function names (will include any user renamed distributions)
      functionNames.AddRange(p_Context.RecentlyUsedDistributions)
    ElseIf p_Category = Category.TimeSeriesRecent Then

      functionNames.AddRange(p_Context.RecentlyUsedTimeSeries)

    ElseIf p_Category = Category.TimeSeriesFavorites Then

      functionNames.AddRange(p_Context.FavoriteTimeSeries)

    ElseIf p_Category = Category.WhatIfAnalysisFunctions Then
      ' "Vary" also appears in the special distribution group, so it belongs to two categories.
      AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
        {"AutoVary", "Vary", "VaryMulti", "VaryTable", "VaryMultiTable"})
    Else
      'add each category to the output category
      If p_Category = Category.All Or p_Category = Category.DistributionsAll Or p_Category = Category.DistributionsContinuous Or p_Category = Category.DistributionsAllStdParam Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"Beta", "BetaGeneral", "BetaSubj", "Burr12", "Cauchy", "ChiSq", "Cumul",
          "CumulD", "Dagum", "DoubleTriang", "Erf", "Erlang", "Expon", "ExtValue",
          "ExtValueMin", "F", "FatigueLife", "Frechet", "Gamma", "General",
          "Histogrm", "HypSecant", "Invgauss", "JohnsonMoments", "JohnsonSB",
          "JohnsonSU", "Kumaraswamy", "Laplace", "Levy", "Logistic", "Loglogistic",
          "Lognorm", "Lognorm2", "Normal", "Pareto", "Pareto2", "Pearson5", "Pearson6",
          "Pert", "Rayleigh", "Reciprocal", "Student", "Triang", "Trigen", "Uniform", "Weibull"})
      End If

      If p_Category = Category.All Or p_Category = Category.DistributionsAll Or p_Category = Category.DistributionsDiscrete Or p_Category = Category.DistributionsAllStdParam Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"Bernoulli", "Binomial", "Discrete", "DUniform", "Geomet", "Hypergeo", "IntUniform", "NegBin", "Poisson", "Resample"})
      End If

      If p_Category = Category.All Or p_Category = Category.DistributionsAll Or p_Category = Category.DistributionsAlt Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"BetaGeneralAlt", "CauchyAlt", "ExponAlt", "ExtValueAlt", "ExtValueMinAlt",
          "FatigueLifeAlt", "FrechetAlt", "GammaAlt", "HypSecantAlt", "InvgaussAlt",
          "LaplaceAlt", "LevyAlt", "LogisticAlt", "LoglogisticAlt", "LognormAlt",
          "NormalAlt", "ParetoAlt", "Pareto2Alt", "Pearson5Alt", "PertAlt", "RayleighAlt",
          "TriangAlt", "UniformAlt", "WeibullAlt"})
      End If

      If p_Category = Category.All Or p_Category = Category.DistributionsAll Or p_Category = Category.DistributionsAltD Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"BetaGeneralAltD", "CauchyAltD", "ExponAltD", "ExtValueAltD", "ExtValueMinAltD",
          "FatigueLifeAltD", "FrechetAltD", "GammaAltD", "HypSecantAltD", "InvgaussAltD",
          "LaplaceAltD", "LevyAltD", "LogisticAltD", "LoglogisticAltD", "LognormAltD",
          "NormalAltD", "ParetoAltD", "Pareto2AltD", "Pearson5AltD", "PertAltD",
          "RayleighAltD", "TriangAltD", "UniformAltD", "WeibullAltD"})
      End If

      If p_Category = Category.All Or p_Category = Category.DistributionsAll Or p_Category = Category.DistributionsSpecial Or p_Category = Category.DistributionsAllStdParam Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"Compound", "Splice", "Vary", "MakeInput"})
      End If

      If p_Category = Category.All Or p_Category = Category.StatisticsAll Or p_Category = Category.StatisticsTheoretical Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"TheoKurtosis", "TheoMax", "TheoMean", "TheoMin", "TheoMode", "TheoPercentile", "TheoPercentileD",
          "TheoPtoX", "TheoQtoX", "TheoRange", "TheoSkewness", "TheoStdDev", "TheoTarget", "TheoTargetD",
          "TheoVariance", "TheoXtoP", "TheoXtoQ", "TheoXToY"})
      End If

      If p_Category = Category.All Or p_Category = Category.StatisticsAll Or p_Category = Category.StatisticsSimResult Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"CIMean", "CoeffOfVariation", "ConvergenceLevel", "Correl", "Data", "DataDA",
          "Kurtosis", "Max", "Mean", "MeanAbsDev", "Min", "Mode", "Percentile",
          "PercentileD", "PtoX", "SemiStdDev", "SemiVariance", "QtoX", "Range",
          "Sensitivity", "SensitivityDA", "SensitivityStatChange",
          "SensitivityStatChangeDA", "Skewness", "StdDev", "StdErrOfMean", "Target",
          "TargetD", "Variance", "XtoP", "XtoQ", "JointProb2Dim", "JointProbMultiDim"})
      End If

      If p_Category = Category.All Or p_Category = Category.StatisticsAll Or p_Category = Category.StatisticsSixSigma Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"Cp", "Cpm", "Cpk", "CpkLower", "CpkUpper", "DPM", "K", "LowerXBound", "PNC",
          "PNCLower", "PNCUpper", "PPMLower", "PPMUpper", "SigmaLevel", "UpperXBound", "YV",
          "ZLower", "ZMin", "ZUpper"})
      End If

      If p_Category = Category.All Or p_Category = Category.OutputFunctions Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"Output", "OutputSixSigma"})
      End If

      If p_Category = Category.All Or p_Category = Category.FittingFunctions Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"FitDistribution", "FitDescription",
                           "FitParameter", "FitParametersDA",
                           "FitStatistic", "FitStatisticsDA"})
      End If

      If p_Category = Category.All Or p_Category = Category.ProjectFunctions Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"ProjectAddDelay", "ProjectAddCost", "ProjectRemoveTask", "ProjectResourceAdd", "ProjectResourceRemove", "ProjectResourceUse"})
      End If

      If p_Category = Category.All Or p_Category = Category.MiscellaneousFunctions Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"CorrectCorrmat", "CorrectCorrmatDA", "CurrentIter", "CurrentSim",
          "DataCorrel", "MakeInput", "ResultsGraph", "SimTable", "SimulationInfo",
          "SimulationInfoDA", "StopRun"})
      End If

      If p_Category = Category.All Or p_Category = Category.PropertyFunctions Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"Category", "Collect", "Convergence", "Copula", "Corrmat", "DepC",
          "Fit", "IndepC", "IsDate", "IsDiscrete", "Lock", "Name", "Seed", "Shift",
          "SixSigma", "SraPercentComplete", "Static", "Truncate", "TruncateP", "Units"})
      End If

      If p_Category = Category.All Or p_Category = Category.TimeSeriesAll Or p_Category = Category.TimeSeriesARMA Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"AR1", "AR2", "ARMA11", "MA1", "MA2"})
      End If

      If p_Category = Category.All Or p_Category = Category.TimeSeriesAll Or p_Category = Category.TimeSeriesGBM Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"BMMR", "BMMRJD", "GBM", "GBMJD"})
      End If

      If p_Category = Category.All Or p_Category = Category.TimeSeriesAll Or p_Category = Category.TimeSeriesARCH Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
          {"APARCH11", "ARCH1", "EGARCH11", "GARCH11"})
      End If

      ' TNormal, TExpon and TLognorm appear in no other group, so they are listed under All but
      ' IdentifyFunctionMainCategory finds no main category for them.
      If p_Category = Category.All Or p_Category = Category.DistributionsNonEditableInUI Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
           {"FitDistribution",
                           "SimTable", "TNormal", "TExpon", "TLognorm",
                           "VaryTable", "VaryMultiTable"})
      End If

      If p_Category = Category.All Or p_Category = Category.DistributionsNonCorrelatable Then
        AddFunctionsToList(functionNames, experimentalFunctionsEnabled,
                              {"MakeInput", "SimTable", "Compound", "Resample",
                             "VaryTable", "VaryMultiTable"})
      End If


    End If

    ' Recently used lists keep the order the context supplies; every other result is sorted with
    ' the default string comparer.
    If p_Category <> Category.DistributionsRecent And p_Category <> Category.TimeSeriesRecent Then
      functionNames.Sort()
    End If
    ' Returns a new array, so callers cannot change the list built here.
    Return functionNames.ToArray
  End Function

  ''' <summary>
  ''' Appends each name unless the experimental filter rejects it or it is already present;
  ''' List.Contains compares case-sensitively, so names differing only in case would both be kept.
  ''' </summary>
  Private Shared Sub AddFunctionsToList(ByVal p_List As List(Of String), ByVal p_ExpFunctionsEnabled As Boolean, ByVal p_FunctionsToAdd As IEnumerable(Of String))

    For Each funcName As String In p_FunctionsToAdd

      If (p_ExpFunctionsEnabled = False) Then

        If FunctionIsExperimental(funcName) = True Then Continue For

      End If

      If p_List.Contains(funcName) = False Then
        p_List.Add(funcName)
      End If

    Next

  End Sub

#End Region

#Region "Other Function Information"

  ''' <summary>
  ''' Returns the description text for a function name, or Nothing when no description is found or
  ''' any step throws.
  ''' </summary>
  Public Shared Function FunctionDescription(ByVal p_Context As RiskContext, ByVal p_FunctionName As String,
                                             ByVal p_HTMLFormattingAllowed As Boolean,
                                             ByVal p_AllowPredefined As Boolean,
                                             Optional ByVal p_Category As Category = Category.None) As String
    Try
      Dim functionDesc As String = Nothing
      ' The predefined check uses the name exactly as passed, before any prefix or suffix is
      ' trimmed.
      If p_AllowPredefined AndAlso p_Context.PredefinedDistributions.ContainsItem(p_FunctionName) Then
        functionDesc = p_Context.PredefinedDistributions(p_FunctionName).Description
      Else
        Dim stringServer As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.RiskUI, "Functions_PDFDescription")

        ' Trims the name to its base form, e.g. "RiskNormalAltD" loses "Risk" to give
        ' "NormalAltD", then loses "AltD" to give "Normal"; the following "Alt" check then finds
        ' nothing to remove.
        p_FunctionName = StringUtil.RemoveLeadingString(p_FunctionName, "Risk")
        p_FunctionName = StringUtil.RemoveTrailingString(p_FunctionName, "AltD")
        p_FunctionName = StringUtil.RemoveTrailingString(p_FunctionName, "Alt")

        ' Predefined names were handled above, so the category lookup is asked not to consider
        ' them.
        Dim mainCategory As Category = If(p_Category = Category.None,
                                          IdentifyFunctionMainCategory(p_Context, p_FunctionName, False),
                                          p_Category)

        Select Case mainCategory
          Case Category.DistributionsAll
            'get the description - this won't work for predefined distributions which have been renamed to something other than
            'one of the standard PDF names - but handling of that is accounted for earlier in the method
            If FitLib.PDFGetID(p_FunctionName) = FitLib.DistributionType.None Then
              ' Names in the distribution groups that PDFGetID does not recognise give Nothing
              ' instead of a resource lookup.
              Return Nothing
            End If
            functionDesc = stringServer.ResourceString(p_FunctionName)
            'if the above was null then it means the XML resource files are missing, we'll try to fallback the english descriptions
            If functionDesc Is Nothing Then
              functionDesc = PdfLib.pdfGetDistributionArgDescription(p_Context.Language, p_FunctionName, -1)
            End If

          Case Category.TimeSeriesAll

            functionDesc = stringServer.ResourceString(p_FunctionName)
            'if the above was null then it means the XML resource files are missing, we'll try to fallback the english descriptions
            If functionDesc Is Nothing Then
              functionDesc = PdfLib.pdfGetDistributionArgDescription(p_Context.Language, p_FunctionName, -1)
            End If

          Case Else
            ' Statistics, output, fitting and other non-distribution categories take their text
            ' straight from PdfLib with an argument index of -1.
            functionDesc = PdfLib.pdfGetDistributionArgDescription(p_Context.Language, p_FunctionName, -1)

        End Select

      End If

      ' Plain-text callers get line breaks in place of <br> and lose bold and italic tags; any
      ' other markup is left as is.
      If p_HTMLFormattingAllowed = False Then
        functionDesc = Replace(functionDesc, "<br>", vbNewLine)
        functionDesc = Replace(functionDesc, "<b>", "")
        functionDesc = Replace(functionDesc, "</b>", "")
        functionDesc = Replace(functionDesc, "<i>", "")
        functionDesc = Replace(functionDesc, "</i>", "")
      End If

      Return functionDesc
    Catch ex As Exception
      ' Every exception is swallowed, so callers must expect Nothing.
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Builds a sentence such as "continuous, bounded on the left" for a distribution name, or
  ''' returns Nothing for non-distributions and on any exception.
  ''' </summary>
  Public Shared Function FunctionDomainDescription(ByVal p_Context As RiskContext, ByVal p_FunctionName As String, ByVal p_AllowPredefined As Boolean) As String
    Try

      If p_AllowPredefined AndAlso p_Context.PredefinedDistributions.ContainsItem(p_FunctionName) Then
        Return p_Context.PredefinedDistributions(p_FunctionName)(True)
      End If

      Dim paramMode As FitLib.AlternateParameterMode
      ' Only the distribution type is used below; the parameterization returned through paramMode
      ' does not affect the text.
      Dim dt As FitLib.DistributionType = FitLib.PDFGetIDAndParameterization(p_FunctionName, paramMode)

      If dt <> FitLib.DistributionType.None Then
        Dim stringServer As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.RiskUI, "Functions_FunctionDomain")

        Dim isDiscrete As Boolean = FitLib.PDFDistIsDiscrete(dt)
        Dim hasLeftBound As Boolean, hasRightBound As Boolean
        FitLib.PDFGetDomainBoundTypes(dt, hasLeftBound, hasRightBound)

        Dim strType As String = stringServer.ResourceString(If(isDiscrete, "Type_Discrete", "Type_Continuous"))
        Dim strDomain As String = Nothing
        ' The two bound flags select one of four resource strings: both, left only, right only or
        ' none.
        If hasLeftBound And hasRightBound Then
          strDomain = stringServer.ResourceString("Bounded_Both")
        ElseIf hasLeftBound Then
          strDomain = stringServer.ResourceString("Bounded_Left")
        ElseIf hasRightBound Then
          strDomain = stringServer.ResourceString("Bounded_Right")
        Else
          strDomain = stringServer.ResourceString("Bounded_None")
        End If

        ' The "Description" resource is formatted with the type text and the domain text as its
        ' two arguments.
        Return stringServer.ResourceString("Description", strType, strDomain)
      End If

      Return Nothing
    Catch ex As Exception
      'if anything goes wrong, we'll simply return nothing, not show the domain
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Finds the picture resource for a function name, with predefined entries resolved to their
  ''' underlying function first.
  ''' </summary>
  Public Shared Function FunctionImage(ByVal p_Context As RiskContext, ByVal p_FunctionName As String,
                                       ByVal p_AllowPredefined As Boolean) As Bitmap
    Try
      If p_AllowPredefined AndAlso p_Context.PredefinedDistributions.ContainsItem(p_FunctionName) Then
        p_FunctionName = p_Context.PredefinedDistributions(p_FunctionName).FunctionName
      End If

      ' Resource keys are the lowercased "Risk"-prefixed base name, with the Alt and AltD suffixes
      ' trimmed.
      p_FunctionName = StringUtil.AddLeadingString(p_FunctionName, "Risk")
      p_FunctionName = StringUtil.RemoveTrailingString(p_FunctionName, "altd")
      p_FunctionName = StringUtil.RemoveTrailingString(p_FunctionName, "alt")

      Dim bmp As Object = My.Resources.Resources.ResourceManager.GetObject(p_FunctionName.ToLower)

      If bmp Is Nothing Then Return Nothing
      ' DirectCast throws if the resource is not a Bitmap; the Catch below turns that into
      ' Nothing.
      Return DirectCast(bmp, Bitmap)

    Catch ex As Exception
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Maps a function name to a HelpContext member, returning HelpContext.None when no member
  ''' matches.
  ''' </summary>
  Public Shared Function FunctionHelp(ByVal p_RiskContext As RiskContext, ByVal p_FunctionName As String,
                                      ByVal p_AllowPredefined As Boolean) As HelpContext

    Dim helpFileTopic As String = p_FunctionName.ToLower
    ' A predefined entry uses the FunctionName of its underlying distribution as the topic. That
    ' name is given a "risk" prefix and lowercased like any other name.
    If p_AllowPredefined AndAlso p_RiskContext.PredefinedDistributions.ContainsItem(p_FunctionName) Then
      helpFileTopic = StringUtil.AddLeadingString(p_RiskContext.PredefinedDistributions(p_FunctionName).FunctionName, "Risk").ToLower
    Else
      ' A non-predefined name always gets "risk" added in front, whether or not it already starts
      ' with it.
      helpFileTopic = $"risk{helpFileTopic}"
    End If

    ' Both alternate forms map to one combined topic: "risknormalalt" keeps its form after the
    ' trailing "d" removal, "risknormalaltd" drops its "d", and either becomes
    ' "risknormalalt_risknormalaltd".
    If helpFileTopic.EndsWith("alt") Or helpFileTopic.EndsWith("altd") Then
      helpFileTopic = String.Format("{0}_{0}d", StringUtil.RemoveTrailingString(helpFileTopic, "d"))
    End If

    Dim helpContext As HelpContext
    ' TryParse ignores case, so the lowercased topic can match mixed-case enum members; a failed
    ' parse does not throw.
    If Not [Enum].TryParse(helpFileTopic, True, helpContext) Then
      helpContext = HelpContext.None
    End If

    Return helpContext

  End Function

  ''' <summary>
  ''' Returns False for every name, so the experimental filter in AddFunctionsToList currently
  ''' removes nothing.
  ''' </summary>
  Private Shared Function FunctionIsExperimental(ByVal p_FuncName As String) As Boolean
    Return False
  End Function

#End Region

#Region "Categories"

  ''' <summary>
  ''' Returns the display name of a category: localized text for distribution and time-series
  ''' categories, fixed abbreviations for three time-series groups.
  ''' </summary>
  Public Shared Function CategoryName(ByVal p_Context As RiskContext,
                                      ByVal p_Category As Category) As String

    Dim strings As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.RiskUI, "Functions_CategoryName")

    Select Case p_Category
      Case Category.DistributionsAll
        Return strings.ResourceString("All")
      Case Category.DistributionsCommon
        Return strings.ResourceString("Common")
      Case Category.DistributionsContinuous
        Return strings.ResourceString("Continuous")
      Case Category.DistributionsDiscrete
        Return strings.ResourceString("Discrete")
      Case Category.DistributionsAlt
        Return strings.ResourceString("AlternatePercentileParameters")
      Case Category.DistributionsAltD
        Return strings.ResourceString("AlternatePercentileParametersDescending")
      Case Category.DistributionsSpecial
        Return strings.ResourceString("Special")
      Case Category.DistributionsAllStdParam
        Return strings.ResourceString("StdandardParameters")
      Case Category.DistributionsPredefined
        Return strings.ResourceString("Predefined")
      Case Category.DistributionsFavorites
        Return strings.ResourceString("Favorites")
      Case Category.DistributionsRecent
        Return strings.ResourceString("RecentlyUsed")
      Case Category.TimeSeriesAll
        Return strings.ResourceString("All")
      Case Category.TimeSeriesCommon
        Return strings.ResourceString("Common")
      Case Category.TimeSeriesARMA
        Return "ARMA"
      Case Category.TimeSeriesGBM
        Return "GBM"
      Case Category.TimeSeriesARCH
        Return "ARCH"
      Case Category.TimeSeriesFavorites
        Return strings.ResourceString("Favorites")
      Case Category.TimeSeriesRecent
        Return strings.ResourceString("RecentlyUsed")
      Case Else
        ' Every other category falls back to its enum member name, e.g. "StatisticsAll", without
        ' localization.
        Return p_Category.ToString
    End Select

  End Function

  ''' <summary>
  ''' Returns the first of nine categories that contains the name, or None; order decides overlaps,
  ''' so "Vary" and "MakeInput" resolve to DistributionsAll rather than what-if or miscellaneous.
  ''' </summary>
  Public Shared Function IdentifyFunctionMainCategory(ByVal p_Context As RiskContext, ByVal p_FunctionName As String, ByVal p_AllowPredefined As Boolean) As Category

    If p_AllowPredefined AndAlso p_Context.PredefinedDistributions.ContainsItem(p_FunctionName) Then
      Return Category.DistributionsAll
    End If

    Dim actualFunctionName As String = StringUtil.RemoveLeadingString(p_FunctionName, "Risk")

    ' Each check rebuilds and sorts a full list through List, so a name found late costs up to
    ' nine list builds.
    If FunctionIsInCategory(p_Context, actualFunctionName, Category.DistributionsAll) Then
      Return Category.DistributionsAll
    ElseIf FunctionIsInCategory(p_Context, actualFunctionName, Category.StatisticsAll) Then
      Return Category.StatisticsAll
    ElseIf FunctionIsInCategory(p_Context, actualFunctionName, Category.OutputFunctions) Then
      Return Category.OutputFunctions
    ElseIf FunctionIsInCategory(p_Context, actualFunctionName, Category.FittingFunctions) Then
      Return Category.FittingFunctions
    ElseIf FunctionIsInCategory(p_Context, actualFunctionName, Category.ProjectFunctions) Then
      Return Category.ProjectFunctions
    ElseIf FunctionIsInCategory(p_Context, actualFunctionName, Category.TimeSeriesAll) Then
      Return Category.TimeSeriesAll
    ElseIf FunctionIsInCategory(p_Context, actualFunctionName, Category.WhatIfAnalysisFunctions) Then
      Return Category.WhatIfAnalysisFunctions
    ElseIf FunctionIsInCategory(p_Context, actualFunctionName, Category.MiscellaneousFunctions) Then
      Return Category.MiscellaneousFunctions
    ElseIf FunctionIsInCategory(p_Context, actualFunctionName, Category.PropertyFunctions) Then
      Return Category.PropertyFunctions
    End If

    'function not found - should not happen
    Return Category.None

  End Function

  ''' <summary>
  ''' Strips any "Risk" prefix and compares against each listed name case-insensitively, so
  ''' "riskNORMAL" matches "Normal" in DistributionsAll.
  ''' </summary>
  Public Shared Function FunctionIsInCategory(ByVal p_Context As RiskContext,
      ByVal p_FunctionName As String, ByVal p_Category As Category) As Boolean

    p_FunctionName = StringUtil.RemoveLeadingString(p_FunctionName, "Risk")

    Dim funcNames As IEnumerable(Of String) = List(p_Context, p_Category)
    For Each Name As String In funcNames
      If StrComp(Name, p_FunctionName, CompareMethod.Text) = 0 Then 'match found
        Return True
      End If
    Next

    Return False
  End Function

#End Region

#Region "PDF/Time Series Defaults"

  ''' <summary>
  ''' Per-distribution default formula for the alternate-parameter form; values are stored in US
  ''' formula format and translated to or from local format when p_LocalFormat is set.
  ''' </summary>
  Public Shared Property UserDefaultAltParameterization(ByVal p_Context As RiskContext, ByVal p_DistType As FitLib.DistributionType, ByVal p_LocalFormat As Boolean) As String
    Get
      ' Distributions without alternate parameters read as Nothing and ignore writes.
      If Not FitLib.PDFAltParamsAllowed(p_DistType) Then Return Nothing

      Dim pdfName As String = FitLib.PDFGetName(p_DistType, False, FitLib.AlternateParameterMode.NotUsed)
      ' The key is the standard-parameter distribution name; a missing value reads as an empty
      ' string.
      Dim formula As String = GetAltParameterDefaultsPersistenceStore(p_Context).ReadValue(pdfName, Nothing, "")

      If String.IsNullOrEmpty(formula) Then
        ' No stored value falls back to the built-in default for the current percentile direction.
        Return InternalDefaultAltParameterization(p_Context, p_DistType, p_Context.Preferences.CumulativeDescendingPercentiles, p_LocalFormat)
      Else
        If p_LocalFormat Then formula = p_Context.ExcelLocalization.TranslateSimpleFormula(formula, TranslateFormulaMode.USToLocal)
        Return formula
      End If
    End Get

    Set
      If Not FitLib.PDFAltParamsAllowed(p_DistType) Then Exit Property

      Dim pdfName As String = FitLib.PDFGetName(p_DistType, False, FitLib.AlternateParameterMode.NotUsed)
      ' Local formulas are converted to US format before writing, so the stored form never depends
      ' on the user's locale.
      If p_LocalFormat Then value = p_Context.ExcelLocalization.TranslateSimpleFormula(value, TranslateFormulaMode.LocalToUS)
      GetAltParameterDefaultsPersistenceStore(p_Context).WriteValue(pdfName, Nothing, value)
    End Set
  End Property

  ''' <summary>
  ''' Opens the registry store under the context's settings path; the " (D)" suffix keeps ascending
  ''' and descending defaults apart, so switching the preference switches which set is read and
  ''' written.
  ''' </summary>
  Private Shared Function GetAltParameterDefaultsPersistenceStore(ByVal p_Context As RiskContext) As PersistenceStore
    Dim locationStr As String = $"{p_Context.SettingDefaults(False)}\Alternate Parameters"
    If p_Context.Preferences.CumulativeDescendingPercentiles Then locationStr &= " (D)"
    Return New PersistenceStore(PersistenceStore.StorageLocation.Registry, locationStr)
  End Function

  ''' <summary>
  ''' Builds the built-in alternate formula, with x left as a placeholder for each value to be
  ''' filled in.
  ''' </summary>
  Public Shared Function InternalDefaultAltParameterization(ByVal p_Context As RiskContext, ByVal p_DistType As FitLib.DistributionType, ByVal p_DescendingPercentiles As Boolean, ByVal p_LocalFormat As Boolean) As String
    If Not FitLib.PDFAltParamsAllowed(p_DistType) Then Return Nothing

    ' The argument count plus one if the distribution takes an extra location parameter gives the
    ' number of percentile/value pairs.
    Dim altParamCount As Integer = FitLib.PDFGetArgCount(p_DistType) + If(FitLib.PDFAltParamsUseAdditionalLocationParameter(p_DistType), 1, 0)

    Dim formula As String = FitLib.PDFGetName(p_DistType, False, FitLib.AlternateParameterMode.NotUsed) & "Alt"
    ' Descending mode adds "D" and lists percentiles high to low; e.g. a two-pair distribution
    ' gives "<name>AltD(95%,x,5%,x)" instead of "<name>Alt(5%,x,95%,x)".
    If p_DescendingPercentiles Then
      formula &= "D"
      Select Case altParamCount
        Case 1
          formula &= "(50%,x)"
        Case 2
          formula &= "(95%,x,5%,x)"
        Case 3
          formula &= "(95%,x,50%,x,5%,x)"
        Case 4
          formula &= "(95%,x,75%,x,25%,x,5%,x)"
        Case Else
          ' Counts outside 1 to 4 have no default and return Nothing.
          Return Nothing
      End Select
    Else
      Select Case altParamCount
        Case 1
          formula &= "(50%,x)"
        Case 2
          formula &= "(5%,x,95%,x)"
        Case 3
          formula &= "(5%,x,50%,x,95%,x)"
        Case 4
          formula &= "(5%,x,25%,x,75%,x,95%,x)"
        Case Else
          Return Nothing
      End Select
    End If

    If p_LocalFormat Then
      ' The formula is built in US format and only translated at the end when local format is
      ' requested.
      formula = p_Context.ExcelLocalization.TranslateSimpleFormula(formula, TranslateFormulaMode.USToLocal)
    End If

    Return formula
  End Function

#End Region

#Region "PropertyFunctionUsage"
  ''' <summary>
  ''' Defines how a property function is meant to be used: Input, Output or both
  ''' </summary>
  ''' <remarks>All similar versions of the function will follow the same usage (ex: Theo/Sim/Six-Sigma)</remarks>
  Public Enum PropertyFunctionUsage
    ''' <summary>
    ''' Can only be used for inputs
    ''' </summary>
    Input = 0
    ''' <summary>
    ''' Can only be used for outputs
    ''' </summary>
    Output
    ''' <summary>
    ''' Can be used for either input or output
    ''' </summary>
    InputOrOutput
  End Enum

  ''' <summary>
  ''' Says whether a property function applies to inputs, outputs or both; unlisted property
  ''' functions default to Input.
  ''' </summary>
  Public Shared Function IdentifyPropertyFunctionUsage(ByVal p_Context As RiskContext, ByVal p_FunctionName As String) As PropertyFunctionUsage
    p_FunctionName = StringUtil.RemoveLeadingString(p_FunctionName, "Risk")

    ' Names not in the property-function group throw rather than returning a usage.
    If Not FunctionIsInCategory(p_Context, p_FunctionName, Category.PropertyFunctions) Then Throw New Exception(p_FunctionName & " is not an @RISK property function.")

    Select Case p_FunctionName
      Case "Convergence"
        Return PropertyFunctionUsage.Output
      Case "IsDate"
        Return PropertyFunctionUsage.InputOrOutput
      Case "IsDiscrete"
        'distributions define whether they are discrete or continuous internally
        Return PropertyFunctionUsage.Output
      Case "SixSigma"
        Return PropertyFunctionUsage.Output
      Case "Units"
        Return PropertyFunctionUsage.InputOrOutput
      Case Else
        Return PropertyFunctionUsage.Input
    End Select
  End Function

#End Region

End Class
