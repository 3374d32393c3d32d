Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Microsoft.Win32

''' -----------------------------------------------------------------------------------
''' <summary>
'''	Abstracts how Evolver AppContext settings are retrieved from or
''' persisted to proddb/registry.  User interface may enumerate over categories
'''	(e.g., grouping related settings within tabs of dialogs) calling Get/SetSetting
'''	for each setting in category.
''' </summary>
''' -----------------------------------------------------------------------------------
Partial Public Class SettingsCategory

#Region "Implementation"
	''' <summary>
	''' Full path, fixed at construction as the HKCU product root, a backslash and the category
	''' name. It is not recomputed later.
	''' </summary>
	Private m_RegistryPersistencePath As String
	Private m_AppSettingsCategory As AddInSettingsCategory
#End Region

#Region "Constructor"

	Public Sub New(ByVal p_Context As EvolverContext, ByVal p_SettingsCategory As AddInSettingsCategory)
		m_Context = p_Context
		m_AppSettingsCategory = p_SettingsCategory
		' The backslash is added here because RelativeRegistryPath returns the category name
		' alone.
		m_RegistryPersistencePath = m_Context.RootRegistryKey(RegistryBranch.CurrentUser) & "\" & RelativeRegistryPath()
	End Sub

#End Region

#Region "Public Methods"

	''' -----------------------------------------------------------------------------------
	''' <summary>
	'''	Deletes all settings (and any persistence thereof in the registry).
	''' </summary>
	''' -----------------------------------------------------------------------------------
	Public Sub Clear()
		' Deletes this category's subkey only; the cached full path is unchanged.
		m_Context.DeleteHKCURegistrySubKey(RelativeRegistryPath())
	End Sub

#End Region

#Region "Properties"

	''' -----------------------------------------------------------------------------------
	''' <summary>
	'''	Returns the location within proddb/registry this store uses for persistence.
	''' </summary>
	''' <param name="p_RelativeToProductRoot">true: string preceded by the category
	'''	name only; false: fully qualified path preceded by the product's root key.</param>
	''' <value>
	'''	The registry path, as specified by <paramref name="p_RelativeToProductRoot"/>
	'''	</value>
	''' -----------------------------------------------------------------------------------
	Default Public ReadOnly Property RegistryPersistencePath( _
			ByVal p_RelativeToProductRoot As Boolean) As String
		Get
			' True gives the category name alone, the form Clear passes for HKCU-relative calls.
			' False gives the cached full path.
			If p_RelativeToProductRoot Then
				Return RelativeRegistryPath()
			Else
				Return m_RegistryPersistencePath
			End If
		End Get
	End Property

#End Region

#Region "Private Helper Functions"

	''' <summary>
	''' Depends only on the category, so repeated calls return the same name.
	''' </summary>
	Private Function RelativeRegistryPath() As String
		Return OptUtilsGeneral.StorageCategoryName(m_AppSettingsCategory)
	End Function

#End Region

End Class
