<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProgressWindow
    Inherits Galvator.DT.CoreUI.GalvatorForm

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProgressWindow))
        Dim GridFormatRule1 As DevExpress.XtraGrid.GridFormatRule = New DevExpress.XtraGrid.GridFormatRule()
        Dim FormatConditionRuleIconSet1 As DevExpress.XtraEditors.FormatConditionRuleIconSet = New DevExpress.XtraEditors.FormatConditionRuleIconSet()
        Dim FormatConditionIconSet1 As DevExpress.XtraEditors.FormatConditionIconSet = New DevExpress.XtraEditors.FormatConditionIconSet()
        Dim FormatConditionIconSetIcon1 As DevExpress.XtraEditors.FormatConditionIconSetIcon = New DevExpress.XtraEditors.FormatConditionIconSetIcon()
        Dim FormatConditionIconSetIcon2 As DevExpress.XtraEditors.FormatConditionIconSetIcon = New DevExpress.XtraEditors.FormatConditionIconSetIcon()
        Dim FormatConditionIconSetIcon3 As DevExpress.XtraEditors.FormatConditionIconSetIcon = New DevExpress.XtraEditors.FormatConditionIconSetIcon()
        Me.GridColumnStatusColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnProcessName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.DXCheckButtonStopSimulation = New DevExpress.XtraEditors.CheckButton()
        Me.DXCheckButtonPauseSimulation = New DevExpress.XtraEditors.CheckButton()
        Me.DXCheckButtonStartSimulation = New DevExpress.XtraEditors.CheckButton()
        Me.DXDropDownButtonSettings = New DevExpress.XtraEditors.DropDownButton()
        Me.DXPanelSimple = New DevExpress.XtraEditors.PanelControl()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DXTextItersPerSec = New DevExpress.XtraEditors.TextEdit()
        Me.DXTextRuntime = New DevExpress.XtraEditors.TextEdit()
        Me.PalLabelItersPerSecond = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTextSimulations = New DevExpress.XtraEditors.TextEdit()
        Me.PalLabelSimulations = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalLabelIterations = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTextIterations = New DevExpress.XtraEditors.TextEdit()
        Me.PalLabelRuntime = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXProgress = New DevExpress.XtraEditors.ProgressBarControl()
        Me.DXPanelCPUMonitor = New DevExpress.XtraEditors.PanelControl()
        Me.DXGridCPUMonitor = New DevExpress.XtraGrid.GridControl()
        Me.DXGridViewCPUMonitor = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumnStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnIterationsCompleted = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DXMemoDebuggingInfo = New DevExpress.XtraEditors.MemoEdit()
        Me.DXPictureMultipleCPUMessage = New DevExpress.XtraEditors.PictureEdit()
        Me.BehaviorManager1 = New DevExpress.Utils.Behaviors.BehaviorManager(Me.components)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        CType(Me.DXPanelSimple, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelSimple.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DXTextItersPerSec.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextRuntime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextSimulations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextIterations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXProgress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelCPUMonitor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelCPUMonitor.SuspendLayout()
        CType(Me.DXGridCPUMonitor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXGridViewCPUMonitor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXMemoDebuggingInfo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPictureMultipleCPUMessage.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Controls.Add(Me.DXPictureMultipleCPUMessage)
        Me.DXPanelRoot.Controls.Add(Me.DXPanelCPUMonitor)
        Me.DXPanelRoot.Controls.Add(Me.DXPanelSimple)
        Me.DXPanelRoot.Controls.Add(Me.DXCheckButtonStartSimulation)
        Me.DXPanelRoot.Controls.Add(Me.DXCheckButtonPauseSimulation)
        Me.DXPanelRoot.Controls.Add(Me.DXCheckButtonStopSimulation)
        Me.DXPanelRoot.Controls.Add(Me.LabelControl2)
        Me.DXPanelRoot.Controls.Add(Me.DXDropDownButtonSettings)
        Me.DXPanelRoot.Location = New System.Drawing.Point(5, 5)
        Me.DXPanelRoot.Size = New System.Drawing.Size(533, 173)
        Me.DXPanelRoot.TabIndex = 1
        '
        'GridColumnStatusColor
        '
        Me.GridColumnStatusColor.Caption = " "
        Me.GridColumnStatusColor.FieldName = "StatusColor"
        Me.GridColumnStatusColor.Name = "GridColumnStatusColor"
        Me.GridColumnStatusColor.OptionsColumn.AllowSize = False
        Me.GridColumnStatusColor.Width = 27
        '
        'GridColumnProcessName
        '
        Me.GridColumnProcessName.Caption = "GridColumn1"
        Me.GridColumnProcessName.FieldName = "ProcessName"
        Me.GridColumnProcessName.Name = "GridColumnProcessName"
        Me.GridColumnProcessName.OptionsColumn.AllowSize = False
        Me.GridColumnProcessName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnProcessName.UnboundType = DevExpress.Data.UnboundColumnType.[String]
        Me.GridColumnProcessName.Visible = True
        Me.GridColumnProcessName.VisibleIndex = 0
        Me.GridColumnProcessName.Width = 176
        '
        'UpdateTimer
        '
        Me.UpdateTimer.Enabled = True
        Me.UpdateTimer.Interval = 500
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Options.UseTextOptions = True
        Me.LabelControl2.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LabelControl2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl2.Location = New System.Drawing.Point(9, 118)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(172, 23)
        Me.LabelControl2.TabIndex = 29
        '
        'DXCheckButtonStopSimulation
        '
        Me.DXCheckButtonStopSimulation.ImageOptions.Image = CType(resources.GetObject("DXCheckButtonStopSimulation.ImageOptions.Image"), System.Drawing.Image)
        Me.DXCheckButtonStopSimulation.Location = New System.Drawing.Point(129, 148)
        Me.DXCheckButtonStopSimulation.Name = "DXCheckButtonStopSimulation"
        Me.DXCheckButtonStopSimulation.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonStopSimulation.TabIndex = 35
        '
        'DXCheckButtonPauseSimulation
        '
        Me.DXCheckButtonPauseSimulation.ImageOptions.Image = CType(resources.GetObject("DXCheckButtonPauseSimulation.ImageOptions.Image"), System.Drawing.Image)
        Me.DXCheckButtonPauseSimulation.Location = New System.Drawing.Point(101, 148)
        Me.DXCheckButtonPauseSimulation.Name = "DXCheckButtonPauseSimulation"
        Me.DXCheckButtonPauseSimulation.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonPauseSimulation.TabIndex = 34
        '
        'DXCheckButtonStartSimulation
        '
        Me.DXCheckButtonStartSimulation.ImageOptions.Image = CType(resources.GetObject("DXCheckButtonStartSimulation.ImageOptions.Image"), System.Drawing.Image)
        Me.DXCheckButtonStartSimulation.Location = New System.Drawing.Point(73, 148)
        Me.DXCheckButtonStartSimulation.Name = "DXCheckButtonStartSimulation"
        Me.DXCheckButtonStartSimulation.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonStartSimulation.TabIndex = 33
        '
        'DXDropDownButtonSettings
        '
        Me.DXDropDownButtonSettings.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.DXDropDownButtonSettings.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonSettings.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonSettings.Location = New System.Drawing.Point(176, 148)
        Me.DXDropDownButtonSettings.Name = "DXDropDownButtonSettings"
        Me.DXDropDownButtonSettings.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonSettings.TabIndex = 36
        Me.DXDropDownButtonSettings.Text = "Simulation"
        '
        'DXPanelSimple
        '
        Me.DXPanelSimple.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSimple.Controls.Add(Me.TableLayoutPanel1)
        Me.DXPanelSimple.Location = New System.Drawing.Point(0, 0)
        Me.DXPanelSimple.Name = "DXPanelSimple"
        Me.DXPanelSimple.Size = New System.Drawing.Size(202, 148)
        Me.DXPanelSimple.TabIndex = 2
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.08772!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 64.91228!))
        Me.TableLayoutPanel1.Controls.Add(Me.DXTextItersPerSec, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DXTextRuntime, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.PalLabelItersPerSecond, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.DXTextSimulations, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalLabelSimulations, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PalLabelIterations, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.DXTextIterations, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PalLabelRuntime, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.DXProgress, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(202, 143)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'DXTextItersPerSec
        '
        Me.DXTextItersPerSec.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextItersPerSec.Location = New System.Drawing.Point(73, 120)
        Me.DXTextItersPerSec.Name = "DXTextItersPerSec"
        Me.DXTextItersPerSec.Properties.AllowFocused = False
        Me.DXTextItersPerSec.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXTextItersPerSec.Properties.Appearance.Options.UseFont = True
        Me.DXTextItersPerSec.Properties.ReadOnly = True
        Me.DXTextItersPerSec.Size = New System.Drawing.Size(126, 20)
        Me.DXTextItersPerSec.TabIndex = 15
        '
        'DXTextRuntime
        '
        Me.DXTextRuntime.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextRuntime.Location = New System.Drawing.Point(73, 94)
        Me.DXTextRuntime.Name = "DXTextRuntime"
        Me.DXTextRuntime.Properties.AllowFocused = False
        Me.DXTextRuntime.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXTextRuntime.Properties.Appearance.Options.UseFont = True
        Me.DXTextRuntime.Properties.ReadOnly = True
        Me.DXTextRuntime.Size = New System.Drawing.Size(126, 20)
        Me.DXTextRuntime.TabIndex = 12
        '
        'PalLabelItersPerSecond
        '
        Me.PalLabelItersPerSecond.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PalLabelItersPerSecond.Appearance.Options.UseFont = True
        Me.PalLabelItersPerSecond.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelItersPerSecond.Location = New System.Drawing.Point(3, 123)
        Me.PalLabelItersPerSecond.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelItersPerSecond.Name = "PalLabelItersPerSecond"
        Me.PalLabelItersPerSecond.Size = New System.Drawing.Size(50, 13)
        Me.PalLabelItersPerSecond.TabIndex = 14
        Me.PalLabelItersPerSecond.Text = "Iters / Sec"
        '
        'DXTextSimulations
        '
        Me.DXTextSimulations.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextSimulations.Location = New System.Drawing.Point(73, 68)
        Me.DXTextSimulations.Name = "DXTextSimulations"
        Me.DXTextSimulations.Properties.AllowFocused = False
        Me.DXTextSimulations.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXTextSimulations.Properties.Appearance.Options.UseFont = True
        Me.DXTextSimulations.Properties.ReadOnly = True
        Me.DXTextSimulations.Size = New System.Drawing.Size(126, 20)
        Me.DXTextSimulations.TabIndex = 9
        '
        'PalLabelSimulations
        '
        Me.PalLabelSimulations.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PalLabelSimulations.Appearance.Options.UseFont = True
        Me.PalLabelSimulations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelSimulations.Location = New System.Drawing.Point(3, 71)
        Me.PalLabelSimulations.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelSimulations.Name = "PalLabelSimulations"
        Me.PalLabelSimulations.Size = New System.Drawing.Size(53, 13)
        Me.PalLabelSimulations.TabIndex = 8
        Me.PalLabelSimulations.Text = "Simulations"
        '
        'PalLabelIterations
        '
        Me.PalLabelIterations.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PalLabelIterations.Appearance.Options.UseFont = True
        Me.PalLabelIterations.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelIterations.Location = New System.Drawing.Point(3, 45)
        Me.PalLabelIterations.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelIterations.Name = "PalLabelIterations"
        Me.PalLabelIterations.Size = New System.Drawing.Size(47, 13)
        Me.PalLabelIterations.TabIndex = 5
        Me.PalLabelIterations.Text = "Iterations"
        '
        'DXTextIterations
        '
        Me.DXTextIterations.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextIterations.Location = New System.Drawing.Point(73, 42)
        Me.DXTextIterations.Name = "DXTextIterations"
        Me.DXTextIterations.Properties.AllowFocused = False
        Me.DXTextIterations.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXTextIterations.Properties.Appearance.Options.UseFont = True
        Me.DXTextIterations.Properties.ReadOnly = True
        Me.DXTextIterations.Size = New System.Drawing.Size(126, 20)
        Me.DXTextIterations.TabIndex = 6
        '
        'PalLabelRuntime
        '
        Me.PalLabelRuntime.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PalLabelRuntime.Appearance.Options.UseFont = True
        Me.PalLabelRuntime.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalLabelRuntime.Location = New System.Drawing.Point(3, 97)
        Me.PalLabelRuntime.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalLabelRuntime.Name = "PalLabelRuntime"
        Me.PalLabelRuntime.Size = New System.Drawing.Size(39, 13)
        Me.PalLabelRuntime.TabIndex = 11
        Me.PalLabelRuntime.Text = "Runtime"
        '
        'DXProgress
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.DXProgress, 2)
        Me.DXProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXProgress.Location = New System.Drawing.Point(3, 3)
        Me.DXProgress.Margin = New System.Windows.Forms.Padding(3, 3, 2, 3)
        Me.DXProgress.Name = "DXProgress"
        Me.DXProgress.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXProgress.Properties.EndColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DXProgress.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.DXProgress.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.DXProgress.Properties.PercentView = False
        Me.DXProgress.Properties.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Solid
        Me.DXProgress.Properties.ShowTitle = True
        Me.DXProgress.Properties.StartColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DXProgress.Size = New System.Drawing.Size(197, 33)
        Me.DXProgress.TabIndex = 4
        '
        'DXPanelCPUMonitor
        '
        Me.DXPanelCPUMonitor.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelCPUMonitor.Controls.Add(Me.DXGridCPUMonitor)
        Me.DXPanelCPUMonitor.Controls.Add(Me.DXMemoDebuggingInfo)
        Me.DXPanelCPUMonitor.Location = New System.Drawing.Point(208, 0)
        Me.DXPanelCPUMonitor.Name = "DXPanelCPUMonitor"
        Me.DXPanelCPUMonitor.Size = New System.Drawing.Size(318, 172)
        Me.DXPanelCPUMonitor.TabIndex = 17
        '
        'DXGridCPUMonitor
        '
        Me.DXGridCPUMonitor.Location = New System.Drawing.Point(0, 3)
        Me.DXGridCPUMonitor.MainView = Me.DXGridViewCPUMonitor
        Me.DXGridCPUMonitor.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGridCPUMonitor.Name = "DXGridCPUMonitor"
        Me.DXGridCPUMonitor.Size = New System.Drawing.Size(316, 169)
        Me.DXGridCPUMonitor.TabIndex = 18
        Me.DXGridCPUMonitor.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DXGridViewCPUMonitor})
        '
        'DXGridViewCPUMonitor
        '
        Me.DXGridViewCPUMonitor.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumnStatusColor, Me.GridColumnProcessName, Me.GridColumnStatus, Me.GridColumnIterationsCompleted})
        GridFormatRule1.Column = Me.GridColumnStatusColor
        GridFormatRule1.ColumnApplyTo = Me.GridColumnProcessName
        GridFormatRule1.Name = "Format0"
        FormatConditionIconSet1.CategoryName = "Shapes"
        FormatConditionIconSetIcon1.PredefinedName = "TrafficLights3_1.png"
        FormatConditionIconSetIcon1.Value = New Decimal(New Integer() {3, 0, 0, 0})
        FormatConditionIconSetIcon1.ValueComparison = DevExpress.XtraEditors.FormatConditionComparisonType.GreaterOrEqual
        FormatConditionIconSetIcon2.PredefinedName = "TrafficLights3_2.png"
        FormatConditionIconSetIcon2.Value = New Decimal(New Integer() {2, 0, 0, 0})
        FormatConditionIconSetIcon2.ValueComparison = DevExpress.XtraEditors.FormatConditionComparisonType.GreaterOrEqual
        FormatConditionIconSetIcon3.PredefinedName = "TrafficLights3_3.png"
        FormatConditionIconSetIcon3.Value = New Decimal(New Integer() {1, 0, 0, 0})
        FormatConditionIconSetIcon3.ValueComparison = DevExpress.XtraEditors.FormatConditionComparisonType.GreaterOrEqual
        FormatConditionIconSet1.Icons.Add(FormatConditionIconSetIcon1)
        FormatConditionIconSet1.Icons.Add(FormatConditionIconSetIcon2)
        FormatConditionIconSet1.Icons.Add(FormatConditionIconSetIcon3)
        FormatConditionIconSet1.Name = "TrafficLights3Rimmed"
        FormatConditionIconSet1.ValueType = DevExpress.XtraEditors.FormatConditionValueType.Number
        FormatConditionRuleIconSet1.IconSet = FormatConditionIconSet1
        GridFormatRule1.Rule = FormatConditionRuleIconSet1
        Me.DXGridViewCPUMonitor.FormatRules.Add(GridFormatRule1)
        Me.DXGridViewCPUMonitor.GridControl = Me.DXGridCPUMonitor
        Me.DXGridViewCPUMonitor.Name = "DXGridViewCPUMonitor"
        Me.DXGridViewCPUMonitor.OptionsBehavior.Editable = False
        Me.DXGridViewCPUMonitor.OptionsCustomization.AllowFilter = False
        Me.DXGridViewCPUMonitor.OptionsCustomization.AllowGroup = False
        Me.DXGridViewCPUMonitor.OptionsCustomization.AllowSort = False
        Me.DXGridViewCPUMonitor.OptionsMenu.EnableColumnMenu = False
        Me.DXGridViewCPUMonitor.OptionsView.ShowGroupPanel = False
        Me.DXGridViewCPUMonitor.OptionsView.ShowIndicator = False
        '
        'GridColumnStatus
        '
        Me.GridColumnStatus.Caption = "GridColumn2"
        Me.GridColumnStatus.FieldName = "Status"
        Me.GridColumnStatus.Name = "GridColumnStatus"
        Me.GridColumnStatus.OptionsColumn.AllowSize = False
        Me.GridColumnStatus.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumnStatus.Visible = True
        Me.GridColumnStatus.VisibleIndex = 1
        Me.GridColumnStatus.Width = 390
        '
        'GridColumnIterationsCompleted
        '
        Me.GridColumnIterationsCompleted.Caption = "GridColumn3"
        Me.GridColumnIterationsCompleted.FieldName = "IterationsCompleted"
        Me.GridColumnIterationsCompleted.Name = "GridColumnIterationsCompleted"
        Me.GridColumnIterationsCompleted.OptionsColumn.AllowSize = False
        Me.GridColumnIterationsCompleted.Visible = True
        Me.GridColumnIterationsCompleted.VisibleIndex = 2
        Me.GridColumnIterationsCompleted.Width = 142
        '
        'DXMemoDebuggingInfo
        '
        Me.DXMemoDebuggingInfo.Location = New System.Drawing.Point(71, 8)
        Me.DXMemoDebuggingInfo.Name = "DXMemoDebuggingInfo"
        Me.DXMemoDebuggingInfo.Size = New System.Drawing.Size(313, 140)
        Me.DXMemoDebuggingInfo.TabIndex = 24
        '
        'DXPictureMultipleCPUMessage
        '
        Me.DXPictureMultipleCPUMessage.Location = New System.Drawing.Point(3, 148)
        Me.DXPictureMultipleCPUMessage.Name = "DXPictureMultipleCPUMessage"
        Me.DXPictureMultipleCPUMessage.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.DXPictureMultipleCPUMessage.Properties.Appearance.Options.UseBackColor = True
        Me.DXPictureMultipleCPUMessage.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPictureMultipleCPUMessage.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.DXPictureMultipleCPUMessage.Properties.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.DXPictureMultipleCPUMessage.Size = New System.Drawing.Size(24, 24)
        Me.DXPictureMultipleCPUMessage.TabIndex = 30
        Me.DXPictureMultipleCPUMessage.ToolTip = "You may be able to make this simulation run faster by enabling @RISK's Multiple CP" &
    "U feature."
        Me.DXPictureMultipleCPUMessage.Visible = False
        '
        'ProgressWindow
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(543, 183)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProgressWindow"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form1"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXPanelSimple, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelSimple.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.DXTextItersPerSec.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextRuntime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextSimulations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextIterations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXProgress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelCPUMonitor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelCPUMonitor.ResumeLayout(False)
        CType(Me.DXGridCPUMonitor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGridViewCPUMonitor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXMemoDebuggingInfo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPictureMultipleCPUMessage.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents UpdateTimer As System.Windows.Forms.Timer
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Private WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXCheckButtonStopSimulation As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXCheckButtonPauseSimulation As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXCheckButtonStartSimulation As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXPanelSimple As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DXTextItersPerSec As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DXTextRuntime As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalLabelItersPerSecond As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXTextSimulations As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalLabelSimulations As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalLabelIterations As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXTextIterations As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalLabelRuntime As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXProgress As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents DXPanelCPUMonitor As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXMemoDebuggingInfo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents DXPictureMultipleCPUMessage As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents BehaviorManager1 As DevExpress.Utils.Behaviors.BehaviorManager
    Friend WithEvents DXGridCPUMonitor As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewCPUMonitor As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumnStatusColor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnProcessName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumnIterationsCompleted As DevExpress.XtraGrid.Columns.GridColumn
End Class
