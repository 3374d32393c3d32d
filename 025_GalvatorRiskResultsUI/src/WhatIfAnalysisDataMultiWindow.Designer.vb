<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")>
Partial Class WhatIfAnalysisDataMultiWindow
    Inherits ResultGridWindow

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelRankInputsForOutput = New DevExpress.XtraEditors.LabelControl()
        Me.DXGridMulti = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewMulti = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridView()
        Me.DXLookUpEditRankInputsForOutput = New DevExpress.XtraEditors.LookUpEdit()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelMain.SuspendLayout()
        CType(Me.DXGridMulti, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewMulti, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXLookUpEditRankInputsForOutput.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 425)
        Me.DXPanelBottom.Size = New System.Drawing.Size(768, 24)
        Me.DXPanelBottom.TabIndex = 12
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(768, 414)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(778, 454)
        '
        'TLPanelMain
        '
        Me.TLPanelMain.ColumnCount = 3
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.Controls.Add(Me.DXLabelRankInputsForOutput, 0, 0)
        Me.TLPanelMain.Controls.Add(Me.DXGridMulti, 0, 1)
        Me.TLPanelMain.Controls.Add(Me.DXLookUpEditRankInputsForOutput, 1, 0)
        Me.TLPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelMain.Name = "TLPanelMain"
        Me.TLPanelMain.RowCount = 2
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.Size = New System.Drawing.Size(768, 414)
        Me.TLPanelMain.TabIndex = 3
        '
        'DXLabelRankInputsForOutput
        '
        Me.DXLabelRankInputsForOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelRankInputsForOutput.Location = New System.Drawing.Point(0, 3)
        Me.DXLabelRankInputsForOutput.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXLabelRankInputsForOutput.Name = "DXLabelRankInputsForOutput"
        Me.DXLabelRankInputsForOutput.Size = New System.Drawing.Size(197, 20)
        Me.DXLabelRankInputsForOutput.TabIndex = 4
        Me.DXLabelRankInputsForOutput.Text = "Rank Inputs for Output"
        '
        'DXGridMulti
        '
        Me.TLPanelMain.SetColumnSpan(Me.DXGridMulti, 3)
        Me.DXGridMulti.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridMulti.Location = New System.Drawing.Point(0, 26)
        Me.DXGridMulti.MainView = Me.DXGridViewMulti
        Me.DXGridMulti.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGridMulti.Name = "DXGridMulti"
        Me.DXGridMulti.Size = New System.Drawing.Size(768, 388)
        Me.DXGridMulti.TabIndex = 7
        Me.DXGridMulti.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewMulti})
        '
        'DXGridViewMulti
        '
        Me.DXGridViewMulti.GridControl = Me.DXGridMulti
        Me.DXGridViewMulti.Name = "DXGridViewMulti"
        '
        'DXLookUpEditRankInputsForOutput
        '
        Me.DXLookUpEditRankInputsForOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLookUpEditRankInputsForOutput.Location = New System.Drawing.Point(200, 3)
        Me.DXLookUpEditRankInputsForOutput.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.DXLookUpEditRankInputsForOutput.Name = "DXLookUpEditRankInputsForOutput"
        Me.DXLookUpEditRankInputsForOutput.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXLookUpEditRankInputsForOutput.Size = New System.Drawing.Size(197, 20)
        Me.DXLookUpEditRankInputsForOutput.TabIndex = 4
        '
        'WhatIfAnalysisDataMultiWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 454)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "WhatIfAnalysisDataMultiWindow"
        Me.Text = "WhatIfAnalysisDataMultiWindow"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelMain.ResumeLayout(False)
        Me.TLPanelMain.PerformLayout()
        CType(Me.DXGridMulti, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewMulti, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXLookUpEditRankInputsForOutput.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TLPanelMain As TableLayoutPanel
    Friend WithEvents DXLabelRankInputsForOutput As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXGridMulti As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewMulti As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
    Friend WithEvents DXLookUpEditRankInputsForOutput As DevExpress.XtraEditors.LookUpEdit
End Class
