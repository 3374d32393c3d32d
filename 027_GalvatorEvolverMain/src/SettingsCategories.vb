' Keeps one SettingsCategory per AddInSettingsCategory value, all created in the constructor from
' Enum.GetValues, so the indexer finds an entry for every defined category without creating any
' later. ClearAll walks the same enum values and calls Clear on each stored category.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Microsoft.Win32

''' -----------------------------------------------------------------------------------
''' <summary>
'''	A dictionary of SettingsCategory objects for retrieving/persisting Evolver settings
'''	(by category) to/from proddb/registry.
''' </summary>
''' -----------------------------------------------------------------------------------
Public Class SettingsCategories

#Region "Implementation"
	''' <summary>Key=Settings category</summary>
	Private m_Dictionary As New Dictionary(Of AddInSettingsCategory, SettingsCategory)
#End Region

#Region "Constructor"

	Public Sub New(ByVal p_Context As EvolverContext)
		For Each l_Category As AddInSettingsCategory In [Enum].GetValues(GetType(AddInSettingsCategory))
			m_Dictionary.Add(l_Category, New SettingsCategory(p_Context, l_Category))
		Next
	End Sub

#End Region

#Region "Properties"

	Default Public ReadOnly Property Item(ByVal p_AppSettingsCategory As AddInSettingsCategory) As SettingsCategory
		Get
			' A value not defined in the enum, such as an integer cast to it, has no entry, and
			' the dictionary indexer raises KeyNotFoundException for it.
			Return m_Dictionary(p_AppSettingsCategory)
		End Get
	End Property

#End Region

#Region "Public Methods"

	''' -----------------------------------------------------------------------------------
	''' <summary>
	'''	Deletes all settings (and any persistence thereof in registry).
	''' </summary>
	''' -----------------------------------------------------------------------------------
	Public Sub ClearAll()
		For Each l_Category As AddInSettingsCategory In [Enum].GetValues(GetType(AddInSettingsCategory))
			Me(l_Category).Clear()
		Next
	End Sub

#End Region

End Class
