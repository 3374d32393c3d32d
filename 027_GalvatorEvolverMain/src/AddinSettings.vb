Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Microsoft.Win32

''' -----------------------------------------------------------------------------------
''' <summary>
'''	Evolver configuration settings retrieved from the proddb/registry
''' </summary>
''' -----------------------------------------------------------------------------------
Public Class AddinSettings

#Region "Implementation"
	''' <summary>
	''' Built once in the constructor and never replaced, so every caller of SettingsCategories
	''' shares one set of category objects.
	''' </summary>
	Private m_SettingsCategories As SettingsCategories
#End Region

#Region "Constructor"

	Public Sub New(ByVal p_Context As EvolverContext)
		m_SettingsCategories = New SettingsCategories(p_Context)
	End Sub

#End Region

#Region "Properties"

	Public ReadOnly Property SettingsCategories As SettingsCategories
		Get
			Return m_SettingsCategories
		End Get
	End Property

#End Region

#Region "Public Methods"

	''' -----------------------------------------------------------------------------------
	''' <summary>
	'''	Deletes all settings (including any persistence thereof that occurs in registry).
	''' </summary>
	''' -----------------------------------------------------------------------------------
	Public Sub Clear()
		' Removes every category's registry subkey under the current user. The category objects
		' themselves are kept.
		m_SettingsCategories.ClearAll()
	End Sub

#End Region

End Class
