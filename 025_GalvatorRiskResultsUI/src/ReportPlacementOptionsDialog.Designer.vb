Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportPlacementOptionsDialog
    Inherits DT.CoreUI.GalvatorDialog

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
        Me.PalRadioGroupLocation = New DT.CoreUI.PalRadioGroup()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelOuter.SuspendLayout()
        CType(Me.PalRadioGroupLocation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 60)
        Me.DXPanelBottom.Size = New System.Drawing.Size(282, 24)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelOuter)
        Me.DXPanelMain.Size = New System.Drawing.Size(282, 50)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(292, 89)
        '
        'TLPanelOuter
        '
        Me.TLPanelOuter.AutoSize = True
        Me.TLPanelOuter.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelOuter.ColumnCount = 1
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Controls.Add(Me.PalRadioGroupLocation, 0, 0)
        Me.TLPanelOuter.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelOuter.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelOuter.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelOuter.Name = "TLPanelOuter"
        Me.TLPanelOuter.RowCount = 1
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.TLPanelOuter.Size = New System.Drawing.Size(282, 52)
        Me.TLPanelOuter.TabIndex = 3
        '
        'PalRadioGroupLocation
        '
        Me.PalRadioGroupLocation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalRadioGroupLocation.Location = New System.Drawing.Point(0, 2)
        Me.PalRadioGroupLocation.Margin = New System.Windows.Forms.Padding(0, 2, 3, 0)
        Me.PalRadioGroupLocation.Name = "PalRadioGroupLocation"
        Me.PalRadioGroupLocation.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupLocation.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupLocation.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupLocation.Properties.Columns = 1
        Me.PalRadioGroupLocation.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "New Workbook"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Active Workbook")})
        Me.PalRadioGroupLocation.Size = New System.Drawing.Size(279, 50)
        Me.PalRadioGroupLocation.TabIndex = 4
        '
        'ReportPlacementOptionsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(292, 89)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ReportPlacementOptionsDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelOuter.ResumeLayout(False)
        CType(Me.PalRadioGroupLocation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TLPanelOuter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalRadioGroupLocation As DT.CoreUI.PalRadioGroup
End Class
