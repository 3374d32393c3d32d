' Holds field collections for each category of a model list and picks one by display mode.
' GetFieldsByDisplayMode maps Inputs, Outputs, StatisticFunctions and Correlations to their
' collections and sets each field's Parent to that collection before returning it. ActiveFields
' applies this to the current DisplayMode. GetStatusFieldByDisplayMode returns the Status entry of
' the matching collection, with Correlations read from CorrelationDetailFields. The collections
' must be assigned before these calls.
Imports System.ComponentModel
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main


Public Class ModelListDialogConfiguration

  Public Function GetFieldsByDisplayMode(ByVal p_DisplayMode As ModelListDialogDisplayMode) As RiskFieldInfoCollection
    Dim l_CategorySelectedFields As RiskFieldInfoCollection

    ' Any other mode returns Nothing before any Parent is touched.
    Select Case p_DisplayMode
      Case ModelListDialogDisplayMode.Inputs
        l_CategorySelectedFields = InputFields
      Case ModelListDialogDisplayMode.Outputs
        l_CategorySelectedFields = OutputFields
      Case ModelListDialogDisplayMode.StatisticFunctions
        l_CategorySelectedFields = StatisticFunctionFields
      Case ModelListDialogDisplayMode.Correlations
        l_CategorySelectedFields = CorrelationFields
      Case Else
        Return Nothing
    End Select

    ' If the chosen collection is Nothing, this loop throws NullReferenceException. Parent is
    ' reassigned on every call, not just once.
    For Each l_field In l_CategorySelectedFields
      l_field.Parent = l_CategorySelectedFields
    Next

    Return l_CategorySelectedFields
  End Function

  Public Function GetStatusFieldByDisplayMode(ByVal p_DisplayMode As ModelListDialogDisplayMode) As RiskFieldInfoStatus
    Dim l_StatusField As RiskFieldInfoStatus

    Select Case p_DisplayMode
      Case ModelListDialogDisplayMode.Inputs
        l_StatusField = InputFields(RiskFieldCommonType.Status)
      Case ModelListDialogDisplayMode.Outputs
        l_StatusField = OutputFields(RiskFieldCommonType.Status)
      Case ModelListDialogDisplayMode.Correlations
        ' Correlations reads CorrelationDetailFields here, while GetFieldsByDisplayMode returns
        ' CorrelationFields for the same mode.
        l_StatusField = CorrelationDetailFields(RiskFieldCommonType.Status)
      Case ModelListDialogDisplayMode.StatisticFunctions
        l_StatusField = StatisticFunctionFields(RiskFieldCommonType.Status)
      Case Else
        Return Nothing
    End Select

    Return l_StatusField
  End Function


#Region "Public Properties"

  Public Property NumGridRows As Integer
  Public Property NumGridColumns As Integer
  Public Property NumIssues As Integer
  Public Property HeaderText As String
  Public Property DisplayMode As ModelListDialogDisplayMode
  Public Property DefaultInputCategoryType As HeadingType
  Public Property DefaultOutputRangeType As HeadingType
  Public Property InputFields As RiskFieldInfoCollection
  Public Property OutputFields As RiskFieldInfoCollection
  Public Property StatisticFunctionFields As RiskFieldInfoCollection
  Public Property CorrelationFields As RiskFieldInfoCollection
  Public Property CorrelationDetailFields As RiskFieldInfoCollection

#End Region

#Region "Public Read-Only Properties"

  ''' <summary>
  ''' Computed on each read, so every read also reassigns Parent on the active collection's fields.
  ''' </summary>
  Public ReadOnly Property ActiveFields As RiskFieldInfoCollection
    Get
      Return GetFieldsByDisplayMode(DisplayMode)
    End Get
  End Property


#End Region

End Class
