' Goal settings kept in the workbook's hidden sheet through the model's default HiddenSheet
' property, called with True. Any read or write therefore first creates the sheet with user
' defaults if it is missing. The cell and target setters validate before writing, so a rejected
' value leaves the sheet unchanged. The goal type is written without a check.
Option Strict On
Option Explicit On

Public Class OptGoalInWorkbook
  Inherits OptGoal

  Public Sub New(ByVal p_Model As OptModelInWorkbook)
    MyBase.New(p_Model)
    m_ModelInWorkbook = p_Model
  End Sub

  Overrides Property CellToOptimize() As Microsoft.Office.Interop.Excel.Range
    Get
      Return m_ModelInWorkbook(True).Goal_CellToOptimize
    End Get
    Set(ByVal Value As Microsoft.Office.Interop.Excel.Range)
      CellToOptimize_Validate(Value)
      m_ModelInWorkbook(True).Goal_CellToOptimize = Value
    End Set
  End Property

  Overrides Property GoalType() As OptimizerGoalType
    Get
      Return m_ModelInWorkbook(True).Goal_GoalType
    End Get
    Set(ByVal Value As OptimizerGoalType)
      m_ModelInWorkbook(True).Goal_GoalType = Value
    End Set
  End Property

  Overrides Property TargetValue() As Double
    Get
      Return m_ModelInWorkbook(True).Goal_TargetValue
    End Get
    Set(ByVal Value As Double)
      TargetValue_Validate(Value)
      m_ModelInWorkbook(True).Goal_TargetValue = Value
    End Set
  End Property
End Class
