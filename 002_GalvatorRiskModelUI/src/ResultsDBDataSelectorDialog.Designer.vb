<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ResultsDBDataSelectorDialog
    Inherits Galvator.Risk.ResultsUI.BaseResultsDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TLPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.DXTabMain = New Galvator.DT.CoreUI.PalTabControl()
        Me.DXTabInputs = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridInputs = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewInputs = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabOutputs = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridOutputs = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewOutputs = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXTabStatisticFunctions = New DevExpress.XtraTab.XtraTabPage()
        Me.DXGridStatisticFunctions = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewStatisticFunctions = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXPanelSeparator4 = New DevExpress.XtraEditors.PanelControl()
        Me.DXDropDownButtonSimulation = New DevExpress.XtraEditors.DropDownButton()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelMain.SuspendLayout()
        CType(Me.DXTabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabMain.SuspendLayout()
        Me.DXTabInputs.SuspendLayout()
        CType(Me.DXGridInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabOutputs.SuspendLayout()
        CType(Me.DXGridOutputs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewOutputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXTabStatisticFunctions.SuspendLayout()
        CType(Me.DXGridStatisticFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewStatisticFunctions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator4)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonSimulation)
        Me.DXPanelBottom.Location = New System.Drawing.Point(6, 600)
        Me.DXPanelBottom.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.DXPanelBottom.Size = New System.Drawing.Size(935, 30)
        Me.DXPanelBottom.TabIndex = 26
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSimulation, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator4, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonSettings, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelMain)
        Me.DXPanelMain.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.DXPanelMain.Size = New System.Drawing.Size(935, 587)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Margin = New System.Windows.Forms.Padding(7, 7, 7, 7)
        Me.DXPanelRoot.Size = New System.Drawing.Size(947, 636)
        '
        'TLPanelMain
        '
        Me.TLPanelMain.ColumnCount = 1
        Me.TLPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.Controls.Add(Me.DXTabMain, 0, 0)
        Me.TLPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelMain.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelMain.Name = "TLPanelMain"
        Me.TLPanelMain.RowCount = 1
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 756.0!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 756.0!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 756.0!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 756.0!))
        Me.TLPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 756.0!))
        Me.TLPanelMain.Size = New System.Drawing.Size(935, 587)
        Me.TLPanelMain.TabIndex = 3
        '
        'DXTabMain
        '
        Me.DXTabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXTabMain.Location = New System.Drawing.Point(4, 4)
        Me.DXTabMain.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXTabMain.Name = "DXTabMain"
        Me.DXTabMain.SelectedTabPage = Me.DXTabInputs
        Me.DXTabMain.Size = New System.Drawing.Size(927, 579)
        Me.DXTabMain.TabIndex = 4
        Me.DXTabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabInputs, Me.DXTabOutputs, Me.DXTabStatisticFunctions})
        '
        'DXTabInputs
        '
        Me.DXTabInputs.Controls.Add(Me.DXGridInputs)
        Me.DXTabInputs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXTabInputs.Name = "DXTabInputs"
        Me.DXTabInputs.Size = New System.Drawing.Size(925, 549)
        Me.DXTabInputs.Text = "&Inputs"
        '
        'DXGridInputs
        '
        Me.DXGridInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridInputs.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXGridInputs.Location = New System.Drawing.Point(0, 0)
        Me.DXGridInputs.MainView = Me.DXGridViewInputs
        Me.DXGridInputs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXGridInputs.Name = "DXGridInputs"
        Me.DXGridInputs.Size = New System.Drawing.Size(1156, 686)
        Me.DXGridInputs.TabIndex = 6
        Me.DXGridInputs.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewInputs})
        '
        'DXGridViewInputs
        '
        Me.DXGridViewInputs.DetailHeight = 431
        Me.DXGridViewInputs.GridControl = Me.DXGridInputs
        Me.DXGridViewInputs.GroupFormat = "{0}: {1} {2}[#image]"
        Me.DXGridViewInputs.Name = "DXGridViewInputs"
        '
        'DXTabOutputs
        '
        Me.DXTabOutputs.Controls.Add(Me.DXGridOutputs)
        Me.DXTabOutputs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXTabOutputs.Name = "DXTabOutputs"
        Me.DXTabOutputs.Size = New System.Drawing.Size(1047, 718)
        Me.DXTabOutputs.Text = "&Outputs"
        '
        'DXGridOutputs
        '
        Me.DXGridOutputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridOutputs.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXGridOutputs.Location = New System.Drawing.Point(0, 0)
        Me.DXGridOutputs.MainView = Me.DXGridViewOutputs
        Me.DXGridOutputs.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXGridOutputs.Name = "DXGridOutputs"
        Me.DXGridOutputs.Size = New System.Drawing.Size(1309, 898)
        Me.DXGridOutputs.TabIndex = 13
        Me.DXGridOutputs.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewOutputs})
        '
        'DXGridViewOutputs
        '
        Me.DXGridViewOutputs.DetailHeight = 431
        Me.DXGridViewOutputs.GridControl = Me.DXGridOutputs
        Me.DXGridViewOutputs.Name = "DXGridViewOutputs"
        '
        'DXTabStatisticFunctions
        '
        Me.DXTabStatisticFunctions.Controls.Add(Me.DXGridStatisticFunctions)
        Me.DXTabStatisticFunctions.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXTabStatisticFunctions.Name = "DXTabStatisticFunctions"
        Me.DXTabStatisticFunctions.Size = New System.Drawing.Size(1047, 718)
        Me.DXTabStatisticFunctions.Text = "&Statistic Functions"
        '
        'DXGridStatisticFunctions
        '
        Me.DXGridStatisticFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridStatisticFunctions.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXGridStatisticFunctions.Location = New System.Drawing.Point(0, 0)
        Me.DXGridStatisticFunctions.MainView = Me.DXGridViewStatisticFunctions
        Me.DXGridStatisticFunctions.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXGridStatisticFunctions.Name = "DXGridStatisticFunctions"
        Me.DXGridStatisticFunctions.Size = New System.Drawing.Size(1309, 898)
        Me.DXGridStatisticFunctions.TabIndex = 20
        Me.DXGridStatisticFunctions.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewStatisticFunctions})
        '
        'DXGridViewStatisticFunctions
        '
        Me.DXGridViewStatisticFunctions.DetailHeight = 431
        Me.DXGridViewStatisticFunctions.GridControl = Me.DXGridStatisticFunctions
        Me.DXGridViewStatisticFunctions.Name = "DXGridViewStatisticFunctions"
        '
        'DXPanelSeparator4
        '
        Me.DXPanelSeparator4.AutoSize = True
        Me.DXPanelSeparator4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator4.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator4.Location = New System.Drawing.Point(55, 0)
        Me.DXPanelSeparator4.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.DXPanelSeparator4.MinimumSize = New System.Drawing.Size(5, 0)
        Me.DXPanelSeparator4.Name = "DXPanelSeparator4"
        Me.DXPanelSeparator4.Size = New System.Drawing.Size(5, 30)
        Me.DXPanelSeparator4.TabIndex = 33
        '
        'DXDropDownButtonSimulation
        '
        Me.DXDropDownButtonSimulation.AutoSize = True
        Me.DXDropDownButtonSimulation.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSimulation.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonSimulation.ImageOptions.Image = My.Resources.Resources.customizegrid_16x16
        Me.DXDropDownButtonSimulation.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXDropDownButtonSimulation.Location = New System.Drawing.Point(33, 0)
        Me.DXDropDownButtonSimulation.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXDropDownButtonSimulation.Name = "DXDropDownButtonSimulation"
        Me.DXDropDownButtonSimulation.Size = New System.Drawing.Size(22, 30)
        Me.DXDropDownButtonSimulation.TabIndex = 30
        Me.DXDropDownButtonSimulation.Text = "Simulation"
        '
        'DXDropDownButtonSettings
        '
        Me.DXDropDownButtonSettings.AutoSize = True
        Me.DXDropDownButtonSettings.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(60, 0)
        Me.DXDropDownButtonSettings.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(67, 30)
        Me.DXDropDownButtonSettings.TabIndex = 31
        Me.DXDropDownButtonSettings.Text = "Settings"
        '
        'ResultsDBDataSelectorDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(947, 636)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Margin = New System.Windows.Forms.Padding(7, 7, 7, 7)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "ResultsDBDataSelectorDialog"
        Me.Text = "PowerBIDataSelectorDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelMain.ResumeLayout(False)
        CType(Me.DXTabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabMain.ResumeLayout(False)
        Me.DXTabInputs.ResumeLayout(False)
        CType(Me.DXGridInputs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabOutputs.ResumeLayout(False)
        CType(Me.DXGridOutputs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewOutputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabStatisticFunctions.ResumeLayout(False)
        CType(Me.DXGridStatisticFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewStatisticFunctions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TLPanelMain As TableLayoutPanel
    Private WithEvents DXPanelSeparator4 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXDropDownButtonSimulation As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXTabMain As DT.CoreUI.PalTabControl
    Friend WithEvents DXTabInputs As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXGridInputs As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewInputs As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXTabOutputs As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXGridOutputs As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewOutputs As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXTabStatisticFunctions As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXGridStatisticFunctions As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewStatisticFunctions As DevExpress.XtraGrid.Views.Grid.GridView
End Class
