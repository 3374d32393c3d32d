Imports System.ComponentModel
Imports System.Resources
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.CoreUI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SingleFilterDialog
    Inherits ResultsUI.BaseResultsDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(SingleFilterDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupResult = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXLabelResultInfo = New DevExpress.XtraEditors.LabelControl()
        Me.PalGroupFilterBounds = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXComboFilterValueType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DXLabelFilterValueType = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelFilterMin = New DevExpress.XtraEditors.LabelControl()
        Me.PalComboFilterMax = New Galvator.DT.CoreUI.PalComboEdit()
        Me.PalComboFilterMin = New Galvator.DT.CoreUI.PalComboEdit()
        Me.DXLabelFilterMax = New DevExpress.XtraEditors.LabelControl()
        Me.PalGroupFilterType = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXRadioGroupFilterType = New DevExpress.XtraEditors.RadioGroup()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupResult.SuspendLayout()
        CType(Me.PalGroupFilterBounds, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFilterBounds.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.DXComboFilterValueType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboFilterMax.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboFilterMin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupFilterType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupFilterType.SuspendLayout()
        CType(Me.DXRadioGroupFilterType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 329)
        Me.DXPanelBottom.Size = New System.Drawing.Size(274, 24)
        Me.DXPanelBottom.TabIndex = 19
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(274, 318)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(284, 358)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupResult, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFilterBounds, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupFilterType, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(274, 318)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalGroupResult
        '
        Me.PalGroupResult.AutoSize = True
        Me.PalGroupResult.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupResult.Controls.Add(Me.DXLabelResultInfo)
        Me.PalGroupResult.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupResult.Location = New System.Drawing.Point(0, 5)
        Me.PalGroupResult.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.PalGroupResult.Name = "PalGroupResult"
        Me.PalGroupResult.Padding = New System.Windows.Forms.Padding(10, 5, 5, 5)
        Me.PalGroupResult.Size = New System.Drawing.Size(274, 74)
        Me.PalGroupResult.TabIndex = 4
        Me.PalGroupResult.Text = "Apply Filter to"
        '
        'DXLabelResultInfo
        '
        Me.DXLabelResultInfo.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXLabelResultInfo.Appearance.Options.UseFont = True
        Me.DXLabelResultInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelResultInfo.Location = New System.Drawing.Point(12, 28)
        Me.DXLabelResultInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.DXLabelResultInfo.Name = "DXLabelResultInfo"
        Me.DXLabelResultInfo.Size = New System.Drawing.Size(53, 39)
        Me.DXLabelResultInfo.TabIndex = 5
        Me.DXLabelResultInfo.Text = "Name" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Description" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Cell"
        Me.DXLabelResultInfo.UseMnemonic = False
        '
        'PalGroupFilterBounds
        '
        Me.PalGroupFilterBounds.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFilterBounds.Controls.Add(Me.TableLayoutPanel2)
        Me.PalGroupFilterBounds.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFilterBounds.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupFilterBounds.Location = New System.Drawing.Point(0, 206)
        Me.PalGroupFilterBounds.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupFilterBounds.Name = "PalGroupFilterBounds"
        Me.PalGroupFilterBounds.Padding = New System.Windows.Forms.Padding(5)
        Me.PalGroupFilterBounds.Size = New System.Drawing.Size(274, 112)
        Me.PalGroupFilterBounds.TabIndex = 8
        Me.PalGroupFilterBounds.Text = "Filter Bounds"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.DXComboFilterValueType, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.DXLabelFilterValueType, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.DXLabelFilterMin, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.PalComboFilterMax, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.PalComboFilterMin, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.DXLabelFilterMax, 0, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(7, 28)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(260, 77)
        Me.TableLayoutPanel2.TabIndex = 9
        '
        'DXComboFilterValueType
        '
        Me.DXComboFilterValueType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXComboFilterValueType.Location = New System.Drawing.Point(107, 3)
        Me.DXComboFilterValueType.Name = "DXComboFilterValueType"
        Me.DXComboFilterValueType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXComboFilterValueType.Size = New System.Drawing.Size(150, 20)
        Me.DXComboFilterValueType.TabIndex = 11
        '
        'DXLabelFilterValueType
        '
        Me.DXLabelFilterValueType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelFilterValueType.Location = New System.Drawing.Point(5, 3)
        Me.DXLabelFilterValueType.Margin = New System.Windows.Forms.Padding(5, 3, 3, 3)
        Me.DXLabelFilterValueType.Name = "DXLabelFilterValueType"
        Me.DXLabelFilterValueType.Size = New System.Drawing.Size(96, 20)
        Me.DXLabelFilterValueType.TabIndex = 10
        Me.DXLabelFilterValueType.Text = "&Using"
        '
        'DXLabelFilterMin
        '
        Me.DXLabelFilterMin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelFilterMin.Location = New System.Drawing.Point(5, 29)
        Me.DXLabelFilterMin.Margin = New System.Windows.Forms.Padding(5, 3, 3, 3)
        Me.DXLabelFilterMin.Name = "DXLabelFilterMin"
        Me.DXLabelFilterMin.Size = New System.Drawing.Size(96, 20)
        Me.DXLabelFilterMin.TabIndex = 13
        Me.DXLabelFilterMin.Text = "&Minimum"
        '
        'PalComboFilterMax
        '
        Me.PalComboFilterMax.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboFilterMax.Location = New System.Drawing.Point(107, 55)
        Me.PalComboFilterMax.Name = "PalComboFilterMax"
        Me.PalComboFilterMax.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboFilterMax.Size = New System.Drawing.Size(150, 20)
        Me.PalComboFilterMax.TabIndex = 17
        '
        'PalComboFilterMin
        '
        Me.PalComboFilterMin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboFilterMin.Location = New System.Drawing.Point(107, 29)
        Me.PalComboFilterMin.Name = "PalComboFilterMin"
        Me.PalComboFilterMin.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboFilterMin.Size = New System.Drawing.Size(150, 20)
        Me.PalComboFilterMin.TabIndex = 14
        '
        'DXLabelFilterMax
        '
        Me.DXLabelFilterMax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelFilterMax.Location = New System.Drawing.Point(5, 55)
        Me.DXLabelFilterMax.Margin = New System.Windows.Forms.Padding(5, 3, 3, 3)
        Me.DXLabelFilterMax.Name = "DXLabelFilterMax"
        Me.DXLabelFilterMax.Size = New System.Drawing.Size(96, 20)
        Me.DXLabelFilterMax.TabIndex = 16
        Me.DXLabelFilterMax.Text = "M&aximum"
        '
        'PalGroupFilterType
        '
        Me.PalGroupFilterType.CaptionImageOptions.Location = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFilterType.Controls.Add(Me.DXRadioGroupFilterType)
        Me.PalGroupFilterType.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupFilterType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupFilterType.Location = New System.Drawing.Point(0, 89)
        Me.PalGroupFilterType.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupFilterType.Name = "PalGroupFilterType"
        Me.PalGroupFilterType.Padding = New System.Windows.Forms.Padding(5)
        Me.PalGroupFilterType.Size = New System.Drawing.Size(274, 107)
        Me.PalGroupFilterType.TabIndex = 6
        Me.PalGroupFilterType.Text = "Filter Type"
        '
        'DXRadioGroupFilterType
        '
        Me.DXRadioGroupFilterType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXRadioGroupFilterType.Location = New System.Drawing.Point(7, 28)
        Me.DXRadioGroupFilterType.Margin = New System.Windows.Forms.Padding(0)
        Me.DXRadioGroupFilterType.Name = "DXRadioGroupFilterType"
        Me.DXRadioGroupFilterType.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXRadioGroupFilterType.Properties.Appearance.Options.UseBackColor = True
        Me.DXRadioGroupFilterType.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXRadioGroupFilterType.Properties.Columns = 1
        Me.DXRadioGroupFilterType.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Disabled"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Standard"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Iteration")})
        Me.DXRadioGroupFilterType.Size = New System.Drawing.Size(260, 72)
        Me.DXRadioGroupFilterType.TabIndex = 7
        '
        'DXDropDownButtonSettings
        '
        Me.DXDropDownButtonSettings.AutoSize = True
        Me.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonSettings.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonSettings.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(22, 24)
        Me.DXDropDownButtonSettings.TabIndex = 21
        Me.DXDropDownButtonSettings.Text = "Simulation"
        '
        'SingleFilterDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 358)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "SingleFilterDialog"
        Me.Text = "SingleFilterDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupResult.ResumeLayout(False)
        Me.PalGroupResult.PerformLayout()
        CType(Me.PalGroupFilterBounds, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFilterBounds.ResumeLayout(False)
        Me.PalGroupFilterBounds.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.DXComboFilterValueType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboFilterMax.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboFilterMin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupFilterType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupFilterType.ResumeLayout(False)
        CType(Me.DXRadioGroupFilterType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXRadioGroupFilterType As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents DXComboFilterValueType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXLabelFilterValueType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelFilterMin As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalComboFilterMax As PalComboEdit
    Friend WithEvents PalComboFilterMin As PalComboEdit
    Friend WithEvents DXLabelFilterMax As DevExpress.XtraEditors.LabelControl
    Private WithEvents PalGroupFilterType As PalGroupControl
    Private WithEvents PalGroupFilterBounds As PalGroupControl
    Private WithEvents PalGroupResult As PalGroupControl
    Friend WithEvents DXLabelResultInfo As DevExpress.XtraEditors.LabelControl
    Private WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
End Class
