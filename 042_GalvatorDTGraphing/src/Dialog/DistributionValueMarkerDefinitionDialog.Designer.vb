Namespace Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DistributionValueMarkerDefinitionDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelMarkerLabel = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.LabelMarkerValue = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.TextMarkerLabel = New Galvator.DT.CoreUI.PalTextEdit()
        Me.TextMarkerValue = New Galvator.DT.CoreUI.PalTextEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.TextMarkerLabel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextMarkerValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 63)
        Me.DXPanelBottom.Size = New System.Drawing.Size(280, 24)
        Me.DXPanelBottom.TabIndex = 8
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(280, 53)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(290, 92)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.LabelMarkerLabel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelMarkerValue, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TextMarkerLabel, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TextMarkerValue, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(280, 53)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'LabelMarkerLabel
        '
        Me.LabelMarkerLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelMarkerLabel.Location = New System.Drawing.Point(3, 6)
        Me.LabelMarkerLabel.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelMarkerLabel.Name = "LabelMarkerLabel"
        Me.LabelMarkerLabel.Size = New System.Drawing.Size(61, 13)
        Me.LabelMarkerLabel.TabIndex = 0
        Me.LabelMarkerLabel.Text = "Marker &Label"
        '
        'LabelMarkerValue
        '
        Me.LabelMarkerValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelMarkerValue.Location = New System.Drawing.Point(3, 32)
        Me.LabelMarkerValue.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.LabelMarkerValue.Name = "LabelMarkerValue"
        Me.LabelMarkerValue.Size = New System.Drawing.Size(62, 13)
        Me.LabelMarkerValue.TabIndex = 1
        Me.LabelMarkerValue.Text = "Marker &Value"
        '
        'TextMarkerLabel
        '
        Me.TextMarkerLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextMarkerLabel.Location = New System.Drawing.Point(143, 3)
        Me.TextMarkerLabel.Name = "TextMarkerLabel"
        Me.TextMarkerLabel.Size = New System.Drawing.Size(134, 20)
        Me.TextMarkerLabel.TabIndex = 2
        '
        'TextMarkerValue
        '
        Me.TextMarkerValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextMarkerValue.Location = New System.Drawing.Point(143, 29)
        Me.TextMarkerValue.Name = "TextMarkerValue"
        Me.TextMarkerValue.Size = New System.Drawing.Size(134, 20)
        Me.TextMarkerValue.TabIndex = 3
        '
        'DistributionValueMarkerDefinitionDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(290, 92)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "DistributionValueMarkerDefinitionDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Define Custom Marker"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.TextMarkerLabel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextMarkerValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelMarkerLabel As CoreUI.PalTLPLabel
    Friend WithEvents LabelMarkerValue As CoreUI.PalTLPLabel
    Friend WithEvents TextMarkerLabel As CoreUI.PalTextEdit
    Friend WithEvents TextMarkerValue As CoreUI.PalTextEdit
End Class
End Namespace
