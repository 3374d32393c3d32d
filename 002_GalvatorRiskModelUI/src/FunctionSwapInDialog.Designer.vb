<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FunctionSwapInDialog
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
        Me.PalGroupSwapPreviewChanges = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXRadioGroupSwapPreviewChanges = New DevExpress.XtraEditors.RadioGroup()
        Me.DXLabelPrompt = New DevExpress.XtraEditors.LabelControl()
        Me.DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupSwapPreviewChanges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupSwapPreviewChanges.SuspendLayout()
        CType(Me.DXRadioGroupSwapPreviewChanges.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 185)
        Me.DXPanelBottom.Size = New System.Drawing.Size(374, 24)
        Me.DXPanelBottom.TabIndex = 6
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonDefaults, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(374, 174)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(384, 214)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupSwapPreviewChanges, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelPrompt, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(374, 174)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'PalGroupSwapPreviewChanges
        '
        Me.PalGroupSwapPreviewChanges.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.BeforeText
        Me.PalGroupSwapPreviewChanges.Controls.Add(Me.DXRadioGroupSwapPreviewChanges)
        Me.PalGroupSwapPreviewChanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupSwapPreviewChanges.Location = New System.Drawing.Point(0, 42)
        Me.PalGroupSwapPreviewChanges.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupSwapPreviewChanges.Name = "PalGroupSwapPreviewChanges"
        Me.PalGroupSwapPreviewChanges.Padding = New System.Windows.Forms.Padding(5)
        Me.PalGroupSwapPreviewChanges.Size = New System.Drawing.Size(374, 132)
        Me.PalGroupSwapPreviewChanges.TabIndex = 4
        Me.PalGroupSwapPreviewChanges.Text = "Preview Changes"
        '
        'DXRadioGroupSwapPreviewChanges
        '
        Me.DXRadioGroupSwapPreviewChanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXRadioGroupSwapPreviewChanges.Location = New System.Drawing.Point(7, 25)
        Me.DXRadioGroupSwapPreviewChanges.Margin = New System.Windows.Forms.Padding(0)
        Me.DXRadioGroupSwapPreviewChanges.Name = "DXRadioGroupSwapPreviewChanges"
        Me.DXRadioGroupSwapPreviewChanges.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXRadioGroupSwapPreviewChanges.Properties.Appearance.Options.UseBackColor = True
        Me.DXRadioGroupSwapPreviewChanges.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXRadioGroupSwapPreviewChanges.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&All"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Only Where Formulas Or Static Values Were Modified"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Only &Where Formulas Were Modified"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&None")})
        Me.DXRadioGroupSwapPreviewChanges.Size = New System.Drawing.Size(360, 100)
        Me.DXRadioGroupSwapPreviewChanges.TabIndex = 5
        '
        'DXLabelPrompt
        '
        Me.DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelPrompt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelPrompt.Location = New System.Drawing.Point(5, 3)
        Me.DXLabelPrompt.Margin = New System.Windows.Forms.Padding(5, 3, 3, 3)
        Me.DXLabelPrompt.Name = "DXLabelPrompt"
        Me.DXLabelPrompt.Size = New System.Drawing.Size(366, 26)
        Me.DXLabelPrompt.TabIndex = 3
        Me.DXLabelPrompt.UseMnemonic = False
        Me.DXLabelPrompt.Text = "Swap-In will undo the actions performed during a Swap-Out, including the restorat" & _
            "ion of all your @RISK functions."
        '
        'DXDropDownButtonDefaults
        '
        Me.DXDropDownButtonDefaults.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownButtonDefaults.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonDefaults.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults"
        Me.DXDropDownButtonDefaults.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonDefaults.TabIndex = 9
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 8
        '
        'FunctionSwapInDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 214)
        Me.Name = "FunctionSwapInDialog"
        Me.Text = "SwapInDialog"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupSwapPreviewChanges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupSwapPreviewChanges.ResumeLayout(False)
        CType(Me.DXRadioGroupSwapPreviewChanges.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelPrompt As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Private WithEvents PalGroupSwapPreviewChanges As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents DXRadioGroupSwapPreviewChanges As [DevExpress].XtraEditors.RadioGroup
End Class
