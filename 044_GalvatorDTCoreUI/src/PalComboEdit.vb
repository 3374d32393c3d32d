Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis

<SuppressMessage("Microsoft.Naming", "CA1726:Remove the reference to 'Edit' in 'PalComboEdit'and change the name to match the new name of the base class.")> _
<ToolboxItem(True)> _
Public Class PalComboEdit
  Inherits DevExpress.XtraEditors.ComboBoxEdit

#Region " Public Interface "
  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    'License mangement 
    If LicenseManager.UsageMode = LicenseUsageMode.Designtime _
        Or Me.DesignMode Then Exit Sub

    Me.Properties.AutoComplete = False
    m_Manager = New DisplayTextManager(Me.Properties)
  End Sub

  Function Manager() As DisplayTextManager
    Return m_Manager
  End Function

#End Region
#Region " Private Member Data "
  Private m_Manager As DisplayTextManager
#End Region

End Class
