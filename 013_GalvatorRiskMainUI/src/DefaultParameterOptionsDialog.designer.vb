Imports Galvator.DT.CoreUI.SharedResources
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefaultParameterOptionsDialog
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
        Me.DXGroupWithLayoutTable = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelInner = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckValuesPS = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckPercentiles = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckValues = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckShiftFactor = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckTruncation = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXGroupWithLayoutTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupWithLayoutTable.SuspendLayout()
        Me.TLPanelInner.SuspendLayout()
        CType(Me.PalTLPCheckValuesPS.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckPercentiles.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckShiftFactor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckTruncation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 173)
        Me.DXPanelBottom.Size = New System.Drawing.Size(348, 24)
        Me.DXPanelBottom.TabIndex = 10
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXGroupWithLayoutTable)
        Me.DXPanelMain.Size = New System.Drawing.Size(348, 163)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(358, 202)
        '
        'DXGroupWithLayoutTable
        '
        Me.DXGroupWithLayoutTable.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupWithLayoutTable.Appearance.Options.UseBackColor = True
        Me.DXGroupWithLayoutTable.Controls.Add(Me.TLPanelInner)
        Me.DXGroupWithLayoutTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupWithLayoutTable.Location = New System.Drawing.Point(0, 0)
        Me.DXGroupWithLayoutTable.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupWithLayoutTable.Name = "DXGroupWithLayoutTable"
        Me.DXGroupWithLayoutTable.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupWithLayoutTable.Size = New System.Drawing.Size(348, 163)
        Me.DXGroupWithLayoutTable.TabIndex = 3
        Me.DXGroupWithLayoutTable.Text = "Always Show"
        '
        'TLPanelInner
        '
        Me.TLPanelInner.AutoSize = True
        Me.TLPanelInner.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelInner.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelInner.ColumnCount = 2
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.TLPanelInner.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelInner.Controls.Add(Me.PalTLPCheckValuesPS, 1, 2)
        Me.TLPanelInner.Controls.Add(Me.PalTLPCheckPercentiles, 1, 3)
        Me.TLPanelInner.Controls.Add(Me.PalTLPCheckValues, 1, 1)
        Me.TLPanelInner.Controls.Add(Me.PalTLPCheckShiftFactor, 0, 4)
        Me.TLPanelInner.Controls.Add(Me.PalTLPCheckTruncation, 0, 0)
        Me.TLPanelInner.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelInner.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelInner.Name = "TLPanelInner"
        Me.TLPanelInner.RowCount = 5
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInner.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelInner.Size = New System.Drawing.Size(330, 131)
        Me.TLPanelInner.TabIndex = 4
        '
        'PalTLPCheckValuesPS
        '
        Me.PalTLPCheckValuesPS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckValuesPS.Location = New System.Drawing.Point(25, 56)
        Me.PalTLPCheckValuesPS.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckValuesPS.Name = "PalTLPCheckValuesPS"
        Me.PalTLPCheckValuesPS.Properties.Caption = "Values (Applied After Shift)"
        Me.PalTLPCheckValuesPS.Properties.CheckStyle = CType(-1, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.PalTLPCheckValuesPS.Properties.RadioGroupIndex = 0
        Me.PalTLPCheckValuesPS.Size = New System.Drawing.Size(302, 20)
        Me.PalTLPCheckValuesPS.TabIndex = 7
        Me.PalTLPCheckValuesPS.TabStop = False
        '
        'PalTLPCheckPercentiles
        '
        Me.PalTLPCheckPercentiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckPercentiles.Location = New System.Drawing.Point(25, 83)
        Me.PalTLPCheckPercentiles.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckPercentiles.Name = "PalTLPCheckPercentiles"
        Me.PalTLPCheckPercentiles.Properties.Caption = "Percentiles"
        Me.PalTLPCheckPercentiles.Properties.CheckStyle = CType(-1, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.PalTLPCheckPercentiles.Properties.RadioGroupIndex = 0
        Me.PalTLPCheckPercentiles.Size = New System.Drawing.Size(302, 19)
        Me.PalTLPCheckPercentiles.TabIndex = 8
        Me.PalTLPCheckPercentiles.TabStop = False
        '
        'PalTLPCheckValues
        '
        Me.PalTLPCheckValues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckValues.Location = New System.Drawing.Point(25, 30)
        Me.PalTLPCheckValues.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckValues.Name = "PalTLPCheckValues"
        Me.PalTLPCheckValues.Properties.Caption = "Values (Applied Before Shift)"
        Me.PalTLPCheckValues.Properties.CheckStyle = CType(-1, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.PalTLPCheckValues.Properties.RadioGroupIndex = 0
        Me.PalTLPCheckValues.Size = New System.Drawing.Size(302, 19)
        Me.PalTLPCheckValues.TabIndex = 6
        Me.PalTLPCheckValues.TabStop = False
        '
        'PalTLPCheckShiftFactor
        '
        Me.TLPanelInner.SetColumnSpan(Me.PalTLPCheckShiftFactor, 2)
        Me.PalTLPCheckShiftFactor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckShiftFactor.Location = New System.Drawing.Point(3, 109)
        Me.PalTLPCheckShiftFactor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckShiftFactor.Name = "PalTLPCheckShiftFactor"
        Me.PalTLPCheckShiftFactor.Properties.Caption = "Shift Parameter"
        Me.PalTLPCheckShiftFactor.Size = New System.Drawing.Size(324, 19)
        Me.PalTLPCheckShiftFactor.TabIndex = 9
        '
        'PalTLPCheckTruncation
        '
        Me.TLPanelInner.SetColumnSpan(Me.PalTLPCheckTruncation, 2)
        Me.PalTLPCheckTruncation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPCheckTruncation.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckTruncation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckTruncation.Name = "PalTLPCheckTruncation"
        Me.PalTLPCheckTruncation.Properties.Caption = "Truncation Parameters"
        Me.PalTLPCheckTruncation.Size = New System.Drawing.Size(324, 19)
        Me.PalTLPCheckTruncation.TabIndex = 5
        '
        'DefaultParameterOptionsDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(358, 202)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "DefaultParameterOptionsDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXGroupWithLayoutTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupWithLayoutTable.ResumeLayout(False)
        Me.DXGroupWithLayoutTable.PerformLayout()
        Me.TLPanelInner.ResumeLayout(False)
        CType(Me.PalTLPCheckValuesPS.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckPercentiles.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckShiftFactor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckTruncation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DXGroupWithLayoutTable As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelInner As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckValues As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckShiftFactor As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckTruncation As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckPercentiles As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckValuesPS As DT.CoreUI.PalTLPCheckEdit
End Class
