Imports DevExpress.XtraEditors
Partial Class DefineCopulaDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    Implements Galvator.Risk.MainUI.IDefineCopulaDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TLPanelTop = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPCheckEditAllowInterpolation = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalComboEditCopulaTypeMultivariate = New Galvator.DT.CoreUI.PalComboEdit
        Me.PalTLPLabelName = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelLocation = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelCopulaType = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelEmpiricalSource = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelDisplayInstance = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTLPLabelStdParameter = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTextEditName = New Galvator.DT.CoreUI.PalTextEdit
        Me.ExcelTextEditLocation = New Galvator.DT.XLUtil.ExcelTextEdit
        Me.ExcelTextEditEmpiricalSource = New Galvator.DT.XLUtil.ExcelTextEdit
        Me.PalComboEditDisplayInstance = New Galvator.DT.CoreUI.PalComboEdit
        Me.PalComboEditCopulaTypeBivariate = New Galvator.DT.CoreUI.PalComboEdit
        Me.DXSpinEditStdParameter = New DevExpress.XtraEditors.SpinEdit
        Me.DXPanelGraphsOrDistributions = New DevExpress.XtraEditors.PanelControl
        Me.DXGridWeights = New DevExpress.XtraGrid.GridControl
        Me.DXGridViewWeights = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridInstances = New System.Windows.Forms.DataGridView
        Me.DXGridCoefficients = New DevExpress.XtraGrid.GridControl
        Me.DXGridViewCoefficients = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.TLPanelErrorText = New System.Windows.Forms.TableLayoutPanel
        Me.PalTLPLabelError = New Galvator.DT.CoreUI.PalTLPLabel
        Me.DXSpinEditCoefficientEditor = New DevExpress.XtraEditors.SpinEdit
        Me.PalImageGrid = New Galvator.DT.CoreUI.PalImageGrid
        Me.PalTLPLabelDescription = New Galvator.DT.CoreUI.PalTLPLabel
        Me.PalTextEditDescription = New Galvator.DT.CoreUI.PalTextEdit
        Me.PalTLPLabelLocationOfWeights = New Galvator.DT.CoreUI.PalTLPLabel
        Me.ExcelTextEditLocationOfWeights = New Galvator.DT.XLUtil.ExcelTextEdit
        Me.PalTLPCheckFormatCorrelationMatrix = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.PalTLPCheckSaveAdjustmentWeights = New Galvator.DT.CoreUI.PalTLPCheckEdit
        Me.TimerCoefficientEditor = New System.Windows.Forms.Timer(Me.components)
        Me.TimerStdParameterDelay = New System.Windows.Forms.Timer(Me.components)
        Me.DXDropDownButtonTools = New DevExpress.XtraEditors.DropDownButton
        Me.DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl
        Me.DXCheckButtonInstanceView = New DevExpress.XtraEditors.CheckButton
        Me.DXPanelSeparatorWeights = New DevExpress.XtraEditors.PanelControl
        Me.DXCheckButtonGraphView = New DevExpress.XtraEditors.CheckButton
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl
        Me.DXCheckButtonCoefficientView = New DevExpress.XtraEditors.CheckButton
        Me.DXPanelSeparator5 = New DevExpress.XtraEditors.PanelControl
        Me.DXCheckButtonWeightsView = New DevExpress.XtraEditors.CheckButton
        Me.DXPanelSeparator6 = New DevExpress.XtraEditors.PanelControl
        Me.DXDropDownButtonEdit = New DevExpress.XtraEditors.DropDownButton
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl
        Me.DXBehaviorManagerCoefficients = New DevExpress.Utils.Behaviors.BehaviorManager(Me.components)
        Me.DXDragDropEventsCoefficients = New DevExpress.Utils.DragDrop.DragDropEvents(Me.components)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelBottom.SuspendLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelMain.SuspendLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.TLPanelTop.SuspendLayout()
        CType(Me.PalTLPCheckEditAllowInterpolation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboEditCopulaTypeMultivariate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboEditDisplayInstance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalComboEditCopulaTypeBivariate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXSpinEditStdParameter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelGraphsOrDistributions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelGraphsOrDistributions.SuspendLayout()
        CType(Me.DXGridWeights, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewWeights, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridInstances, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridCoefficients, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewCoefficients, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TLPanelErrorText.SuspendLayout()
        CType(Me.DXSpinEditCoefficientEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTextEditDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckFormatCorrelationMatrix.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PalTLPCheckSaveAdjustmentWeights.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparatorWeights, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXBehaviorManagerCoefficients, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelBottom
        '
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonInstanceView)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator6)
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonGraphView)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator5)
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonWeightsView)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparatorWeights)
        Me.DXPanelBottom.Controls.Add(Me.DXCheckButtonCoefficientView)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl2)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonTools)
        Me.DXPanelBottom.Controls.Add(Me.DXPanelSeparator3)
        Me.DXPanelBottom.Controls.Add(Me.DXDropDownButtonEdit)
        Me.DXPanelBottom.Controls.Add(Me.PanelControl1)
        Me.DXPanelBottom.Location = New System.Drawing.Point(5, 561)
        Me.DXPanelBottom.Size = New System.Drawing.Size(951, 24)
        Me.DXPanelBottom.TabIndex = 51
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonEdit, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator3, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXDropDownButtonTools, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.PanelControl2, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonCoefficientView, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparatorWeights, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonWeightsView, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator5, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonGraphView, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXPanelSeparator6, 0)
        Me.DXPanelBottom.Controls.SetChildIndex(Me.DXCheckButtonInstanceView, 0)
        '
        'DXPanelMain
        '
        Me.DXPanelMain.Controls.Add(Me.TLPanelTop)
        Me.DXPanelMain.Size = New System.Drawing.Size(951, 551)
        Me.DXPanelMain.TabIndex = 2
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Size = New System.Drawing.Size(961, 590)
        '
        'TLPanelTop
        '
        Me.TLPanelTop.AutoSize = True
        Me.TLPanelTop.ColumnCount = 5
        Me.TLPanelTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 95.0!))
        Me.TLPanelTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TLPanelTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TLPanelTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelTop.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TLPanelTop.Controls.Add(Me.PalTLPCheckEditAllowInterpolation, 4, 5)
        Me.TLPanelTop.Controls.Add(Me.PalComboEditCopulaTypeMultivariate, 4, 6)
        Me.TLPanelTop.Controls.Add(Me.PalTLPLabelName, 0, 0)
        Me.TLPanelTop.Controls.Add(Me.PalTLPLabelLocation, 0, 2)
        Me.TLPanelTop.Controls.Add(Me.PalTLPLabelCopulaType, 0, 5)
        Me.TLPanelTop.Controls.Add(Me.PalTLPLabelEmpiricalSource, 0, 6)
        Me.TLPanelTop.Controls.Add(Me.PalTLPLabelDisplayInstance, 0, 7)
        Me.TLPanelTop.Controls.Add(Me.PalTLPLabelStdParameter, 2, 5)
        Me.TLPanelTop.Controls.Add(Me.PalTextEditName, 1, 0)
        Me.TLPanelTop.Controls.Add(Me.ExcelTextEditLocation, 1, 2)
        Me.TLPanelTop.Controls.Add(Me.ExcelTextEditEmpiricalSource, 1, 6)
        Me.TLPanelTop.Controls.Add(Me.PalComboEditDisplayInstance, 1, 7)
        Me.TLPanelTop.Controls.Add(Me.PalComboEditCopulaTypeBivariate, 1, 5)
        Me.TLPanelTop.Controls.Add(Me.DXSpinEditStdParameter, 3, 5)
        Me.TLPanelTop.Controls.Add(Me.DXPanelGraphsOrDistributions, 0, 9)
        Me.TLPanelTop.Controls.Add(Me.PalTLPLabelDescription, 0, 1)
        Me.TLPanelTop.Controls.Add(Me.PalTextEditDescription, 1, 1)
        Me.TLPanelTop.Controls.Add(Me.PalTLPLabelLocationOfWeights, 0, 4)
        Me.TLPanelTop.Controls.Add(Me.ExcelTextEditLocationOfWeights, 1, 4)
        Me.TLPanelTop.Controls.Add(Me.PalTLPCheckFormatCorrelationMatrix, 4, 4)
        Me.TLPanelTop.Controls.Add(Me.PalTLPCheckSaveAdjustmentWeights, 0, 3)
        Me.TLPanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelTop.Location = New System.Drawing.Point(0, 0)
        Me.TLPanelTop.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.TLPanelTop.Name = "TLPanelTop"
        Me.TLPanelTop.RowCount = 10
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.TLPanelTop.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelTop.Size = New System.Drawing.Size(951, 551)
        Me.TLPanelTop.TabIndex = 3
        '
        'PalTLPCheckEditAllowInterpolation
        '
        Me.PalTLPCheckEditAllowInterpolation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckEditAllowInterpolation.Location = New System.Drawing.Point(854, 134)
        Me.PalTLPCheckEditAllowInterpolation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckEditAllowInterpolation.Name = "PalTLPCheckEditAllowInterpolation"
        Me.PalTLPCheckEditAllowInterpolation.Properties.Caption = "Allow Interpolation"
        Me.PalTLPCheckEditAllowInterpolation.Size = New System.Drawing.Size(94, 19)
        Me.PalTLPCheckEditAllowInterpolation.TabIndex = 22
        '
        'PalComboEditCopulaTypeMultivariate
        '
        Me.PalComboEditCopulaTypeMultivariate.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboEditCopulaTypeMultivariate.Location = New System.Drawing.Point(854, 159)
        Me.PalComboEditCopulaTypeMultivariate.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PalComboEditCopulaTypeMultivariate.Name = "PalComboEditCopulaTypeMultivariate"
        Me.PalComboEditCopulaTypeMultivariate.Properties.AutoComplete = False
        Me.PalComboEditCopulaTypeMultivariate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboEditCopulaTypeMultivariate.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalComboEditCopulaTypeMultivariate.Size = New System.Drawing.Size(97, 20)
        Me.PalComboEditCopulaTypeMultivariate.TabIndex = 25
        '
        'PalTLPLabelName
        '
        Me.PalTLPLabelName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelName.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelName.Location = New System.Drawing.Point(3, 6)
        Me.PalTLPLabelName.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelName.Name = "PalTLPLabelName"
        Me.PalTLPLabelName.Size = New System.Drawing.Size(27, 13)
        Me.PalTLPLabelName.TabIndex = 4
        Me.PalTLPLabelName.Text = "Name"
        '
        'PalTLPLabelLocation
        '
        Me.PalTLPLabelLocation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelLocation.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelLocation.Location = New System.Drawing.Point(3, 58)
        Me.PalTLPLabelLocation.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelLocation.Name = "PalTLPLabelLocation"
        Me.PalTLPLabelLocation.Size = New System.Drawing.Size(40, 13)
        Me.PalTLPLabelLocation.TabIndex = 10
        Me.PalTLPLabelLocation.Text = "Location"
        '
        'PalTLPLabelCopulaType
        '
        Me.PalTLPLabelCopulaType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelCopulaType.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelCopulaType.Location = New System.Drawing.Point(3, 136)
        Me.PalTLPLabelCopulaType.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelCopulaType.Name = "PalTLPLabelCopulaType"
        Me.PalTLPLabelCopulaType.Size = New System.Drawing.Size(60, 13)
        Me.PalTLPLabelCopulaType.TabIndex = 16
        Me.PalTLPLabelCopulaType.Text = "Copula Type"
        '
        'PalTLPLabelEmpiricalSource
        '
        Me.PalTLPLabelEmpiricalSource.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelEmpiricalSource.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelEmpiricalSource.Location = New System.Drawing.Point(3, 162)
        Me.PalTLPLabelEmpiricalSource.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelEmpiricalSource.Name = "PalTLPLabelEmpiricalSource"
        Me.PalTLPLabelEmpiricalSource.Size = New System.Drawing.Size(67, 13)
        Me.PalTLPLabelEmpiricalSource.TabIndex = 23
        Me.PalTLPLabelEmpiricalSource.Text = "Source Range"
        '
        'PalTLPLabelDisplayInstance
        '
        Me.PalTLPLabelDisplayInstance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelDisplayInstance.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelDisplayInstance.Location = New System.Drawing.Point(3, 188)
        Me.PalTLPLabelDisplayInstance.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelDisplayInstance.Name = "PalTLPLabelDisplayInstance"
        Me.PalTLPLabelDisplayInstance.Size = New System.Drawing.Size(79, 13)
        Me.PalTLPLabelDisplayInstance.TabIndex = 27
        Me.PalTLPLabelDisplayInstance.Text = "Display Instance"
        '
        'PalTLPLabelStdParameter
        '
        Me.PalTLPLabelStdParameter.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelStdParameter.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PalTLPLabelStdParameter.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelStdParameter.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelStdParameter.Location = New System.Drawing.Point(198, 136)
        Me.PalTLPLabelStdParameter.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelStdParameter.Name = "PalTLPLabelStdParameter"
        Me.PalTLPLabelStdParameter.Size = New System.Drawing.Size(84, 13)
        Me.PalTLPLabelStdParameter.TabIndex = 19
        Me.PalTLPLabelStdParameter.Text = "Parameter"
        '
        'PalTextEditName
        '
        Me.TLPanelTop.SetColumnSpan(Me.PalTextEditName, 3)
        Me.PalTextEditName.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditName.Location = New System.Drawing.Point(98, 3)
        Me.PalTextEditName.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PalTextEditName.Name = "PalTextEditName"
        Me.PalTextEditName.Size = New System.Drawing.Size(753, 20)
        Me.PalTextEditName.TabIndex = 5
        '
        'ExcelTextEditLocation
        '
        Me.ExcelTextEditLocation.ButtonToolTip = ""
        Me.TLPanelTop.SetColumnSpan(Me.ExcelTextEditLocation, 3)
        Me.ExcelTextEditLocation.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditLocation.Location = New System.Drawing.Point(98, 55)
        Me.ExcelTextEditLocation.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.ExcelTextEditLocation.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditLocation.Name = "ExcelTextEditLocation"
        Me.ExcelTextEditLocation.Size = New System.Drawing.Size(753, 20)
        Me.ExcelTextEditLocation.TabIndex = 11
        Me.ExcelTextEditLocation.TextEditingAllowed = False
        Me.ExcelTextEditLocation.TextEditToolTip = ""
        '
        'ExcelTextEditEmpiricalSource
        '
        Me.ExcelTextEditEmpiricalSource.ButtonToolTip = ""
        Me.TLPanelTop.SetColumnSpan(Me.ExcelTextEditEmpiricalSource, 3)
        Me.ExcelTextEditEmpiricalSource.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditEmpiricalSource.Location = New System.Drawing.Point(98, 159)
        Me.ExcelTextEditEmpiricalSource.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.ExcelTextEditEmpiricalSource.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditEmpiricalSource.Name = "ExcelTextEditEmpiricalSource"
        Me.ExcelTextEditEmpiricalSource.Size = New System.Drawing.Size(753, 20)
        Me.ExcelTextEditEmpiricalSource.TabIndex = 24
        Me.ExcelTextEditEmpiricalSource.TextEditingAllowed = False
        Me.ExcelTextEditEmpiricalSource.TextEditToolTip = ""
        '
        'PalComboEditDisplayInstance
        '
        Me.TLPanelTop.SetColumnSpan(Me.PalComboEditDisplayInstance, 3)
        Me.PalComboEditDisplayInstance.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboEditDisplayInstance.Location = New System.Drawing.Point(98, 185)
        Me.PalComboEditDisplayInstance.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PalComboEditDisplayInstance.Name = "PalComboEditDisplayInstance"
        Me.PalComboEditDisplayInstance.Properties.AutoComplete = False
        Me.PalComboEditDisplayInstance.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboEditDisplayInstance.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalComboEditDisplayInstance.Size = New System.Drawing.Size(753, 20)
        Me.PalComboEditDisplayInstance.TabIndex = 28
        '
        'PalComboEditCopulaTypeBivariate
        '
        Me.PalComboEditCopulaTypeBivariate.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboEditCopulaTypeBivariate.Location = New System.Drawing.Point(98, 133)
        Me.PalComboEditCopulaTypeBivariate.Name = "PalComboEditCopulaTypeBivariate"
        Me.PalComboEditCopulaTypeBivariate.Properties.AutoComplete = False
        Me.PalComboEditCopulaTypeBivariate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboEditCopulaTypeBivariate.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PalComboEditCopulaTypeBivariate.Size = New System.Drawing.Size(94, 20)
        Me.PalComboEditCopulaTypeBivariate.TabIndex = 17
        '
        'DXSpinEditStdParameter
        '
        Me.DXSpinEditStdParameter.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXSpinEditStdParameter.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.DXSpinEditStdParameter.Location = New System.Drawing.Point(288, 133)
        Me.DXSpinEditStdParameter.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.DXSpinEditStdParameter.Name = "DXSpinEditStdParameter"
        Me.DXSpinEditStdParameter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXSpinEditStdParameter.Size = New System.Drawing.Size(563, 20)
        Me.DXSpinEditStdParameter.TabIndex = 20
        '
        'DXPanelGraphsOrDistributions
        '
        Me.DXPanelGraphsOrDistributions.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.TLPanelTop.SetColumnSpan(Me.DXPanelGraphsOrDistributions, 5)
        Me.DXPanelGraphsOrDistributions.Controls.Add(Me.DXGridWeights)
        Me.DXPanelGraphsOrDistributions.Controls.Add(Me.GridInstances)
        Me.DXPanelGraphsOrDistributions.Controls.Add(Me.DXGridCoefficients)
        Me.DXPanelGraphsOrDistributions.Controls.Add(Me.TLPanelErrorText)
        Me.DXPanelGraphsOrDistributions.Controls.Add(Me.DXSpinEditCoefficientEditor)
        Me.DXPanelGraphsOrDistributions.Controls.Add(Me.PalImageGrid)
        Me.DXPanelGraphsOrDistributions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXPanelGraphsOrDistributions.Location = New System.Drawing.Point(0, 213)
        Me.DXPanelGraphsOrDistributions.Margin = New System.Windows.Forms.Padding(0)
        Me.DXPanelGraphsOrDistributions.Name = "DXPanelGraphsOrDistributions"
        Me.DXPanelGraphsOrDistributions.Size = New System.Drawing.Size(951, 338)
        Me.DXPanelGraphsOrDistributions.TabIndex = 30
        '
        'DXGridWeights
        '
        Me.DXGridWeights.Location = New System.Drawing.Point(188, 42)
        Me.DXGridWeights.MainView = Me.DXGridViewWeights
        Me.DXGridWeights.Name = "DXGridWeights"
        Me.DXGridWeights.Size = New System.Drawing.Size(162, 195)
        Me.DXGridWeights.TabIndex = 39
        Me.DXGridWeights.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewWeights})
        '
        'DXGridViewWeights
        '
        Me.DXGridViewWeights.GridControl = Me.DXGridWeights
        Me.DXGridViewWeights.Name = "DXGridViewWeights"
        '
        'GridInstances
        '
        Me.GridInstances.AllowUserToAddRows = False
        Me.GridInstances.AllowUserToDeleteRows = False
        Me.GridInstances.AllowUserToResizeRows = False
        Me.GridInstances.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridInstances.Location = New System.Drawing.Point(516, 98)
        Me.GridInstances.Margin = New System.Windows.Forms.Padding(0, 3, 3, 0)
        Me.GridInstances.Name = "GridInstances"
        Me.GridInstances.Size = New System.Drawing.Size(99, 143)
        Me.GridInstances.TabIndex = 45
        '
        'DXGridCoefficients
        '
        Me.DXGridCoefficients.Location = New System.Drawing.Point(7, 42)
        Me.DXGridCoefficients.MainView = Me.DXGridViewCoefficients
        Me.DXGridCoefficients.Name = "DXGridCoefficients"
        Me.DXGridCoefficients.Size = New System.Drawing.Size(169, 195)
        Me.DXGridCoefficients.TabIndex = 33
        Me.DXGridCoefficients.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewCoefficients})
        Me.DXBehaviorManagerCoefficients.SetBehaviors(Me.DXGridViewCoefficients, New DevExpress.Utils.Behaviors.Behavior() {DevExpress.Utils.DragDrop.DragDropBehavior.Create(GetType(DevExpress.XtraGrid.Extensions.ColumnViewDragDropSource), True, True, True, True, Me.DXDragDropEventsCoefficients)})
        '
        'DXGridViewCoefficients
        '
        Me.DXGridViewCoefficients.GridControl = Me.DXGridCoefficients
        Me.DXGridViewCoefficients.Name = "DXGridViewCoefficients"
        '
        'TLPanelErrorText
        '
        Me.TLPanelErrorText.ColumnCount = 3
        Me.TLPanelErrorText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TLPanelErrorText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 80.0!))
        Me.TLPanelErrorText.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TLPanelErrorText.Controls.Add(Me.PalTLPLabelError, 1, 1)
        Me.TLPanelErrorText.Location = New System.Drawing.Point(635, 98)
        Me.TLPanelErrorText.Name = "TLPanelErrorText"
        Me.TLPanelErrorText.RowCount = 3
        Me.TLPanelErrorText.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TLPanelErrorText.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TLPanelErrorText.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TLPanelErrorText.Size = New System.Drawing.Size(134, 143)
        Me.TLPanelErrorText.TabIndex = 48
        '
        'PalTLPLabelError
        '
        Me.PalTLPLabelError.Appearance.BackColor = System.Drawing.Color.LightYellow
        Me.PalTLPLabelError.Appearance.Options.UseBackColor = True
        Me.PalTLPLabelError.Appearance.Options.UseTextOptions = True
        Me.PalTLPLabelError.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PalTLPLabelError.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PalTLPLabelError.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalTLPLabelError.Location = New System.Drawing.Point(16, 27)
        Me.PalTLPLabelError.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelError.Name = "PalTLPLabelError"
        Me.PalTLPLabelError.Size = New System.Drawing.Size(101, 26)
        Me.PalTLPLabelError.TabIndex = 49
        Me.PalTLPLabelError.Text = "Error Text"
        '
        'DXSpinEditCoefficientEditor
        '
        Me.DXSpinEditCoefficientEditor.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.DXSpinEditCoefficientEditor.Location = New System.Drawing.Point(7, 5)
        Me.DXSpinEditCoefficientEditor.Name = "DXSpinEditCoefficientEditor"
        Me.DXSpinEditCoefficientEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DXSpinEditCoefficientEditor.Size = New System.Drawing.Size(84, 20)
        Me.DXSpinEditCoefficientEditor.TabIndex = 31
        '
        'PalImageGrid
        '
        Me.PalImageGrid.AutoResizeEnabled = True
        Me.PalImageGrid.ImageDragAndDropEnabled = False
        Me.PalImageGrid.Location = New System.Drawing.Point(382, 98)
        Me.PalImageGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.PalImageGrid.Name = "PalImageGrid"
        Me.PalImageGrid.Size = New System.Drawing.Size(117, 191)
        Me.PalImageGrid.TabIndex = 50
        '
        'PalTLPLabelDescription
        '
        Me.PalTLPLabelDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelDescription.Location = New System.Drawing.Point(3, 32)
        Me.PalTLPLabelDescription.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelDescription.Name = "PalTLPLabelDescription"
        Me.PalTLPLabelDescription.Size = New System.Drawing.Size(53, 13)
        Me.PalTLPLabelDescription.TabIndex = 7
        Me.PalTLPLabelDescription.Text = "Description"
        '
        'PalTextEditDescription
        '
        Me.TLPanelTop.SetColumnSpan(Me.PalTextEditDescription, 3)
        Me.PalTextEditDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTextEditDescription.Location = New System.Drawing.Point(98, 29)
        Me.PalTextEditDescription.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.PalTextEditDescription.Name = "PalTextEditDescription"
        Me.PalTextEditDescription.Size = New System.Drawing.Size(753, 20)
        Me.PalTextEditDescription.TabIndex = 8
        '
        'PalTLPLabelLocationOfWeights
        '
        Me.PalTLPLabelLocationOfWeights.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PalTLPLabelLocationOfWeights.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPLabelLocationOfWeights.Location = New System.Drawing.Point(23, 110)
        Me.PalTLPLabelLocationOfWeights.Margin = New System.Windows.Forms.Padding(23, 6, 3, 3)
        Me.PalTLPLabelLocationOfWeights.Name = "PalTLPLabelLocationOfWeights"
        Me.PalTLPLabelLocationOfWeights.Size = New System.Drawing.Size(40, 13)
        Me.PalTLPLabelLocationOfWeights.TabIndex = 13
        Me.PalTLPLabelLocationOfWeights.Text = "Location"
        '
        'ExcelTextEditLocationOfWeights
        '
        Me.ExcelTextEditLocationOfWeights.ButtonToolTip = ""
        Me.TLPanelTop.SetColumnSpan(Me.ExcelTextEditLocationOfWeights, 3)
        Me.ExcelTextEditLocationOfWeights.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExcelTextEditLocationOfWeights.Location = New System.Drawing.Point(98, 107)
        Me.ExcelTextEditLocationOfWeights.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.ExcelTextEditLocationOfWeights.MinimumSize = New System.Drawing.Size(100, 20)
        Me.ExcelTextEditLocationOfWeights.Name = "ExcelTextEditLocationOfWeights"
        Me.ExcelTextEditLocationOfWeights.Size = New System.Drawing.Size(753, 20)
        Me.ExcelTextEditLocationOfWeights.TabIndex = 14
        Me.ExcelTextEditLocationOfWeights.TextEditingAllowed = False
        Me.ExcelTextEditLocationOfWeights.TextEditToolTip = ""
        '
        'PalTLPCheckFormatCorrelationMatrix
        '
        Me.PalTLPCheckFormatCorrelationMatrix.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckFormatCorrelationMatrix.Location = New System.Drawing.Point(854, 108)
        Me.PalTLPCheckFormatCorrelationMatrix.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckFormatCorrelationMatrix.Name = "PalTLPCheckFormatCorrelationMatrix"
        Me.PalTLPCheckFormatCorrelationMatrix.Properties.Caption = "Add Row/Column Headers and Format"
        Me.PalTLPCheckFormatCorrelationMatrix.Size = New System.Drawing.Size(94, 19)
        Me.PalTLPCheckFormatCorrelationMatrix.TabIndex = 15
        '
        'PalTLPCheckSaveAdjustmentWeights
        '
        Me.TLPanelTop.SetColumnSpan(Me.PalTLPCheckSaveAdjustmentWeights, 4)
        Me.PalTLPCheckSaveAdjustmentWeights.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalTLPCheckSaveAdjustmentWeights.Location = New System.Drawing.Point(3, 82)
        Me.PalTLPCheckSaveAdjustmentWeights.Margin = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.PalTLPCheckSaveAdjustmentWeights.Name = "PalTLPCheckSaveAdjustmentWeights"
        Me.PalTLPCheckSaveAdjustmentWeights.Properties.Caption = "Save Adjustment Weights"
        Me.PalTLPCheckSaveAdjustmentWeights.Size = New System.Drawing.Size(845, 19)
        Me.PalTLPCheckSaveAdjustmentWeights.TabIndex = 12
        '
        'DXDropDownButtonTools
        '
        Me.DXDropDownButtonTools.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonTools.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownButtonTools.Location = New System.Drawing.Point(56, 0)
        Me.DXDropDownButtonTools.Name = "DXDropDownButtonTools"
        Me.DXDropDownButtonTools.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonTools.TabIndex = 56
        '
        'DXPanelSeparator3
        '
        Me.DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator3.Location = New System.Drawing.Point(52, 0)
        Me.DXPanelSeparator3.Name = "DXPanelSeparator3"
        Me.DXPanelSeparator3.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator3.TabIndex = 55
        '
        'DXCheckButtonInstanceView
        '
        Me.DXCheckButtonInstanceView.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonInstanceView.GroupIndex = 0
        Me.DXCheckButtonInstanceView.Location = New System.Drawing.Point(180, 0)
        Me.DXCheckButtonInstanceView.Name = "DXCheckButtonInstanceView"
        Me.DXCheckButtonInstanceView.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonInstanceView.TabIndex = 64
        Me.DXCheckButtonInstanceView.TabStop = False
        '
        'DXPanelSeparatorWeights
        '
        Me.DXPanelSeparatorWeights.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparatorWeights.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparatorWeights.Location = New System.Drawing.Point(120, 0)
        Me.DXPanelSeparatorWeights.Name = "DXPanelSeparatorWeights"
        Me.DXPanelSeparatorWeights.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparatorWeights.TabIndex = 59
        '
        'DXCheckButtonGraphView
        '
        Me.DXCheckButtonGraphView.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonGraphView.GroupIndex = 0
        Me.DXCheckButtonGraphView.Location = New System.Drawing.Point(152, 0)
        Me.DXCheckButtonGraphView.Name = "DXCheckButtonGraphView"
        Me.DXCheckButtonGraphView.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonGraphView.TabIndex = 62
        Me.DXCheckButtonGraphView.TabStop = False
        '
        'PanelControl2
        '
        Me.PanelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl2.Location = New System.Drawing.Point(80, 0)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(16, 24)
        Me.PanelControl2.TabIndex = 57
        '
        'DXCheckButtonCoefficientView
        '
        Me.DXCheckButtonCoefficientView.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonCoefficientView.GroupIndex = 0
        Me.DXCheckButtonCoefficientView.ImageOptions.Image = My.Resources.Resources.gridverticallines_16x16
        Me.DXCheckButtonCoefficientView.Location = New System.Drawing.Point(96, 0)
        Me.DXCheckButtonCoefficientView.Name = "DXCheckButtonCoefficientView"
        Me.DXCheckButtonCoefficientView.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonCoefficientView.TabIndex = 58
        Me.DXCheckButtonCoefficientView.TabStop = False
        '
        'DXPanelSeparator5
        '
        Me.DXPanelSeparator5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator5.Location = New System.Drawing.Point(148, 0)
        Me.DXPanelSeparator5.Name = "DXPanelSeparator5"
        Me.DXPanelSeparator5.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator5.TabIndex = 61
        '
        'DXCheckButtonWeightsView
        '
        Me.DXCheckButtonWeightsView.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXCheckButtonWeightsView.GroupIndex = 0
        Me.DXCheckButtonWeightsView.ImageOptions.Image = My.Resources.Resources.customizegrid_16x16
        Me.DXCheckButtonWeightsView.Location = New System.Drawing.Point(124, 0)
        Me.DXCheckButtonWeightsView.Name = "DXCheckButtonWeightsView"
        Me.DXCheckButtonWeightsView.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonWeightsView.TabIndex = 60
        Me.DXCheckButtonWeightsView.TabStop = False
        '
        'DXPanelSeparator6
        '
        Me.DXPanelSeparator6.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator6.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXPanelSeparator6.Location = New System.Drawing.Point(176, 0)
        Me.DXPanelSeparator6.Name = "DXPanelSeparator6"
        Me.DXPanelSeparator6.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator6.TabIndex = 63
        '
        'DXDropDownButtonEdit
        '
        Me.DXDropDownButtonEdit.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonEdit.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownButtonEdit.Location = New System.Drawing.Point(28, 0)
        Me.DXDropDownButtonEdit.Name = "DXDropDownButtonEdit"
        Me.DXDropDownButtonEdit.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonEdit.TabIndex = 54
        '
        'PanelControl1
        '
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl1.Location = New System.Drawing.Point(24, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl1.TabIndex = 53
        '
        'DefineCopulaDialog
        '
        Me.AcceptButton = Nothing
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(961, 590)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = True
        Me.MinimumSize = New System.Drawing.Size(215, 298)
        Me.Name = "DefineCopulaDialog"
        Me.Text = "@Risk - Define Copula"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelBottom.ResumeLayout(False)
        Me.DXPanelBottom.PerformLayout()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        Me.DXPanelMain.PerformLayout()
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.TLPanelTop.ResumeLayout(False)
        Me.TLPanelTop.PerformLayout()
        CType(Me.PalTLPCheckEditAllowInterpolation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboEditCopulaTypeMultivariate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboEditDisplayInstance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboEditCopulaTypeBivariate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXSpinEditStdParameter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelGraphsOrDistributions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelGraphsOrDistributions.ResumeLayout(False)
        CType(Me.DXGridWeights, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewWeights, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridInstances, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridCoefficients, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewCoefficients, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TLPanelErrorText.ResumeLayout(False)
        Me.TLPanelErrorText.PerformLayout()
        CType(Me.DXSpinEditCoefficientEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTextEditDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckFormatCorrelationMatrix.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalTLPCheckSaveAdjustmentWeights.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparatorWeights, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXBehaviorManagerCoefficients, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
