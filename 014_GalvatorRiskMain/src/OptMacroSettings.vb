''' <summary>
''' Settings that govern macros
''' </summary>
Public MustInherit Class OptMacroSettings

	''' <summary>
	''' Holds the owning model, set at construction and exposed to subclasses through Model.
	''' </summary>
	Private m_Model As OptModel

	Protected Sub New(p_Model As OptModel)
		m_Model = p_Model
	End Sub

	Protected ReadOnly Property Model As OptModel
		Get
			Return m_Model
		End Get
	End Property

	''' <summary>
	''' Copies each of the five enabled-flag and macro-name pairs through the overridable
	''' properties, so the derived class's storage receives the values. A Nothing argument raises
	''' NullReferenceException.
	''' </summary>
	Public Sub CopyFrom(p_Settings As OptMacroSettings)
		With p_Settings
			Me.StartMacroEnabled = .StartMacroEnabled
			Me.StartMacro = .StartMacro
			Me.AfterStorageMacroEnabled = .AfterStorageMacroEnabled
			Me.AfterStorageMacro = .AfterStorageMacro
			Me.FinishMacroEnabled = .FinishMacroEnabled
			Me.FinishMacro = .FinishMacro
			Me.BeforeRecalculationMacroEnabled = .BeforeRecalculationMacroEnabled
			Me.BeforeRecalculationMacro = .BeforeRecalculationMacro
			Me.AfterRecalculationMacroEnabled = .AfterRecalculationMacroEnabled
			Me.AfterRecalculationMacro = .AfterRecalculationMacro
		End With
	End Sub

	''' <summary>
	''' Returns True when any of the six flags is set, and Or evaluates every operand. The before-
	''' and after-recalculation flags come from the context's simulation settings rather than from
	''' this object's own properties, and the finish macro is left out.
	''' </summary>
	Default Public ReadOnly Property ThereAreMacrosNotCountingFinishMacro(p_Context As RiskContext) As Boolean
		Get
			Return (p_Context.SimulationSettings.MacroAfterRecalculationEnabled Or p_Context.SimulationSettings.MacroAfterSimulationEnabled Or Me.AfterStorageMacroEnabled _
					  Or p_Context.SimulationSettings.MacroBeforeRecalculationEnabled Or p_Context.SimulationSettings.MacroBeforeSimulationEnabled Or Me.StartMacroEnabled)
		End Get
	End Property


	''' <summary>
	''' Derived classes decide where each of these settings is stored.
	''' </summary>
	Public MustOverride Property StartMacroEnabled As Boolean
	Public MustOverride Property StartMacro As String
	Public MustOverride Property AfterStorageMacroEnabled As Boolean
	Public MustOverride Property AfterStorageMacro As String

	Public MustOverride Property FinishMacroEnabled As Boolean
	Public MustOverride Property FinishMacro As String

	Public MustOverride Property BeforeRecalculationMacroEnabled() As Boolean
	Public MustOverride Property BeforeRecalculationMacro() As String
	Public MustOverride Property AfterRecalculationMacroEnabled() As Boolean
	Public MustOverride Property AfterRecalculationMacro() As String

End Class
