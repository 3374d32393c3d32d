Imports Galvator.DT.XLUtil

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScatterGraphSelectorDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ScatterGraphSelectorDialog))
        Me.TLPanelOuter = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelHeader = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelY = New DevExpress.XtraEditors.LabelControl()
        Me.ExcelTextEditY = New ExcelTextEdit()
        Me.DXLabelX = New DevExpress.XtraEditors.LabelControl()
        Me.ExcelTextEditX = New ExcelTextEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelOuter.SuspendLayout()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 99)
        Me.DXPanelBottom.Size = New System.Drawing.Size(458, 24)
        Me.DXPanelBottom.TabIndex = 9
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelOuter)
        Me.DXPanelMain.Size = New System.Drawing.Size(458, 89)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(468, 128)
        '
        'TLPanelOuter
        '
        Me.TLPanelOuter.AutoSize = True
        Me.TLPanelOuter.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelOuter.ColumnCount = 2
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelOuter.Controls.Add(Me.DXLabelHeader, 0, 0)
        Me.TLPanelOuter.Controls.Add(Me.DXLabelY, 0, 1)
        Me.TLPanelOuter.Controls.Add(Me.ExcelTextEditY, 1, 1)
        Me.TLPanelOuter.Controls.Add(Me.DXLabelX, 0, 2)
        Me.TLPanelOuter.Controls.Add(Me.ExcelTextEditX, 1, 2)
        Me.TLPanelOuter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelOuter.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelOuter.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelOuter.Name = "TLPanelOuter"
        Me.TLPanelOuter.RowCount = 3
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelOuter.Size = New System.Drawing.Size(458, 89)
        Me.TLPanelOuter.TabIndex = 3
        '
        'DXLabelHeader
        '
        Me.DXLabelHeader.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TLPanelOuter.SetColumnSpan(Me.DXLabelHeader, 2)
        Me.DXLabelHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelHeader.Location = New System.Drawing.Point(3, 3)
        Me.DXLabelHeader.Name = "DXLabelHeader"
        Me.DXLabelHeader.Size = New System.Drawing.Size(452, 31)
        Me.DXLabelHeader.TabIndex = 4
        Me.DXLabelHeader.Text = resources.GetString("DXLabelHeader.Text")
        Me.DXLabelHeader.UseMnemonic = False
        '
        'DXLabelY
        '
        Me.DXLabelY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelY.Location = New System.Drawing.Point(3, 40)
        Me.DXLabelY.Name = "DXLabelY"
        Me.DXLabelY.Size = New System.Drawing.Size(223, 20)
        Me.DXLabelY.TabIndex = 5
        Me.DXLabelY.Text = "&Y-Axis"
        '
        'ExcelTextEditY
        '
        Me.ExcelTextEditY.ButtonToolTip = ""
        Me.ExcelTextEditY.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditY.Location = New System.Drawing.Point(232, 40)
        Me.ExcelTextEditY.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditY.Name = "ExcelTextEditY"
        Me.ExcelTextEditY.Size = New System.Drawing.Size(223, 20)
        Me.ExcelTextEditY.TabIndex = 6
        Me.ExcelTextEditY.TextEditingAllowed = False
        Me.ExcelTextEditY.TextEditToolTip = ""
        '
        'DXLabelX
        '
        Me.DXLabelX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelX.Location = New System.Drawing.Point(3, 66)
        Me.DXLabelX.Name = "DXLabelX"
        Me.DXLabelX.Size = New System.Drawing.Size(223, 20)
        Me.DXLabelX.TabIndex = 7
        Me.DXLabelX.Text = "&X-Axis"
        '
        'ExcelTextEditX
        '
        Me.ExcelTextEditX.ButtonToolTip = ""
        Me.ExcelTextEditX.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditX.Location = New System.Drawing.Point(232, 66)
        Me.ExcelTextEditX.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditX.Name = "ExcelTextEditX"
        Me.ExcelTextEditX.Size = New System.Drawing.Size(223, 20)
        Me.ExcelTextEditX.TabIndex = 8
        Me.ExcelTextEditX.TextEditingAllowed = False
        Me.ExcelTextEditX.TextEditToolTip = ""
        '
        'ScatterGraphSelectorDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(468, 128)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ScatterGraphSelectorDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelOuter.ResumeLayout(False)
        Me.TLPanelOuter.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TLPanelOuter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ExcelTextEditX As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents DXLabelX As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelHeader As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelY As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ExcelTextEditY As Galvator.DT.XLUtil.ExcelTextEdit
End Class
