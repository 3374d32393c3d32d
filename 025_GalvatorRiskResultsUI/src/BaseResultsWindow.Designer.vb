<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BaseResultsWindow
    Inherits Galvator.DT.CoreUI.GalvatorWindow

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BaseResultsWindow))
        Me.DXDropDownButtonExport = New DevExpress.XtraEditors.DropDownButton()
        Me.DXDropDownButtonSimulation = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator2 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparator4 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparatorOverlays = New DevExpress.XtraEditors.PanelControl()
        Me.DXCheckButtonFilter = New DevExpress.XtraEditors.CheckButton()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator6 = New DevExpress.XtraEditors.PanelControl()
        Me.PanelControl3 = New DevExpress.XtraEditors.PanelControl()
        Me.DXDropDownButtonOverlays = New DevExpress.XtraEditors.DropDownButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparatorOverlays, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator6)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl3)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonOverlays)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparatorOverlays)
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonFilter)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator4)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator2)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonExport)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSimulation)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 432)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSimulation, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonExport, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator2, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator4, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonFilter, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparatorOverlays, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonOverlays, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator6, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Size = New System.Drawing.Size(774, 421)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(784, 461)
        '
        'DXDropDownButtonExport
        '
        Me.DXDropDownButtonExport.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXDropDownButtonExport.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.ShowAlways
        Me.DXDropDownButtonExport.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonExport.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonExport.Location = New System.Drawing.Point(711, 0)
        Me.DXDropDownButtonExport.Name = "DXDropDownButtonExport"
        Me.DXDropDownButtonExport.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonExport.TabIndex = 8
        Me.DXDropDownButtonExport.Text = "&Export"
        '
        'DXDropDownButtonSimulation
        '
        Me.DXDropDownButtonSimulation.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSimulation.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.ShowAlways
        Me.DXDropDownButtonSimulation.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonSimulation.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonSimulation.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonSimulation.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonSimulation.Name = "DXDropDownButtonSimulation"
        Me.DXDropDownButtonSimulation.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonSimulation.TabIndex = 4
        Me.DXDropDownButtonSimulation.Text = "Simulation"
        '
        'DXPanelSeparator2
        '
        Me.DXPanelSeparator2.AutoSize = True
        Me.DXPanelSeparator2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator2.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparator2.Location = New System.Drawing.Point(707, 0)
        Me.DXPanelSeparator2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator2.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator2.Name = "DXPanelSeparator2"
        Me.DXPanelSeparator2.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator2.TabIndex = 15
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.AutoSize = True
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator3.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 10
        '
        'DXPanelSeparator4
        '
        Me.DXPanelSeparator4.AutoSize = True
        Me.DXPanelSeparator4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator4.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator4.Location = New System.Drawing.Point(52, 0)
        Me.DXPanelSeparator4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator4.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator4.Name = "DXPanelSeparator4"
        Me.DXPanelSeparator4.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator4.TabIndex = 11
        '
        'DXPanelSeparatorOverlays
        '
        Me.DXPanelSeparatorOverlays.AutoSize = True
        Me.DXPanelSeparatorOverlays.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparatorOverlays.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparatorOverlays.Location = New System.Drawing.Point(80, 0)
        Me.DXPanelSeparatorOverlays.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparatorOverlays.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparatorOverlays.Name = "DXPanelSeparatorOverlays"
        Me.DXPanelSeparatorOverlays.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparatorOverlays.TabIndex = 12
        '
        'DXCheckButtonFilter
        '
        Me.DXCheckButtonFilter.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonFilter.ImageOptions.Image = CType(resources.GetObject("DXCheckButtonFilter.ImageOptions.Image"), System.Drawing.Image)
        Me.DXCheckButtonFilter.ImageOptions.ImageToTextIndent = 0
        Me.DXCheckButtonFilter.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXCheckButtonFilter.Location = New System.Drawing.Point(56, 0)
        Me.DXCheckButtonFilter.Name = "DXCheckButtonFilter"
        Me.DXCheckButtonFilter.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonFilter.TabIndex = 5
        Me.DXCheckButtonFilter.Text = "Filter"
        '
        'DXDropDownButtonSettings
        '
        Me.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.ShowAlways
        Me.DXDropDownButtonSettings.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonSettings.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(112, 0)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonSettings.TabIndex = 7
        Me.DXDropDownButtonSettings.Text = "Settings"
        '
        'DXPanelSeparator6
        '
        Me.DXPanelSeparator6.AutoSize = True
        Me.DXPanelSeparator6.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator6.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator6.Location = New System.Drawing.Point(136, 0)
        Me.DXPanelSeparator6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator6.MinimumSize = New System.Drawing.Size(16, 0)
        Me.DXPanelSeparator6.Name = "DXPanelSeparator6"
        Me.DXPanelSeparator6.Size = New System.Drawing.Size(16, 24)
        Me.DXPanelSeparator6.TabIndex = 14
        '
        'PanelControl3
        '
        Me.PanelControl3.AutoSize = True
        Me.PanelControl3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl3.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl3.Location = New System.Drawing.Point(108, 0)
        Me.PanelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl3.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl3.Name = "PanelControl3"
        Me.PanelControl3.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl3.TabIndex = 13
        '
        'DXDropDownButtonOverlays
        '
        Me.DXDropDownButtonOverlays.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonOverlays.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.ShowAlways
        Me.DXDropDownButtonOverlays.Location = New System.Drawing.Point(84, 0)
        Me.DXDropDownButtonOverlays.Name = "DXDropDownButtonOverlays"
        Me.DXDropDownButtonOverlays.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonOverlays.TabIndex = 6
        '
        'BaseResultsWindow2
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(784, 461)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "BaseResultsWindow2"
        Me.Text = "BaseResultsWindow2"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparatorOverlays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents DXDropDownButtonExport As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXDropDownButtonSimulation As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXPanelSeparator2 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXPanelSeparator4 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXPanelSeparatorOverlays As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXPanelSeparator6 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXCheckButtonFilter As DevExpress.XtraEditors.CheckButton
    Private WithEvents PanelControl3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXDropDownButtonOverlays As DevExpress.XtraEditors.DropDownButton
End Class
