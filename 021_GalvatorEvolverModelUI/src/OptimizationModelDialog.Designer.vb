<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptimizationModelDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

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
        Me.TLPanelOuter = New System.Windows.Forms.TableLayoutPanel()
        Me.PalGroupOptimization = New Galvator.DT.CoreUI.PalGroupControl()
        Me.TLPanelOptimization = New System.Windows.Forms.TableLayoutPanel()
        Me.DXLabelGoalType = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelCellToOptimize = New DevExpress.XtraEditors.LabelControl()
        Me.DXLabelAnalysisType = New DevExpress.XtraEditors.LabelControl()
        Me.PalComboGoalType = New Galvator.DT.CoreUI.PalComboEdit()
        Me.ExcelTextCellToOptimize = New Galvator.DT.XLUtil.ExcelTextEdit()
        Me.DXCheckStandard = New DevExpress.XtraEditors.CheckEdit()
        Me.DXCheckEfficientFrontier = New DevExpress.XtraEditors.CheckEdit()
        Me.PalTextTargetValue = New Galvator.DT.CoreUI.PalTextEdit()
        Me.DXSplitCellRanges = New DevExpress.XtraEditors.SplitContainerControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGridAdjustableCells = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewAdjustableCells = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXDropDownButtonAdvanced = New DevExpress.XtraEditors.DropDownButton()
        Me.DXButtonRangeDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonRangeAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.PalTLPLabelAdjustableCellRanges = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXGridConstraints = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewConstraints = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DXButtonAddConstraint = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonEditConstraint = New DevExpress.XtraEditors.SimpleButton()
        Me.DXButtonDeleteConstraint = New DevExpress.XtraEditors.SimpleButton()
        Me.PalTLPLabelConstraints = New Galvator.DT.CoreUI.PalTLPLabel()
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelOuter.SuspendLayout()
        CType(Me.PalGroupOptimization, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PalGroupOptimization.SuspendLayout()
        Me.TLPanelOptimization.SuspendLayout()
        CType(Me.PalComboGoalType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckStandard.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXCheckEfficientFrontier.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextTargetValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXSplitCellRanges, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXSplitCellRanges.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXSplitCellRanges.Panel1.SuspendLayout()
        CType(Me.DXSplitCellRanges.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXSplitCellRanges.Panel2.SuspendLayout()
        Me.DXSplitCellRanges.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXGridAdjustableCells, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewAdjustableCells, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.DXGridConstraints, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewConstraints, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 508)
        Me.DXPanelBottom.Size = New System.Drawing.Size(565, 24)
        Me.DXPanelBottom.TabIndex = 41
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelOuter)
        Me.DXPanelMain.Size = New System.Drawing.Size(565, 498)
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(575, 537)
        '
        'TLPanelOuter
        '
        Me.TLPanelOuter.AutoSize = True
        Me.TLPanelOuter.ColumnCount = 1
        Me.TLPanelOuter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.Controls.Add(Me.PalGroupOptimization, 0, 0)
        Me.TLPanelOuter.Controls.Add(Me.DXSplitCellRanges, 0, 1)
        Me.TLPanelOuter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelOuter.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelOuter.Name = "TLPanelOuter"
        Me.TLPanelOuter.RowCount = 2
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOuter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelOuter.Size = New System.Drawing.Size(565, 498)
        Me.TLPanelOuter.TabIndex = 3
        '
        'PalGroupOptimization
        '
        Me.PalGroupOptimization.AutoSize = True
        Me.PalGroupOptimization.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PalGroupOptimization.Controls.Add(Me.TLPanelOptimization)
        Me.PalGroupOptimization.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.PalGroupOptimization.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalGroupOptimization.Location = New System.Drawing.Point(3, 3)
        Me.PalGroupOptimization.Name = "PalGroupOptimization"
        Me.PalGroupOptimization.Padding = New System.Windows.Forms.Padding(5)
        Me.PalGroupOptimization.Size = New System.Drawing.Size(559, 113)
        Me.PalGroupOptimization.TabIndex = 4
        Me.PalGroupOptimization.Text = "Optimization"
        '
        'TLPanelOptimization
        '
        Me.TLPanelOptimization.AutoSize = True
        Me.TLPanelOptimization.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelOptimization.ColumnCount = 5
        Me.TLPanelOptimization.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 152.0!))
        Me.TLPanelOptimization.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.TLPanelOptimization.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.TLPanelOptimization.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.TLPanelOptimization.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelOptimization.Controls.Add(Me.DXLabelGoalType, 0, 0)
        Me.TLPanelOptimization.Controls.Add(Me.DXLabelCellToOptimize, 0, 1)
        Me.TLPanelOptimization.Controls.Add(Me.DXLabelAnalysisType, 0, 2)
        Me.TLPanelOptimization.Controls.Add(Me.PalComboGoalType, 1, 0)
        Me.TLPanelOptimization.Controls.Add(Me.ExcelTextCellToOptimize, 1, 1)
        Me.TLPanelOptimization.Controls.Add(Me.DXCheckStandard, 1, 2)
        Me.TLPanelOptimization.Controls.Add(Me.DXCheckEfficientFrontier, 2, 2)
        Me.TLPanelOptimization.Controls.Add(Me.PalTextTargetValue, 3, 0)
        Me.TLPanelOptimization.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelOptimization.Location = New System.Drawing.Point(7, 28)
        Me.TLPanelOptimization.Name = "TLPanelOptimization"
        Me.TLPanelOptimization.RowCount = 3
        Me.TLPanelOptimization.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOptimization.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOptimization.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelOptimization.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelOptimization.Size = New System.Drawing.Size(545, 78)
        Me.TLPanelOptimization.TabIndex = 5
        '
        'DXLabelGoalType
        '
        Me.DXLabelGoalType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelGoalType.Location = New System.Drawing.Point(3, 3)
        Me.DXLabelGoalType.Name = "DXLabelGoalType"
        Me.DXLabelGoalType.Size = New System.Drawing.Size(146, 20)
        Me.DXLabelGoalType.TabIndex = 6
        Me.DXLabelGoalType.Text = "Goal"
        '
        'DXLabelCellToOptimize
        '
        Me.DXLabelCellToOptimize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelCellToOptimize.Location = New System.Drawing.Point(3, 29)
        Me.DXLabelCellToOptimize.Name = "DXLabelCellToOptimize"
        Me.DXLabelCellToOptimize.Size = New System.Drawing.Size(146, 20)
        Me.DXLabelCellToOptimize.TabIndex = 11
        Me.DXLabelCellToOptimize.Text = "Cell"
        '
        'DXLabelAnalysisType
        '
        Me.DXLabelAnalysisType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXLabelAnalysisType.Location = New System.Drawing.Point(3, 55)
        Me.DXLabelAnalysisType.Name = "DXLabelAnalysisType"
        Me.DXLabelAnalysisType.Size = New System.Drawing.Size(146, 20)
        Me.DXLabelAnalysisType.TabIndex = 13
        Me.DXLabelAnalysisType.Text = "Analysis Type"
        '
        'PalComboGoalType
        '
        Me.TLPanelOptimization.SetColumnSpan(Me.PalComboGoalType, 2)
        Me.PalComboGoalType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalComboGoalType.Location = New System.Drawing.Point(155, 3)
        Me.PalComboGoalType.Name = "PalComboGoalType"
        Me.PalComboGoalType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboGoalType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalComboGoalType.Size = New System.Drawing.Size(304, 20)
        Me.PalComboGoalType.TabIndex = 7
        '
        'ExcelTextCellToOptimize
        '
        Me.ExcelTextCellToOptimize.ButtonToolTip = ""
        Me.TLPanelOptimization.SetColumnSpan(Me.ExcelTextCellToOptimize, 2)
        Me.ExcelTextCellToOptimize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExcelTextCellToOptimize.Location = New System.Drawing.Point(155, 29)
        Me.ExcelTextCellToOptimize.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextCellToOptimize.Name = "ExcelTextCellToOptimize"
        Me.ExcelTextCellToOptimize.Size = New System.Drawing.Size(304, 20)
        Me.ExcelTextCellToOptimize.TabIndex = 12
        Me.ExcelTextCellToOptimize.TextEditingAllowed = True
        Me.ExcelTextCellToOptimize.TextEditToolTip = ""
        '
        'DXCheckStandard
        '
        Me.DXCheckStandard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckStandard.Location = New System.Drawing.Point(155, 55)
        Me.DXCheckStandard.Name = "DXCheckStandard"
        Me.DXCheckStandard.Properties.Caption = "Standard"
        Me.DXCheckStandard.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio
        Me.DXCheckStandard.Properties.RadioGroupIndex = 0
        Me.DXCheckStandard.Size = New System.Drawing.Size(144, 20)
        Me.DXCheckStandard.TabIndex = 14
        Me.DXCheckStandard.TabStop = False
        '
        'DXCheckEfficientFrontier
        '
        Me.DXCheckEfficientFrontier.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckEfficientFrontier.Location = New System.Drawing.Point(305, 55)
        Me.DXCheckEfficientFrontier.Name = "DXCheckEfficientFrontier"
        Me.DXCheckEfficientFrontier.Properties.Caption = "Efficient Frontier"
        Me.DXCheckEfficientFrontier.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.Radio
        Me.DXCheckEfficientFrontier.Properties.RadioGroupIndex = 0
        Me.DXCheckEfficientFrontier.Size = New System.Drawing.Size(154, 20)
        Me.DXCheckEfficientFrontier.TabIndex = 15
        Me.DXCheckEfficientFrontier.TabStop = False
        '
        'PalTextTargetValue
        '
        Me.PalTextTargetValue.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextTargetValue.Location = New System.Drawing.Point(465, 3)
        Me.PalTextTargetValue.Name = "PalTextTargetValue"
        Me.PalTextTargetValue.Size = New System.Drawing.Size(87, 20)
        Me.PalTextTargetValue.TabIndex = 9
        '
        'DXSplitCellRanges
        '
        Me.DXSplitCellRanges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXSplitCellRanges.Horizontal = False
        Me.DXSplitCellRanges.Location = New System.Drawing.Point(3, 122)
        Me.DXSplitCellRanges.Name = "DXSplitCellRanges"
        '
        'DXSplitCellRanges.Panel1
        '
        Me.DXSplitCellRanges.Panel1.Controls.Add(Me.TableLayoutPanel1)
        Me.DXSplitCellRanges.Panel1.MinSize = 125
        Me.DXSplitCellRanges.Panel1.Text = "Panel1"
        '
        'DXSplitCellRanges.Panel2
        '
        Me.DXSplitCellRanges.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.DXSplitCellRanges.Panel2.MinSize = 125
        Me.DXSplitCellRanges.Panel2.Text = "Panel2"
        Me.DXSplitCellRanges.Size = New System.Drawing.Size(559, 373)
        Me.DXSplitCellRanges.SplitterPosition = 192
        Me.DXSplitCellRanges.TabIndex = 16
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXGridAdjustableCells, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXDropDownButtonAdvanced, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonRangeDelete, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DXButtonRangeAdd, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PalTLPLabelAdjustableCellRanges, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(559, 192)
        Me.TableLayoutPanel1.TabIndex = 18
        '
        'DXGridAdjustableCells
        '
        Me.DXGridAdjustableCells.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridAdjustableCells.Location = New System.Drawing.Point(0, 22)
        Me.DXGridAdjustableCells.MainView = Me.DXGridViewAdjustableCells
        Me.DXGridAdjustableCells.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGridAdjustableCells.Name = "DXGridAdjustableCells"
        Me.TableLayoutPanel1.SetRowSpan(Me.DXGridAdjustableCells, 4)
        Me.DXGridAdjustableCells.Size = New System.Drawing.Size(466, 170)
        Me.DXGridAdjustableCells.TabIndex = 20
        Me.DXGridAdjustableCells.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewAdjustableCells})
        '
        'DXGridViewAdjustableCells
        '
        Me.DXGridViewAdjustableCells.GridControl = Me.DXGridAdjustableCells
        Me.DXGridViewAdjustableCells.Name = "DXGridViewAdjustableCells"
        '
        'DXDropDownButtonAdvanced
        '
        Me.DXDropDownButtonAdvanced.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXDropDownButtonAdvanced.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonAdvanced.Location = New System.Drawing.Point(469, 165)
        Me.DXDropDownButtonAdvanced.Name = "DXDropDownButtonAdvanced"
        Me.DXDropDownButtonAdvanced.Size = New System.Drawing.Size(87, 24)
        Me.DXDropDownButtonAdvanced.TabIndex = 28
        Me.DXDropDownButtonAdvanced.Text = "Advanced..."
        '
        'DXButtonRangeDelete
        '
        Me.DXButtonRangeDelete.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonRangeDelete.Location = New System.Drawing.Point(469, 55)
        Me.DXButtonRangeDelete.Name = "DXButtonRangeDelete"
        Me.DXButtonRangeDelete.Size = New System.Drawing.Size(87, 24)
        Me.DXButtonRangeDelete.TabIndex = 27
        Me.DXButtonRangeDelete.Text = "Delete"
        '
        'DXButtonRangeAdd
        '
        Me.DXButtonRangeAdd.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXButtonRangeAdd.Location = New System.Drawing.Point(469, 25)
        Me.DXButtonRangeAdd.Name = "DXButtonRangeAdd"
        Me.DXButtonRangeAdd.Size = New System.Drawing.Size(87, 24)
        Me.DXButtonRangeAdd.TabIndex = 26
        Me.DXButtonRangeAdd.Text = "Add..."
        '
        'PalTLPLabelAdjustableCellRanges
        '
        Me.PalTLPLabelAdjustableCellRanges.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel1.SetColumnSpan(Me.PalTLPLabelAdjustableCellRanges, 2)
        Me.PalTLPLabelAdjustableCellRanges.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelAdjustableCellRanges.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelAdjustableCellRanges.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelAdjustableCellRanges.Name = "PalTLPLabelAdjustableCellRanges"
        Me.PalTLPLabelAdjustableCellRanges.Size = New System.Drawing.Size(110, 13)
        Me.PalTLPLabelAdjustableCellRanges.TabIndex = 19
        Me.PalTLPLabelAdjustableCellRanges.Text = "Adjustable Cell Ranges"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.DXGridConstraints, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.DXButtonAddConstraint, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.DXButtonEditConstraint, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.DXButtonDeleteConstraint, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.PalTLPLabelConstraints, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(559, 171)
        Me.TableLayoutPanel2.TabIndex = 30
        '
        'DXGridConstraints
        '
        Me.DXGridConstraints.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGridConstraints.Location = New System.Drawing.Point(0, 22)
        Me.DXGridConstraints.MainView = Me.DXGridViewConstraints
        Me.DXGridConstraints.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGridConstraints.Name = "DXGridConstraints"
        Me.TableLayoutPanel2.SetRowSpan(Me.DXGridConstraints, 4)
        Me.DXGridConstraints.Size = New System.Drawing.Size(466, 149)
        Me.DXGridConstraints.TabIndex = 32
        Me.DXGridConstraints.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewConstraints})
        '
        'DXGridViewConstraints
        '
        Me.DXGridViewConstraints.GridControl = Me.DXGridConstraints
        Me.DXGridViewConstraints.Name = "DXGridViewConstraints"
        '
        'DXButtonAddConstraint
        '
        Me.DXButtonAddConstraint.Location = New System.Drawing.Point(469, 25)
        Me.DXButtonAddConstraint.Name = "DXButtonAddConstraint"
        Me.DXButtonAddConstraint.Size = New System.Drawing.Size(87, 24)
        Me.DXButtonAddConstraint.TabIndex = 38
        Me.DXButtonAddConstraint.Text = "Add..."
        '
        'DXButtonEditConstraint
        '
        Me.DXButtonEditConstraint.Location = New System.Drawing.Point(469, 55)
        Me.DXButtonEditConstraint.Name = "DXButtonEditConstraint"
        Me.DXButtonEditConstraint.Size = New System.Drawing.Size(87, 24)
        Me.DXButtonEditConstraint.TabIndex = 39
        Me.DXButtonEditConstraint.Text = "Edit..."
        '
        'DXButtonDeleteConstraint
        '
        Me.DXButtonDeleteConstraint.Location = New System.Drawing.Point(469, 85)
        Me.DXButtonDeleteConstraint.Name = "DXButtonDeleteConstraint"
        Me.DXButtonDeleteConstraint.Size = New System.Drawing.Size(87, 24)
        Me.DXButtonDeleteConstraint.TabIndex = 40
        Me.DXButtonDeleteConstraint.Text = "Delete"
        '
        'PalTLPLabelConstraints
        '
        Me.PalTLPLabelConstraints.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.TableLayoutPanel2.SetColumnSpan(Me.PalTLPLabelConstraints, 2)
        Me.PalTLPLabelConstraints.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelConstraints.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelConstraints.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelConstraints.Name = "PalTLPLabelConstraints"
        Me.PalTLPLabelConstraints.Size = New System.Drawing.Size(55, 13)
        Me.PalTLPLabelConstraints.TabIndex = 31
        Me.PalTLPLabelConstraints.Text = "Constraints"
        '
        'OptimizationModelDialog
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(575, 537)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimumSize = New System.Drawing.Size(577, 493)
        Me.Name = "OptimizationModelDialog"
        Me.Text = "Model"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelOuter.ResumeLayout(False)
        Me.TLPanelOuter.PerformLayout()
        CType(Me.PalGroupOptimization, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PalGroupOptimization.ResumeLayout(False)
        Me.PalGroupOptimization.PerformLayout()
        Me.TLPanelOptimization.ResumeLayout(False)
        Me.TLPanelOptimization.PerformLayout()
        CType(Me.PalComboGoalType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckStandard.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckEfficientFrontier.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextTargetValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXSplitCellRanges.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXSplitCellRanges.Panel1.ResumeLayout(False)
        CType(Me.DXSplitCellRanges.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXSplitCellRanges.Panel2.ResumeLayout(False)
        CType(Me.DXSplitCellRanges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXSplitCellRanges.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.DXGridAdjustableCells, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewAdjustableCells, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.DXGridConstraints, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewConstraints, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TLPanelOuter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupOptimization As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TLPanelOptimization As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelGoalType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelCellToOptimize As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelAnalysisType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalComboGoalType As Galvator.DT.CoreUI.PalComboEdit
    Friend WithEvents ExcelTextCellToOptimize As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents DXCheckStandard As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckEfficientFrontier As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PalTextTargetValue As Galvator.DT.CoreUI.PalTextEdit
    Friend WithEvents DXSplitCellRanges As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Public WithEvents DXButtonRangeDelete As DevExpress.XtraEditors.SimpleButton
    Public WithEvents DXButtonRangeAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXDropDownButtonAdvanced As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXGridAdjustableCells As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewAdjustableCells As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGridConstraints As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewConstraints As DevExpress.XtraGrid.Views.Grid.GridView
    Public WithEvents DXButtonAddConstraint As DevExpress.XtraEditors.SimpleButton
    Public WithEvents DXButtonEditConstraint As DevExpress.XtraEditors.SimpleButton
    Public WithEvents DXButtonDeleteConstraint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PalTLPLabelAdjustableCellRanges As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelConstraints As Galvator.DT.CoreUI.PalTLPLabel
End Class
