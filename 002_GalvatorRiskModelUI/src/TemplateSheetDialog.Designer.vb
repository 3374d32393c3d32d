<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TemplateSheetDialog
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
    'It can be modified using the Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TemplateSheetDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupDestination = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelPlacement = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelApplicationType = New DevExpress.XtraEditors.LabelControl()
        Me.DXComboExcelWorkbookType = New DevExpress.XtraEditors.ComboBoxEdit()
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
        CType(Me.DXGroupDestination, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupDestination.SuspendLayout()
        Me.TLPanelPlacement.SuspendLayout()
        CType(Me.DXComboExcelWorkbookType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonDefaults)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 163)
        Me.DXPanelBottom.Size = New System.Drawing.Size(424, 24)
        Me.DXPanelBottom.TabIndex = 10
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonDefaults, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(424, 152)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(434, 192)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXGroupDestination, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelPrompt, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(424, 152)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'DXGroupDestination
        '
        Me.DXGroupDestination.AutoSize = True
        Me.DXGroupDestination.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DXGroupDestination.Controls.Add(Me.TLPanelPlacement)
        Me.DXGroupDestination.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupDestination.Location = New System.Drawing.Point(0, 94)
        Me.DXGroupDestination.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupDestination.Name = "DXGroupDestination"
        Me.DXGroupDestination.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupDestination.Size = New System.Drawing.Size(424, 58)
        Me.DXGroupDestination.TabIndex = 5
        Me.DXGroupDestination.Text = "Destination"
        '
        'TLPanelPlacement
        '
        Me.TLPanelPlacement.ColumnCount = 2
        Me.TLPanelPlacement.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPanelPlacement.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLPanelPlacement.Controls.Add(Me.DXLabelApplicationType, 0, 0)
        Me.TLPanelPlacement.Controls.Add(Me.DXComboExcelWorkbookType, 1, 0)
        Me.TLPanelPlacement.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelPlacement.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelPlacement.Name = "TLPanelPlacement"
        Me.TLPanelPlacement.RowCount = 2
        Me.TLPanelPlacement.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelPlacement.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelPlacement.Size = New System.Drawing.Size(406, 23)
        Me.TLPanelPlacement.TabIndex = 6
        '
        'DXLabelApplicationType
        '
        Me.DXLabelApplicationType.Location = New System.Drawing.Point(3, 5)
        Me.DXLabelApplicationType.Margin = New System.Windows.Forms.Padding(3, 5, 0, 0)
        Me.DXLabelApplicationType.Name = "DXLabelApplicationType"
        Me.DXLabelApplicationType.Size = New System.Drawing.Size(37, 13)
        Me.DXLabelApplicationType.TabIndex = 7
        Me.DXLabelApplicationType.Text = "Send to"
        '
        'DXComboExcelWorkbookType
        '
        Me.DXComboExcelWorkbookType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXComboExcelWorkbookType.Location = New System.Drawing.Point(165, 3)
        Me.DXComboExcelWorkbookType.Name = "DXComboExcelWorkbookType"
        Me.DXComboExcelWorkbookType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboExcelWorkbookType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.DXComboExcelWorkbookType.Size = New System.Drawing.Size(238, 20)
        Me.DXComboExcelWorkbookType.TabIndex = 8
        '
        'DXLabelPrompt
        '
        Me.DXLabelPrompt.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelPrompt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelPrompt.Location = New System.Drawing.Point(5, 3)
        Me.DXLabelPrompt.Margin = New System.Windows.Forms.Padding(5, 3, 3, 3)
        Me.DXLabelPrompt.Name = "DXLabelPrompt"
        Me.DXLabelPrompt.Size = New System.Drawing.Size(416, 78)
        Me.DXLabelPrompt.TabIndex = 4
        Me.DXLabelPrompt.Text = resources.GetString("DXLabelPrompt.Text")
        Me.DXLabelPrompt.UseMnemonic = False
        '
        'DXDropDownButtonDefaults
        '
        Me.DXDropDownButtonDefaults.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonDefaults.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonDefaults.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonDefaults.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXDropDownButtonDefaults.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults"
        Me.DXDropDownButtonDefaults.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonDefaults.TabIndex = 13
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 12
        '
        'TemplateSheetDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 192)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "TemplateSheetDialog"
        Me.Text = "TemplateSheetDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.DXGroupDestination, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupDestination.ResumeLayout(False)
        Me.TLPanelPlacement.ResumeLayout(False)
        Me.TLPanelPlacement.PerformLayout()
        CType(Me.DXComboExcelWorkbookType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXLabelPrompt As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXGroupDestination As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelPlacement As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelApplicationType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXComboExcelWorkbookType As DevExpress.XtraEditors.ComboBoxEdit
End Class
