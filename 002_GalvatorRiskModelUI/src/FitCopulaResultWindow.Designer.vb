Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FitCopulaResultWindow
    Inherits GalvatorWindow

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
        Me.TimerUpdateDelay = New System.Windows.Forms.[Timer](Me.components)
        Me.TLPanelLeft = New System.Windows.Forms.TableLayoutPanel()
        Me.GridFits = New System.Windows.Forms.DataGridView()
        Me.DXDropDownButtonFitRanking = New DevExpress.XtraEditors.DropDownButton()
        Me.TLPanelRightMultivariate = New System.Windows.Forms.TableLayoutPanel()
        Me.PalImageGridResults = New Galvator.DT.CoreUI.PalImageGrid()
        Me.PalTLPLabelMultivariateTitle = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.GraphControl = New Galvator.DT.Graphing.GraphControl()
        Me.DXSplitContainerMain = New DevExpress.XtraEditors.SplitContainerControl()
        Me.DXDropDownButtonExport = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonWriteToExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.DXPanelSeparator2 = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonBack = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelLeft.SuspendLayout()
        CType(Me.GridFits, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLPanelRightMultivariate.SuspendLayout()
        CType(Me.DXSplitContainerMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXSplitContainerMain.SuspendLayout()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonExport)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonBack)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator2)
        Me.DXPanelBottom.Controls.Add(Me.DXButtonWriteToExcel)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 557)
        Me.DXPanelBottom.Size = New System.Drawing.Size(904, 24)
        Me.DXPanelBottom.TabIndex = 14
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonWriteToExcel, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator2, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonBack, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonExport, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXSplitContainerMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(904, 547)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(915, 586)
        '
        'TLPanelLeft
        '
        Me.TLPanelLeft.ColumnCount = 1
        Me.TLPanelLeft.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelLeft.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelLeft.Controls.Add(Me.GridFits, 0, 1)
        Me.TLPanelLeft.Controls.Add(Me.DXDropDownButtonFitRanking, 0, 0)
        Me.TLPanelLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelLeft.Name = "TLPanelLeft"
        Me.TLPanelLeft.RowCount = 2
        Me.TLPanelLeft.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelLeft.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLeft.Size = New System.Drawing.Size(171, 547)
        Me.TLPanelLeft.TabIndex = 4
        '
        'GridFits
        '
        Me.GridFits.AllowUserToAddRows = False
        Me.GridFits.AllowUserToDeleteRows = False
        Me.GridFits.AllowUserToResizeColumns = False
        Me.GridFits.AllowUserToResizeRows = False
        Me.GridFits.BackgroundColor = System.Drawing.Color.White
        Me.GridFits.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridFits.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridFits.Location = New System.Drawing.Point(0, 29)
        Me.GridFits.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.GridFits.Name = "GridFits"
        Me.GridFits.Size = New System.Drawing.Size(171, 518)
        Me.GridFits.TabIndex = 6
        '
        'DXDropDownButtonFitRanking
        '
        Me.DXDropDownButtonFitRanking.Appearance.Options.UseTextOptions = True
        Me.DXDropDownButtonFitRanking.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.DXDropDownButtonFitRanking.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXDropDownButtonFitRanking.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hidden
        Me.DXDropDownButtonFitRanking.Location = New System.Drawing.Point(0, 0)
        Me.DXDropDownButtonFitRanking.Margin = New System.Windows.Forms.Padding(0)
        Me.DXDropDownButtonFitRanking.Name = "DXDropDownButtonFitRanking"
        Me.DXDropDownButtonFitRanking.Size = New System.Drawing.Size(171, 23)
        Me.DXDropDownButtonFitRanking.TabIndex = 5
        Me.DXDropDownButtonFitRanking.Text = "Fit Ranking"
        '
        'TLPanelRightMultivariate
        '
        Me.TLPanelRightMultivariate.ColumnCount = 1
        Me.TLPanelRightMultivariate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelRightMultivariate.Controls.Add(Me.PalImageGridResults, 0, 1)
        Me.TLPanelRightMultivariate.Controls.Add(Me.PalTLPLabelMultivariateTitle, 0, 0)
        Me.TLPanelRightMultivariate.Location = New System.Drawing.Point(291, 29)
        Me.TLPanelRightMultivariate.Name = "TLPanelRightMultivariate"
        Me.TLPanelRightMultivariate.RowCount = 2
        Me.TLPanelRightMultivariate.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.TLPanelRightMultivariate.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelRightMultivariate.Size = New System.Drawing.Size(313, 261)
        Me.TLPanelRightMultivariate.TabIndex = 11
        '
        'PalImageGridResults
        '
        Me.PalImageGridResults.AutoResizeEnabled = True
        Me.PalImageGridResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalImageGridResults.ImageDragAndDropEnabled = False
        Me.PalImageGridResults.Location = New System.Drawing.Point(0, 37)
        Me.PalImageGridResults.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.PalImageGridResults.Name = "PalImageGridResults"
        Me.PalImageGridResults.Size = New System.Drawing.Size(313, 224)
        Me.PalImageGridResults.TabIndex = 13
        '
        'PalTLPLabelMultivariateTitle
        '
        Me.PalTLPLabelMultivariateTitle.Appearance.Font = New System.Drawing.Font("Tahoma", 15.75!)
        Me.PalTLPLabelMultivariateTitle.Appearance.Options.UseFont = True
        Me.PalTLPLabelMultivariateTitle.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelMultivariateTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PalTLPLabelMultivariateTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PalTLPLabelMultivariateTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelMultivariateTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelMultivariateTitle.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelMultivariateTitle.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelMultivariateTitle.Name = "PalTLPLabelMultivariateTitle"
        Me.PalTLPLabelMultivariateTitle.Size = New System.Drawing.Size(307, 25)
        Me.PalTLPLabelMultivariateTitle.TabIndex = 12
        Me.PalTLPLabelMultivariateTitle.Text = "PalTLPLabelMultivariateTitle"
        '
        'GraphControl
        '
        Me.GraphControl.AllowDrop = True
        Me.GraphControl.BackColor = System.Drawing.Color.White
        Me.GraphControl.ChartInExcelEnabled = True
        Me.GraphControl.Graph = Nothing
        Me.GraphControl.HelpFilePath = Nothing
        Me.GraphControl.InfoPanelEnabled = True
        Me.GraphControl.InfoPanelRememberView = True
        Me.GraphControl.Location = New System.Drawing.Point(11, 29)
        Me.GraphControl.Name = "GraphControl"
        Me.GraphControl.Redraw = True
        Me.GraphControl.RightClickEnabled = True
        Me.GraphControl.Size = New System.Drawing.Size(235, 261)
        Me.GraphControl.TabIndex = 10
        '
        'DXSplitContainerMain
        '
        Me.DXSplitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXSplitContainerMain.Location = New System.Drawing.Point(0, 0)
        Me.DXSplitContainerMain.Name = "DXSplitContainerMain"
        '
        'DXSplitContainerMain.Panel1
        '
        Me.DXSplitContainerMain.Panel1.Controls.Add(Me.TLPanelLeft)
        Me.DXSplitContainerMain.Panel1.Text = "Panel1"
        '
        'DXSplitContainerMain.Panel2
        '
        Me.DXSplitContainerMain.Panel2.Controls.Add(Me.TLPanelRightMultivariate)
        Me.DXSplitContainerMain.Panel2.Controls.Add(Me.GraphControl)
        Me.DXSplitContainerMain.Panel2.Text = "Panel2"
        Me.DXSplitContainerMain.Size = New System.Drawing.Size(904, 547)
        Me.DXSplitContainerMain.SplitterPosition = 171
        Me.DXSplitContainerMain.TabIndex = 2
        Me.DXSplitContainerMain.Text = "SplitContainerControl1"
        '
        'DXDropDownButtonExport
        '
        Me.DXDropDownButtonExport.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXDropDownButtonExport.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonExport.Location = New System.Drawing.Point(724, 0)
        Me.DXDropDownButtonExport.Name = "DXDropDownButtonExport"
        Me.DXDropDownButtonExport.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonExport.TabIndex = 16
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(748, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 17
        '
        'DXButtonWriteToExcel
        '
        Me.DXButtonWriteToExcel.AutoSize = True
        Me.DXButtonWriteToExcel.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonWriteToExcel.Location = New System.Drawing.Point(787, 0)
        Me.DXButtonWriteToExcel.Name = "DXButtonWriteToExcel"
        Me.DXButtonWriteToExcel.Size = New System.Drawing.Size(78, 24)
        Me.DXButtonWriteToExcel.TabIndex = 20
        Me.DXButtonWriteToExcel.Text = "Write To Excel"
        '
        'DXPanelSeparator2
        '
        Me.DXPanelSeparator2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator2.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparator2.Location = New System.Drawing.Point(783, 0)
        Me.DXPanelSeparator2.Name = "DXPanelSeparator2"
        Me.DXPanelSeparator2.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator2.TabIndex = 19
        '
        'DXButtonBack
        '
        Me.DXButtonBack.AutoSize = True
        Me.DXButtonBack.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonBack.Location = New System.Drawing.Point(752, 0)
        Me.DXButtonBack.Name = "DXButtonBack"
        Me.DXButtonBack.Size = New System.Drawing.Size(31, 24)
        Me.DXButtonBack.TabIndex = 18
        Me.DXButtonBack.Text = "Back"
        '
        'FitCopulaResultWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(915, 586)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "FitCopulaResultWindow"
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelLeft.ResumeLayout(False)
        CType(Me.GridFits, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLPanelRightMultivariate.ResumeLayout(False)
        Me.TLPanelRightMultivariate.PerformLayout()
        CType(Me.DXSplitContainerMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXSplitContainerMain.ResumeLayout(False)
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TLPanelLeft As TableLayoutPanel
    Friend WithEvents TLPanelRightMultivariate As TableLayoutPanel
    Friend WithEvents TimerUpdateDelay As Windows.Forms.Timer
    Friend WithEvents GridFits As DataGridView
    Friend WithEvents PalImageGridResults As PalImageGrid
    Friend WithEvents GraphControl As GraphControl
    Friend WithEvents DXSplitContainerMain As SplitContainerControl
    Friend WithEvents DXDropDownButtonExport As DropDownButton
    Friend WithEvents PalTLPLabelMultivariateTitle As PalTLPLabel
    Friend WithEvents DXDropDownButtonFitRanking As DropDownButton
    Friend WithEvents DXPanelSeparator3 As PanelControl
    Public WithEvents DXButtonWriteToExcel As SimpleButton
    Public WithEvents DXButtonBack As SimpleButton
    Friend WithEvents DXPanelSeparator2 As PanelControl
End Class
