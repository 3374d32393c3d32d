' View options for a run, stored in the workbook's hidden sheet through the model's default
' HiddenSheet property. Passing True means that even reading an option creates the sheet with user
' defaults when it is missing. Values are written without validation.
Option Strict On
Option Explicit On

Public Class OptViewSettingsInWorkbook
  Inherits OptViewSettings

  Public Sub New(ByVal p_Model As OptModelInWorkbook)
    MyBase.New(p_Model)
    m_ModelInWorkbook = p_Model
  End Sub

  Overrides Property MinimizeExcelAtStart() As Boolean
    Get
      Return m_ModelInWorkbook(True).ViewSettings_MinimizeExcelAtStart
    End Get
    Set(ByVal Value As Boolean)
      m_ModelInWorkbook(True).ViewSettings_MinimizeExcelAtStart = Value
    End Set
  End Property

  Overrides Property ShowExcelRecalculations() As OptimizerShowRecalculations
    Get
      Return m_ModelInWorkbook(True).ViewSettings_ShowExcelRecalculations
    End Get
    Set(ByVal value As OptimizerShowRecalculations)
      m_ModelInWorkbook(True).ViewSettings_ShowExcelRecalculations = value
    End Set
  End Property
End Class
