<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PalReportSimulationDataOptions
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DXGroupOptionsDetailedStatisticsOptions = New DevExpress.XtraEditors.GroupControl()
        Me.TableLayoutPanelOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPCheckEditIncludeFiltersErrorsSummary = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        Me.PalTLPCheckEditIncludeGraphs = New Galvator.DT.CoreUI.PalTLPCheckEdit()
        CType(Me.DXGroupOptionsDetailedStatisticsOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupOptionsDetailedStatisticsOptions.SuspendLayout()
        Me.TableLayoutPanelOptions.SuspendLayout()
        CType(Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckEditIncludeGraphs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXGroupOptionsDetailedStatisticsOptions
        '
        Me.DXGroupOptionsDetailedStatisticsOptions.AutoSize = True
        Me.DXGroupOptionsDetailedStatisticsOptions.Controls.Add(Me.TableLayoutPanelOptions)
        Me.DXGroupOptionsDetailedStatisticsOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupOptionsDetailedStatisticsOptions.Location = New System.Drawing.Point(0, 0)
        Me.DXGroupOptionsDetailedStatisticsOptions.Margin = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.DXGroupOptionsDetailedStatisticsOptions.Name = "DXGroupOptionsDetailedStatisticsOptions"
        Me.DXGroupOptionsDetailedStatisticsOptions.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupOptionsDetailedStatisticsOptions.Size = New System.Drawing.Size(372, 134)
        Me.DXGroupOptionsDetailedStatisticsOptions.TabIndex = 0
        Me.DXGroupOptionsDetailedStatisticsOptions.Text = "Options"
        '
        'TableLayoutPanelOptions
        '
        Me.TableLayoutPanelOptions.ColumnCount = 2
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 174.0!))
        Me.TableLayoutPanelOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPCheckEditIncludeFiltersErrorsSummary, 0, 2)
        Me.TableLayoutPanelOptions.Controls.Add(Me.PalTLPCheckEditIncludeGraphs, 0, 0)
        Me.TableLayoutPanelOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelOptions.Location = New System.Drawing.Point(9, 28)
        Me.TableLayoutPanelOptions.Name = "TableLayoutPanelOptions"
        Me.TableLayoutPanelOptions.RowCount = 4
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanelOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        Me.TableLayoutPanelOptions.Size = New System.Drawing.Size(354, 99)
        Me.TableLayoutPanelOptions.TabIndex = 0
        '
        'PalTLPCheckEditIncludeFiltersErrorsSummary
        '
        Me.TableLayoutPanelOptions.SetColumnSpan(Me.PalTLPCheckEditIncludeFiltersErrorsSummary, 2)
        Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Location = New System.Drawing.Point(3, 29)
        Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Name = "PalTLPCheckEditIncludeFiltersErrorsSummary"
        Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Properties.Caption = "Include Filters and Errors summary"
        Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Size = New System.Drawing.Size(348, 18)
        Me.PalTLPCheckEditIncludeFiltersErrorsSummary.TabIndex = 6
        '
        'PalTLPCheckEditIncludeGraphs
        '
        Me.TableLayoutPanelOptions.SetColumnSpan(Me.PalTLPCheckEditIncludeGraphs, 2)
        Me.PalTLPCheckEditIncludeGraphs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditIncludeGraphs.Location = New System.Drawing.Point(3, 4)
        Me.PalTLPCheckEditIncludeGraphs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditIncludeGraphs.Name = "PalTLPCheckEditIncludeGraphs"
        Me.PalTLPCheckEditIncludeGraphs.Properties.Caption = "Include Graph"
        Me.PalTLPCheckEditIncludeGraphs.Size = New System.Drawing.Size(348, 18)
        Me.PalTLPCheckEditIncludeGraphs.TabIndex = 7
        '
        'PalReportSimulationDataOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DXGroupOptionsDetailedStatisticsOptions)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "PalReportSimulationDataOptions"
        Me.Size = New System.Drawing.Size(372, 134)
        CType(Me.DXGroupOptionsDetailedStatisticsOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupOptionsDetailedStatisticsOptions.ResumeLayout(False)
        Me.TableLayoutPanelOptions.ResumeLayout(False)
        CType(Me.PalTLPCheckEditIncludeFiltersErrorsSummary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckEditIncludeGraphs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DXGroupOptionsDetailedStatisticsOptions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TableLayoutPanelOptions As TableLayoutPanel
    Friend WithEvents PalTLPCheckEditIncludeFiltersErrorsSummary As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditIncludeGraphs As Galvator.DT.CoreUI.PalTLPCheckEdit
End Class
