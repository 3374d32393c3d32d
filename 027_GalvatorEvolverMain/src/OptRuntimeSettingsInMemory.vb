Option Strict On
Option Explicit On

Imports Galvator.DT.XLUtil

''' <summary>
''' Stopping rules held in fields for one run. The numeric setters store values exactly as
''' given.
''' </summary>
Public Class OptRuntimeSettingsInMemory
	Inherits OptRuntimeSettings

   Public Sub New(ByVal p_Model As OptModelInMemory)
     MyBase.New(p_Model)
     ' Starting at "" rather than Nothing lets FormulaLocal return "" without translating.
     m_Formula = ""
   End Sub

   Overrides Property TrialCountStoppingCondition() As Boolean
     Get
			Return m_TrialCountStoppingCondition
		End Get
     Set(ByVal Value As Boolean)
			m_TrialCountStoppingCondition = Value
		End Set
   End Property

   Overrides Property TrialCount() As Double
     Get
       Return m_TrialCount
     End Get
     Set(ByVal Value As Double)
       m_TrialCount = Value
     End Set
   End Property

   Overrides Property TimeSpanStoppingCondition() As Boolean
     Get
       Return m_TimeSpanStoppingCondition
     End Get
     Set(ByVal Value As Boolean)
       m_TimeSpanStoppingCondition = Value
     End Set
   End Property

   Overrides Property TimeSpan() As Double
     Get
       Return m_TimeSpan
     End Get
     Set(ByVal Value As Double)
       m_TimeSpan = Value
     End Set
   End Property

   Overrides Property TimeSpanUnit() As OptimizerTimeSpanUnit
     Get
       Return m_TimeSpanUnit
     End Get
     Set(ByVal Value As OptimizerTimeSpanUnit)
       m_TimeSpanUnit = Value
     End Set
   End Property

   Overrides Property ProgressStoppingCondition() As Boolean
     Get
       Return m_ProgressStoppingCondition
     End Get
     Set(ByVal Value As Boolean)
       m_ProgressStoppingCondition = Value
     End Set
   End Property

   Overrides Property ProgressMaxChange() As Double
     Get
       Return m_ProgressMaxChange
     End Get
     Set(ByVal Value As Double)
       m_ProgressMaxChange = Value
     End Set
   End Property

   Overrides Property ProgressMaxChangeIsPercent() As Boolean
     Get
       Return m_ProgressMaxChangeIsPercent
     End Get
     Set(ByVal Value As Boolean)
       m_ProgressMaxChangeIsPercent = Value
     End Set
   End Property

   Overrides Property ProgressTrialCount() As Double
     Get
       Return m_ProgressTrialCount
     End Get
     Set(ByVal Value As Double)
       m_ProgressTrialCount = Value
     End Set
   End Property

   Overrides Property FormulaStoppingCondition() As Boolean
     Get
       Return m_FormulaStoppingCondition
     End Get
     Set(ByVal Value As Boolean)
       m_FormulaStoppingCondition = Value
     End Set
   End Property

   ''' <summary>
   ''' Gets or sets the stop formula.
   ''' </summary>
   ''' <value>A string that must start with the formula equals sign ('='). The formula must be expressed in Excel's "R1C1" formulas and must be stated in the US Internationalization format.</value>
   ''' <remarks>
   ''' <para>The formula must be expressed in Excel's "R1C1" formulas and must be stated in the US Internationalization format.</para>  
   ''' <para>See property FormulaLocal for a version of this property that is stated in the user's native internationalization format.</para>
   ''' </remarks>
   Overrides Property Formula() As String
     Get
       Return m_Formula
     End Get
     Set(ByVal Value As String)
       ' Nothing is rejected. An empty string is accepted and becomes "=".
       If Value Is Nothing Then Throw New ArgumentNullException("value")
       ' Adds the leading equals sign if it is missing, e.g. "R1C1>5" is stored as "=R1C1>5". No
       ' other check is made on the text.
       If (Not Value.StartsWith("=")) Then Value = "=" & Value
       m_Formula = Value
     End Set
   End Property

   ''' <summary>
   ''' Gets or sets the stop formula.
   ''' </summary>
   ''' <value>A string that must start with the formula equals sign ('='). The formula must be expressed in Excel's "R1C1" formulas and must be stated in the local user's internationalization format.</value>
   ''' <remarks>
   ''' <para>See property <see cref="Formula">Formula</see> for a version of this property that is stated in the US Internationalization format.</para>
   ''' </remarks>
   Overrides Property FormulaLocal() As String
     Get
       ' Len treats both Nothing and "" as 0, so an unset formula returns "" instead of being
       ' passed to TranslateFormula.
       If Len(m_Formula) <= 0 Then
         Return ""
       Else
         Return m_Model.Context.ExcelLocalization.TranslateFormula(m_Formula, TranslateFormulaMode.USToLocal)
       End If
     End Get
     Set(ByVal Value As String)
       If Value Is Nothing Then Throw New ArgumentNullException("value")
       ' The equals sign is added before translation. The result is stored in US format, so
       ' Formula and FormulaLocal share one field.
       If (Not Value.StartsWith("=")) Then Value = "=" & Value
       m_Formula = m_Model.Context.ExcelLocalization.TranslateFormula(Value, TranslateFormulaMode.LocalToUS)
     End Set
   End Property

   Overrides Property StopOnErrors() As Boolean
     Get
       Return m_StopOnErrors
     End Get
     Set(ByVal Value As Boolean)
       m_StopOnErrors = Value
     End Set
   End Property
End Class
