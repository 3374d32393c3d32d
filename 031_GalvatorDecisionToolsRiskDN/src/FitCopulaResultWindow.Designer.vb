<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FitCopulaResultWindow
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FitCopulaResultWindow))
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.ButtonSaveFit = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.ButtonHelp = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.ButtonWriteToSpreadsheet = New System.Windows.Forms.Button
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.GridFits = New System.Windows.Forms.DataGridView
        Me.ComboFitRanking = New System.Windows.Forms.ComboBox
        Me.GraphControl = New Galvator.DecisionTools.Graphing.GraphControl
        Me.TextMultivariateTitle = New System.Windows.Forms.TextBox
        Me.ImageGridControl = New Galvator.DecisionTools.Core.ImageGrid
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimerUpdateDelay = New System.Windows.Forms.Timer(Me.components)
        Me.PanelBottom.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.GridFits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelBottom.Controls.Add(Me.ButtonSaveFit)
        Me.PanelBottom.Controls.Add(Me.GroupBox3)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonClose)
        Me.PanelBottom.Controls.Add(Me.ButtonWriteToSpreadsheet)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 554)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(914, 38)
        Me.PanelBottom.TabIndex = 9
        '
        'ButtonSaveFit
        '
        Me.ButtonSaveFit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSaveFit.AutoSize = True
        Me.ButtonSaveFit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonSaveFit.Location = New System.Drawing.Point(545, 3)
        Me.ButtonSaveFit.Name = "ButtonSaveFit"
        Me.ButtonSaveFit.Size = New System.Drawing.Size(116, 28)
        Me.ButtonSaveFit.TabIndex = 26
        Me.ButtonSaveFit.Text = "Save Fit to File"
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(0, 1)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(1800, 3)
        Me.GroupBox3.TabIndex = 25
        Me.GroupBox3.TabStop = False
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Image = CType(resources.GetObject("ButtonHelp.Image"), System.Drawing.Image)
        Me.ButtonHelp.Location = New System.Drawing.Point(0, 3)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(28, 28)
        Me.ButtonHelp.TabIndex = 7
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.Location = New System.Drawing.Point(838, 3)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(76, 28)
        Me.ButtonClose.TabIndex = 9
        Me.ButtonClose.Text = "Close"
        '
        'ButtonWriteToSpreadsheet
        '
        Me.ButtonWriteToSpreadsheet.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonWriteToSpreadsheet.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonWriteToSpreadsheet.Location = New System.Drawing.Point(663, 3)
        Me.ButtonWriteToSpreadsheet.Name = "ButtonWriteToSpreadsheet"
        Me.ButtonWriteToSpreadsheet.Size = New System.Drawing.Size(173, 28)
        Me.ButtonWriteToSpreadsheet.TabIndex = 8
        Me.ButtonWriteToSpreadsheet.Text = "Write To Spreadsheet"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 1)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GridFits)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ComboFitRanking)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.SplitContainer1.Panel2.Controls.Add(Me.GraphControl)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TextMultivariateTitle)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ImageGridControl)
        Me.SplitContainer1.Size = New System.Drawing.Size(914, 554)
        Me.SplitContainer1.SplitterDistance = 171
        Me.SplitContainer1.TabIndex = 11
        '
        'GridFits
        '
        Me.GridFits.AllowUserToAddRows = False
        Me.GridFits.AllowUserToDeleteRows = False
        Me.GridFits.AllowUserToResizeColumns = False
        Me.GridFits.AllowUserToResizeRows = False
        Me.GridFits.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridFits.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridFits.Location = New System.Drawing.Point(0, 21)
        Me.GridFits.Name = "GridFits"
        Me.GridFits.Size = New System.Drawing.Size(171, 533)
        Me.GridFits.TabIndex = 1
        '
        'ComboFitRanking
        '
        Me.ComboFitRanking.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboFitRanking.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboFitRanking.FormattingEnabled = True
        Me.ComboFitRanking.Location = New System.Drawing.Point(0, 0)
        Me.ComboFitRanking.Name = "ComboFitRanking"
        Me.ComboFitRanking.Size = New System.Drawing.Size(171, 21)
        Me.ComboFitRanking.TabIndex = 13
        '
        'GraphControl
        '
        Me.GraphControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GraphControl.BackColor = System.Drawing.Color.White
        Me.GraphControl.ChartInExcelEnabled = False
        Me.GraphControl.Graph = Nothing
        Me.GraphControl.HelpFilePath = Nothing
        Me.GraphControl.InfoPanelEnabled = True
        Me.GraphControl.Location = New System.Drawing.Point(205, 191)
        Me.GraphControl.Name = "GraphControl"
        Me.GraphControl.Redraw = True
        Me.GraphControl.RightClickEnabled = True
        Me.GraphControl.Size = New System.Drawing.Size(325, 156)
        Me.GraphControl.TabIndex = 11
        '
        'TextMultivariateTitle
        '
        Me.TextMultivariateTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextMultivariateTitle.BackColor = System.Drawing.SystemColors.Control
        Me.TextMultivariateTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextMultivariateTitle.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextMultivariateTitle.Location = New System.Drawing.Point(0, 3)
        Me.TextMultivariateTitle.Name = "TextMultivariateTitle"
        Me.TextMultivariateTitle.ReadOnly = True
        Me.TextMultivariateTitle.Size = New System.Drawing.Size(739, 26)
        Me.TextMultivariateTitle.TabIndex = 13
        Me.TextMultivariateTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ImageGridControl
        '
        Me.ImageGridControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ImageGridControl.AutoResizeEnabled = True
        Me.ImageGridControl.ImageDragAndDropEnabled = False
        Me.ImageGridControl.Location = New System.Drawing.Point(-1, 32)
        Me.ImageGridControl.Name = "ImageGridControl"
        Me.ImageGridControl.Size = New System.Drawing.Size(740, 522)
        Me.ImageGridControl.TabIndex = 12
        '
        'TimerUpdateDelay
        '
        Me.TimerUpdateDelay.Interval = 1
        '
        'FitCopulaResultWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(915, 586)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.PanelBottom)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FitCopulaResultWindow"
        Me.Text = "@RISK - Copula Fit Results"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelBottom.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.GridFits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonSaveFit As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents ButtonWriteToSpreadsheet As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents GridFits As System.Windows.Forms.DataGridView
    Friend WithEvents ComboFitRanking As System.Windows.Forms.ComboBox
    Friend WithEvents ImageGridControl As Galvator.DecisionTools.Core.ImageGrid
    Friend WithEvents TextMultivariateTitle As System.Windows.Forms.TextBox
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents GraphControl As Galvator.DecisionTools.Graphing.GraphControl
    Friend WithEvents TimerUpdateDelay As System.Windows.Forms.Timer
End Class
