<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalDistLegendStatisticsPopupControl
    Inherits DevExpress.XtraEditors.XtraUserControl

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
        Me.TableLayoutMain = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTextPercentile3 = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextPercentile4 = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextPercentile2 = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextPercentile1 = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTextConfIntervalOfMean = New Galvator.DT.CoreUI.PalTextEdit()
        Me.PalTLPCheckStdDeviation = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckPercentile2 = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckPercentile1 = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckConfIntervalOfMean = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckMedian = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckMode = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckMean = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckMaximum = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckMinimum = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckSkewness = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckKurtosis = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckNumberOfValues = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckPercentile3 = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckPercentile4 = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.TableLayoutMain.SuspendLayout()
        CType(Me.PalTextPercentile3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextPercentile4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextPercentile2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextPercentile1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextConfIntervalOfMean.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckStdDeviation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckPercentile2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckPercentile1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckConfIntervalOfMean.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckMedian.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckMean.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckMaximum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckMinimum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckSkewness.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckKurtosis.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckNumberOfValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckPercentile3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckPercentile4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutMain
        '
        Me.TableLayoutMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutMain.ColumnCount = 5
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 6.0!))
        Me.TableLayoutMain.Controls.Add(Me.PalTextPercentile3, 3, 4)
        Me.TableLayoutMain.Controls.Add(Me.PalTextPercentile4, 3, 5)
        Me.TableLayoutMain.Controls.Add(Me.PalTextPercentile2, 3, 3)
        Me.TableLayoutMain.Controls.Add(Me.PalTextPercentile1, 3, 2)
        Me.TableLayoutMain.Controls.Add(Me.PalTextConfIntervalOfMean, 3, 1)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckStdDeviation, 1, 2)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckPercentile2, 2, 3)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckPercentile1, 2, 2)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckConfIntervalOfMean, 1, 1)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckMedian, 0, 5)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckMode, 0, 4)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckMean, 0, 3)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckMaximum, 0, 2)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckMinimum, 0, 1)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckSkewness, 1, 3)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckKurtosis, 1, 4)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckNumberOfValues, 1, 5)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckPercentile3, 2, 4)
        Me.TableLayoutMain.Controls.Add(Me.PalTLPCheckPercentile4, 2, 5)
        Me.TableLayoutMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutMain.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutMain.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.TableLayoutMain.Name = "TableLayoutMain"
        Me.TableLayoutMain.RowCount = 7
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutMain.Size = New System.Drawing.Size(343, 142)
        Me.TableLayoutMain.TabIndex = 0
        '
        'PalTextPercentile3
        '
        Me.PalTextPercentile3.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextPercentile3.Location = New System.Drawing.Point(275, 89)
        Me.PalTextPercentile3.Name = "PalTextPercentile3"
        Me.PalTextPercentile3.Size = New System.Drawing.Size(59, 20)
        Me.PalTextPercentile3.TabIndex = 17
        '
        'PalTextPercentile4
        '
        Me.PalTextPercentile4.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextPercentile4.Location = New System.Drawing.Point(275, 116)
        Me.PalTextPercentile4.Name = "PalTextPercentile4"
        Me.PalTextPercentile4.Size = New System.Drawing.Size(59, 20)
        Me.PalTextPercentile4.TabIndex = 19
        '
        'PalTextPercentile2
        '
        Me.PalTextPercentile2.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextPercentile2.Location = New System.Drawing.Point(275, 62)
        Me.PalTextPercentile2.Name = "PalTextPercentile2"
        Me.PalTextPercentile2.Size = New System.Drawing.Size(59, 20)
        Me.PalTextPercentile2.TabIndex = 15
        '
        'PalTextPercentile1
        '
        Me.PalTextPercentile1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextPercentile1.Location = New System.Drawing.Point(275, 35)
        Me.PalTextPercentile1.Name = "PalTextPercentile1"
        Me.PalTextPercentile1.Size = New System.Drawing.Size(59, 20)
        Me.PalTextPercentile1.TabIndex = 13
        '
        'PalTextConfIntervalOfMean
        '
        Me.PalTextConfIntervalOfMean.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextConfIntervalOfMean.Location = New System.Drawing.Point(275, 8)
        Me.PalTextConfIntervalOfMean.Name = "PalTextConfIntervalOfMean"
        Me.PalTextConfIntervalOfMean.Size = New System.Drawing.Size(59, 20)
        Me.PalTextConfIntervalOfMean.TabIndex = 7
        '
        'PalTLPCheckStdDeviation
        '
        Me.PalTLPCheckStdDeviation.AutoSizeInLayoutControl = True
        Me.PalTLPCheckStdDeviation.Location = New System.Drawing.Point(86, 36)
        Me.PalTLPCheckStdDeviation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckStdDeviation.Name = "PalTLPCheckStdDeviation"
        Me.PalTLPCheckStdDeviation.Properties.AutoWidth = True
        Me.PalTLPCheckStdDeviation.Properties.Caption = "Std. Deviation"
        Me.PalTLPCheckStdDeviation.Size = New System.Drawing.Size(91, 20)
        Me.PalTLPCheckStdDeviation.TabIndex = 8
        '
        'PalTLPCheckPercentile2
        '
        Me.PalTLPCheckPercentile2.Location = New System.Drawing.Point(199, 63)
        Me.PalTLPCheckPercentile2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckPercentile2.Name = "PalTLPCheckPercentile2"
        Me.PalTLPCheckPercentile2.Properties.AutoWidth = True
        Me.PalTLPCheckPercentile2.Properties.Caption = "Percentile"
        Me.PalTLPCheckPercentile2.Size = New System.Drawing.Size(70, 20)
        Me.PalTLPCheckPercentile2.TabIndex = 14
        '
        'PalTLPCheckPercentile1
        '
        Me.PalTLPCheckPercentile1.Location = New System.Drawing.Point(199, 36)
        Me.PalTLPCheckPercentile1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckPercentile1.Name = "PalTLPCheckPercentile1"
        Me.PalTLPCheckPercentile1.Properties.AutoWidth = True
        Me.PalTLPCheckPercentile1.Properties.Caption = "Percentile"
        Me.PalTLPCheckPercentile1.Size = New System.Drawing.Size(70, 20)
        Me.PalTLPCheckPercentile1.TabIndex = 12
        '
        'PalTLPCheckConfIntervalOfMean
        '
        Me.PalTLPCheckConfIntervalOfMean.AutoSizeInLayoutControl = True
        Me.TableLayoutMain.SetColumnSpan(Me.PalTLPCheckConfIntervalOfMean, 2)
        Me.PalTLPCheckConfIntervalOfMean.Location = New System.Drawing.Point(86, 9)
        Me.PalTLPCheckConfIntervalOfMean.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckConfIntervalOfMean.Name = "PalTLPCheckConfIntervalOfMean"
        Me.PalTLPCheckConfIntervalOfMean.Properties.AutoWidth = True
        Me.PalTLPCheckConfIntervalOfMean.Properties.Caption = "Conf. Interval of Mean"
        Me.PalTLPCheckConfIntervalOfMean.Size = New System.Drawing.Size(133, 20)
        Me.PalTLPCheckConfIntervalOfMean.TabIndex = 6
        '
        'PalTLPCheckMedian
        '
        Me.PalTLPCheckMedian.Location = New System.Drawing.Point(3, 117)
        Me.PalTLPCheckMedian.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMedian.Name = "PalTLPCheckMedian"
        Me.PalTLPCheckMedian.Properties.Caption = "Median"
        Me.PalTLPCheckMedian.Size = New System.Drawing.Size(77, 20)
        Me.PalTLPCheckMedian.TabIndex = 5
        '
        'PalTLPCheckMode
        '
        Me.PalTLPCheckMode.Location = New System.Drawing.Point(3, 90)
        Me.PalTLPCheckMode.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMode.Name = "PalTLPCheckMode"
        Me.PalTLPCheckMode.Properties.Caption = "Mode"
        Me.PalTLPCheckMode.Size = New System.Drawing.Size(77, 20)
        Me.PalTLPCheckMode.TabIndex = 4
        '
        'PalTLPCheckMean
        '
        Me.PalTLPCheckMean.Location = New System.Drawing.Point(3, 63)
        Me.PalTLPCheckMean.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMean.Name = "PalTLPCheckMean"
        Me.PalTLPCheckMean.Properties.Caption = "Mean"
        Me.PalTLPCheckMean.Size = New System.Drawing.Size(77, 20)
        Me.PalTLPCheckMean.TabIndex = 3
        '
        'PalTLPCheckMaximum
        '
        Me.PalTLPCheckMaximum.Location = New System.Drawing.Point(3, 36)
        Me.PalTLPCheckMaximum.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMaximum.Name = "PalTLPCheckMaximum"
        Me.PalTLPCheckMaximum.Properties.Caption = "Maximum"
        Me.PalTLPCheckMaximum.Size = New System.Drawing.Size(77, 20)
        Me.PalTLPCheckMaximum.TabIndex = 2
        '
        'PalTLPCheckMinimum
        '
        Me.PalTLPCheckMinimum.Location = New System.Drawing.Point(3, 9)
        Me.PalTLPCheckMinimum.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckMinimum.Name = "PalTLPCheckMinimum"
        Me.PalTLPCheckMinimum.Properties.Caption = "Minimum"
        Me.PalTLPCheckMinimum.Size = New System.Drawing.Size(77, 20)
        Me.PalTLPCheckMinimum.TabIndex = 1
        '
        'PalTLPCheckSkewness
        '
        Me.PalTLPCheckSkewness.AutoSizeInLayoutControl = True
        Me.PalTLPCheckSkewness.Location = New System.Drawing.Point(86, 63)
        Me.PalTLPCheckSkewness.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckSkewness.Name = "PalTLPCheckSkewness"
        Me.PalTLPCheckSkewness.Properties.AutoWidth = True
        Me.PalTLPCheckSkewness.Properties.Caption = "Skewness"
        Me.PalTLPCheckSkewness.Size = New System.Drawing.Size(70, 20)
        Me.PalTLPCheckSkewness.TabIndex = 9
        '
        'PalTLPCheckKurtosis
        '
        Me.PalTLPCheckKurtosis.AutoSizeInLayoutControl = True
        Me.PalTLPCheckKurtosis.Location = New System.Drawing.Point(86, 90)
        Me.PalTLPCheckKurtosis.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckKurtosis.Name = "PalTLPCheckKurtosis"
        Me.PalTLPCheckKurtosis.Properties.AutoWidth = True
        Me.PalTLPCheckKurtosis.Properties.Caption = "Kurtosis"
        Me.PalTLPCheckKurtosis.Size = New System.Drawing.Size(61, 20)
        Me.PalTLPCheckKurtosis.TabIndex = 10
        '
        'PalTLPCheckNumberOfValues
        '
        Me.PalTLPCheckNumberOfValues.AutoSizeInLayoutControl = True
        Me.PalTLPCheckNumberOfValues.Location = New System.Drawing.Point(86, 117)
        Me.PalTLPCheckNumberOfValues.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckNumberOfValues.Name = "PalTLPCheckNumberOfValues"
        Me.PalTLPCheckNumberOfValues.Properties.AutoWidth = True
        Me.PalTLPCheckNumberOfValues.Properties.Caption = "Number of Values"
        Me.PalTLPCheckNumberOfValues.Size = New System.Drawing.Size(107, 20)
        Me.PalTLPCheckNumberOfValues.TabIndex = 11
        '
        'PalTLPCheckPercentile3
        '
        Me.PalTLPCheckPercentile3.Location = New System.Drawing.Point(199, 90)
        Me.PalTLPCheckPercentile3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckPercentile3.Name = "PalTLPCheckPercentile3"
        Me.PalTLPCheckPercentile3.Properties.AutoWidth = True
        Me.PalTLPCheckPercentile3.Properties.Caption = "Percentile"
        Me.PalTLPCheckPercentile3.Size = New System.Drawing.Size(70, 20)
        Me.PalTLPCheckPercentile3.TabIndex = 16
        '
        'PalTLPCheckPercentile4
        '
        Me.PalTLPCheckPercentile4.Location = New System.Drawing.Point(199, 117)
        Me.PalTLPCheckPercentile4.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckPercentile4.Name = "PalTLPCheckPercentile4"
        Me.PalTLPCheckPercentile4.Properties.AutoWidth = True
        Me.PalTLPCheckPercentile4.Properties.Caption = "Percentile"
        Me.PalTLPCheckPercentile4.Size = New System.Drawing.Size(70, 20)
        Me.PalTLPCheckPercentile4.TabIndex = 18
        '
        'PalDistLegendStatisticsPopupControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.TableLayoutMain)
        Me.Name = "PalDistLegendStatisticsPopupControl"
        Me.Size = New System.Drawing.Size(343, 142)
        Me.TableLayoutMain.ResumeLayout(False)
        Me.TableLayoutMain.PerformLayout()
        CType(Me.PalTextPercentile3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextPercentile4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextPercentile2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextPercentile1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextConfIntervalOfMean.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckStdDeviation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckPercentile2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckPercentile1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckConfIntervalOfMean.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckMedian.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckMean.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckMaximum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckMinimum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckSkewness.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckKurtosis.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckNumberOfValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckPercentile3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckPercentile4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutMain As TableLayoutPanel
    Friend WithEvents PalTextPercentile2 As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextPercentile1 As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextConfIntervalOfMean As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTLPCheckStdDeviation As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckPercentile2 As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckPercentile1 As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckConfIntervalOfMean As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckMedian As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckMode As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckMean As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckMaximum As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckMinimum As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckSkewness As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckKurtosis As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckNumberOfValues As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTextPercentile3 As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextPercentile4 As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTLPCheckPercentile3 As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckPercentile4 As DT.CoreUI.PalTLPCheckEdit
End Class
