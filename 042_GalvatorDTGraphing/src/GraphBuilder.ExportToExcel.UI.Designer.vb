<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ChartInExcelOptionsDialog
    Inherits CoreUI.GalvatorDialog

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupPlacement = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXRadioGroupPlacement = New DevExpress.XtraEditors.RadioGroup()
        Me.PalGroupChartFormat = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXRadioGroupDisplayFormat = New DevExpress.XtraEditors.RadioGroup()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.PalGroupPlacement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupPlacement.SuspendLayout()
        CType(Me.DXRadioGroupPlacement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalGroupChartFormat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupChartFormat.SuspendLayout()
        CType(Me.DXRadioGroupDisplayFormat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 219)
        Me.DXPanelBottom.Size = New System.Drawing.Size(272, 24)
        Me.DXPanelBottom.TabIndex = 10
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel3)
        Me.DXPanelMain.Size = New System.Drawing.Size(272, 209)
        Me.DXPanelMain.TabIndex = 4
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(282, 248)
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupPlacement, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.PalGroupChartFormat, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(272, 209)
        Me.TableLayoutPanel3.TabIndex = 5
        '
        'PalGroupPlacement
        '
        Me.PalGroupPlacement.AutoSize = True
        Me.PalGroupPlacement.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupPlacement.Controls.Add(Me.DXRadioGroupPlacement)
        Me.PalGroupPlacement.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupPlacement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupPlacement.Location = New System.Drawing.Point(0, 112)
        Me.PalGroupPlacement.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PalGroupPlacement.Name = "PalGroupPlacement"
        Me.PalGroupPlacement.Padding = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.PalGroupPlacement.Size = New System.Drawing.Size(272, 97)
        Me.PalGroupPlacement.TabIndex = 8
        Me.PalGroupPlacement.Text = "Placement"
        '
        'DXRadioGroupPlacement
        '
        Me.DXRadioGroupPlacement.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXRadioGroupPlacement.Location = New System.Drawing.Point(9, 20)
        Me.DXRadioGroupPlacement.Margin = New System.Windows.Forms.Padding(0, 3, 3, 0)
        Me.DXRadioGroupPlacement.Name = "DXRadioGroupPlacement"
        Me.DXRadioGroupPlacement.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXRadioGroupPlacement.Properties.Appearance.Options.UseBackColor = True
        Me.DXRadioGroupPlacement.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXRadioGroupPlacement.Properties.Columns = 1
        Me.DXRadioGroupPlacement.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(ChartInExcelPlacement.NewWorkbook, "New Work&book"), New DevExpress.XtraEditors.Controls.RadioGroupItem(ChartInExcelPlacement.ActiveWorkbook, "New Work&sheet in Active Workbook"), New DevExpress.XtraEditors.Controls.RadioGroupItem(ChartInExcelPlacement.SpecificCell, "&Custom Location")})
        Me.DXRadioGroupPlacement.Size = New System.Drawing.Size(254, 75)
        Me.DXRadioGroupPlacement.TabIndex = 9
        '
        'PalGroupChartFormat
        '
        Me.PalGroupChartFormat.AutoSize = True
        Me.PalGroupChartFormat.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupChartFormat.Controls.Add(Me.DXRadioGroupDisplayFormat)
        Me.PalGroupChartFormat.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupChartFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupChartFormat.Location = New System.Drawing.Point(0, 5)
        Me.PalGroupChartFormat.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.PalGroupChartFormat.Name = "PalGroupChartFormat"
        Me.PalGroupChartFormat.Padding = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.PalGroupChartFormat.Size = New System.Drawing.Size(272, 97)
        Me.PalGroupChartFormat.TabIndex = 6
        Me.PalGroupChartFormat.Text = "Display Format"
        '
        'DXRadioGroupDisplayFormat
        '
        Me.DXRadioGroupDisplayFormat.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXRadioGroupDisplayFormat.Location = New System.Drawing.Point(9, 20)
        Me.DXRadioGroupDisplayFormat.Margin = New System.Windows.Forms.Padding(0, 3, 3, 0)
        Me.DXRadioGroupDisplayFormat.Name = "DXRadioGroupDisplayFormat"
        Me.DXRadioGroupDisplayFormat.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXRadioGroupDisplayFormat.Properties.Appearance.Options.UseBackColor = True
        Me.DXRadioGroupDisplayFormat.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXRadioGroupDisplayFormat.Properties.Columns = 1
        Me.DXRadioGroupDisplayFormat.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(ChartInExcelDisplayFormat.ExcelNativeChart, "&Native Excel Chart"), New DevExpress.XtraEditors.Controls.RadioGroupItem(ChartInExcelDisplayFormat.MetafilePicture, "Picture (&Metafile Image)"), New DevExpress.XtraEditors.Controls.RadioGroupItem(ChartInExcelDisplayFormat.BitmapPicture, "Picture (&Bitmap Image)")})
        Me.DXRadioGroupDisplayFormat.Size = New System.Drawing.Size(254, 75)
        Me.DXRadioGroupDisplayFormat.TabIndex = 7
        '
        'ChartInExcelOptionsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(282, 248)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ChartInExcelOptionsDialog"
        Me.Text = "Chart in Excel Options"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.PalGroupPlacement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupPlacement.ResumeLayout(False)
        CType(Me.DXRadioGroupPlacement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalGroupChartFormat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupChartFormat.ResumeLayout(False)
        CType(Me.DXRadioGroupDisplayFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupChartFormat As CoreUI.PalGroupControl
    Friend WithEvents DXRadioGroupDisplayFormat As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents PalGroupPlacement As CoreUI.PalGroupControl
    Friend WithEvents DXRadioGroupPlacement As DevExpress.XtraEditors.RadioGroup

End Class
