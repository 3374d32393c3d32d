''' <summary>
''' Settings that govern macros. The Evolver runs no simulation, so its before and after recalculation macros
''' are kept here with the others.
''' </summary>
Public MustInherit Class OptMacroSettings

	Private m_Model As OptModel

	Protected Sub New(p_Model As OptModel)
		m_Model = p_Model
	End Sub

	Protected ReadOnly Property Model As OptModel
		Get
			Return m_Model
		End Get
	End Property

	Public Sub CopyFrom(p_Settings As OptMacroSettings)
		With p_Settings
			Me.StartMacroEnabled = .StartMacroEnabled
			Me.StartMacro = .StartMacro
			Me.BeforeRecalculationMacroEnabled = .BeforeRecalculationMacroEnabled
			Me.BeforeRecalculationMacro = .BeforeRecalculationMacro
			Me.AfterRecalculationMacroEnabled = .AfterRecalculationMacroEnabled
			Me.AfterRecalculationMacro = .AfterRecalculationMacro
			Me.AfterStorageMacroEnabled = .AfterStorageMacroEnabled
			Me.AfterStorageMacro = .AfterStorageMacro
			Me.FinishMacroEnabled = .FinishMacroEnabled
			Me.FinishMacro = .FinishMacro
		End With
	End Sub

	''' <summary>
	''' True when the start, before or after recalculation, or after-storage macro is enabled; the finish macro
	''' is left out of the check.
	''' </summary>
	Public ReadOnly Property ThereAreMacrosNotCountingFinishMacro As Boolean
		Get
			Return StartMacroEnabled Or BeforeRecalculationMacroEnabled Or AfterRecalculationMacroEnabled Or AfterStorageMacroEnabled
		End Get
	End Property

	Public MustOverride Property StartMacroEnabled As Boolean
	Public MustOverride Property StartMacro As String
	Public MustOverride Property BeforeRecalculationMacroEnabled() As Boolean
	Public MustOverride Property BeforeRecalculationMacro() As String
	Public MustOverride Property AfterRecalculationMacroEnabled() As Boolean
	Public MustOverride Property AfterRecalculationMacro() As String
	Public MustOverride Property AfterStorageMacroEnabled As Boolean
	Public MustOverride Property AfterStorageMacro As String
	Public MustOverride Property FinishMacroEnabled As Boolean
	Public MustOverride Property FinishMacro As String

End Class
