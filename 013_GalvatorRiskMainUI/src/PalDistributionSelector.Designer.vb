<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalDistributionSelector
  Inherits DevExpress.XtraEditors.XtraUserControl

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.PalGroupMain = New Galvator.DT.CoreUI.PalGroupControl()
    Me.DXSplitContainerMain = New DevExpress.XtraEditors.SplitContainerControl()
    Me.DXNavBarMenu = New DevExpress.XtraNavBar.NavBarControl()
    Me.DXNavBarGroupCategory = New DevExpress.XtraNavBar.NavBarGroup()
    Me.DXNavBarGroupView = New DevExpress.XtraNavBar.NavBarGroup()
    Me.DXGridControlDistributionGallery = New DevExpress.XtraGrid.GridControl()
    Me.DXWEViewDistributionGallery = New DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView()
    Me.DXToolTipController = New DevExpress.Utils.ToolTipController(Me.components)
    CType(Me.PalGroupMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PalGroupMain.SuspendLayout()
    CType(Me.DXSplitContainerMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.DXSplitContainerMain.SuspendLayout()
    CType(Me.DXNavBarMenu, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DXGridControlDistributionGallery, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DXWEViewDistributionGallery, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'PalGroupMain
    '
    Me.PalGroupMain.Controls.Add(Me.DXSplitContainerMain)
    Me.PalGroupMain.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
    Me.PalGroupMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PalGroupMain.Location = New System.Drawing.Point(0, 0)
    Me.PalGroupMain.Name = "PalGroupMain"
    Me.PalGroupMain.Size = New System.Drawing.Size(438, 262)
    Me.PalGroupMain.TabIndex = 0
    Me.PalGroupMain.Text = "Prompt"
    '
    'DXSplitContainerMain
    '
    Me.DXSplitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXSplitContainerMain.Location = New System.Drawing.Point(2, 20)
    Me.DXSplitContainerMain.Name = "DXSplitContainerMain"
    '
    'DXSplitContainerMain.Panel1
    '
    Me.DXSplitContainerMain.Panel1.Controls.Add(Me.DXNavBarMenu)
    Me.DXSplitContainerMain.Panel1.Text = "Panel1"
    '
    'DXSplitContainerMain.Panel2
    '
    Me.DXSplitContainerMain.Panel2.Controls.Add(Me.DXGridControlDistributionGallery)
    Me.DXSplitContainerMain.Panel2.Text = "Panel2"
    Me.DXSplitContainerMain.Size = New System.Drawing.Size(434, 240)
    Me.DXSplitContainerMain.TabIndex = 0
    Me.DXSplitContainerMain.Text = "SplitContainerControl1"
    '
    'DXNavBarMenu
    '
    Me.DXNavBarMenu.ActiveGroup = Me.DXNavBarGroupCategory
    Me.DXNavBarMenu.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXNavBarMenu.Groups.AddRange(New DevExpress.XtraNavBar.NavBarGroup() {Me.DXNavBarGroupCategory, Me.DXNavBarGroupView})
    Me.DXNavBarMenu.Location = New System.Drawing.Point(0, 0)
    Me.DXNavBarMenu.Name = "DXNavBarMenu"
    Me.DXNavBarMenu.OptionsNavPane.ExpandedWidth = 100
    Me.DXNavBarMenu.Size = New System.Drawing.Size(100, 240)
    Me.DXNavBarMenu.TabIndex = 0
    Me.DXNavBarMenu.Text = "NavBarControl1"
    '
    'DXNavBarGroupCategory
    '
    Me.DXNavBarGroupCategory.Caption = "Categories"
    Me.DXNavBarGroupCategory.Expanded = True
    Me.DXNavBarGroupCategory.Name = "DXNavBarGroupCategory"
    '
    'DXNavBarGroupView
    '
    Me.DXNavBarGroupView.Caption = "Views"
    Me.DXNavBarGroupView.Name = "DXNavBarGroupView"
    '
    'DXGridControlDistributionGallery
    '
    Me.DXGridControlDistributionGallery.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXGridControlDistributionGallery.Location = New System.Drawing.Point(0, 0)
    Me.DXGridControlDistributionGallery.MainView = Me.DXWEViewDistributionGallery
    Me.DXGridControlDistributionGallery.Name = "DXGridControlDistributionGallery"
    Me.DXGridControlDistributionGallery.Size = New System.Drawing.Size(329, 240)
    Me.DXGridControlDistributionGallery.TabIndex = 2
    Me.DXGridControlDistributionGallery.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXWEViewDistributionGallery})
    '
    'DXWEViewDistributionGallery
    '
    Me.DXWEViewDistributionGallery.GridControl = Me.DXGridControlDistributionGallery
    Me.DXWEViewDistributionGallery.Name = "DXWEViewDistributionGallery"
    '
    'PalDistributionSelector
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.PalGroupMain)
    Me.Name = "PalDistributionSelector"
    Me.Size = New System.Drawing.Size(438, 262)
    CType(Me.PalGroupMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PalGroupMain.ResumeLayout(False)
    CType(Me.DXSplitContainerMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.DXSplitContainerMain.ResumeLayout(False)
    CType(Me.DXNavBarMenu, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DXGridControlDistributionGallery, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DXWEViewDistributionGallery, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents PalGroupMain As Galvator.DT.CoreUI.PalGroupControl
  Friend WithEvents DXToolTipController As DevExpress.Utils.ToolTipController
  Friend WithEvents DXSplitContainerMain As DevExpress.XtraEditors.SplitContainerControl
  Friend WithEvents DXNavBarMenu As DevExpress.XtraNavBar.NavBarControl
  Friend WithEvents DXNavBarGroupCategory As DevExpress.XtraNavBar.NavBarGroup
  Friend WithEvents DXNavBarGroupView As DevExpress.XtraNavBar.NavBarGroup
  Friend WithEvents DXGridControlDistributionGallery As DevExpress.XtraGrid.GridControl
  Friend WithEvents DXWEViewDistributionGallery As DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView
End Class
