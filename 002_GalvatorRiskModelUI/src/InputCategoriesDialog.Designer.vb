<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputCategoriesDialog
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
        Me.ExcelComboCategories = New Galvator.DT.XLUtil.ExcelComboEdit()
        Me.PalRadioCategoryOptions = New Galvator.DT.CoreUI.PalRadioGroup()
        Me.PalGroupCategoryOptions = New Galvator.DT.CoreUI.PalGroupControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalRadioCategoryOptions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupCategoryOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupCategoryOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 94)
        Me.DXPanelBottom.Size = New System.Drawing.Size(338, 24)
        Me.DXPanelBottom.TabIndex = 7
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalGroupCategoryOptions)
        Me.DXPanelMain.Size = New System.Drawing.Size(338, 84)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(348, 123)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.ExcelComboCategories, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PalRadioCategoryOptions, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(7, 23)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(322, 57)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'ExcelComboCategories
        '
        Me.ExcelComboCategories.ButtonToolTip = ""
        Me.ExcelComboCategories.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelComboCategories.Location = New System.Drawing.Point(103, 31)
        Me.ExcelComboCategories.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelComboCategories.Name = "ExcelComboCategories"
        Me.ExcelComboCategories.Size = New System.Drawing.Size(216, 20)
        Me.ExcelComboCategories.TabIndex = 6
        Me.ExcelComboCategories.TextEditingAllowed = True
        Me.ExcelComboCategories.TextEditToolTip = ""
        '
        'PalRadioCategoryOptions
        '
        Me.PalRadioCategoryOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalRadioCategoryOptions.Location = New System.Drawing.Point(0, 0)
        Me.PalRadioCategoryOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.PalRadioCategoryOptions.Name = "PalRadioCategoryOptions"
        Me.PalRadioCategoryOptions.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioCategoryOptions.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioCategoryOptions.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioCategoryOptions.Properties.Columns = 1
        Me.PalRadioCategoryOptions.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Auto"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Specific")})
        Me.TableLayoutPanel1.SetRowSpan(Me.PalRadioCategoryOptions, 2)
        Me.PalRadioCategoryOptions.Size = New System.Drawing.Size(100, 57)
        Me.PalRadioCategoryOptions.TabIndex = 5
        '
        'PalGroupCategoryOptions
        '
        Me.PalGroupCategoryOptions.AutoSize = True
        Me.PalGroupCategoryOptions.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupCategoryOptions.Controls.Add(Me.TableLayoutPanel1)
        Me.PalGroupCategoryOptions.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupCategoryOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupCategoryOptions.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupCategoryOptions.Name = "PalGroupCategoryOptions"
        Me.PalGroupCategoryOptions.Padding = New System.Windows.Forms.Padding(5, 0, 7, 2)
        Me.PalGroupCategoryOptions.Size = New System.Drawing.Size(338, 84)
        Me.PalGroupCategoryOptions.TabIndex = 3
        Me.PalGroupCategoryOptions.Text = "Category for Selected Inputs"
        '
        'InputCategoriesDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(348, 123)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "InputCategoriesDialog"
        Me.Text = "InputCategoriesDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PalRadioCategoryOptions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupCategoryOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupCategoryOptions.ResumeLayout(False)
        Me.PalGroupCategoryOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents ExcelComboCategories As Galvator.DT.XLUtil.ExcelComboEdit
    Friend WithEvents PalGroupCategoryOptions As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents PalRadioCategoryOptions As Galvator.DT.CoreUI.PalRadioGroup
End Class
