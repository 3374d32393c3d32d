<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FixedParameterDialog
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
    Me.DXGroupParameters = New DevExpress.XtraEditors.GroupControl()
    Me.TLPanelParameters = New System.Windows.Forms.TableLayoutPanel()
    Me.DXCheckParameterDummy = New DevExpress.XtraEditors.CheckEdit()
    Me.PalTextEditValueDummy = New Galvator.DT.CoreUI.PalTextEdit()
    CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.DXPanelMain.SuspendLayout()
    CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.DXPanelRoot.SuspendLayout()
    CType(Me.DXGroupParameters, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.DXGroupParameters.SuspendLayout()
    Me.TLPanelParameters.SuspendLayout()
    CType(Me.DXCheckParameterDummy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.PalTextEditValueDummy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'DXPanelBottom
    '
    Me.DXPanelBottom.Location = New System.Drawing.Point(5, 145)
    Me.DXPanelBottom.Size = New System.Drawing.Size(286, 24)
    '
    'DXPanelMain
    '
    Me.DXPanelMain.Controls.Add(Me.DXGroupParameters)
    Me.DXPanelMain.Size = New System.Drawing.Size(286, 135)
    Me.DXPanelMain.TabIndex = 2
    '
    'DXPanelRoot
    '
    Me.DXPanelRoot.Size = New System.Drawing.Size(296, 174)
    '
    'DXGroupParameters
    '
    Me.DXGroupParameters.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
    Me.DXGroupParameters.Appearance.Options.UseBackColor = True
    Me.DXGroupParameters.AutoSize = True
    Me.DXGroupParameters.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.DXGroupParameters.Controls.Add(Me.TLPanelParameters)
    Me.DXGroupParameters.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DXGroupParameters.Location = New System.Drawing.Point(0, 0)
    Me.DXGroupParameters.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
    Me.DXGroupParameters.Name = "DXGroupParameters"
    Me.DXGroupParameters.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
    Me.DXGroupParameters.Size = New System.Drawing.Size(286, 135)
    Me.DXGroupParameters.TabIndex = 3
    Me.DXGroupParameters.Text = "Specify Parameters to Fix"
    '
    'TLPanelParameters
    '
    Me.TLPanelParameters.AutoSize = True
    Me.TLPanelParameters.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.TLPanelParameters.BackColor = System.Drawing.Color.Transparent
    Me.TLPanelParameters.ColumnCount = 2
    Me.TLPanelParameters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.TLPanelParameters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TLPanelParameters.Controls.Add(Me.DXCheckParameterDummy, 0, 0)
    Me.TLPanelParameters.Controls.Add(Me.PalTextEditValueDummy, 1, 0)
    Me.TLPanelParameters.Dock = System.Windows.Forms.DockStyle.Top
    Me.TLPanelParameters.Location = New System.Drawing.Point(9, 28)
    Me.TLPanelParameters.Name = "TLPanelParameters"
    Me.TLPanelParameters.RowCount = 1
    Me.TLPanelParameters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
    Me.TLPanelParameters.Size = New System.Drawing.Size(268, 26)
    Me.TLPanelParameters.TabIndex = 4
    '
    'DXCheckParameterDummy
    '
    Me.DXCheckParameterDummy.Dock = System.Windows.Forms.DockStyle.Top
    Me.DXCheckParameterDummy.Location = New System.Drawing.Point(3, 3)
    Me.DXCheckParameterDummy.Name = "DXCheckParameterDummy"
    Me.DXCheckParameterDummy.Properties.AutoWidth = True
    Me.DXCheckParameterDummy.Properties.Caption = "DXCheckParameterDummy"
    Me.DXCheckParameterDummy.Size = New System.Drawing.Size(150, 20)
    Me.DXCheckParameterDummy.TabIndex = 0
    '
    'PalTextEditValueDummy
    '
    Me.PalTextEditValueDummy.Dock = System.Windows.Forms.DockStyle.Top
    Me.PalTextEditValueDummy.Location = New System.Drawing.Point(159, 3)
    Me.PalTextEditValueDummy.Name = "PalTextEditValueDummy"
    Me.PalTextEditValueDummy.Size = New System.Drawing.Size(106, 20)
    Me.PalTextEditValueDummy.TabIndex = 1
    '
    'FixedParameterDialog
    '
    Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
    Me.Appearance.Options.UseBackColor = True
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.ClientSize = New System.Drawing.Size(296, 174)
    Me.Location = New System.Drawing.Point(0, 0)
    Me.Name = "FixedParameterDialog"
    Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
    CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.DXPanelMain.ResumeLayout(False)
    Me.DXPanelMain.PerformLayout()
    CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
    Me.DXPanelRoot.ResumeLayout(False)
    CType(Me.DXGroupParameters, System.ComponentModel.ISupportInitialize).EndInit()
    Me.DXGroupParameters.ResumeLayout(False)
    Me.DXGroupParameters.PerformLayout()
    Me.TLPanelParameters.ResumeLayout(False)
    Me.TLPanelParameters.PerformLayout()
    CType(Me.DXCheckParameterDummy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.PalTextEditValueDummy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents DXGroupParameters As DevExpress.XtraEditors.GroupControl
  Friend WithEvents TLPanelParameters As TableLayoutPanel
  Friend WithEvents DXCheckParameterDummy As DevExpress.XtraEditors.CheckEdit
  Friend WithEvents PalTextEditValueDummy As DT.CoreUI.PalTextEdit
End Class
