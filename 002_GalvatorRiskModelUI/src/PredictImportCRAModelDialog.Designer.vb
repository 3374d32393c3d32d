<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PredictImportCRAModelDialog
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalFileSelectorSaveTo = New Galvator.DT.CoreUI.PalFileSelector()
        Me.PalTLPLabelSaveTo = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalGroupRisks = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TLPanelInner = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelCurrencyUnit = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTreeList = New DevExpress.XtraTreeList.TreeList()
        Me.PalComboEditCurrencyUnit = New Galvator.DT.CoreUI.PalComboEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupRisks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupRisks.SuspendLayout()
        Me.TLPanelInner.SuspendLayout()
        CType(Me.DXTreeList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboEditCurrencyUnit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 439)
        Me.DXPanelBottom.Size = New System.Drawing.Size(388, 24)
        Me.DXPanelBottom.TabIndex = 14
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(388, 429)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(398, 468)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalFileSelectorSaveTo, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPLabelSaveTo, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupRisks, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(388, 429)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalFileSelectorSaveTo
        '
        Me.PalFileSelectorSaveTo.AutoSize = True
        Me.PalFileSelectorSaveTo.ButtonCaption = "&Browse"
        Me.PalFileSelectorSaveTo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalFileSelectorSaveTo.FileDialogMode = Galvator.DT.CoreUI.PalFileSelector.DialogMode.OpenFile
        Me.PalFileSelectorSaveTo.Location = New System.Drawing.Point(46, 376)
        Me.PalFileSelectorSaveTo.Name = "PalFileSelectorSaveTo"
        Me.PalFileSelectorSaveTo.Size = New System.Drawing.Size(339, 20)
        Me.PalFileSelectorSaveTo.TabIndex = 13
        '
        'PalTLPLabelSaveTo
        '
        Me.PalTLPLabelSaveTo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelSaveTo.Location = New System.Drawing.Point(3, 379)
        Me.PalTLPLabelSaveTo.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelSaveTo.Name = "PalTLPLabelSaveTo"
        Me.PalTLPLabelSaveTo.Size = New System.Drawing.Size(37, 13)
        Me.PalTLPLabelSaveTo.TabIndex = 12
        Me.PalTLPLabelSaveTo.Text = "Save to"
        '
        'PalGroupRisks
        '
        Me.PalGroupRisks.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalGroupRisks, 2)
        Me.PalGroupRisks.Controls.Add(Me.TLPanelInner)
        Me.PalGroupRisks.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupRisks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupRisks.Location = New System.Drawing.Point(3, 3)
        Me.PalGroupRisks.Name = "PalGroupRisks"
        Me.PalGroupRisks.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupRisks.Size = New System.Drawing.Size(382, 367)
        Me.PalGroupRisks.TabIndex = 4
        Me.PalGroupRisks.Text = "Include Risks From"
        '
        'TLPanelInner
        '
        Me.TLPanelInner.AutoSize = True
        Me.TLPanelInner.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelInner.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelInner.ColumnCount = 3
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TLPanelInner.Controls.Add(Me.PalTLPLabelCurrencyUnit, 0, 1)
        Me.TLPanelInner.Controls.Add(Me.DXTreeList, 0, 0)
        Me.TLPanelInner.Controls.Add(Me.PalComboEditCurrencyUnit, 1, 1)
        Me.TLPanelInner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelInner.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelInner.Name = "TLPanelInner"
        Me.TLPanelInner.RowCount = 2
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInner.Size = New System.Drawing.Size(364, 332)
        Me.TLPanelInner.TabIndex = 5
        '
        'PalTLPLabelCurrencyUnit
        '
        Me.PalTLPLabelCurrencyUnit.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelCurrencyUnit.Location = New System.Drawing.Point(3, 312)
        Me.PalTLPLabelCurrencyUnit.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelCurrencyUnit.Name = "PalTLPLabelCurrencyUnit"
        Me.PalTLPLabelCurrencyUnit.Size = New System.Drawing.Size(66, 13)
        Me.PalTLPLabelCurrencyUnit.TabIndex = 9
        Me.PalTLPLabelCurrencyUnit.Text = "Currency Unit"
        '
        'DXTreeList
        '
        Me.TLPanelInner.SetColumnSpan(Me.DXTreeList, 3)
        Me.DXTreeList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTreeList.Location = New System.Drawing.Point(3, 3)
        Me.DXTreeList.Name = "DXTreeList"
        Me.DXTreeList.Size = New System.Drawing.Size(358, 300)
        Me.DXTreeList.TabIndex = 6
        '
        'PalComboEditCurrencyUnit
        '
        Me.PalComboEditCurrencyUnit.Location = New System.Drawing.Point(185, 309)
        Me.PalComboEditCurrencyUnit.Name = "PalComboEditCurrencyUnit"
        Me.PalComboEditCurrencyUnit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboEditCurrencyUnit.Size = New System.Drawing.Size(85, 20)
        Me.PalComboEditCurrencyUnit.TabIndex = 10
        '
        'PredictImportCRAModelDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(398, 468)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "PredictImportCRAModelDialog"
        Me.Text = "Import CRA Model"
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Auto
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupRisks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupRisks.ResumeLayout(False)
        Me.PalGroupRisks.PerformLayout()
        Me.TLPanelInner.ResumeLayout(False)
        Me.TLPanelInner.PerformLayout()
        CType(Me.DXTreeList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboEditCurrencyUnit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXTreeList As DevExpress.XtraTreeList.TreeList
    Friend WithEvents PalGroupRisks As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TLPanelInner As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelCurrencyUnit As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelSaveTo As Galvator.DT.CoreUI.PalTLPLabel
    Private WithEvents PalFileSelectorSaveTo As Galvator.DT.CoreUI.PalFileSelector
    Friend WithEvents PalComboEditCurrencyUnit As Galvator.DT.CoreUI.PalComboEdit
End Class
