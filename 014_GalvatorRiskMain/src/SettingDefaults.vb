Imports Galvator.DT.Core

Partial Public Class SettingDefaults
   Private m_Context As RiskContext
   Private Const RELATIVE_REGISTRY_PATH As String = "Setting Defaults"
   Private m_RegistryPersistencePath As String

   Public Sub New(ByVal p_Context As RiskContext)

      MyBase.New()

      m_Context = p_Context
      m_RegistryPersistencePath = m_Context.RootRegistryKey(RegistryBranch.CurrentUser) &
         "\" & RELATIVE_REGISTRY_PATH
   End Sub

   Default Public ReadOnly Property RegistryPersistencePath(ByVal p_RelativeToProductRoot As Boolean) As String
      Get
         If p_RelativeToProductRoot Then
            Return RELATIVE_REGISTRY_PATH
         Else
            Return m_RegistryPersistencePath
         End If
      End Get
   End Property

   Public Sub Clear()
      m_Context.DeleteHKCURegistrySubKey(RELATIVE_REGISTRY_PATH)
   End Sub
End Class
