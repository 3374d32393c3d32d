' Extends a result grid window configuration with three field collections, a simulation count, a
' display mode and two default heading types. The display mode picks which collection ActiveFields
' returns. Before that collection is returned, each of its items has Parent set to it, so a caller
' can reach the owning collection from any field.
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Public Class ResultsDBDataSelectorDialogConfiguration : Inherits ResultGridWindowConfiguration

#Region "Constructor Region"

  Public Property InputFields As RiskFieldInfoCollection
  Public Property OutputFields As RiskFieldInfoCollection
  Public Property StatisticFunctionFields As RiskFieldInfoCollection
  Public Property NumSimulations As Integer
  Public Property DisplayMode As ResultsSummaryWindowDisplayMode
  Public Property DefaultInputCategoryType As HeadingType
  Public Property DefaultOutputRangeType As HeadingType

#End Region

#Region "Public Functions"

  ''' <summary>
  ''' Evaluated again on every read, so changing DisplayMode switches the returned collection with
  ''' no other call.
  ''' </summary>
  Public ReadOnly Property ActiveFields As RiskFieldInfoCollection
    Get
      Return GetFieldsByDisplayMode(Me.DisplayMode)
    End Get
  End Property

  Public Function GetFieldsByDisplayMode(ByVal p_DisplayMode As ResultsSummaryWindowDisplayMode) As RiskFieldInfoCollection
    Dim l_return As RiskFieldInfoCollection = Nothing
    Select Case p_DisplayMode

      Case ResultsSummaryWindowDisplayMode.Inputs
        For Each item In Me.InputFields
          item.Parent = Me.InputFields
        Next
        Return Me.InputFields

      Case ResultsSummaryWindowDisplayMode.Outputs
        For Each item In Me.OutputFields
          item.Parent = Me.OutputFields
        Next
        Return Me.OutputFields

      Case ResultsSummaryWindowDisplayMode.StatisticFunctions
        For Each item In Me.StatisticFunctionFields
          item.Parent = Me.StatisticFunctionFields
        Next
        Return Me.StatisticFunctionFields
    End Select

    ' Reached only when the mode matches none of the three cases, and returns Nothing.
    Return l_return
  End Function

#End Region

End Class
