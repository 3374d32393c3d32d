' Defines one optional truncation bound of a risk distribution parameterization, either its
' minimum or its maximum, cut by percentile or by value. The constructor fixes the bound's
' localized text, and its date handling, from those two choices and the parameterization's date
' settings. The domain properties then limit percentile bounds to 0 through 1 and leave value
' bounds unbounded. When a parsed distribution formula is read, the matching truncation property
' function is looked up, and one of its arguments becomes the expression of a new parameter.
Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.Core
Imports Galvator.DT.Core.FitLib
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil

Public Class RiskDistributionTruncationParameterDefinition
  Inherits RiskDistributionParameterDefinition

  ''' <summary>
  ''' A p_MinOrMax of 0 marks the minimum bound; any other value is treated as the maximum, both
  ''' here and when arguments are read.
  ''' </summary>
  Friend Sub New(p_Parameterization As RiskDistributionParameterization, p_MinOrMax As Integer, p_TruncationType As DistributionTruncation, p_Position As Integer)
    MyBase.New(p_Parameterization, p_Parameterization.DistributionType, p_Position)
    m_MinOrMax = p_MinOrMax
    m_TruncationType = p_TruncationType
    ' The resource term combines bound and kind; for example, a minimum percentile bound gives
    ' "Distribution_ParameterDefinition_TruncationMinPercentile".
    Dim l_Term As String = "Distribution_ParameterDefinition_Truncation" & If(m_MinOrMax = 0, "Min", "Max") & If(m_TruncationType = DistributionTruncation.Percentile, "Percentile", "Value")
    m_StringServer = Context.CreateStringServer(LocalizedStringCategory.Risk, l_Term)
    m_DisplayText = m_StringServer.ResourceString("DisplayText", Nothing, Nothing, Nothing)
    m_Description = m_StringServer.ResourceString("Description", Nothing, Nothing, Nothing)
    Select Case m_TruncationType
      Case DistributionTruncation.Percentile
        ' Percentiles are fractions, so they stay numeric even in date mode.
        m_DateUsage = ArgumentDateUsage.Numeric
      Case DistributionTruncation.Value, DistributionTruncation.ValuePS
        ' In date mode a value bound is a duration when the parameterization needs a shift,
        ' otherwise an actual date.
        If (p_Parameterization.DateMode) Then
          m_DateUsage = If(p_Parameterization.ShiftRequired, ArgumentDateUsage.Duration, ArgumentDateUsage.DateValue)
        Else
          m_DateUsage = ArgumentDateUsage.Numeric
        End If
      ' Any other truncation type, including None, is rejected, so a constructed definition always
      ' has one of the three supported kinds.
      Case Else
        Throw New ArgumentOutOfRangeException("TruncationType")
    End Select
  End Sub

  Public ReadOnly Property MinOrMax As Integer
    Get
      Return m_MinOrMax
    End Get
  End Property

  Private m_MinOrMax As Integer

  Public ReadOnly Property TruncationType As DistributionTruncation
    Get
      Return m_TruncationType
    End Get
  End Property

  Private m_TruncationType As DistributionTruncation

  Public Overrides ReadOnly Property DisplayText As String
    Get
      Return m_DisplayText
    End Get
  End Property

  Private m_DisplayText As String

  Public Overrides ReadOnly Property Description As String
    Get
      Return m_Description
    End Get
  End Property

  Private m_Description As String

  Public Overrides ReadOnly Property DomainMinimum As Galvator.DT.Core.FitLib.DomainLimit
    Get
      ' A percentile bound must lie between 0 and 1, while a value bound may be any number.
      If (m_TruncationType = DistributionTruncation.Percentile) Then
        Return New DomainLimit(0, True)
      End If
      Return DomainLimit.NegativeInfinity()
    End Get
  End Property

  Public Overrides ReadOnly Property DomainMaximum As DomainLimit
    Get
      If (m_TruncationType = DistributionTruncation.Percentile) Then
        Return New DomainLimit(1, True)
      End If
      Return DomainLimit.PositiveInfinity()
    End Get
  End Property

  Public Overrides ReadOnly Property DateUsage As DT.Core.FitLib.ArgumentDateUsage
    Get
      Return m_DateUsage
    End Get
  End Property

  Public Overrides ReadOnly Property IsOptional As Boolean
    Get
      Return True
    End Get
  End Property

  Private m_DateUsage As ArgumentDateUsage

  Friend Overrides Function ConstructParameterFromParsedFunction(p_RiskFunction As ParsedExcelFormula.RiskDistributionFunction, p_MakeReadOnly As Boolean) As RiskDistributionParameter
    Dim l_CustomFunctionType As ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType
    ' Each truncation kind is tied to its own property function: percentile to TruncateP, value to
    ' Truncate, and ValuePS to Truncate2.
    Select Case Me.m_TruncationType
      Case DistributionTruncation.None
        Return Nothing
      Case DistributionTruncation.Percentile
        l_CustomFunctionType = ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.TruncateP
      Case DistributionTruncation.Value
        l_CustomFunctionType = ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Truncate
      Case DistributionTruncation.ValuePS
        l_CustomFunctionType = ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Truncate2
      Case Else
        Throw New FunctionParsingException(Context, FunctionParsingStatus.InvalidParameterization, FunctionParsingErrorCategory.InternalError)
    End Select

    Dim l_Function As ParsedExcelFormula.RiskPropertyFunction = ParsedExcelFormulaHelper.GetPropertyFunction(Context, p_RiskFunction, l_CustomFunctionType, 0, 2)
    Dim l_Expression As String = Nothing
    If (l_Function IsNot Nothing) Then
      ' The minimum takes the function's first argument and the maximum its second. If the
      ' function is absent or has too few arguments, the expression stays Nothing.
      If Me.m_MinOrMax = 0 Then
        If l_Function.Arguments.Length >= 1 Then
          l_Expression = l_Function.Arguments(0).Text
        End If
      Else
        If l_Function.Arguments.Length >= 2 Then
          l_Expression = l_Function.Arguments(1).Text
        End If
      End If
    End If
    ' A parameter is returned even when no expression was found, since the bound is optional.
    Return New RiskDistributionParameter(Me, p_MakeReadOnly, l_Expression)
  End Function

  ''' <summary>
  ''' Created once in the constructor from the bound-specific term and used there to load the
  ''' display text and description.
  ''' </summary>
  Private m_StringServer As StringServer

End Class
