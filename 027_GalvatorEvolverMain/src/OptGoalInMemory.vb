' Goal settings held only in fields of this object, never in the workbook. The cell and target
' setters run the validators before storing, while any goal type is accepted as given.
Option Strict On
Option Explicit On

Public Class OptGoalInMemory
	Inherits OptGoal

   Public Sub New(ByVal p_Model As OptModelInMemory)
     MyBase.New(p_Model)
   End Sub

   Overrides Property CellToOptimize() As Microsoft.Office.Interop.Excel.Range
     Get
       Return m_CellToOptimize
     End Get
     Set(ByVal Value As Microsoft.Office.Interop.Excel.Range)
       CellToOptimize_Validate(Value)
       m_CellToOptimize = Value
     End Set
   End Property

   Overrides Property GoalType() As OptimizerGoalType
     Get
       Return m_GoalType
     End Get
     Set(ByVal Value As OptimizerGoalType)
       ' The goal type is stored without validation.
       m_GoalType = Value
     End Set
   End Property

   Overrides Property TargetValue() As Double
     Get
       Return m_TargetValue
     End Get
     Set(ByVal Value As Double)
       TargetValue_Validate(Value)
       m_TargetValue = Value
     End Set
   End Property
 End Class
