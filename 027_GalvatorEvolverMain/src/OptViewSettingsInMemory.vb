' View options for a run, held only in fields of this object. Both setters store the value as
' given, with no validation and no workbook access.
Option Strict On
Option Explicit On

Public Class OptViewSettingsInMemory
	Inherits OptViewSettings

   Public Sub New(ByVal p_Model As OptModelInMemory)
     MyBase.New(p_Model)
   End Sub

   Overrides Property MinimizeExcelAtStart() As Boolean
     Get
       Return m_MinimizeExcelAtStart
     End Get
     Set(ByVal Value As Boolean)
       m_MinimizeExcelAtStart = Value
     End Set
   End Property

   Overrides Property ShowExcelRecalculations() As OptimizerShowRecalculations
     Get
       Return m_ShowExcelRecalculations
     End Get
     Set(ByVal value As OptimizerShowRecalculations)
       m_ShowExcelRecalculations = value
     End Set
   End Property
End Class
