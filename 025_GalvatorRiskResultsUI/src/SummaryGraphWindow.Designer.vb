<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SummaryGraphWindow
    Inherits ResultGraphWindow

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SummaryGraphWindow))
        Me.DXCheckButtonSummaryTrend = New DevExpress.XtraEditors.CheckButton()
        Me.DXCheckButtonSummaryBoxPlot = New DevExpress.XtraEditors.CheckButton()
        Me.DXCheckButtonAnimateGraph = New DevExpress.XtraEditors.CheckButton()
        Me.TimerAnimate = New System.Windows.Forms.Timer(Me.components)
        Me.DXSpinEditCurrentIteration = New DevExpress.XtraEditors.SpinEdit()
        Me.DXPanelSeparator7 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparator8 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparator9 = New DevExpress.XtraEditors.PanelControl()
        Me.DXCheckButtonSummaryLetterValue = New DevExpress.XtraEditors.CheckButton()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXSpinEditCurrentIteration.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.PanelControl1)
        Me.DXPanelBottom.Controls.Add(Me.DXSpinEditCurrentIteration)
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonAnimateGraph)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator8)
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonSummaryLetterValue)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator9)
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonSummaryBoxPlot)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator7)
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonSummaryTrend)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 402)
        Me.DXPanelBottom.TabIndex = 4
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonSummaryTrend, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator7, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonSummaryBoxPlot, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator9, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonSummaryLetterValue, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator8, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonAnimateGraph, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXSpinEditCurrentIteration, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl1, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Size = New System.Drawing.Size(768, 391)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(778, 431)
        '
        'DXCheckButtonSummaryTrend
        '
        Me.DXCheckButtonSummaryTrend.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonSummaryTrend.Location = New System.Drawing.Point(152, 0)
        Me.DXCheckButtonSummaryTrend.Name = "DXCheckButtonSummaryTrend"
        Me.DXCheckButtonSummaryTrend.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonSummaryTrend.TabIndex = 10
        '
        'DXCheckButtonSummaryBoxPlot
        '
        Me.DXCheckButtonSummaryBoxPlot.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonSummaryBoxPlot.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXCheckButtonSummaryBoxPlot.Location = New System.Drawing.Point(180, 0)
        Me.DXCheckButtonSummaryBoxPlot.Name = "DXCheckButtonSummaryBoxPlot"
        Me.DXCheckButtonSummaryBoxPlot.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonSummaryBoxPlot.TabIndex = 11
        '
        'DXCheckButtonAnimateGraph
        '
        Me.DXCheckButtonAnimateGraph.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonAnimateGraph.ImageOptions.Image = CType(resources.GetObject("DXCheckButtonAnimateGraph.ImageOptions.Image"), System.Drawing.Image)
        Me.DXCheckButtonAnimateGraph.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXCheckButtonAnimateGraph.Location = New System.Drawing.Point(248, 0)
        Me.DXCheckButtonAnimateGraph.Name = "DXCheckButtonAnimateGraph"
        Me.DXCheckButtonAnimateGraph.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonAnimateGraph.TabIndex = 13
        '
        'TimerAnimate
        '
        Me.TimerAnimate.Interval = 1000
        '
        'DXSpinEditCurrentIteration
        '
        Me.DXSpinEditCurrentIteration.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXSpinEditCurrentIteration.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.DXSpinEditCurrentIteration.Location = New System.Drawing.Point(272, 0)
        Me.DXSpinEditCurrentIteration.Name = "DXSpinEditCurrentIteration"
        Me.DXSpinEditCurrentIteration.Properties.AutoHeight = False
        Me.DXSpinEditCurrentIteration.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXSpinEditCurrentIteration.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
        Me.DXSpinEditCurrentIteration.Properties.IsFloatValue = False
        Me.DXSpinEditCurrentIteration.Properties.Mask.EditMask = "N00"
        Me.DXSpinEditCurrentIteration.Size = New System.Drawing.Size(70, 24)
        Me.DXSpinEditCurrentIteration.TabIndex = 14
        '
        'DXPanelSeparator7
        '
        Me.DXPanelSeparator7.AutoSize = True
        Me.DXPanelSeparator7.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator7.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator7.Location = New System.Drawing.Point(176, 0)
        Me.DXPanelSeparator7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator7.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator7.Name = "DXPanelSeparator7"
        Me.DXPanelSeparator7.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator7.TabIndex = 23
        '
        'DXPanelSeparator8
        '
        Me.DXPanelSeparator8.AutoSize = True
        Me.DXPanelSeparator8.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator8.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator8.Location = New System.Drawing.Point(232, 0)
        Me.DXPanelSeparator8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator8.MinimumSize = New System.Drawing.Size(16, 0)
        Me.DXPanelSeparator8.Name = "DXPanelSeparator8"
        Me.DXPanelSeparator8.Size = New System.Drawing.Size(16, 24)
        Me.DXPanelSeparator8.TabIndex = 24
        '
        'DXPanelSeparator9
        '
        Me.DXPanelSeparator9.AutoSize = True
        Me.DXPanelSeparator9.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator9.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator9.Location = New System.Drawing.Point(204, 0)
        Me.DXPanelSeparator9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator9.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator9.Name = "DXPanelSeparator9"
        Me.DXPanelSeparator9.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator9.TabIndex = 26
        '
        'DXCheckButtonSummaryLetterValue
        '
        Me.DXCheckButtonSummaryLetterValue.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonSummaryLetterValue.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXCheckButtonSummaryLetterValue.Location = New System.Drawing.Point(208, 0)
        Me.DXCheckButtonSummaryLetterValue.Name = "DXCheckButtonSummaryLetterValue"
        Me.DXCheckButtonSummaryLetterValue.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonSummaryLetterValue.TabIndex = 12
        '
        'PanelControl1
        '
        Me.PanelControl1.AutoSize = True
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl1.Location = New System.Drawing.Point(342, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl1.TabIndex = 25
        '
        'SummaryGraphWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 431)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimumSize = New System.Drawing.Size(414, 207)
        Me.Name = "SummaryGraphWindow"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXSpinEditCurrentIteration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DXCheckButtonSummaryTrend As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXCheckButtonSummaryBoxPlot As DevExpress.XtraEditors.CheckButton
    Private WithEvents DXCheckButtonAnimateGraph As DevExpress.XtraEditors.CheckButton
    Private WithEvents TimerAnimate As Windows.Forms.Timer
    Friend WithEvents DXSpinEditCurrentIteration As DevExpress.XtraEditors.SpinEdit
    Private WithEvents DXPanelSeparator7 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXPanelSeparator8 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXPanelSeparator9 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXCheckButtonSummaryLetterValue As DevExpress.XtraEditors.CheckButton
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
End Class
