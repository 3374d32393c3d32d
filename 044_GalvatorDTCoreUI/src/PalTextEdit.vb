Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis

<SuppressMessage("Microsoft.Naming", "CA1726:Remove the reference to 'Edit' in 'PalTextEdit'and change the name to match the new name of the base class.")> _
<ToolboxItem(True)> _
Public Class PalTextEdit
  Inherits DevExpress.XtraEditors.TextEdit

#Region " Public Interface "
  ''' <summary>
  ''' At design time no manager is created, so Manager is Nothing in the designer and only running
  ''' forms get one bound to this editor's Properties.
  ''' </summary>
  Public Sub New()
    'License mangement 
    If LicenseManager.UsageMode = LicenseUsageMode.Designtime _
        Or Me.DesignMode Then Exit Sub

    m_Manager = New DisplayTextManager(Me.Properties)
  End Sub

  ''' <summary>
  ''' Hidden keeps the designer from writing the runtime-created manager into the form's generated
  ''' code.
  ''' </summary>
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property Manager() As DisplayTextManager
    Get
      Return m_Manager
    End Get
  End Property

#End Region
#Region " Private Member Data "
  Private m_Manager As DisplayTextManager
#End Region

End Class
