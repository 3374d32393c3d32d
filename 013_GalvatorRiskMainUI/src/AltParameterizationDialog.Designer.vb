<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AltParameterizationDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AltParameterizationDialog))
        Me.TLPanelOuter = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupParameters = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelParameters = New System.Windows.Forms.TableLayoutPanel()
        Me.DXCheckUseAltParameters = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckUseCumDescendingPercentiles = New DevExpress.XtraEditors.CheckEdit()
        Me.DXButtonWarning = New DevExpress.XtraEditors.SimpleButton()
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelOuter.SuspendLayout()
        CType(Me.DXGroupParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupParameters.SuspendLayout()
        CType(Me.DXCheckUseAltParameters.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckUseCumDescendingPercentiles.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 215)
        Me.DXPanelBottom.Size = New System.Drawing.Size(308, 24)
        Me.DXPanelBottom.TabIndex = 8
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonDefaults, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DXPanelMain.Controls.Add(Me.TLPanelOuter)
        Me.DXPanelMain.Size = New System.Drawing.Size(308, 205)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(318, 244)
        '
        'TLPanelOuter
        '
        Me.TLPanelOuter.AutoSize = True
        Me.TLPanelOuter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelOuter.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelOuter.ColumnCount = 1
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Controls.Add(Me.DXGroupParameters, 0, 2)
        Me.TLPanelOuter.Controls.Add(Me.DXCheckUseAltParameters, 0, 0)
        Me.TLPanelOuter.Controls.Add(Me.DXCheckUseCumDescendingPercentiles, 0, 1)
        Me.TLPanelOuter.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelOuter.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelOuter.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelOuter.Name = "TLPanelOuter"
        Me.TLPanelOuter.RowCount = 3
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelOuter.Size = New System.Drawing.Size(308, 92)
        Me.TLPanelOuter.TabIndex = 3
        '
        'DXGroupParameters
        '
        Me.DXGroupParameters.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupParameters.Appearance.Options.UseBackColor = True
        Me.DXGroupParameters.AutoSize = True
        Me.DXGroupParameters.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DXGroupParameters.Controls.Add(Me.TLPanelParameters)
        Me.DXGroupParameters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupParameters.Location = New System.Drawing.Point(0, 57)
        Me.DXGroupParameters.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.DXGroupParameters.Name = "DXGroupParameters"
        Me.DXGroupParameters.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupParameters.Size = New System.Drawing.Size(308, 35)
        Me.DXGroupParameters.TabIndex = 6
        Me.DXGroupParameters.Text = "Parameter Selection"
        '
        'TLPanelParameters
        '
        Me.TLPanelParameters.AutoSize = True
        Me.TLPanelParameters.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelParameters.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelParameters.ColumnCount = 4
        Me.TLPanelParameters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.TLPanelParameters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 99.0!))
        Me.TLPanelParameters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 66.0!))
        Me.TLPanelParameters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 498.0!))
        Me.TLPanelParameters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelParameters.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelParameters.Name = "TLPanelParameters"
        Me.TLPanelParameters.RowCount = 4
        Me.TLPanelParameters.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelParameters.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelParameters.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelParameters.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelParameters.Size = New System.Drawing.Size(290, 0)
        Me.TLPanelParameters.TabIndex = 7
        '
        'DXCheckUseAltParameters
        '
        Me.DXCheckUseAltParameters.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckUseAltParameters.Name = "DXCheckUseAltParameters"
        Me.DXCheckUseAltParameters.Properties.Caption = "Use Alternate Parameters"
        Me.DXCheckUseAltParameters.Size = New System.Drawing.Size(286, 20)
        Me.DXCheckUseAltParameters.TabIndex = 4
        '
        'DXCheckUseCumDescendingPercentiles
        '
        Me.DXCheckUseCumDescendingPercentiles.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckUseCumDescendingPercentiles.Name = "DXCheckUseCumDescendingPercentiles"
        Me.DXCheckUseCumDescendingPercentiles.Properties.Caption = "Specify Using Cumulative Descending Percentiles"
        Me.DXCheckUseCumDescendingPercentiles.Size = New System.Drawing.Size(286, 20)
        Me.DXCheckUseCumDescendingPercentiles.TabIndex = 5
        '
        'DXButtonWarning
        '
        Me.DXButtonWarning.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXButtonWarning.ImageOptions.Image = CType(resources.GetObject("DXButtonWarning.ImageOptions.Image"), System.Drawing.Image)
        Me.DXButtonWarning.Location = New System.Drawing.Point(288, 6)
        Me.DXButtonWarning.Name = "DXButtonWarning"
        Me.DXButtonWarning.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.DXButtonWarning.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonWarning.TabIndex = 19
        '
        'DXDropDownButtonDefaults
        '
        Me.DXDropDownButtonDefaults.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonDefaults.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonDefaults.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonDefaults.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults"
        Me.DXDropDownButtonDefaults.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonDefaults.TabIndex = 11
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 10
        '
        'AltParameterizationDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(318, 244)
        Me.Controls.Add(Me.DXButtonWarning)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "AltParameterizationDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        Me.Controls.SetChildIndex(Me.DXButtonWarning, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelOuter.ResumeLayout(False)
        Me.TLPanelOuter.PerformLayout()
        CType(Me.DXGroupParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupParameters.ResumeLayout(False)
        Me.DXGroupParameters.PerformLayout()
        CType(Me.DXCheckUseAltParameters.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckUseCumDescendingPercentiles.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TLPanelOuter As TableLayoutPanel
    Friend WithEvents DXCheckUseAltParameters As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXGroupParameters As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelParameters As TableLayoutPanel
    Friend WithEvents DXButtonWarning As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXCheckUseCumDescendingPercentiles As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
End Class
