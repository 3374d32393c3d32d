<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RandomSeedDialog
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
        Me.TLPanelOuter = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckUseIndividualSeed = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalGroupRandomNumbers = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TLPanelInner = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelGenerator = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelSeedValue = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXComboGenerator = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PalTextSeedValue = New Galvator.DT.CoreUI.PalTextEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelOuter.SuspendLayout()
        CType(Me.PalTLPCheckUseIndividualSeed.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupRandomNumbers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupRandomNumbers.SuspendLayout()
        Me.TLPanelInner.SuspendLayout()
        CType(Me.DXComboGenerator.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextSeedValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 121)
        Me.DXPanelBottom.Size = New System.Drawing.Size(276, 24)
        Me.DXPanelBottom.TabIndex = 13
        '
        'DXPanelMain
        '
        Me.DXPanelMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DXPanelMain.Controls.Add(Me.PalGroupRandomNumbers)
        Me.DXPanelMain.Controls.Add(Me.TLPanelOuter)
        Me.DXPanelMain.Size = New System.Drawing.Size(276, 111)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(286, 150)
        '
        'TLPanelOuter
        '
        Me.TLPanelOuter.AutoSize = True
        Me.TLPanelOuter.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelOuter.ColumnCount = 1
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Controls.Add(Me.PalTLPCheckUseIndividualSeed, 0, 0)
        Me.TLPanelOuter.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelOuter.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelOuter.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelOuter.Name = "TLPanelOuter"
        Me.TLPanelOuter.RowCount = 2
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Size = New System.Drawing.Size(276, 27)
        Me.TLPanelOuter.TabIndex = 3
        '
        'PalTLPCheckUseIndividualSeed
        '
        Me.PalTLPCheckUseIndividualSeed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckUseIndividualSeed.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckUseIndividualSeed.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckUseIndividualSeed.Name = "PalTLPCheckUseIndividualSeed"
        Me.PalTLPCheckUseIndividualSeed.Properties.Caption = "&Individually Seed this Distribution"
        Me.PalTLPCheckUseIndividualSeed.Size = New System.Drawing.Size(270, 20)
        Me.PalTLPCheckUseIndividualSeed.TabIndex = 4
        '
        'PalGroupRandomNumbers
        '
        Me.PalGroupRandomNumbers.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.PalGroupRandomNumbers.Appearance.Options.UseBackColor = True
        Me.PalGroupRandomNumbers.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupRandomNumbers.Controls.Add(Me.TLPanelInner)
        Me.PalGroupRandomNumbers.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupRandomNumbers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupRandomNumbers.Location = New System.Drawing.Point(0, 27)
        Me.PalGroupRandomNumbers.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupRandomNumbers.Name = "PalGroupRandomNumbers"
        Me.PalGroupRandomNumbers.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupRandomNumbers.Size = New System.Drawing.Size(276, 84)
        Me.PalGroupRandomNumbers.TabIndex = 5
        Me.PalGroupRandomNumbers.Text = "Random Number"
        '
        'TLPanelInner
        '
        Me.TLPanelInner.AutoSize = True
        Me.TLPanelInner.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelInner.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelInner.ColumnCount = 2
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelInner.Controls.Add(Me.PalTLPLabelGenerator, 0, 0)
        Me.TLPanelInner.Controls.Add(Me.PalTLPLabelSeedValue, 0, 1)
        Me.TLPanelInner.Controls.Add(Me.DXComboGenerator, 1, 0)
        Me.TLPanelInner.Controls.Add(Me.PalTextSeedValue, 1, 1)
        Me.TLPanelInner.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelInner.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelInner.Name = "TLPanelInner"
        Me.TLPanelInner.RowCount = 2
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInner.Size = New System.Drawing.Size(258, 52)
        Me.TLPanelInner.TabIndex = 6
        '
        'PalTLPLabelGenerator
        '
        Me.PalTLPLabelGenerator.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelGenerator.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelGenerator.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelGenerator.Margin = New System.Windows.Forms.Padding(3, 6, 30, 3)
        Me.PalTLPLabelGenerator.Name = "PalTLPLabelGenerator"
        Me.PalTLPLabelGenerator.Size = New System.Drawing.Size(49, 13)
        Me.PalTLPLabelGenerator.TabIndex = 7
        Me.PalTLPLabelGenerator.Text = "&Generator"
        '
        'PalTLPLabelSeedValue
        '
        Me.PalTLPLabelSeedValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelSeedValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelSeedValue.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelSeedValue.Margin = New System.Windows.Forms.Padding(3, 6, 30, 3)
        Me.PalTLPLabelSeedValue.Name = "PalTLPLabelSeedValue"
        Me.PalTLPLabelSeedValue.Size = New System.Drawing.Size(53, 13)
        Me.PalTLPLabelSeedValue.TabIndex = 10
        Me.PalTLPLabelSeedValue.Text = "&Seed Value"
        '
        'DXComboGenerator
        '
        Me.DXComboGenerator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXComboGenerator.Location = New System.Drawing.Point(89, 3)
        Me.DXComboGenerator.Name = "DXComboGenerator"
        Me.DXComboGenerator.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboGenerator.Properties.DropDownRows = 8
        Me.DXComboGenerator.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.DXComboGenerator.Size = New System.Drawing.Size(166, 20)
        Me.DXComboGenerator.TabIndex = 8
        '
        'PalTextSeedValue
        '
        Me.PalTextSeedValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextSeedValue.Location = New System.Drawing.Point(89, 29)
        Me.PalTextSeedValue.Name = "PalTextSeedValue"
        Me.PalTextSeedValue.Size = New System.Drawing.Size(166, 20)
        Me.PalTextSeedValue.TabIndex = 11
        '
        'RandomSeedDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(286, 150)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "RandomSeedDialog"
        Me.Text = "Random Number Seed"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelOuter.ResumeLayout(False)
        CType(Me.PalTLPCheckUseIndividualSeed.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupRandomNumbers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupRandomNumbers.ResumeLayout(False)
        Me.PalGroupRandomNumbers.PerformLayout()
        Me.TLPanelInner.ResumeLayout(False)
        Me.TLPanelInner.PerformLayout()
        CType(Me.DXComboGenerator.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextSeedValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TLPanelOuter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupRandomNumbers As DT.CoreUI.PalGroupControl
    Friend WithEvents TLPanelInner As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelGenerator As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelSeedValue As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPCheckUseIndividualSeed As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents DXComboGenerator As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTextSeedValue As DT.CoreUI.PalTextEdit
End Class
