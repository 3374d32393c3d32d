<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExcelReportDestinationQueryDialog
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
        Me.PalGroupPlacement = New Galvator.DT.CoreUI.PalGroupControl()
        Me.DXRadioGroupPlacement = New DevExpress.XtraEditors.RadioGroup()
        Me.DXCheckExportActiveTableOnly = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PalGroupPlacement, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupPlacement.SuspendLayout()
        CType(Me.DXRadioGroupPlacement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckExportActiveTableOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 109)
        Me.DXPanelBottom.Size = New System.Drawing.Size(280, 24)
        Me.DXPanelBottom.TabIndex = 7
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelMain.Size = New System.Drawing.Size(280, 99)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(290, 138)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PalGroupPlacement, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DXCheckExportActiveTableOnly, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(280, 99)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'PalGroupPlacement
        '
        Me.PalGroupPlacement.AutoSize = True
        Me.PalGroupPlacement.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupPlacement.Controls.Add(Me.DXRadioGroupPlacement)
        Me.PalGroupPlacement.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupPlacement.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalGroupPlacement.Location = New System.Drawing.Point(0, 0)
        Me.PalGroupPlacement.Margin = New System.Windows.Forms.Padding(0)
        Me.PalGroupPlacement.Name = "PalGroupPlacement"
        Me.PalGroupPlacement.Padding = New System.Windows.Forms.Padding(5, 0, 7, 2)
        Me.PalGroupPlacement.Size = New System.Drawing.Size(280, 77)
        Me.PalGroupPlacement.TabIndex = 4
        Me.PalGroupPlacement.Text = "Placement"
        '
        'DXRadioGroupPlacement
        '
        Me.DXRadioGroupPlacement.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXRadioGroupPlacement.Location = New System.Drawing.Point(7, 23)
        Me.DXRadioGroupPlacement.Margin = New System.Windows.Forms.Padding(0)
        Me.DXRadioGroupPlacement.Name = "DXRadioGroupPlacement"
        Me.DXRadioGroupPlacement.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXRadioGroupPlacement.Properties.Appearance.Options.UseBackColor = True
        Me.DXRadioGroupPlacement.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXRadioGroupPlacement.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "New Work&book"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "New Work&sheet in Active Workbook")})
        Me.DXRadioGroupPlacement.Properties.ItemsLayout = DevExpress.XtraEditors.RadioGroupItemsLayout.Flow
        Me.DXRadioGroupPlacement.Size = New System.Drawing.Size(264, 50)
        Me.DXRadioGroupPlacement.TabIndex = 5
        '
        'DXCheckExportActiveTableOnly
        '
        Me.DXCheckExportActiveTableOnly.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckExportActiveTableOnly.Location = New System.Drawing.Point(10, 82)
        Me.DXCheckExportActiveTableOnly.Margin = New System.Windows.Forms.Padding(10, 5, 0, 0)
        Me.DXCheckExportActiveTableOnly.Name = "DXCheckExportActiveTableOnly"
        Me.DXCheckExportActiveTableOnly.Properties.Caption = "&Export Active Table Only"
        Me.DXCheckExportActiveTableOnly.Size = New System.Drawing.Size(270, 20)
        Me.DXCheckExportActiveTableOnly.TabIndex = 6
        '
        'ExcelReportDestinationQueryDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(290, 138)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ExcelReportDestinationQueryDialog"
        Me.Text = "Export to Excel Options"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PalGroupPlacement, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupPlacement.ResumeLayout(False)
        CType(Me.DXRadioGroupPlacement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckExportActiveTableOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents PalGroupPlacement As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents DXRadioGroupPlacement As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents DXCheckExportActiveTableOnly As DevExpress.XtraEditors.CheckEdit
End Class
