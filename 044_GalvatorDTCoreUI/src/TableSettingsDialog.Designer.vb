<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class TableSettingsDialog
    Inherits GalvatorDialog

    'Form overrides dispose to clean up the component list.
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
        Me.DXTableSettings = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewSettings = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        Me.PalGroupMain = New Galvator.DT.CoreUI.PalGroupControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXTableSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 232)
        Me.DXPanelBottom.Size = New System.Drawing.Size(474, 24)
        Me.DXPanelBottom.TabIndex = 9
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonDefaults, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalGroupMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(474, 222)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(484, 261)
        '
        'DXTableSettings
        '
        Me.DXTableSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTableSettings.Location = New System.Drawing.Point(7, 25)
        Me.DXTableSettings.MainView = Me.DXGridViewSettings
        Me.DXTableSettings.Name = "DXTableSettings"
        Me.DXTableSettings.Size = New System.Drawing.Size(460, 190)
        Me.DXTableSettings.TabIndex = 3
        Me.DXTableSettings.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewSettings})
        '
        'DXGridViewSettings
        '
        Me.DXGridViewSettings.GridControl = Me.DXTableSettings
        Me.DXGridViewSettings.Name = "DXGridViewSettings"
        '
        'DXDropDownButtonDefaults
        '
        Me.DXDropDownButtonDefaults.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonDefaults.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonDefaults.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults"
        Me.DXDropDownButtonDefaults.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonDefaults.TabIndex = 12
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 11
        '
        'PalGroupMain
        '
        Me.PalGroupMain.Controls.Add(Me.DXTableSettings)
        Me.PalGroupMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupMain.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupMain.Name = "PalGroupMain"
        Me.PalGroupMain.Padding = New System.Windows.Forms.Padding(5)
        Me.PalGroupMain.Size = New System.Drawing.Size(474, 222)
        Me.PalGroupMain.TabIndex = 2
        Me.PalGroupMain.Text = "Customize Table:"
        '
        'TableSettingsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(484, 261)
        Me.Name = "TableSettingsDialog"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXTableSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DXTableSettings As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewSettings As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PalGroupMain As PalGroupControl
End Class
