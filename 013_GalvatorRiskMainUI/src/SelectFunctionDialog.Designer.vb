<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class SelectFunctionDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectFunctionDialog))
		Me.PalDistSelector = New PalDistributionSelector()
		Me.DXPanelSeparator1 = New DevExpress.XtraEditors.PanelControl()
		Me.DXButtonExcelCell = New DevExpress.XtraEditors.SimpleButton()
		Me.DXButtonFavorites = New DevExpress.XtraEditors.SimpleButton()
		Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
		CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.DXPanelBottom.SuspendLayout()
		CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.DXPanelMain.SuspendLayout()
		CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.DXPanelRoot.SuspendLayout()
		CType(Me.DXPanelSeparator1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'DXPanelBottom
		'
		Me.DXPanelBottom.Controls.Add(Me.DXButtonFavorites)
		Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
		Me.DXPanelBottom.Controls.Add(Me.DXButtonExcelCell)
		Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator1)
		Me.DXPanelBottom.Location = New System.Drawing.Point(5, 449)
		Me.DXPanelBottom.Size = New System.Drawing.Size(697, 24)
		Me.DXPanelBottom.TabIndex = 3
		Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator1, 0)
		Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonExcelCell, 0)
		Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
		Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonFavorites, 0)
		'
		'DXPanelMain
		'
		Me.DXPanelMain.Controls.Add(Me.PalDistSelector)
		Me.DXPanelMain.Size = New System.Drawing.Size(697, 439)
		'
		'DXPanelRoot
		'
		Me.DXPanelRoot.Size = New System.Drawing.Size(707, 478)
		'
		'PalDistSelector
		'
		Me.PalDistSelector.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PalDistSelector.Location = New System.Drawing.Point(0, 0)
		Me.PalDistSelector.Name = "PalDistSelector"
		Me.PalDistSelector.Prompt = "Prompt"
		Me.PalDistSelector.SelectedCategory = 0
		Me.PalDistSelector.SelectedDistribution = Nothing
		Me.PalDistSelector.Size = New System.Drawing.Size(697, 439)
		Me.PalDistSelector.TabIndex = 2
		Me.PalDistSelector.View = IPalDistributionSelector.DisplayView.Grid
		'
		'DXPanelSeparator1
		'
		Me.DXPanelSeparator1.AutoSize = True
		Me.DXPanelSeparator1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
		Me.DXPanelSeparator1.Dock = System.Windows.Forms.DockStyle.Left
		Me.DXPanelSeparator1.Location = New System.Drawing.Point(24, 0)
		Me.DXPanelSeparator1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
		Me.DXPanelSeparator1.MinimumSize = New System.Drawing.Size(4, 0)
		Me.DXPanelSeparator1.Name = "PanelControl1"
		Me.DXPanelSeparator1.Size = New System.Drawing.Size(4, 24)
		Me.DXPanelSeparator1.TabIndex = 8
		'
		'DXButtonExcelCell
		'
		Me.DXButtonExcelCell.AutoSize = True
		Me.DXButtonExcelCell.Dock = System.Windows.Forms.DockStyle.Left
		Me.DXButtonExcelCell.ImageOptions.Image = CType(resources.GetObject("DXButtonExcelCell.ImageOptions.Image"), System.Drawing.Image)
		Me.DXButtonExcelCell.Location = New System.Drawing.Point(28, 0)
		Me.DXButtonExcelCell.Name = "DXButtonExcelCell"
		Me.DXButtonExcelCell.Size = New System.Drawing.Size(24, 24)
		Me.DXButtonExcelCell.TabIndex = 5
		'
		'DXButtonFavorites
		'
		Me.DXButtonFavorites.AutoSize = True
		Me.DXButtonFavorites.Dock = System.Windows.Forms.DockStyle.Left
		Me.DXButtonFavorites.Location = New System.Drawing.Point(56, 0)
		Me.DXButtonFavorites.Name = "DXButtonFavorites"
		Me.DXButtonFavorites.Size = New System.Drawing.Size(89, 24)
		Me.DXButtonFavorites.TabIndex = 35
		Me.DXButtonFavorites.Text = "Add to Favorites"
		'
		'DXPanelSeparator3
		'
		Me.DXPanelSeparator3.AutoSize = True
		Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
		Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
		Me.DXPanelSeparator3.Location = New System.Drawing.Point(52, 0)
		Me.DXPanelSeparator3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
		Me.DXPanelSeparator3.MinimumSize = New System.Drawing.Size(4, 0)
		Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
		Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
		Me.DXPanelSeparator3.TabIndex = 36
		'
		'SelectFunctionDialog
		'
		Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.Appearance.Options.UseBackColor = True
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.ClientSize = New System.Drawing.Size(707, 478)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
		Me.Location = New System.Drawing.Point(0, 0)
		Me.Name = "SelectFunctionDialog"
		CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
		Me.DXPanelBottom.ResumeLayout(False)
		Me.DXPanelBottom.PerformLayout()
		CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
		Me.DXPanelMain.ResumeLayout(False)
		CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
		Me.DXPanelRoot.ResumeLayout(False)
		CType(Me.DXPanelSeparator1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

    Friend WithEvents PalDistSelector As PalDistributionSelector
    Private WithEvents DXPanelSeparator1 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXButtonExcelCell As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonFavorites As DevExpress.XtraEditors.SimpleButton
	Private WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
End Class
