<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SummaryWindow
	Inherits Galvator.DT.CoreUI.GalvatorWindow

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

	#Region " Windows Form Designer generated code "

   ''' <summary>
   ''' Required method for Designer support - do not modify
   ''' the contents of this method with the code editor.
   ''' </summary>
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
   	Me.components = New System.ComponentModel.Container()
   	Dim resources As ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SummaryWindow))
   	Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
   	Me.GraphCtrl = New Graphing.GraphControl()
   	Me.ImageGridCorrelation = New CoreUI.PalImageGrid()
   	Me.DXPanelSeparator8 = New DevExpress.XtraEditors.PanelControl()
   	Me.DXPanelSeparator2 = New DevExpress.XtraEditors.PanelControl()
   	Me.DXPanelSeparator5 = New DevExpress.XtraEditors.PanelControl()
   	Me.DXPanelSeaprator9 = New System.Windows.Forms.Panel()
   	Me.DXDropDownButtonExport = New DevExpress.XtraEditors.DropDownButton()
   	Me.DXPanelSeparator7 = New DevExpress.XtraEditors.PanelControl()
   	Me.DXPanelSeparator6 = New DevExpress.XtraEditors.PanelControl()
   	Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
   	Me.DXCheckButtonBoxplotView = New DevExpress.XtraEditors.CheckButton()
   	Me.DXCheckButtonTrendView = New DevExpress.XtraEditors.CheckButton()
   	Me.DXCheckButtonOverlayView = New DevExpress.XtraEditors.CheckButton()
   	Me.DXCheckButtonCorrelationView = New DevExpress.XtraEditors.CheckButton()
   	Me.DXCheckButtonSummaryView = New DevExpress.XtraEditors.CheckButton()
   	Me.GridSummary = New DevExpress.XtraGrid.GridControl()
   	Me.GridViewSummary = New DevExpress.XtraGrid.Views.Grid.GridView()
   	Me.DXPanelSeparator9 = New DevExpress.XtraEditors.PanelControl()
   	Me.DXCheckButtonLetterValueView = New DevExpress.XtraEditors.CheckButton()
   	CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
   	Me.DXPanelBottom.SuspendLayout()
   	CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
   	Me.DXPanelMain.SuspendLayout()
   	CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
   	Me.DXPanelRoot.SuspendLayout()
   	CType(Me.DXPanelSeparator8, System.ComponentModel.ISupportInitialize).BeginInit()
   	CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).BeginInit()
   	CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).BeginInit()
   	CType(Me.DXPanelSeparator7, System.ComponentModel.ISupportInitialize).BeginInit()
   	CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).BeginInit()
   	CType(Me.GridSummary, System.ComponentModel.ISupportInitialize).BeginInit()
   	CType(Me.GridViewSummary, System.ComponentModel.ISupportInitialize).BeginInit()
   	CType(Me.DXPanelSeparator9, System.ComponentModel.ISupportInitialize).BeginInit()
   	Me.SuspendLayout()
   	'
   	'DXPanelBottom
   	'
   	Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonLetterValueView)
   	Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator9)
   	Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonBoxplotView)
   	Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator8)
   	Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonTrendView)
   	Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator7)
   	Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonOverlayView)
   	Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator5)
   	Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonCorrelationView)
   	Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator6)
   	Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonSummaryView)
   	Me.DXPanelBottom.Controls.Add(Me.DXPanelSeaprator9)
   	Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
   	Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator2)
   	Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonExport)
   	Me.DXPanelBottom.Location = New System.Drawing.Point(5, 482)
   	Me.DXPanelBottom.Size = New System.Drawing.Size(774, 24)
   	Me.DXPanelBottom.TabIndex = 11
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonExport, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator2, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeaprator9, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonSummaryView, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator6, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonCorrelationView, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator5, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonOverlayView, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator7, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonTrendView, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator8, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonBoxplotView, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator9, 0)
   	Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonLetterValueView, 0)
   	'
   	'DXPanelMain
   	'
   	Me.DXPanelMain.Controls.Add(Me.GridSummary)
   	Me.DXPanelMain.Controls.Add(Me.ImageGridCorrelation)
   	Me.DXPanelMain.Controls.Add(Me.GraphCtrl)
   	Me.DXPanelMain.Size = New System.Drawing.Size(774, 472)
   	'
   	'DXPanelRoot
   	'
   	Me.DXPanelRoot.Size = New System.Drawing.Size(784, 511)
   	'
   	'GraphCtrl
   	'
   	Me.GraphCtrl.AllowDrop = True
   	Me.GraphCtrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
   	            Or System.Windows.Forms.AnchorStyles.Left) _
   	            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
   	Me.GraphCtrl.BackColor = System.Drawing.Color.White
   	Me.GraphCtrl.ChartInExcelEnabled = True
   	Me.GraphCtrl.Graph = Nothing
   	Me.GraphCtrl.HelpFilePath = ""
   	Me.GraphCtrl.InfoPanelEnabled = True
   	Me.GraphCtrl.InfoPanelRememberView = True
   	Me.GraphCtrl.Location = New System.Drawing.Point(288, 12)
   	Me.GraphCtrl.Name = "GraphCtrl"
   	Me.GraphCtrl.Redraw = True
   	Me.GraphCtrl.RightClickEnabled = True
   	Me.GraphCtrl.Size = New System.Drawing.Size(345, 197)
   	Me.GraphCtrl.TabIndex = 4
   	'
   	'ImageGridCorrelation
   	'
   	Me.ImageGridCorrelation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
   	            Or System.Windows.Forms.AnchorStyles.Left) _
   	            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
   	Me.ImageGridCorrelation.AutoResizeEnabled = True
   	Me.ImageGridCorrelation.ImageDragAndDropEnabled = False
   	Me.ImageGridCorrelation.Location = New System.Drawing.Point(12, 12)
   	Me.ImageGridCorrelation.Name = "ImageGridCorrelation"
   	Me.ImageGridCorrelation.Size = New System.Drawing.Size(316, 165)
   	Me.ImageGridCorrelation.TabIndex = 3
   	'
   	'DXPanelSeparator8
   	'
   	Me.DXPanelSeparator8.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
   	Me.DXPanelSeparator8.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXPanelSeparator8.Location = New System.Drawing.Point(176, 0)
   	Me.DXPanelSeparator8.Name = "DXPanelSeparator8"
   	Me.DXPanelSeparator8.Size = New System.Drawing.Size(4, 24)
   	Me.DXPanelSeparator8.TabIndex = 23
   	'
   	'DXPanelSeparator2
   	'
   	Me.DXPanelSeparator2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
   	Me.DXPanelSeparator2.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXPanelSeparator2.Location = New System.Drawing.Point(24, 0)
   	Me.DXPanelSeparator2.Name = "DXPanelSeparator2"
   	Me.DXPanelSeparator2.Size = New System.Drawing.Size(4, 24)
   	Me.DXPanelSeparator2.TabIndex = 13
   	'
   	'DXPanelSeparator5
   	'
   	Me.DXPanelSeparator5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
   	Me.DXPanelSeparator5.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXPanelSeparator5.Location = New System.Drawing.Point(120, 0)
   	Me.DXPanelSeparator5.Name = "DXPanelSeparator5"
   	Me.DXPanelSeparator5.Size = New System.Drawing.Size(4, 24)
   	Me.DXPanelSeparator5.TabIndex = 19
   	'
   	'DXPanelSeaprator9
   	'
   	Me.DXPanelSeaprator9.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXPanelSeaprator9.Location = New System.Drawing.Point(52, 0)
   	Me.DXPanelSeaprator9.Name = "DXPanelSeaprator9"
   	Me.DXPanelSeaprator9.Size = New System.Drawing.Size(16, 24)
   	Me.DXPanelSeaprator9.TabIndex = 15
   	'
   	'DXDropDownButtonExport
   	'
   	Me.DXDropDownButtonExport.Dock = System.Windows.Forms.DockStyle.Right
   	Me.DXDropDownButtonExport.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
   	Me.DXDropDownButtonExport.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonExport.ImageOptions.Image"), System.Drawing.Image)
   	Me.DXDropDownButtonExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
   	Me.DXDropDownButtonExport.Location = New System.Drawing.Point(713, 0)
   	Me.DXDropDownButtonExport.Name = "DXDropDownButtonExport"
   	Me.DXDropDownButtonExport.Size = New System.Drawing.Size(24, 24)
   	Me.DXDropDownButtonExport.TabIndex = 27
   	Me.DXDropDownButtonExport.Text = "&Export"
   	'
   	'DXPanelSeparator7
   	'
   	Me.DXPanelSeparator7.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
   	Me.DXPanelSeparator7.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXPanelSeparator7.Location = New System.Drawing.Point(148, 0)
   	Me.DXPanelSeparator7.Name = "DXPanelSeparator7"
   	Me.DXPanelSeparator7.Size = New System.Drawing.Size(4, 24)
   	Me.DXPanelSeparator7.TabIndex = 21
   	'
   	'DXPanelSeparator6
   	'
   	Me.DXPanelSeparator6.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
   	Me.DXPanelSeparator6.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXPanelSeparator6.Location = New System.Drawing.Point(92, 0)
   	Me.DXPanelSeparator6.Name = "DXPanelSeparator6"
   	Me.DXPanelSeparator6.Size = New System.Drawing.Size(4, 24)
   	Me.DXPanelSeparator6.TabIndex = 17
   	'
   	'DXDropDownButtonSettings
   	'
   	Me.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
   	Me.DXDropDownButtonSettings.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonSettings.ImageOptions.Image"), System.Drawing.Image)
   	Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
   	Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(28, 0)
   	Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
   	Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(24, 24)
   	Me.DXDropDownButtonSettings.TabIndex = 14
   	Me.DXDropDownButtonSettings.Text = "&Settings"
   	'
   	'DXCheckButtonBoxplotView
   	'
   	Me.DXCheckButtonBoxplotView.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXCheckButtonBoxplotView.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
   	Me.DXCheckButtonBoxplotView.Location = New System.Drawing.Point(180, 0)
   	Me.DXCheckButtonBoxplotView.Name = "DXCheckButtonBoxplotView"
   	Me.DXCheckButtonBoxplotView.Size = New System.Drawing.Size(24, 24)
   	Me.DXCheckButtonBoxplotView.TabIndex = 24
   	'
   	'DXCheckButtonTrendView
   	'
   	Me.DXCheckButtonTrendView.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXCheckButtonTrendView.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
   	Me.DXCheckButtonTrendView.Location = New System.Drawing.Point(152, 0)
   	Me.DXCheckButtonTrendView.Name = "DXCheckButtonTrendView"
   	Me.DXCheckButtonTrendView.Size = New System.Drawing.Size(24, 24)
   	Me.DXCheckButtonTrendView.TabIndex = 22
   	'
   	'DXCheckButtonOverlayView
   	'
   	Me.DXCheckButtonOverlayView.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXCheckButtonOverlayView.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
   	Me.DXCheckButtonOverlayView.Location = New System.Drawing.Point(124, 0)
   	Me.DXCheckButtonOverlayView.Name = "DXCheckButtonOverlayView"
   	Me.DXCheckButtonOverlayView.Size = New System.Drawing.Size(24, 24)
   	Me.DXCheckButtonOverlayView.TabIndex = 20
   	'
   	'DXCheckButtonCorrelationView
   	'
   	Me.DXCheckButtonCorrelationView.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXCheckButtonCorrelationView.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
   	Me.DXCheckButtonCorrelationView.Location = New System.Drawing.Point(96, 0)
   	Me.DXCheckButtonCorrelationView.Name = "DXCheckButtonCorrelationView"
   	Me.DXCheckButtonCorrelationView.Size = New System.Drawing.Size(24, 24)
   	Me.DXCheckButtonCorrelationView.TabIndex = 18
   	'
   	'DXCheckButtonSummaryView
   	'
   	Me.DXCheckButtonSummaryView.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXCheckButtonSummaryView.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
   	Me.DXCheckButtonSummaryView.Location = New System.Drawing.Point(68, 0)
   	Me.DXCheckButtonSummaryView.Name = "DXCheckButtonSummaryView"
   	Me.DXCheckButtonSummaryView.Size = New System.Drawing.Size(24, 24)
   	Me.DXCheckButtonSummaryView.TabIndex = 16
   	'
   	'GridSummary
   	'
   	Me.GridSummary.Location = New System.Drawing.Point(374, 238)
   	Me.GridSummary.MainView = Me.GridViewSummary
   	Me.GridSummary.Name = "GridSummary"
   	Me.GridSummary.Size = New System.Drawing.Size(400, CORRELATION_GRAPH_HEIGHT)
   	Me.GridSummary.TabIndex = 5
   	Me.GridSummary.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewSummary})
   	'
   	'GridViewSummary
   	'
   	Me.GridViewSummary.GridControl = Me.GridSummary
   	Me.GridViewSummary.Name = "GridViewSummary"
   	'
   	'DXPanelSeparator9
   	'
   	Me.DXPanelSeparator9.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
   	Me.DXPanelSeparator9.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXPanelSeparator9.Location = New System.Drawing.Point(204, 0)
   	Me.DXPanelSeparator9.Name = "DXPanelSeparator9"
   	Me.DXPanelSeparator9.Size = New System.Drawing.Size(4, 24)
   	Me.DXPanelSeparator9.TabIndex = 25
   	'
   	'DXCheckButtonLetterValueView
   	'
   	Me.DXCheckButtonLetterValueView.Dock = System.Windows.Forms.DockStyle.Left
   	Me.DXCheckButtonLetterValueView.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
   	Me.DXCheckButtonLetterValueView.Location = New System.Drawing.Point(208, 0)
   	Me.DXCheckButtonLetterValueView.Name = "DXCheckButtonLetterValueView"
   	Me.DXCheckButtonLetterValueView.Size = New System.Drawing.Size(24, 24)
   	Me.DXCheckButtonLetterValueView.TabIndex = 26
   	'
   	'SummaryWindow
   	'
   	Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
   	Me.Appearance.Options.UseBackColor = True
   	Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
   	Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
   	Me.ClientSize = New System.Drawing.Size(784, 511)
   	Me.Location = New System.Drawing.Point(0, 0)
   	Me.MinimumSize = New System.Drawing.Size(320, 100)
   	Me.Name = "SummaryWindow"
   	Me.Text = "Galvator - Multivariate Data Viewer"
   	Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
   	CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
   	Me.DXPanelBottom.ResumeLayout(false)
   	Me.DXPanelBottom.PerformLayout
   	CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
   	Me.DXPanelMain.ResumeLayout(false)
   	CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
   	Me.DXPanelRoot.ResumeLayout(false)
   	CType(Me.DXPanelSeparator8, System.ComponentModel.ISupportInitialize).EndInit()
   	CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).EndInit()
   	CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).EndInit()
   	CType(Me.DXPanelSeparator7, System.ComponentModel.ISupportInitialize).EndInit()
   	CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).EndInit()
   	CType(Me.GridSummary, System.ComponentModel.ISupportInitialize).EndInit()
   	CType(Me.GridViewSummary, System.ComponentModel.ISupportInitialize).EndInit()
   	CType(Me.DXPanelSeparator9, System.ComponentModel.ISupportInitialize).EndInit()
   	Me.ResumeLayout(false)
   	Me.PerformLayout
   End Sub

	#End Region

 Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
 Friend WithEvents GraphCtrl As Galvator.DT.Graphing.GraphControl
 Friend WithEvents ImageGridCorrelation As Galvator.DT.CoreUI.PalImageGrid
 Friend WithEvents DXPanelSeparator2 As DevExpress.XtraEditors.PanelControl
 Friend WithEvents DXPanelSeparator5 As DevExpress.XtraEditors.PanelControl
 Friend WithEvents DXPanelSeaprator9 As System.Windows.Forms.Panel
 Friend WithEvents DXPanelSeparator8 As DevExpress.XtraEditors.PanelControl
 Private WithEvents DXDropDownButtonExport As DevExpress.XtraEditors.DropDownButton
 Friend WithEvents DXPanelSeparator7 As DevExpress.XtraEditors.PanelControl
 Friend WithEvents DXPanelSeparator6 As DevExpress.XtraEditors.PanelControl
 Private WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
 Friend WithEvents DXCheckButtonBoxplotView As DevExpress.XtraEditors.CheckButton
 Friend WithEvents DXCheckButtonTrendView As DevExpress.XtraEditors.CheckButton
 Friend WithEvents DXCheckButtonOverlayView As DevExpress.XtraEditors.CheckButton
 Friend WithEvents DXCheckButtonCorrelationView As DevExpress.XtraEditors.CheckButton
 Friend WithEvents DXCheckButtonSummaryView As DevExpress.XtraEditors.CheckButton
 Friend WithEvents GridSummary As DevExpress.XtraGrid.GridControl
 Friend WithEvents GridViewSummary As DevExpress.XtraGrid.Views.Grid.GridView
 Friend WithEvents DXCheckButtonLetterValueView As DevExpress.XtraEditors.CheckButton
 Friend WithEvents DXPanelSeparator9 As DevExpress.XtraEditors.PanelControl
End Class
