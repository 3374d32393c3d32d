<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StressAnalysisDialog
    Inherits DT.CoreUI.GalvatorDialog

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
        Me.DXGroupReports = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelReports = New System.Windows.Forms.TableLayoutPanel()
        Me.PalEnumComboReportDestination = New Galvator.DT.CoreUI.PalEnumCombo()
        Me.DXLabelReportDestination = New DevExpress.XtraEditors.LabelControl()
        Me.DXCheckIncludeQuickReport = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckIncludeComparisonGraphs = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckIncludeHistogramsAndCDFs = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckIncludeBoxWhiskerPlot = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckIncludeSummaryReport = New DevExpress.XtraEditors.CheckEdit()
        Me.DXGroupInputs = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelInputs = New System.Windows.Forms.TableLayoutPanel()
        Me.DXButtonInputGroupDown = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonInputGroupUp = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonInputGroupDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.DXGridInputs = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewInputs = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXButtonInputGroupAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonInputGroupEdit = New DevExpress.XtraEditors.SimpleButton()
        Me.DXGroupCellToMonitor = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelCellToMonitor = New System.Windows.Forms.TableLayoutPanel()
        Me.ExcelTextCellToMonitor = New DT.XLUtil.ExcelTextEdit()
        Me.DXLabelCellToMonitor = New DevExpress.XtraEditors.LabelControl()
        Me.PalTabMain = New DT.CoreUI.PalTabControl()
        Me.DXTabPageBasicSetup = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelBasicSetup = New System.Windows.Forms.TableLayoutPanel()
        Me.DXTabPageAdditionalOptions = New DevExpress.XtraTab.XtraTabPage()
        Me.TLPanelAdditionalOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGroupMultipleInputs = New DevExpress.XtraEditors.GroupControl()
        Me.TLPanelMultipleInputs = New System.Windows.Forms.TableLayoutPanel()
        Me.PalRadioGroupStressInputsSimulataneously = New DT.CoreUI.PalRadioGroup()
        Me.DXButtonSaveExit = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXGroupReports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupReports.SuspendLayout()
        Me.TLPanelReports.SuspendLayout()
        CType(Me.PalEnumComboReportDestination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckIncludeQuickReport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckIncludeComparisonGraphs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckIncludeHistogramsAndCDFs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckIncludeBoxWhiskerPlot.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckIncludeSummaryReport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupInputs.SuspendLayout()
        Me.TLPanelInputs.SuspendLayout()
        CType(Me.DXGridInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGroupCellToMonitor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupCellToMonitor.SuspendLayout()
        Me.TLPanelCellToMonitor.SuspendLayout()
        CType(Me.PalTabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalTabMain.SuspendLayout()
        Me.DXTabPageBasicSetup.SuspendLayout()
        Me.TLPanelBasicSetup.SuspendLayout()
        Me.DXTabPageAdditionalOptions.SuspendLayout()
        Me.TLPanelAdditionalOptions.SuspendLayout()
        CType(Me.DXGroupMultipleInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXGroupMultipleInputs.SuspendLayout()
        Me.TLPanelMultipleInputs.SuspendLayout()
        CType(Me.PalRadioGroupStressInputsSimulataneously.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXButtonSaveExit)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 457)
        Me.DXPanelBottom.Size = New System.Drawing.Size(530, 24)
        Me.DXPanelBottom.TabIndex = 38
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXButtonSaveExit, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.PalTabMain)
        Me.DXPanelMain.Size = New System.Drawing.Size(530, 447)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(540, 486)
        '
        'DXGroupReports
        '
        Me.DXGroupReports.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupReports.Appearance.Options.UseBackColor = True
        Me.DXGroupReports.Controls.Add(Me.TLPanelReports)
        Me.DXGroupReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupReports.Location = New System.Drawing.Point(0, 111)
        Me.DXGroupReports.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupReports.Name = "DXGroupReports"
        Me.DXGroupReports.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupReports.Size = New System.Drawing.Size(518, 301)
        Me.DXGroupReports.TabIndex = 28
        Me.DXGroupReports.Text = "Reports"
        '
        'TLPanelReports
        '
        Me.TLPanelReports.AutoSize = True
        Me.TLPanelReports.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelReports.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelReports.ColumnCount = 2
        Me.TLPanelReports.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelReports.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelReports.Controls.Add(Me.PalEnumComboReportDestination, 1, 4)
        Me.TLPanelReports.Controls.Add(Me.DXLabelReportDestination, 0, 4)
        Me.TLPanelReports.Controls.Add(Me.DXCheckIncludeQuickReport, 0, 2)
        Me.TLPanelReports.Controls.Add(Me.DXCheckIncludeComparisonGraphs, 1, 0)
        Me.TLPanelReports.Controls.Add(Me.DXCheckIncludeHistogramsAndCDFs, 1, 1)
        Me.TLPanelReports.Controls.Add(Me.DXCheckIncludeBoxWhiskerPlot, 0, 1)
        Me.TLPanelReports.Controls.Add(Me.DXCheckIncludeSummaryReport, 0, 0)
        Me.TLPanelReports.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelReports.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelReports.Name = "TLPanelReports"
        Me.TLPanelReports.RowCount = 5
        Me.TLPanelReports.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelReports.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelReports.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelReports.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelReports.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelReports.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelReports.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelReports.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelReports.Size = New System.Drawing.Size(500, 107)
        Me.TLPanelReports.TabIndex = 29
        '
        'PalEnumComboReportDestination
        '
        Me.PalEnumComboReportDestination.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalEnumComboReportDestination.Location = New System.Drawing.Point(253, 84)
        Me.PalEnumComboReportDestination.Name = "PalEnumComboReportDestination"
        Me.PalEnumComboReportDestination.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboReportDestination.SelectedEnum = -2147483648
        Me.PalEnumComboReportDestination.Size = New System.Drawing.Size(244, 20)
        Me.PalEnumComboReportDestination.TabIndex = 36
        '
        'DXLabelReportDestination
        '
        Me.DXLabelReportDestination.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelReportDestination.Location = New System.Drawing.Point(3, 87)
        Me.DXLabelReportDestination.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelReportDestination.Name = "DXLabelReportDestination"
        Me.DXLabelReportDestination.Size = New System.Drawing.Size(54, 13)
        Me.DXLabelReportDestination.TabIndex = 35
        Me.DXLabelReportDestination.Text = "Destination"
        '
        'DXCheckIncludeQuickReport
        '
        Me.DXCheckIncludeQuickReport.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckIncludeQuickReport.Location = New System.Drawing.Point(3, 58)
        Me.DXCheckIncludeQuickReport.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.DXCheckIncludeQuickReport.Name = "DXCheckIncludeQuickReport"
        Me.DXCheckIncludeQuickReport.Properties.Caption = "Compact Report"
        Me.DXCheckIncludeQuickReport.Size = New System.Drawing.Size(244, 20)
        Me.DXCheckIncludeQuickReport.TabIndex = 34
        '
        'DXCheckIncludeComparisonGraphs
        '
        Me.DXCheckIncludeComparisonGraphs.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckIncludeComparisonGraphs.Location = New System.Drawing.Point(253, 4)
        Me.DXCheckIncludeComparisonGraphs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.DXCheckIncludeComparisonGraphs.Name = "DXCheckIncludeComparisonGraphs"
        Me.DXCheckIncludeComparisonGraphs.Properties.Caption = "Comparison Graphs"
        Me.DXCheckIncludeComparisonGraphs.Size = New System.Drawing.Size(244, 20)
        Me.DXCheckIncludeComparisonGraphs.TabIndex = 31
        '
        'DXCheckIncludeHistogramsAndCDFs
        '
        Me.DXCheckIncludeHistogramsAndCDFs.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckIncludeHistogramsAndCDFs.Location = New System.Drawing.Point(253, 31)
        Me.DXCheckIncludeHistogramsAndCDFs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.DXCheckIncludeHistogramsAndCDFs.Name = "DXCheckIncludeHistogramsAndCDFs"
        Me.DXCheckIncludeHistogramsAndCDFs.Properties.Caption = "Histograms and CDFs"
        Me.DXCheckIncludeHistogramsAndCDFs.Size = New System.Drawing.Size(244, 20)
        Me.DXCheckIncludeHistogramsAndCDFs.TabIndex = 33
        '
        'DXCheckIncludeBoxWhiskerPlot
        '
        Me.DXCheckIncludeBoxWhiskerPlot.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckIncludeBoxWhiskerPlot.Location = New System.Drawing.Point(3, 31)
        Me.DXCheckIncludeBoxWhiskerPlot.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.DXCheckIncludeBoxWhiskerPlot.Name = "DXCheckIncludeBoxWhiskerPlot"
        Me.DXCheckIncludeBoxWhiskerPlot.Properties.Caption = "Box-Whisker Plot"
        Me.DXCheckIncludeBoxWhiskerPlot.Size = New System.Drawing.Size(244, 20)
        Me.DXCheckIncludeBoxWhiskerPlot.TabIndex = 32
        '
        'DXCheckIncludeSummaryReport
        '
        Me.DXCheckIncludeSummaryReport.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXCheckIncludeSummaryReport.Location = New System.Drawing.Point(3, 4)
        Me.DXCheckIncludeSummaryReport.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.DXCheckIncludeSummaryReport.Name = "DXCheckIncludeSummaryReport"
        Me.DXCheckIncludeSummaryReport.Properties.Caption = "Summary"
        Me.DXCheckIncludeSummaryReport.Size = New System.Drawing.Size(244, 20)
        Me.DXCheckIncludeSummaryReport.TabIndex = 30
        '
        'DXGroupInputs
        '
        Me.DXGroupInputs.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupInputs.Appearance.Options.UseBackColor = True
        Me.DXGroupInputs.Controls.Add(Me.TLPanelInputs)
        Me.DXGroupInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupInputs.Location = New System.Drawing.Point(0, 79)
        Me.DXGroupInputs.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupInputs.Name = "DXGroupInputs"
        Me.DXGroupInputs.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupInputs.Size = New System.Drawing.Size(518, 333)
        Me.DXGroupInputs.TabIndex = 10
        Me.DXGroupInputs.Text = "Inputs"
        '
        'TLPanelInputs
        '
        Me.TLPanelInputs.AutoSize = True
        Me.TLPanelInputs.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelInputs.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelInputs.ColumnCount = 2
        Me.TLPanelInputs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelInputs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TLPanelInputs.Controls.Add(Me.DXButtonInputGroupDown, 1, 4)
        Me.TLPanelInputs.Controls.Add(Me.DXButtonInputGroupUp, 1, 3)
        Me.TLPanelInputs.Controls.Add(Me.DXButtonInputGroupDelete, 1, 2)
        Me.TLPanelInputs.Controls.Add(Me.DXGridInputs, 0, 0)
        Me.TLPanelInputs.Controls.Add(Me.DXButtonInputGroupAdd, 1, 0)
        Me.TLPanelInputs.Controls.Add(Me.DXButtonInputGroupEdit, 1, 1)
        Me.TLPanelInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelInputs.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelInputs.Name = "TLPanelInputs"
        Me.TLPanelInputs.RowCount = 5
        Me.TLPanelInputs.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInputs.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInputs.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInputs.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelInputs.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelInputs.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelInputs.Size = New System.Drawing.Size(500, 298)
        Me.TLPanelInputs.TabIndex = 11
        '
        'DXButtonInputGroupDown
        '
        Me.DXButtonInputGroupDown.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonInputGroupDown.Location = New System.Drawing.Point(473, 123)
        Me.DXButtonInputGroupDown.Name = "DXButtonInputGroupDown"
        Me.DXButtonInputGroupDown.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonInputGroupDown.TabIndex = 22
        '
        'DXButtonInputGroupUp
        '
        Me.DXButtonInputGroupUp.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonInputGroupUp.Location = New System.Drawing.Point(473, 93)
        Me.DXButtonInputGroupUp.Name = "DXButtonInputGroupUp"
        Me.DXButtonInputGroupUp.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonInputGroupUp.TabIndex = 21
        '
        'DXButtonInputGroupDelete
        '
        Me.DXButtonInputGroupDelete.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonInputGroupDelete.Location = New System.Drawing.Point(473, 63)
        Me.DXButtonInputGroupDelete.Name = "DXButtonInputGroupDelete"
        Me.DXButtonInputGroupDelete.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonInputGroupDelete.TabIndex = 20
        '
        'DXGridInputs
        '
        Me.DXGridInputs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridInputs.Location = New System.Drawing.Point(3, 3)
        Me.DXGridInputs.MainView = Me.DXGridViewInputs
        Me.DXGridInputs.Name = "DXGridInputs"
        Me.TLPanelInputs.SetRowSpan(Me.DXGridInputs, 5)
        Me.DXGridInputs.Size = New System.Drawing.Size(464, 292)
        Me.DXGridInputs.TabIndex = 12
        Me.DXGridInputs.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewInputs})
        '
        'DXGridViewInputs
        '
        Me.DXGridViewInputs.GridControl = Me.DXGridInputs
        Me.DXGridViewInputs.Name = "DXGridViewInputs"
        '
        'DXButtonInputGroupAdd
        '
        Me.DXButtonInputGroupAdd.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonInputGroupAdd.Location = New System.Drawing.Point(473, 3)
        Me.DXButtonInputGroupAdd.Name = "DXButtonInputGroupAdd"
        Me.DXButtonInputGroupAdd.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonInputGroupAdd.TabIndex = 18
        '
        'DXButtonInputGroupEdit
        '
        Me.DXButtonInputGroupEdit.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonInputGroupEdit.Location = New System.Drawing.Point(473, 33)
        Me.DXButtonInputGroupEdit.Name = "DXButtonInputGroupEdit"
        Me.DXButtonInputGroupEdit.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonInputGroupEdit.TabIndex = 19
        '
        'DXGroupCellToMonitor
        '
        Me.DXGroupCellToMonitor.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupCellToMonitor.Appearance.Options.UseBackColor = True
        Me.DXGroupCellToMonitor.AutoSize = True
        Me.DXGroupCellToMonitor.Controls.Add(Me.TLPanelCellToMonitor)
        Me.DXGroupCellToMonitor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupCellToMonitor.Location = New System.Drawing.Point(0, 8)
        Me.DXGroupCellToMonitor.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
        Me.DXGroupCellToMonitor.Name = "DXGroupCellToMonitor"
        Me.DXGroupCellToMonitor.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupCellToMonitor.Size = New System.Drawing.Size(518, 61)
        Me.DXGroupCellToMonitor.TabIndex = 6
        Me.DXGroupCellToMonitor.Text = "Cell to Monitor"
        '
        'TLPanelCellToMonitor
        '
        Me.TLPanelCellToMonitor.AutoSize = True
        Me.TLPanelCellToMonitor.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelCellToMonitor.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelCellToMonitor.ColumnCount = 2
        Me.TLPanelCellToMonitor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TLPanelCellToMonitor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLPanelCellToMonitor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelCellToMonitor.Controls.Add(Me.ExcelTextCellToMonitor, 1, 0)
        Me.TLPanelCellToMonitor.Controls.Add(Me.DXLabelCellToMonitor, 0, 0)
        Me.TLPanelCellToMonitor.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelCellToMonitor.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelCellToMonitor.Name = "TLPanelCellToMonitor"
        Me.TLPanelCellToMonitor.RowCount = 1
        Me.TLPanelCellToMonitor.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelCellToMonitor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelCellToMonitor.Size = New System.Drawing.Size(500, 26)
        Me.TLPanelCellToMonitor.TabIndex = 7
        '
        'ExcelTextCellToMonitor
        '
        Me.ExcelTextCellToMonitor.ButtonToolTip = ""
        Me.ExcelTextCellToMonitor.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextCellToMonitor.Location = New System.Drawing.Point(203, 3)
        Me.ExcelTextCellToMonitor.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextCellToMonitor.Name = "ExcelTextCellToMonitor"
        Me.ExcelTextCellToMonitor.Size = New System.Drawing.Size(294, 20)
        Me.ExcelTextCellToMonitor.TabIndex = 9
        Me.ExcelTextCellToMonitor.TextEditingAllowed = True
        Me.ExcelTextCellToMonitor.TextEditToolTip = ""
        '
        'DXLabelCellToMonitor
        '
        Me.DXLabelCellToMonitor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelCellToMonitor.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelCellToMonitor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelCellToMonitor.Name = "DXLabelCellToMonitor"
        Me.DXLabelCellToMonitor.Size = New System.Drawing.Size(17, 13)
        Me.DXLabelCellToMonitor.TabIndex = 8
        Me.DXLabelCellToMonitor.Text = "Cell"
        '
        'PalTabMain
        '
        Me.PalTabMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PalTabMain.Location = New System.Drawing.Point(0, 0)
        Me.PalTabMain.Name = "PalTabMain"
        Me.PalTabMain.SelectedTabPage = Me.DXTabPageBasicSetup
        Me.PalTabMain.Size = New System.Drawing.Size(530, 447)
        Me.PalTabMain.TabIndex = 3
        Me.PalTabMain.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DXTabPageBasicSetup, Me.DXTabPageAdditionalOptions})
        '
        'DXTabPageBasicSetup
        '
        Me.DXTabPageBasicSetup.Controls.Add(Me.TLPanelBasicSetup)
        Me.DXTabPageBasicSetup.Name = "DXTabPageBasicSetup"
        Me.DXTabPageBasicSetup.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageBasicSetup.Size = New System.Drawing.Size(528, 422)
        Me.DXTabPageBasicSetup.Text = "&Basic Setup"
        '
        'TLPanelBasicSetup
        '
        Me.TLPanelBasicSetup.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelBasicSetup.ColumnCount = 1
        Me.TLPanelBasicSetup.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelBasicSetup.Controls.Add(Me.DXGroupCellToMonitor, 0, 0)
        Me.TLPanelBasicSetup.Controls.Add(Me.DXGroupInputs, 0, 1)
        Me.TLPanelBasicSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelBasicSetup.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelBasicSetup.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelBasicSetup.Name = "TLPanelBasicSetup"
        Me.TLPanelBasicSetup.RowCount = 2
        Me.TLPanelBasicSetup.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBasicSetup.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelBasicSetup.Size = New System.Drawing.Size(518, 412)
        Me.TLPanelBasicSetup.TabIndex = 5
        '
        'DXTabPageAdditionalOptions
        '
        Me.DXTabPageAdditionalOptions.Controls.Add(Me.TLPanelAdditionalOptions)
        Me.DXTabPageAdditionalOptions.Name = "DXTabPageAdditionalOptions"
        Me.DXTabPageAdditionalOptions.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageAdditionalOptions.Size = New System.Drawing.Size(528, 422)
        Me.DXTabPageAdditionalOptions.Text = "A&dditional Options"
        '
        'TLPanelAdditionalOptions
        '
        Me.TLPanelAdditionalOptions.AutoSize = True
        Me.TLPanelAdditionalOptions.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelAdditionalOptions.ColumnCount = 1
        Me.TLPanelAdditionalOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelAdditionalOptions.Controls.Add(Me.DXGroupMultipleInputs, 0, 0)
        Me.TLPanelAdditionalOptions.Controls.Add(Me.DXGroupReports, 0, 1)
        Me.TLPanelAdditionalOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelAdditionalOptions.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelAdditionalOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelAdditionalOptions.Name = "TLPanelAdditionalOptions"
        Me.TLPanelAdditionalOptions.RowCount = 2
        Me.TLPanelAdditionalOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelAdditionalOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelAdditionalOptions.Size = New System.Drawing.Size(518, 412)
        Me.TLPanelAdditionalOptions.TabIndex = 24
        '
        'DXGroupMultipleInputs
        '
        Me.DXGroupMultipleInputs.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupMultipleInputs.Appearance.Options.UseBackColor = True
        Me.DXGroupMultipleInputs.AutoSize = True
        Me.DXGroupMultipleInputs.Controls.Add(Me.TLPanelMultipleInputs)
        Me.DXGroupMultipleInputs.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupMultipleInputs.Location = New System.Drawing.Point(0, 8)
        Me.DXGroupMultipleInputs.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
        Me.DXGroupMultipleInputs.Name = "DXGroupMultipleInputs"
        Me.DXGroupMultipleInputs.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupMultipleInputs.Size = New System.Drawing.Size(518, 93)
        Me.DXGroupMultipleInputs.TabIndex = 25
        Me.DXGroupMultipleInputs.Text = "Multiple Inputs"
        '
        'TLPanelMultipleInputs
        '
        Me.TLPanelMultipleInputs.AutoSize = True
        Me.TLPanelMultipleInputs.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelMultipleInputs.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelMultipleInputs.ColumnCount = 1
        Me.TLPanelMultipleInputs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelMultipleInputs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelMultipleInputs.Controls.Add(Me.PalRadioGroupStressInputsSimulataneously, 0, 0)
        Me.TLPanelMultipleInputs.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelMultipleInputs.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelMultipleInputs.Name = "TLPanelMultipleInputs"
        Me.TLPanelMultipleInputs.RowCount = 1
        Me.TLPanelMultipleInputs.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelMultipleInputs.Size = New System.Drawing.Size(500, 58)
        Me.TLPanelMultipleInputs.TabIndex = 26
        '
        'PalRadioGroupStressInputsSimulataneously
        '
        Me.PalRadioGroupStressInputsSimulataneously.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalRadioGroupStressInputsSimulataneously.Location = New System.Drawing.Point(0, 0)
        Me.PalRadioGroupStressInputsSimulataneously.Margin = New System.Windows.Forms.Padding(0)
        Me.PalRadioGroupStressInputsSimulataneously.Name = "PalRadioGroupStressInputsSimulataneously"
        Me.PalRadioGroupStressInputsSimulataneously.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupStressInputsSimulataneously.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupStressInputsSimulataneously.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupStressInputsSimulataneously.Properties.Columns = 1
        Me.PalRadioGroupStressInputsSimulataneously.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Stress Each Input in its Own Simulation"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Stress All Inputs in a Single Simulation")})
        Me.PalRadioGroupStressInputsSimulataneously.Size = New System.Drawing.Size(500, 58)
        Me.PalRadioGroupStressInputsSimulataneously.TabIndex = 27
        '
        'DXButtonSaveExit
        '
        Me.DXButtonSaveExit.AutoSize = True
        Me.DXButtonSaveExit.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXButtonSaveExit.Location = New System.Drawing.Point(363, 0)
        Me.DXButtonSaveExit.Name = "DXButtonSaveExit"
        Me.DXButtonSaveExit.Size = New System.Drawing.Size(80, 24)
        Me.DXButtonSaveExit.TabIndex = 40
        Me.DXButtonSaveExit.Text = "Save and &Exit"
        '
        'StressAnalysisDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(540, 486)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = True
        Me.MinimumSize = New System.Drawing.Size(336, 416)
        Me.Name = "StressAnalysisDialog"
        Me.Text = "Stress Analysis"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXGroupReports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupReports.ResumeLayout(False)
        Me.DXGroupReports.PerformLayout()
        Me.TLPanelReports.ResumeLayout(False)
        Me.TLPanelReports.PerformLayout()
        CType(Me.PalEnumComboReportDestination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckIncludeQuickReport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckIncludeComparisonGraphs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckIncludeHistogramsAndCDFs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckIncludeBoxWhiskerPlot.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckIncludeSummaryReport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupInputs.ResumeLayout(False)
        Me.DXGroupInputs.PerformLayout()
        Me.TLPanelInputs.ResumeLayout(False)
        CType(Me.DXGridInputs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewInputs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupCellToMonitor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupCellToMonitor.ResumeLayout(False)
        Me.DXGroupCellToMonitor.PerformLayout()
        Me.TLPanelCellToMonitor.ResumeLayout(False)
        Me.TLPanelCellToMonitor.PerformLayout()
        CType(Me.PalTabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalTabMain.ResumeLayout(False)
        Me.DXTabPageBasicSetup.ResumeLayout(False)
        Me.TLPanelBasicSetup.ResumeLayout(False)
        Me.TLPanelBasicSetup.PerformLayout()
        Me.DXTabPageAdditionalOptions.ResumeLayout(False)
        Me.DXTabPageAdditionalOptions.PerformLayout()
        Me.TLPanelAdditionalOptions.ResumeLayout(False)
        Me.TLPanelAdditionalOptions.PerformLayout()
        CType(Me.DXGroupMultipleInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupMultipleInputs.ResumeLayout(False)
        Me.DXGroupMultipleInputs.PerformLayout()
        Me.TLPanelMultipleInputs.ResumeLayout(False)
        CType(Me.PalRadioGroupStressInputsSimulataneously.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DXGroupInputs As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelInputs As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupCellToMonitor As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelCellToMonitor As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ExcelTextCellToMonitor As DT.XLUtil.ExcelTextEdit
    Friend WithEvents DXLabelCellToMonitor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXGridInputs As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewInputs As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXButtonInputGroupDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonInputGroupEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonInputGroupAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXGroupReports As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelReports As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckIncludeSummaryReport As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckIncludeQuickReport As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckIncludeComparisonGraphs As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckIncludeHistogramsAndCDFs As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckIncludeBoxWhiskerPlot As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXLabelReportDestination As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalEnumComboReportDestination As DT.CoreUI.PalEnumCombo
    Friend WithEvents PalTabMain As DT.CoreUI.PalTabControl
    Friend WithEvents DXTabPageBasicSetup As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelBasicSetup As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXTabPageAdditionalOptions As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelAdditionalOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXButtonSaveExit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonInputGroupDown As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXButtonInputGroupUp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXGroupMultipleInputs As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelMultipleInputs As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalRadioGroupStressInputsSimulataneously As DT.CoreUI.PalRadioGroup
End Class
