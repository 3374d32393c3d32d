<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SingleGraphWindow
    Inherits CoreUI.GalvatorWindow

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SingleGraphWindow))
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.GraphCtrl = New Graphing.GraphControl()
        Me.DXDropDownButtonExport = New DevExpress.XtraEditors.DropDownButton()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator5 = New DevExpress.XtraEditors.PanelControl()
        Me.DXDropButtonDistDisplayFormat = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparatorGap = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparatorGap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropButtonDistDisplayFormat)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparatorGap)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator5)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonExport)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 439)
        Me.DXPanelBottom.Size = New System.Drawing.Size(743, 24)
        Me.DXPanelBottom.TabIndex = 4
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonExport, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator5, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparatorGap, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropButtonDistDisplayFormat, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.GraphCtrl)
        Me.DXPanelMain.Size = New System.Drawing.Size(743, 428)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(753, 468)
        '
        'GraphCtrl
        '
        Me.GraphCtrl.AllowDrop = True
        Me.GraphCtrl.BackColor = System.Drawing.Color.White
        Me.GraphCtrl.ChartInExcelEnabled = False
        Me.GraphCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GraphCtrl.Graph = Nothing
        Me.GraphCtrl.HelpFilePath = ""
        Me.GraphCtrl.InfoPanelEnabled = True
        Me.GraphCtrl.InfoPanelRememberView = True
        Me.GraphCtrl.Location = New System.Drawing.Point(0, 0)
        Me.GraphCtrl.Name = "GraphCtrl"
        Me.GraphCtrl.Redraw = True
        Me.GraphCtrl.RightClickEnabled = True
        Me.GraphCtrl.Size = New System.Drawing.Size(743, 428)
        Me.GraphCtrl.TabIndex = 3
        '
        'DXDropDownButtonExport
        '
        Me.DXDropDownButtonExport.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXDropDownButtonExport.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownButtonExport.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonExport.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonExport.Location = New System.Drawing.Point(680, 0)
        Me.DXDropDownButtonExport.Name = "DXDropDownButtonExport"
        Me.DXDropDownButtonExport.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonExport.TabIndex = 8
        Me.DXDropDownButtonExport.Text = "&Export"
        '
        'DXDropDownButtonSettings
        '
        Me.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownButtonSettings.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonSettings.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonSettings.TabIndex = 6
        Me.DXDropDownButtonSettings.Text = "&Settings"
        '
        'DXPanelSeparator5
        '
        Me.DXPanelSeparator5.AutoSize = True
        Me.DXPanelSeparator5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator5.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator5.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator5.Name = "DXPanelSeparator5"
        Me.DXPanelSeparator5.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator5.TabIndex = 10
        '
        'DXDropButtonDistDisplayFormat
        '
        Me.DXDropButtonDistDisplayFormat.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropButtonDistDisplayFormat.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropButtonDistDisplayFormat.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropButtonDistDisplayFormat.Location = New System.Drawing.Point(68, 0)
        Me.DXDropButtonDistDisplayFormat.Name = "DXDropButtonDistDisplayFormat"
        Me.DXDropButtonDistDisplayFormat.Size = New System.Drawing.Size(24, 24)
        Me.DXDropButtonDistDisplayFormat.TabIndex = 7
        '
        'DXPanelSeparatorGap
        '
        Me.DXPanelSeparatorGap.AutoSize = True
        Me.DXPanelSeparatorGap.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparatorGap.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparatorGap.Location = New System.Drawing.Point(52, 0)
        Me.DXPanelSeparatorGap.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparatorGap.MinimumSize = New System.Drawing.Size(16, 0)
        Me.DXPanelSeparatorGap.Name = "DXPanelSeparatorGap"
        Me.DXPanelSeparatorGap.Size = New System.Drawing.Size(16, 24)
        Me.DXPanelSeparatorGap.TabIndex = 11
        '
        'SingleGraphWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(753, 468)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimumSize = New System.Drawing.Size(263, 125)
        Me.Name = "SingleGraphWindow"
        Me.Text = "Galvator Graph"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparatorGap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents GraphCtrl As Graphing.GraphControl
    Private WithEvents DXDropDownButtonExport As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXPanelSeparator5 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXDropButtonDistDisplayFormat As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXPanelSeparatorGap As DevExpress.XtraEditors.PanelControl
End Class
