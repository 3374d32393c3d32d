<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataViewerWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataViewerWindow))
        Me.CommandClose = New System.Windows.Forms.Button
        Me.OptionCorrelationView = New System.Windows.Forms.RadioButton
        Me.OptionOvelayView = New System.Windows.Forms.RadioButton
        Me.OptionTrendView = New System.Windows.Forms.RadioButton
        Me.OptionBoxplotView = New System.Windows.Forms.RadioButton
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.ImageGridCorrelation = New Galvator.DecisionTools.Core.ImageGrid
        Me.GridSummary = New System.Windows.Forms.DataGridView
        Me.OptionSummaryView = New System.Windows.Forms.RadioButton
        Me.CommandHelp = New System.Windows.Forms.Button
        Me.CommandGraphOptions = New System.Windows.Forms.Button
        Me.CommandExport = New System.Windows.Forms.Button
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.CommandSummaryViewColumnConfiguration = New System.Windows.Forms.Button
        Me.GraphCtrl = New Galvator.DecisionTools.Graphing.GraphControl
        Me.PanelMain.SuspendLayout()
        CType(Me.GridSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CommandClose
        '
        Me.CommandClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommandClose.Location = New System.Drawing.Point(705, 480)
        Me.CommandClose.Name = "CommandClose"
        Me.CommandClose.Size = New System.Drawing.Size(75, 28)
        Me.CommandClose.TabIndex = 10
        Me.CommandClose.Text = "Close"
        Me.CommandClose.UseVisualStyleBackColor = True
        '
        'OptionCorrelationView
        '
        Me.OptionCorrelationView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OptionCorrelationView.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptionCorrelationView.Image = CType(resources.GetObject("OptionCorrelationView.Image"), System.Drawing.Image)
        Me.OptionCorrelationView.Location = New System.Drawing.Point(185, 480)
        Me.OptionCorrelationView.Name = "OptionCorrelationView"
        Me.OptionCorrelationView.Size = New System.Drawing.Size(28, 28)
        Me.OptionCorrelationView.TabIndex = 6
        Me.OptionCorrelationView.TabStop = True
        Me.OptionCorrelationView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.OptionCorrelationView.UseVisualStyleBackColor = True
        '
        'OptionOvelayView
        '
        Me.OptionOvelayView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OptionOvelayView.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptionOvelayView.Image = CType(resources.GetObject("OptionOvelayView.Image"), System.Drawing.Image)
        Me.OptionOvelayView.Location = New System.Drawing.Point(214, 480)
        Me.OptionOvelayView.Name = "OptionOvelayView"
        Me.OptionOvelayView.Size = New System.Drawing.Size(28, 28)
        Me.OptionOvelayView.TabIndex = 7
        Me.OptionOvelayView.TabStop = True
        Me.OptionOvelayView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.OptionOvelayView.UseVisualStyleBackColor = True
        '
        'OptionTrendView
        '
        Me.OptionTrendView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OptionTrendView.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptionTrendView.Image = CType(resources.GetObject("OptionTrendView.Image"), System.Drawing.Image)
        Me.OptionTrendView.Location = New System.Drawing.Point(243, 480)
        Me.OptionTrendView.Name = "OptionTrendView"
        Me.OptionTrendView.Size = New System.Drawing.Size(28, 28)
        Me.OptionTrendView.TabIndex = 8
        Me.OptionTrendView.TabStop = True
        Me.OptionTrendView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.OptionTrendView.UseVisualStyleBackColor = True
        '
        'OptionBoxplotView
        '
        Me.OptionBoxplotView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OptionBoxplotView.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptionBoxplotView.Image = CType(resources.GetObject("OptionBoxplotView.Image"), System.Drawing.Image)
        Me.OptionBoxplotView.Location = New System.Drawing.Point(272, 480)
        Me.OptionBoxplotView.Name = "OptionBoxplotView"
        Me.OptionBoxplotView.Size = New System.Drawing.Size(28, 28)
        Me.OptionBoxplotView.TabIndex = 9
        Me.OptionBoxplotView.TabStop = True
        Me.OptionBoxplotView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.OptionBoxplotView.UseVisualStyleBackColor = True
        '
        'PanelMain
        '
        Me.PanelMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelMain.Controls.Add(Me.ImageGridCorrelation)
        Me.PanelMain.Controls.Add(Me.GridSummary)
        Me.PanelMain.Controls.Add(Me.GraphCtrl)
        Me.PanelMain.Location = New System.Drawing.Point(1, 0)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(779, 476)
        Me.PanelMain.TabIndex = 0
        '
        'ImageGridCorrelation
        '
        Me.ImageGridCorrelation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ImageGridCorrelation.AutoResizeEnabled = True
        Me.ImageGridCorrelation.ImageDragAndDropEnabled = False
        Me.ImageGridCorrelation.Location = New System.Drawing.Point(12, 12)
        Me.ImageGridCorrelation.Name = "ImageGridCorrelation"
        Me.ImageGridCorrelation.Size = New System.Drawing.Size(321, 169)
        Me.ImageGridCorrelation.TabIndex = 12
        '
        'GridSummary
        '
        Me.GridSummary.AllowUserToAddRows = False
        Me.GridSummary.AllowUserToDeleteRows = False
        Me.GridSummary.AllowUserToResizeColumns = False
        Me.GridSummary.AllowUserToResizeRows = False
        Me.GridSummary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridSummary.EnableHeadersVisualStyles = False
        Me.GridSummary.Location = New System.Drawing.Point(12, 207)
        Me.GridSummary.Name = "GridSummary"
        Me.GridSummary.RowHeadersWidth = 20
        Me.GridSummary.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.GridSummary.Size = New System.Drawing.Size(337, 181)
        Me.GridSummary.TabIndex = 11
        '
        'OptionSummaryView
        '
        Me.OptionSummaryView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OptionSummaryView.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptionSummaryView.Image = CType(resources.GetObject("OptionSummaryView.Image"), System.Drawing.Image)
        Me.OptionSummaryView.Location = New System.Drawing.Point(156, 480)
        Me.OptionSummaryView.Name = "OptionSummaryView"
        Me.OptionSummaryView.Size = New System.Drawing.Size(28, 28)
        Me.OptionSummaryView.TabIndex = 5
        Me.OptionSummaryView.TabStop = True
        Me.OptionSummaryView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.OptionSummaryView.UseVisualStyleBackColor = True
        '
        'CommandHelp
        '
        Me.CommandHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CommandHelp.Image = CType(resources.GetObject("CommandHelp.Image"), System.Drawing.Image)
        Me.CommandHelp.Location = New System.Drawing.Point(1, 480)
        Me.CommandHelp.Name = "CommandHelp"
        Me.CommandHelp.Size = New System.Drawing.Size(28, 28)
        Me.CommandHelp.TabIndex = 1
        '
        'CommandGraphOptions
        '
        Me.CommandGraphOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CommandGraphOptions.Image = CType(resources.GetObject("CommandGraphOptions.Image"), System.Drawing.Image)
        Me.CommandGraphOptions.Location = New System.Drawing.Point(59, 480)
        Me.CommandGraphOptions.Name = "CommandGraphOptions"
        Me.CommandGraphOptions.Size = New System.Drawing.Size(28, 28)
        Me.CommandGraphOptions.TabIndex = 3
        '
        'CommandExport
        '
        Me.CommandExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CommandExport.Image = CType(resources.GetObject("CommandExport.Image"), System.Drawing.Image)
        Me.CommandExport.Location = New System.Drawing.Point(30, 480)
        Me.CommandExport.Name = "CommandExport"
        Me.CommandExport.Size = New System.Drawing.Size(28, 28)
        Me.CommandExport.TabIndex = 2
        '
        'CommandSummaryViewColumnConfiguration
        '
        Me.CommandSummaryViewColumnConfiguration.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CommandSummaryViewColumnConfiguration.Image = CType(resources.GetObject("CommandSummaryViewColumnConfiguration.Image"), System.Drawing.Image)
        Me.CommandSummaryViewColumnConfiguration.Location = New System.Drawing.Point(88, 480)
        Me.CommandSummaryViewColumnConfiguration.Name = "CommandSummaryViewColumnConfiguration"
        Me.CommandSummaryViewColumnConfiguration.Size = New System.Drawing.Size(28, 28)
        Me.CommandSummaryViewColumnConfiguration.TabIndex = 4
        '
        'GraphCtrl
        '
        Me.GraphCtrl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GraphCtrl.BackColor = System.Drawing.Color.White
        Me.GraphCtrl.ChartInExcelEnabled = True
        Me.GraphCtrl.Graph = Nothing
        Me.GraphCtrl.HelpFilePath = Nothing
        Me.GraphCtrl.InfoPanelEnabled = True
        Me.GraphCtrl.Location = New System.Drawing.Point(288, 12)
        Me.GraphCtrl.Name = "GraphCtrl"
        Me.GraphCtrl.Redraw = True
        Me.GraphCtrl.RightClickEnabled = True
        Me.GraphCtrl.Size = New System.Drawing.Size(350, 201)
        Me.GraphCtrl.TabIndex = 10
        '
        'DataViewerWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(780, 509)
        Me.Controls.Add(Me.CommandSummaryViewColumnConfiguration)
        Me.Controls.Add(Me.CommandExport)
        Me.Controls.Add(Me.CommandGraphOptions)
        Me.Controls.Add(Me.CommandHelp)
        Me.Controls.Add(Me.OptionSummaryView)
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.OptionBoxplotView)
        Me.Controls.Add(Me.OptionTrendView)
        Me.Controls.Add(Me.OptionOvelayView)
        Me.Controls.Add(Me.OptionCorrelationView)
        Me.Controls.Add(Me.CommandClose)
        Me.Name = "DataViewerWindow"
        Me.Text = "Galvator - Multivariate Data Viewer"
        Me.PanelMain.ResumeLayout(False)
        CType(Me.GridSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OptionCorrelationView As System.Windows.Forms.RadioButton
    Friend WithEvents OptionOvelayView As System.Windows.Forms.RadioButton
    Friend WithEvents OptionTrendView As System.Windows.Forms.RadioButton
    Friend WithEvents OptionBoxplotView As System.Windows.Forms.RadioButton
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents GridSummary As System.Windows.Forms.DataGridView
    Friend WithEvents GraphCtrl As Galvator.DecisionTools.Graphing.GraphControl
    Friend WithEvents OptionSummaryView As System.Windows.Forms.RadioButton
    Friend WithEvents ImageGridCorrelation As Galvator.DecisionTools.Core.ImageGrid
    Protected Friend WithEvents CommandClose As System.Windows.Forms.Button
    Protected Friend WithEvents CommandHelp As System.Windows.Forms.Button
    Protected Friend WithEvents CommandGraphOptions As System.Windows.Forms.Button
    Protected Friend WithEvents CommandExport As System.Windows.Forms.Button
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Protected Friend WithEvents CommandSummaryViewColumnConfiguration As System.Windows.Forms.Button
End Class
