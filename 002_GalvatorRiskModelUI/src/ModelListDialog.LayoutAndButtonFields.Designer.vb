Partial Public Class ModelListDialog
    Inherits DT.CoreUI.GalvatorWindow

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim GridLevelNode1 As DevExpress.XtraGrid.GridLevelNode = New DevExpress.XtraGrid.GridLevelNode()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ModelListDialog))
        Me.DXGridViewCorrelationDetails = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXGridCorrelations = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewCorrelations = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabMain = New Galvator.DT.CoreUI.PalTabControl()
        Me.DXTabInputs = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridInputs = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewInputs = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabOutputs = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridOutputs = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewOutputs = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabCorrelations = New DevExpress.XtraTab.XtraTabPage()
        Me.DXTabStatisticFunctions = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridStatisticFunctions = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewStatisticFunctions = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXPanelSeparator6 = New DevExpress.XtraEditors.PanelControl()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSeparator5 = New DevExpress.XtraEditors.PanelControl()
        Me.DXPanelSeparator2 = New DevExpress.XtraEditors.PanelControl()
        Me.DXDropDownButtonExport = New DevExpress.XtraEditors.DropDownButton()
        Me.DXDropDownButtonEdit = New DevExpress.XtraEditors.DropDownButton()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.DXCheckButtonIssuesView = New DevExpress.XtraEditors.CheckButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXGridViewCorrelationDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridCorrelations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewCorrelations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabMain.SuspendLayout()
        Me.DXTabInputs.SuspendLayout()
        CType(Me.DXGridInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabOutputs.SuspendLayout()
        CType(Me.DXGridOutputs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewOutputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabCorrelations.SuspendLayout()
        Me.DXTabStatisticFunctions.SuspendLayout()
        CType(Me.DXGridStatisticFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewStatisticFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonIssuesView)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl1)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator2)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonExport)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator6)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonEdit)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator5)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 425)
        Me.DXPanelBottom.Size = New System.Drawing.Size(768, 24)
        Me.DXPanelBottom.TabIndex = 34
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator5, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonEdit, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator6, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonExport, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator2, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonIssuesView, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.DXTabMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(768, 415)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(778, 454)
        '
        'DXGridViewCorrelationDetails
        '
        Me.DXGridViewCorrelationDetails.GridControl = Me.DXGridCorrelations
        Me.DXGridViewCorrelationDetails.Name = "DXGridViewCorrelationDetails"
        '
        'DXGridCorrelations
        '
        Me.DXGridCorrelations.Dock = System.Windows.Forms.DockStyle.Fill
        GridLevelNode1.LevelTemplate = Me.DXGridViewCorrelationDetails
        GridLevelNode1.RelationName = "Correlation Details"
        Me.DXGridCorrelations.LevelTree.Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {GridLevelNode1})
        Me.DXGridCorrelations.Location = New System.Drawing.Point(0, 0)
        Me.DXGridCorrelations.MainView = Me.DXGridViewCorrelations
        Me.DXGridCorrelations.Name = "DXGridCorrelations"
        Me.DXGridCorrelations.Size = New System.Drawing.Size(764, 468)
        Me.DXGridCorrelations.TabIndex = 19
        Me.DXGridCorrelations.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewCorrelations, Me.DXGridViewCorrelationDetails})
        '
        'DXGridViewCorrelations
        '
        Me.DXGridViewCorrelations.GridControl = Me.DXGridCorrelations
        Me.DXGridViewCorrelations.Name = "DXGridViewCorrelations"
        '
        'DXTabMain
        '
        Me.DXTabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTabMain.Location = New System.Drawing.Point(0, 0)
        Me.DXTabMain.Name = "DXTabMain"
        Me.DXTabMain.SelectedTabPage = Me.DXTabInputs
        Me.DXTabMain.Size = New System.Drawing.Size(768, 415)
        Me.DXTabMain.TabIndex = 3
        Me.DXTabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabInputs, Me.DXTabOutputs, Me.DXTabCorrelations, Me.DXTabStatisticFunctions})
        '
        'DXTabInputs
        '
        Me.DXTabInputs.Controls.Add(Me.DXGridInputs)
        Me.DXTabInputs.Name = "DXTabInputs"
        Me.DXTabInputs.Size = New System.Drawing.Size(766, 391)
        Me.DXTabInputs.Text = "&Inputs"
        '
        'DXGridInputs
        '
        Me.DXGridInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridInputs.Location = New System.Drawing.Point(0, 0)
        Me.DXGridInputs.MainView = Me.DXGridViewInputs
        Me.DXGridInputs.Name = "DXGridInputs"
        Me.DXGridInputs.Size = New System.Drawing.Size(766, 391)
        Me.DXGridInputs.TabIndex = 5
        Me.DXGridInputs.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewInputs})
        '
        'DXGridViewInputs
        '
        Me.DXGridViewInputs.GridControl = Me.DXGridInputs
        Me.DXGridViewInputs.Name = "DXGridViewInputs"
        '
        'DXTabOutputs
        '
        Me.DXTabOutputs.Controls.Add(Me.DXGridOutputs)
        Me.DXTabOutputs.Name = "DXTabOutputs"
        Me.DXTabOutputs.Size = New System.Drawing.Size(764, 468)
        Me.DXTabOutputs.Text = "&Outputs"
        '
        'DXGridOutputs
        '
        Me.DXGridOutputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridOutputs.Location = New System.Drawing.Point(0, 0)
        Me.DXGridOutputs.MainView = Me.DXGridViewOutputs
        Me.DXGridOutputs.Name = "DXGridOutputs"
        Me.DXGridOutputs.Size = New System.Drawing.Size(764, 468)
        Me.DXGridOutputs.TabIndex = 12
        Me.DXGridOutputs.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewOutputs})
        '
        'DXGridViewOutputs
        '
        Me.DXGridViewOutputs.GridControl = Me.DXGridOutputs
        Me.DXGridViewOutputs.Name = "DXGridViewOutputs"
        '
        'DXTabCorrelations
        '
        Me.DXTabCorrelations.Controls.Add(Me.DXGridCorrelations)
        Me.DXTabCorrelations.Name = "DXTabCorrelations"
        Me.DXTabCorrelations.Size = New System.Drawing.Size(764, 468)
        Me.DXTabCorrelations.Text = "&Correlations"
        '
        'DXTabStatisticFunctions
        '
        Me.DXTabStatisticFunctions.Controls.Add(Me.DXGridStatisticFunctions)
        Me.DXTabStatisticFunctions.Name = "DXTabStatisticFunctions"
        Me.DXTabStatisticFunctions.Size = New System.Drawing.Size(764, 468)
        Me.DXTabStatisticFunctions.Text = "&Statistic Functions"
        '
        'DXGridStatisticFunctions
        '
        Me.DXGridStatisticFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridStatisticFunctions.Location = New System.Drawing.Point(0, 0)
        Me.DXGridStatisticFunctions.MainView = Me.DXGridViewStatisticFunctions
        Me.DXGridStatisticFunctions.Name = "DXGridStatisticFunctions"
        Me.DXGridStatisticFunctions.Size = New System.Drawing.Size(764, 468)
        Me.DXGridStatisticFunctions.TabIndex = 28
        Me.DXGridStatisticFunctions.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewStatisticFunctions})
        '
        'DXGridViewStatisticFunctions
        '
        Me.DXGridViewStatisticFunctions.GridControl = Me.DXGridStatisticFunctions
        Me.DXGridViewStatisticFunctions.Name = "DXGridViewStatisticFunctions"
        '
        'DXPanelSeparator6
        '
        Me.DXPanelSeparator6.AutoSize = True
        Me.DXPanelSeparator6.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator6.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator6.Location = New System.Drawing.Point(52, 0)
        Me.DXPanelSeparator6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator6.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator6.Name = "DXPanelSeparator6"
        Me.DXPanelSeparator6.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator6.TabIndex = 41
        '
        'DXDropDownButtonSettings
        '
        Me.DXDropDownButtonSettings.AutoSize = True
        Me.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.ShowIfAssigned
        Me.DXDropDownButtonSettings.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonSettings.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(56, 0)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonSettings.TabIndex = 37
        Me.DXDropDownButtonSettings.Text = "Settings"
        '
        'DXPanelSeparator5
        '
        Me.DXPanelSeparator5.AutoSize = True
        Me.DXPanelSeparator5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator5.Location = New System.Drawing.Point(24, 0)
        Me.DXPanelSeparator5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator5.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator5.Name = "DXPanelSeparator5"
        Me.DXPanelSeparator5.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator5.TabIndex = 40
        '
        'DXPanelSeparator2
        '
        Me.DXPanelSeparator2.AutoSize = True
        Me.DXPanelSeparator2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator2.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparator2.Location = New System.Drawing.Point(701, 0)
        Me.DXPanelSeparator2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator2.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator2.Name = "DXPanelSeparator2"
        Me.DXPanelSeparator2.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator2.TabIndex = 42
        '
        'DXDropDownButtonExport
        '
        Me.DXDropDownButtonExport.AutoSize = True
        Me.DXDropDownButtonExport.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXDropDownButtonExport.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.ShowIfAssigned
        Me.DXDropDownButtonExport.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonExport.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXDropDownButtonExport.Location = New System.Drawing.Point(705, 0)
        Me.DXDropDownButtonExport.Name = "DXDropDownButtonExport"
        Me.DXDropDownButtonExport.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonExport.TabIndex = 38
        Me.DXDropDownButtonExport.Text = "&Export"
        '
        'DXDropDownButtonEdit
        '
        Me.DXDropDownButtonEdit.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonEdit.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonEdit.Name = "DXDropDownButtonEdit"
        Me.DXDropDownButtonEdit.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonEdit.TabIndex = 36
        Me.DXDropDownButtonEdit.Text = "Edit"
        '
        'PanelControl1
        '
        Me.PanelControl1.AutoSize = True
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl1.Location = New System.Drawing.Point(80, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(16, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(16, 24)
        Me.PanelControl1.TabIndex = 44
        '
        'DXCheckButtonIssuesView
        '
        Me.DXCheckButtonIssuesView.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonIssuesView.Location = New System.Drawing.Point(96, 0)
        Me.DXCheckButtonIssuesView.Name = "DXCheckButtonIssuesView"
        Me.DXCheckButtonIssuesView.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonIssuesView.TabIndex = 45
        Me.DXCheckButtonIssuesView.Text = "Debugg"
        '
        'ModelListDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 454)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "ModelListDialog"
        Me.Text = "ModelWindow"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXGridViewCorrelationDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridCorrelations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewCorrelations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabMain.ResumeLayout(False)
        Me.DXTabInputs.ResumeLayout(False)
        CType(Me.DXGridInputs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabOutputs.ResumeLayout(False)
        CType(Me.DXGridOutputs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewOutputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabCorrelations.ResumeLayout(False)
        Me.DXTabStatisticFunctions.ResumeLayout(False)
        CType(Me.DXGridStatisticFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewStatisticFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents DXPanelSeparator6 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXPanelSeparator5 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXPanelSeparator2 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXDropDownButtonExport As DevExpress.XtraEditors.DropDownButton
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
End Class
