<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WhatIfAnalysisDataWindow
    Inherits ResultGridWindow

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
        Me.DXCheckButtonIterationStep = New DevExpress.XtraEditors.CheckButton()
        Me.DXGridData = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewData = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridView()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXGridData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonIterationStep)
        Me.DXPanelBottom.TabIndex = 9
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonIterationStep, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXGridData)
        Me.DXPanelMain.Size = New System.Drawing.Size(768, 414)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(778, 454)
        '
        'DXCheckButtonIterationStep
        '
        Me.DXCheckButtonIterationStep.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonIterationStep.Location = New System.Drawing.Point(152, 0)
        Me.DXCheckButtonIterationStep.Name = "DXCheckButtonIterationStep"
        Me.DXCheckButtonIterationStep.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonIterationStep.TabIndex = 15
        Me.DXCheckButtonIterationStep.Text = "Iteration Step"
        '
        'DXGridData
        '
        Me.DXGridData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridData.Location = New System.Drawing.Point(0, 0)
        Me.DXGridData.MainView = Me.DXGridViewData
        Me.DXGridData.Name = "DXGridData"
        Me.DXGridData.Size = New System.Drawing.Size(768, 414)
        Me.DXGridData.TabIndex = 3
        Me.DXGridData.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewData})
        '
        'DXGridViewData
        '
        Me.DXGridViewData.GridControl = Me.DXGridData
        Me.DXGridViewData.Name = "DXGridViewData"
        '
        'WhatIfAnalysisDataWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 454)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "WhatIfAnalysisDataWindow"
        Me.Text = "DataWindow"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXGridData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DXCheckButtonIterationStep As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXGridData As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewData As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
End Class
