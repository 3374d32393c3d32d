<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalDistMarkedValuePopupControl
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.TableLayoutMain = New System.Windows.Forms.TableLayoutPanel()
        Me.PalLabelStdDevs = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextPercentile2 = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextPercentile1 = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextMeanDelta = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalCheckSplicePoint = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalCheckPercentile2 = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalCheckPercentile1 = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalCheckMeanDelta = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalCheckMedian = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalCheckMode = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalCheckMean = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalCheckMaximum = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalCheckMinimum = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalLabelNumMarkedCurves = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTextNumMarkedCurves = New Galvator.DT.CoreUI.PalTextEdit()
        Me.SeparatorControl1 = New DevExpress.XtraEditors.SeparatorControl()
        Me.TableLayoutMain.SuspendLayout()
        CType(Me.PalTextPercentile2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextPercentile1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextMeanDelta.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalCheckSplicePoint.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalCheckPercentile2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalCheckPercentile1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalCheckMeanDelta.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalCheckMedian.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalCheckMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalCheckMean.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalCheckMaximum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalCheckMinimum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextNumMarkedCurves.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutMain
        '
        Me.TableLayoutMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutMain.ColumnCount = 6
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 83.0!))
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 49.0!))
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutMain.Controls.Add(Me.PalLabelStdDevs, 4, 3)
        Me.TableLayoutMain.Controls.Add(Me.PalTextPercentile2, 3, 5)
        Me.TableLayoutMain.Controls.Add(Me.PalTextPercentile1, 3, 4)
        Me.TableLayoutMain.Controls.Add(Me.PalTextMeanDelta, 3, 3)
        Me.TableLayoutMain.Controls.Add(Me.PalCheckSplicePoint, 1, 6)
        Me.TableLayoutMain.Controls.Add(Me.PalCheckPercentile2, 1, 5)
        Me.TableLayoutMain.Controls.Add(Me.PalCheckPercentile1, 1, 4)
        Me.TableLayoutMain.Controls.Add(Me.PalCheckMeanDelta, 1, 3)
        Me.TableLayoutMain.Controls.Add(Me.PalCheckMedian, 0, 7)
        Me.TableLayoutMain.Controls.Add(Me.PalCheckMode, 0, 6)
        Me.TableLayoutMain.Controls.Add(Me.PalCheckMean, 0, 5)
        Me.TableLayoutMain.Controls.Add(Me.PalCheckMaximum, 0, 4)
        Me.TableLayoutMain.Controls.Add(Me.PalCheckMinimum, 0, 3)
        Me.TableLayoutMain.Controls.Add(Me.PalLabelNumMarkedCurves, 0, 1)
        Me.TableLayoutMain.Controls.Add(Me.PalTextNumMarkedCurves, 3, 1)
        Me.TableLayoutMain.Controls.Add(Me.SeparatorControl1, 0, 2)
        Me.TableLayoutMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutMain.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutMain.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.TableLayoutMain.Name = "TableLayoutMain"
        Me.TableLayoutMain.RowCount = 12
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.Size = New System.Drawing.Size(266, 178)
        Me.TableLayoutMain.TabIndex = 0
        '
        'PalLabelStdDevs
        '
        Me.PalLabelStdDevs.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelStdDevs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalLabelStdDevs.Location = New System.Drawing.Point(215, 49)
        Me.PalLabelStdDevs.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelStdDevs.Name = "PalLabelStdDevs"
        Me.PalLabelStdDevs.Size = New System.Drawing.Size(43, 13)
        Me.PalLabelStdDevs.TabIndex = 10
        Me.PalLabelStdDevs.Text = "Std Devs"
        '
        'PalTextPercentile2
        '
        Me.PalTextPercentile2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextPercentile2.Location = New System.Drawing.Point(168, 100)
        Me.PalTextPercentile2.Name = "PalTextPercentile2"
        Me.PalTextPercentile2.Size = New System.Drawing.Size(41, 20)
        Me.PalTextPercentile2.TabIndex = 14
        '
        'PalTextPercentile1
        '
        Me.PalTextPercentile1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextPercentile1.Location = New System.Drawing.Point(168, 73)
        Me.PalTextPercentile1.Name = "PalTextPercentile1"
        Me.PalTextPercentile1.Size = New System.Drawing.Size(41, 20)
        Me.PalTextPercentile1.TabIndex = 12
        '
        'PalTextMeanDelta
        '
        Me.PalTextMeanDelta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextMeanDelta.Location = New System.Drawing.Point(168, 46)
        Me.PalTextMeanDelta.Name = "PalTextMeanDelta"
        Me.PalTextMeanDelta.Size = New System.Drawing.Size(41, 20)
        Me.PalTextMeanDelta.TabIndex = 9
        '
        'PalCheckSplicePoint
        '
        Me.TableLayoutMain.SetColumnSpan(Me.PalCheckSplicePoint, 4)
        Me.PalCheckSplicePoint.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalCheckSplicePoint.Location = New System.Drawing.Point(86, 128)
        Me.PalCheckSplicePoint.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalCheckSplicePoint.Name = "PalCheckSplicePoint"
        Me.PalCheckSplicePoint.Properties.Caption = "Splice Point"
        Me.PalCheckSplicePoint.Size = New System.Drawing.Size(172, 20)
        Me.PalCheckSplicePoint.TabIndex = 15
        '
        'PalCheckPercentile2
        '
        Me.TableLayoutMain.SetColumnSpan(Me.PalCheckPercentile2, 2)
        Me.PalCheckPercentile2.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalCheckPercentile2.Location = New System.Drawing.Point(86, 101)
        Me.PalCheckPercentile2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalCheckPercentile2.Name = "PalCheckPercentile2"
        Me.PalCheckPercentile2.Properties.Caption = "Percentile"
        Me.PalCheckPercentile2.Size = New System.Drawing.Size(76, 20)
        Me.PalCheckPercentile2.TabIndex = 13
        '
        'PalCheckPercentile1
        '
        Me.TableLayoutMain.SetColumnSpan(Me.PalCheckPercentile1, 2)
        Me.PalCheckPercentile1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalCheckPercentile1.Location = New System.Drawing.Point(86, 74)
        Me.PalCheckPercentile1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalCheckPercentile1.Name = "PalCheckPercentile1"
        Me.PalCheckPercentile1.Properties.Caption = "Percentile"
        Me.PalCheckPercentile1.Size = New System.Drawing.Size(76, 20)
        Me.PalCheckPercentile1.TabIndex = 11
        '
        'PalCheckMeanDelta
        '
        Me.TableLayoutMain.SetColumnSpan(Me.PalCheckMeanDelta, 2)
        Me.PalCheckMeanDelta.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalCheckMeanDelta.Location = New System.Drawing.Point(86, 47)
        Me.PalCheckMeanDelta.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalCheckMeanDelta.Name = "PalCheckMeanDelta"
        Me.PalCheckMeanDelta.Properties.Caption = "Mean +/-"
        Me.PalCheckMeanDelta.Size = New System.Drawing.Size(76, 20)
        Me.PalCheckMeanDelta.TabIndex = 8
        '
        'PalCheckMedian
        '
        Me.PalCheckMedian.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalCheckMedian.Location = New System.Drawing.Point(3, 155)
        Me.PalCheckMedian.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalCheckMedian.Name = "PalCheckMedian"
        Me.PalCheckMedian.Properties.Caption = "Median"
        Me.PalCheckMedian.Size = New System.Drawing.Size(77, 20)
        Me.PalCheckMedian.TabIndex = 7
        '
        'PalCheckMode
        '
        Me.PalCheckMode.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalCheckMode.Location = New System.Drawing.Point(3, 128)
        Me.PalCheckMode.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalCheckMode.Name = "PalCheckMode"
        Me.PalCheckMode.Properties.Caption = "Mode"
        Me.PalCheckMode.Size = New System.Drawing.Size(77, 20)
        Me.PalCheckMode.TabIndex = 6
        '
        'PalCheckMean
        '
        Me.PalCheckMean.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalCheckMean.Location = New System.Drawing.Point(3, 101)
        Me.PalCheckMean.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalCheckMean.Name = "PalCheckMean"
        Me.PalCheckMean.Properties.Caption = "Mean"
        Me.PalCheckMean.Size = New System.Drawing.Size(77, 20)
        Me.PalCheckMean.TabIndex = 5
        '
        'PalCheckMaximum
        '
        Me.PalCheckMaximum.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalCheckMaximum.Location = New System.Drawing.Point(3, 74)
        Me.PalCheckMaximum.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalCheckMaximum.Name = "PalCheckMaximum"
        Me.PalCheckMaximum.Properties.Caption = "Maximum"
        Me.PalCheckMaximum.Size = New System.Drawing.Size(77, 20)
        Me.PalCheckMaximum.TabIndex = 4
        '
        'PalCheckMinimum
        '
        Me.PalCheckMinimum.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalCheckMinimum.Location = New System.Drawing.Point(3, 47)
        Me.PalCheckMinimum.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalCheckMinimum.Name = "PalCheckMinimum"
        Me.PalCheckMinimum.Properties.Caption = "Minimum"
        Me.PalCheckMinimum.Size = New System.Drawing.Size(77, 20)
        Me.PalCheckMinimum.TabIndex = 3
        '
        'PalLabelNumMarkedCurves
        '
        Me.PalLabelNumMarkedCurves.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelNumMarkedCurves.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalLabelNumMarkedCurves.Location = New System.Drawing.Point(3, 11)
        Me.PalLabelNumMarkedCurves.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelNumMarkedCurves.Name = "PalLabelNumMarkedCurves"
        Me.PalLabelNumMarkedCurves.Size = New System.Drawing.Size(96, 13)
        Me.PalLabelNumMarkedCurves.TabIndex = 1
        Me.PalLabelNumMarkedCurves.Text = "Num Marked Curves"
        '
        'PalTextNumMarkedCurves
        '
        Me.PalTextNumMarkedCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTextNumMarkedCurves.Location = New System.Drawing.Point(168, 8)
        Me.PalTextNumMarkedCurves.Name = "PalTextNumMarkedCurves"
        Me.PalTextNumMarkedCurves.Size = New System.Drawing.Size(41, 20)
        Me.PalTextNumMarkedCurves.TabIndex = 2
        '
        'SeparatorControl1
        '
        Me.SeparatorControl1.BackColor = System.Drawing.Color.Silver
        Me.TableLayoutMain.SetColumnSpan(Me.SeparatorControl1, 5)
        Me.SeparatorControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SeparatorControl1.LineColor = System.Drawing.Color.Black
        Me.SeparatorControl1.LineThickness = 10
        Me.SeparatorControl1.Location = New System.Drawing.Point(3, 36)
        Me.SeparatorControl1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.SeparatorControl1.Name = "SeparatorControl1"
        Me.SeparatorControl1.Size = New System.Drawing.Size(255, 2)
        Me.SeparatorControl1.TabIndex = 16
        Me.SeparatorControl1.TabStop = False
        '
        'PalDistMarkedValuePopupControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.TableLayoutMain)
        Me.Name = "PalDistMarkedValuePopupControl"
        Me.Size = New System.Drawing.Size(266, 178)
        Me.TableLayoutMain.ResumeLayout(False)
        Me.TableLayoutMain.PerformLayout()
        CType(Me.PalTextPercentile2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextPercentile1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextMeanDelta.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalCheckSplicePoint.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalCheckPercentile2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalCheckPercentile1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalCheckMeanDelta.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalCheckMedian.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalCheckMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalCheckMean.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalCheckMaximum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalCheckMinimum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextNumMarkedCurves.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalLabelNumMarkedCurves As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextNumMarkedCurves As DT.CoreUI.PalTextEdit
    Friend WithEvents PalLabelStdDevs As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextPercentile2 As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextPercentile1 As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextMeanDelta As DT.CoreUI.PalTextEdit
    Friend WithEvents PalCheckSplicePoint As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalCheckPercentile2 As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalCheckPercentile1 As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalCheckMeanDelta As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalCheckMedian As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalCheckMode As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalCheckMean As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalCheckMaximum As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalCheckMinimum As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents SeparatorControl1 As DevExpress.XtraEditors.SeparatorControl
End Class
