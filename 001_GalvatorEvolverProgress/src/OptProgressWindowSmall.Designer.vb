<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class OptProgressWindowSmall
    Inherits DT.CoreUI.GalvatorForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptProgressWindowSmall))
        Me.tlpProgressInformation = New System.Windows.Forms.TableLayoutPanel()
        Me.PalTLPLabelBest = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.PalTLPLabelOriginal = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXProgress = New DevExpress.XtraEditors.ProgressBarControl()
        Me.PalTLPLabelIteration = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTextTrial = New DevExpress.XtraEditors.TextEdit()
        Me.PalTLPLabelTrial = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTextRuntime = New DevExpress.XtraEditors.TextEdit()
        Me.PalTLPLabelRuntime = New Galvator.DT.CoreUI.PalTLPLabel()
        Me.DXTextOriginal = New DevExpress.XtraEditors.TextEdit()
        Me.DXTextBest = New DevExpress.XtraEditors.TextEdit()
        Me.panelBottom = New DevExpress.XtraEditors.PanelControl()
        Me.DXButtonShowWatcher = New DevExpress.XtraEditors.SimpleButton()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.DXDropDownButtonShowExcelRecalculations = New DevExpress.XtraEditors.DropDownButton()
        Me.DXCheckButtonStart = New DevExpress.XtraEditors.CheckButton()
        Me.DXPanelSeparator1 = New DevExpress.XtraEditors.PanelControl()
        Me.DXCheckButtonPause = New DevExpress.XtraEditors.CheckButton()
        Me.DXPanelSeparator2 = New DevExpress.XtraEditors.PanelControl()
        Me.DXCheckButtonStop = New DevExpress.XtraEditors.CheckButton()
        Me.InitializationTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DXPanelRoot.SuspendLayout()
        Me.tlpProgressInformation.SuspendLayout()
        CType(Me.DXProgress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextTrial.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextRuntime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextOriginal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXTextBest.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.panelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBottom.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DXPanelRoot
        '
        Me.DXPanelRoot.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DXPanelRoot.Controls.Add(Me.tlpProgressInformation)
        Me.DXPanelRoot.Dock = System.Windows.Forms.DockStyle.None
        Me.DXPanelRoot.Location = New System.Drawing.Point(5, 5)
        Me.DXPanelRoot.Size = New System.Drawing.Size(217, 145)
        Me.DXPanelRoot.TabIndex = 4
        '
        'tlpProgressInformation
        '
        Me.tlpProgressInformation.ColumnCount = 2
        Me.tlpProgressInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.tlpProgressInformation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.tlpProgressInformation.Controls.Add(Me.PalTLPLabelBest, 0, 5)
        Me.tlpProgressInformation.Controls.Add(Me.PalTLPLabelOriginal, 0, 4)
        Me.tlpProgressInformation.Controls.Add(Me.DXProgress, 0, 0)
        Me.tlpProgressInformation.Controls.Add(Me.PalTLPLabelIteration, 0, 1)
        Me.tlpProgressInformation.Controls.Add(Me.DXTextTrial, 1, 2)
        Me.tlpProgressInformation.Controls.Add(Me.PalTLPLabelTrial, 0, 2)
        Me.tlpProgressInformation.Controls.Add(Me.DXTextRuntime, 1, 3)
        Me.tlpProgressInformation.Controls.Add(Me.PalTLPLabelRuntime, 0, 3)
        Me.tlpProgressInformation.Controls.Add(Me.DXTextOriginal, 1, 4)
        Me.tlpProgressInformation.Controls.Add(Me.DXTextBest, 1, 5)
        Me.tlpProgressInformation.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpProgressInformation.Location = New System.Drawing.Point(0, 0)
        Me.tlpProgressInformation.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpProgressInformation.Name = "tlpProgressInformation"
        Me.tlpProgressInformation.RowCount = 6
        Me.tlpProgressInformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.tlpProgressInformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.tlpProgressInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProgressInformation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProgressInformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.tlpProgressInformation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.tlpProgressInformation.Size = New System.Drawing.Size(217, 145)
        Me.tlpProgressInformation.TabIndex = 5
        '
        'PalTLPLabelBest
        '
        Me.PalTLPLabelBest.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelBest.Location = New System.Drawing.Point(3, 123)
        Me.PalTLPLabelBest.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelBest.Name = "PalTLPLabelBest"
        Me.PalTLPLabelBest.Size = New System.Drawing.Size(21, 13)
        Me.PalTLPLabelBest.TabIndex = 17
        Me.PalTLPLabelBest.Text = "Best"
        '
        'PalTLPLabelOriginal
        '
        Me.PalTLPLabelOriginal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelOriginal.Location = New System.Drawing.Point(3, 97)
        Me.PalTLPLabelOriginal.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelOriginal.Name = "PalTLPLabelOriginal"
        Me.PalTLPLabelOriginal.Size = New System.Drawing.Size(36, 13)
        Me.PalTLPLabelOriginal.TabIndex = 14
        Me.PalTLPLabelOriginal.Text = "Original"
        '
        'DXProgress
        '
        Me.tlpProgressInformation.SetColumnSpan(Me.DXProgress, 2)
        Me.DXProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXProgress.Location = New System.Drawing.Point(3, 3)
        Me.DXProgress.Margin = New System.Windows.Forms.Padding(3, 3, 2, 3)
        Me.DXProgress.Name = "DXProgress"
        Me.DXProgress.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXProgress.Properties.EndColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DXProgress.Properties.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin
        Me.DXProgress.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.DXProgress.Properties.PercentView = False
        Me.DXProgress.Properties.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Solid
        Me.DXProgress.Properties.ShowTitle = True
        Me.DXProgress.Properties.StartColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DXProgress.Size = New System.Drawing.Size(212, 33)
        Me.DXProgress.TabIndex = 6
        '
        'PalTLPLabelIteration
        '
        Me.PalTLPLabelIteration.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelIteration.Location = New System.Drawing.Point(3, 45)
        Me.PalTLPLabelIteration.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelIteration.Name = "PalTLPLabelIteration"
        Me.PalTLPLabelIteration.Size = New System.Drawing.Size(0, 13)
        Me.PalTLPLabelIteration.TabIndex = 7
        '
        'DXTextTrial
        '
        Me.DXTextTrial.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextTrial.Location = New System.Drawing.Point(78, 42)
        Me.DXTextTrial.Name = "DXTextTrial"
        Me.DXTextTrial.Properties.AllowFocused = False
        Me.DXTextTrial.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXTextTrial.Properties.Appearance.Options.UseFont = True
        Me.DXTextTrial.Properties.ReadOnly = True
        Me.DXTextTrial.Size = New System.Drawing.Size(136, 20)
        Me.DXTextTrial.TabIndex = 9
        '
        'PalTLPLabelTrial
        '
        Me.PalTLPLabelTrial.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelTrial.Location = New System.Drawing.Point(3, 45)
        Me.PalTLPLabelTrial.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelTrial.Name = "PalTLPLabelTrial"
        Me.PalTLPLabelTrial.Size = New System.Drawing.Size(20, 13)
        Me.PalTLPLabelTrial.TabIndex = 8
        Me.PalTLPLabelTrial.Text = "Trial"
        '
        'DXTextRuntime
        '
        Me.DXTextRuntime.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextRuntime.Location = New System.Drawing.Point(78, 68)
        Me.DXTextRuntime.Name = "DXTextRuntime"
        Me.DXTextRuntime.Properties.AllowFocused = False
        Me.DXTextRuntime.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXTextRuntime.Properties.Appearance.Options.UseFont = True
        Me.DXTextRuntime.Properties.ReadOnly = True
        Me.DXTextRuntime.Size = New System.Drawing.Size(136, 20)
        Me.DXTextRuntime.TabIndex = 12
        '
        'PalTLPLabelRuntime
        '
        Me.PalTLPLabelRuntime.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.PalTLPLabelRuntime.Location = New System.Drawing.Point(3, 71)
        Me.PalTLPLabelRuntime.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.PalTLPLabelRuntime.Name = "PalTLPLabelRuntime"
        Me.PalTLPLabelRuntime.Size = New System.Drawing.Size(39, 13)
        Me.PalTLPLabelRuntime.TabIndex = 11
        Me.PalTLPLabelRuntime.Text = "Runtime"
        '
        'DXTextOriginal
        '
        Me.DXTextOriginal.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextOriginal.Location = New System.Drawing.Point(78, 94)
        Me.DXTextOriginal.Name = "DXTextOriginal"
        Me.DXTextOriginal.Properties.AllowFocused = False
        Me.DXTextOriginal.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXTextOriginal.Properties.Appearance.Options.UseFont = True
        Me.DXTextOriginal.Properties.ReadOnly = True
        Me.DXTextOriginal.Size = New System.Drawing.Size(136, 20)
        Me.DXTextOriginal.TabIndex = 15
        '
        'DXTextBest
        '
        Me.DXTextBest.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXTextBest.Location = New System.Drawing.Point(78, 120)
        Me.DXTextBest.Name = "DXTextBest"
        Me.DXTextBest.Properties.AllowFocused = False
        Me.DXTextBest.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DXTextBest.Properties.Appearance.Options.UseFont = True
        Me.DXTextBest.Properties.ReadOnly = True
        Me.DXTextBest.Size = New System.Drawing.Size(136, 20)
        Me.DXTextBest.TabIndex = 18
        '
        'panelBottom
        '
        Me.panelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelBottom.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.panelBottom.Controls.Add(Me.DXButtonShowWatcher)
        Me.panelBottom.Controls.Add(Me.PanelControl1)
        Me.panelBottom.Controls.Add(Me.DXDropDownButtonShowExcelRecalculations)
        Me.panelBottom.Controls.Add(Me.DXCheckButtonStart)
        Me.panelBottom.Controls.Add(Me.DXPanelSeparator1)
        Me.panelBottom.Controls.Add(Me.DXCheckButtonPause)
        Me.panelBottom.Controls.Add(Me.DXPanelSeparator2)
        Me.panelBottom.Controls.Add(Me.DXCheckButtonStop)
        Me.panelBottom.Location = New System.Drawing.Point(5, 150)
        Me.panelBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.panelBottom.Name = "panelBottom"
        Me.panelBottom.Size = New System.Drawing.Size(214, 24)
        Me.panelBottom.TabIndex = 20
        '
        'DXButtonShowWatcher
        '
        Me.DXButtonShowWatcher.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXButtonShowWatcher.ImageOptions.Image = CType(resources.GetObject("DXButtonShowWatcher.ImageOptions.Image"), System.Drawing.Image)
        Me.DXButtonShowWatcher.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXButtonShowWatcher.Location = New System.Drawing.Point(28, 0)
        Me.DXButtonShowWatcher.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DXButtonShowWatcher.Name = "DXButtonShowWatcher"
        Me.DXButtonShowWatcher.Size = New System.Drawing.Size(24, 24)
        Me.DXButtonShowWatcher.TabIndex = 25
        '
        'PanelControl1
        '
        Me.PanelControl1.AutoSize = True
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelControl1.Location = New System.Drawing.Point(24, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(4, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(4, 24)
        Me.PanelControl1.TabIndex = 22
        '
        'DXDropDownButtonShowExcelRecalculations
        '
        Me.DXDropDownButtonShowExcelRecalculations.Dock = System.Windows.Forms.DockStyle.Left
        Me.DXDropDownButtonShowExcelRecalculations.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.DXDropDownButtonShowExcelRecalculations.ImageOptions.Image = CType(resources.GetObject("DXDropDownButtonShowExcelRecalculations.ImageOptions.Image"), System.Drawing.Image)
        Me.DXDropDownButtonShowExcelRecalculations.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.DXDropDownButtonShowExcelRecalculations.Location = New System.Drawing.Point(0, 0)
        Me.DXDropDownButtonShowExcelRecalculations.Name = "DXDropDownButtonShowExcelRecalculations"
        Me.DXDropDownButtonShowExcelRecalculations.Size = New System.Drawing.Size(24, 24)
        Me.DXDropDownButtonShowExcelRecalculations.TabIndex = 21
        Me.DXDropDownButtonShowExcelRecalculations.Text = ControlChars.CrLf & " "
        '
        'DXCheckButtonStart
        '
        Me.DXCheckButtonStart.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXCheckButtonStart.ImageOptions.Image = CType(resources.GetObject("DXCheckButtonStart.ImageOptions.Image"), System.Drawing.Image)
        Me.DXCheckButtonStart.Location = New System.Drawing.Point(134, 0)
        Me.DXCheckButtonStart.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DXCheckButtonStart.Name = "DXCheckButtonStart"
        Me.DXCheckButtonStart.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonStart.TabIndex = 26
        '
        'DXPanelSeparator1
        '
        Me.DXPanelSeparator1.AutoSize = True
        Me.DXPanelSeparator1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator1.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparator1.Location = New System.Drawing.Point(158, 0)
        Me.DXPanelSeparator1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator1.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator1.Name = "DXPanelSeparator1"
        Me.DXPanelSeparator1.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator1.TabIndex = 23
        '
        'DXCheckButtonPause
        '
        Me.DXCheckButtonPause.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXCheckButtonPause.ImageOptions.Image = CType(resources.GetObject("DXCheckButtonPause.ImageOptions.Image"), System.Drawing.Image)
        Me.DXCheckButtonPause.Location = New System.Drawing.Point(162, 0)
        Me.DXCheckButtonPause.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DXCheckButtonPause.Name = "DXCheckButtonPause"
        Me.DXCheckButtonPause.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonPause.TabIndex = 27
        '
        'DXPanelSeparator2
        '
        Me.DXPanelSeparator2.AutoSize = True
        Me.DXPanelSeparator2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.DXPanelSeparator2.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXPanelSeparator2.Location = New System.Drawing.Point(186, 0)
        Me.DXPanelSeparator2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DXPanelSeparator2.MinimumSize = New System.Drawing.Size(4, 0)
        Me.DXPanelSeparator2.Name = "DXPanelSeparator2"
        Me.DXPanelSeparator2.Size = New System.Drawing.Size(4, 24)
        Me.DXPanelSeparator2.TabIndex = 24
        '
        'DXCheckButtonStop
        '
        Me.DXCheckButtonStop.Dock = System.Windows.Forms.DockStyle.Right
        Me.DXCheckButtonStop.ImageOptions.Image = CType(resources.GetObject("DXCheckButtonStop.ImageOptions.Image"), System.Drawing.Image)
        Me.DXCheckButtonStop.Location = New System.Drawing.Point(190, 0)
        Me.DXCheckButtonStop.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.DXCheckButtonStop.Name = "DXCheckButtonStop"
        Me.DXCheckButtonStop.Size = New System.Drawing.Size(24, 24)
        Me.DXCheckButtonStop.TabIndex = 28
        '
        'InitializationTimer
        '
        Me.InitializationTimer.Interval = 500
        '
        'OptProgressWindowSmall
        '
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(226, 179)
        Me.ControlBox = False
        Me.Controls.Add(Me.panelBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptProgressWindowSmall"
        Me.Text = "Evolver Progress"
        Me.Controls.SetChildIndex(Me.panelBottom, 0)
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        Me.tlpProgressInformation.ResumeLayout(False)
        Me.tlpProgressInformation.PerformLayout()
        CType(Me.DXProgress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextTrial.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextRuntime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextOriginal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXTextBest.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.panelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBottom.ResumeLayout(False)
        Me.panelBottom.PerformLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelSeparator2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlpProgressInformation As TableLayoutPanel
    Friend WithEvents panelBottom As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXProgress As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents PalTLPLabelIteration As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelBest As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelOriginal As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXTextTrial As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalTLPLabelTrial As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXTextRuntime As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalTLPLabelRuntime As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXTextOriginal As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DXTextBest As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DXCheckButtonStop As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXCheckButtonPause As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXCheckButtonStart As DevExpress.XtraEditors.CheckButton
    Private WithEvents DXPanelSeparator2 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXPanelSeparator1 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXButtonShowWatcher As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents InitializationTimer As Timer
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Private WithEvents DXDropDownButtonShowExcelRecalculations As DevExpress.XtraEditors.DropDownButton
End Class
