<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BorrowDialog
    Inherits CoreUI.GalvatorDialog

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BorrowDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupBorrowingPeriod = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TableLayoutPanelFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextDuration = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXCheckDate = New DevExpress.XtraEditors.CheckEdit()
        Me.PalTextDate = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXCheckDuration = New DevExpress.XtraEditors.CheckEdit()
        Me.DXLabelDescription2 = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelDescription1 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupBorrowingPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupBorrowingPeriod.SuspendLayout()
        Me.TableLayoutPanelFilter.SuspendLayout()
        CType(Me.PalTextDuration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckDuration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 270)
        Me.DXPanelBottom.Size = New System.Drawing.Size(376, 24)
        Me.DXPanelBottom.TabIndex = 14
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(376, 260)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(386, 299)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupBorrowingPeriod, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelDescription2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXLabelDescription1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(376, 260)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalGroupBorrowingPeriod
        '
        Me.PalGroupBorrowingPeriod.AutoSize = True
        Me.PalGroupBorrowingPeriod.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupBorrowingPeriod.Controls.Add(Me.TableLayoutPanelFilter)
        Me.PalGroupBorrowingPeriod.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupBorrowingPeriod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupBorrowingPeriod.Location = New System.Drawing.Point(0, 173)
        Me.PalGroupBorrowingPeriod.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupBorrowingPeriod.Name = "PalGroupBorrowingPeriod"
        Me.PalGroupBorrowingPeriod.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.PalGroupBorrowingPeriod.Size = New System.Drawing.Size(376, 87)
        Me.PalGroupBorrowingPeriod.TabIndex = 6
        Me.PalGroupBorrowingPeriod.Text = "Borrowing Period"
        '
        'TableLayoutPanelFilter
        '
        Me.TableLayoutPanelFilter.AutoSize = True
        Me.TableLayoutPanelFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanelFilter.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanelFilter.ColumnCount = 2
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelFilter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTextDuration, 1, 0)
        Me.TableLayoutPanelFilter.Controls.Add(Me.DXCheckDate, 0, 1)
        Me.TableLayoutPanelFilter.Controls.Add(Me.PalTextDate, 1, 1)
        Me.TableLayoutPanelFilter.Controls.Add(Me.DXCheckDuration, 0, 0)
        Me.TableLayoutPanelFilter.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanelFilter.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelFilter.Name = "TableLayoutPanelFilter"
        Me.TableLayoutPanelFilter.RowCount = 2
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelFilter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelFilter.Size = New System.Drawing.Size(358, 52)
        Me.TableLayoutPanelFilter.TabIndex = 7
        '
        'PalTextDuration
        '
        Me.PalTextDuration.Dock = System.Windows.Forms.DockStyle.Left
        Me.PalTextDuration.Location = New System.Drawing.Point(118, 3)
        Me.PalTextDuration.Name = "PalTextDuration"
        Me.PalTextDuration.Size = New System.Drawing.Size(126, 20)
        Me.PalTextDuration.TabIndex = 9
        '
        'DXCheckDate
        '
        Me.DXCheckDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckDate.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckDate.Name = "DXCheckDate"
        Me.DXCheckDate.Properties.Caption = "D&ate"
        Me.DXCheckDate.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgRadioButton1
        Me.DXCheckDate.Properties.RadioGroupIndex = 1
        Me.DXCheckDate.Size = New System.Drawing.Size(109, 20)
        Me.DXCheckDate.TabIndex = 11
        Me.DXCheckDate.TabStop = False
        '
        'PalTextDate
        '
        Me.PalTextDate.Dock = System.Windows.Forms.DockStyle.Left
        Me.PalTextDate.Location = New System.Drawing.Point(118, 29)
        Me.PalTextDate.Name = "PalTextDate"
        Me.PalTextDate.Size = New System.Drawing.Size(126, 20)
        Me.PalTextDate.TabIndex = 12
        '
        'DXCheckDuration
        '
        Me.DXCheckDuration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckDuration.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckDuration.Margin = New System.Windows.Forms.Padding(3, 3, 10, 3)
        Me.DXCheckDuration.Name = "DXCheckDuration"
        Me.DXCheckDuration.Properties.Caption = "&Duration (Days)"
        Me.DXCheckDuration.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgRadioButton1
        Me.DXCheckDuration.Properties.RadioGroupIndex = 1
        Me.DXCheckDuration.Size = New System.Drawing.Size(102, 20)
        Me.DXCheckDuration.TabIndex = 8
        Me.DXCheckDuration.TabStop = False
        '
        'DXLabelDescription2
        '
        Me.DXLabelDescription2.Appearance.Options.UseTextOptions = True
        Me.DXLabelDescription2.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DXLabelDescription2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXLabelDescription2, 2)
        Me.DXLabelDescription2.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelDescription2.Location = New System.Drawing.Point(3, 68)
        Me.DXLabelDescription2.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.DXLabelDescription2.Name = "DXLabelDescription2"
        Me.DXLabelDescription2.Size = New System.Drawing.Size(370, 78)
        Me.DXLabelDescription2.TabIndex = 5
        Me.DXLabelDescription2.Text = resources.GetString("DXLabelDescription2.Text")
        '
        'DXLabelDescription1
        '
        Me.DXLabelDescription1.Appearance.Options.UseTextOptions = True
        Me.DXLabelDescription1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.DXLabelDescription1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXLabelDescription1, 2)
        Me.DXLabelDescription1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelDescription1.Location = New System.Drawing.Point(3, 3)
        Me.DXLabelDescription1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.DXLabelDescription1.Name = "DXLabelDescription1"
        Me.DXLabelDescription1.Size = New System.Drawing.Size(370, 52)
        Me.DXLabelDescription1.TabIndex = 4
        Me.DXLabelDescription1.Text = resources.GetString("DXLabelDescription1.Text")
        '
        'BorrowDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(386, 299)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "BorrowDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupBorrowingPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupBorrowingPeriod.ResumeLayout(False)
        Me.PalGroupBorrowingPeriod.PerformLayout()
        Me.TableLayoutPanelFilter.ResumeLayout(False)
        CType(Me.PalTextDuration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckDuration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXLabelDescription1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelDescription2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalGroupBorrowingPeriod As CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanelFilter As TableLayoutPanel
    Friend WithEvents PalTextDuration As CoreUI.PalTextEdit
    Friend WithEvents DXCheckDate As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextDate As CoreUI.PalTextEdit
    Friend WithEvents DXCheckDuration As DevExpress.XtraEditors.CheckEdit
End Class
