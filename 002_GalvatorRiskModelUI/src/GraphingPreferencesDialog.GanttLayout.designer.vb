Partial Public Class GraphingPreferencesDialog
    Inherits DT.CoreUI.GalvatorDialog  
    Implements Risk.MainUI.IGraphingPreferencesDialog
    
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Me.TLPanelLetterValueAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelLetterValueAutomaticColors.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelLetterValueAutomaticColors.Name = "TLPanelLetterValueAutomaticColors"
        Me.TLPanelLetterValueAutomaticColors.RowCount = 1
        Me.TLPanelLetterValueAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLetterValueAutomaticColors.Size = New System.Drawing.Size(744, 26)
        Me.TLPanelLetterValueAutomaticColors.TabIndex = 154
        '
        'DXLabelLetterValueBoxFillColor
        '
        Me.DXLabelLetterValueBoxFillColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelLetterValueBoxFillColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelLetterValueBoxFillColor.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelLetterValueBoxFillColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelLetterValueBoxFillColor.Name = "DXLabelLetterValueBoxFillColor"
        Me.DXLabelLetterValueBoxFillColor.Size = New System.Drawing.Size(33, 13)
        Me.DXLabelLetterValueBoxFillColor.TabIndex = 155
        Me.DXLabelLetterValueBoxFillColor.Text = "Box &Fill"
        '
        'PalColorLetterValueBoxFill
        '
        Me.PalColorLetterValueBoxFill.DefaultColor = System.Drawing.Color.Black
        Me.PalColorLetterValueBoxFill.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorLetterValueBoxFill.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorLetterValueBoxFill.Location = New System.Drawing.Point(322, 3)
        Me.PalColorLetterValueBoxFill.Name = "PalColorLetterValueBoxFill"
        Me.PalColorLetterValueBoxFill.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorLetterValueBoxFill.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorLetterValueBoxFill.SemitransparentDisplay = False
        Me.PalColorLetterValueBoxFill.Size = New System.Drawing.Size(419, 20)
        Me.PalColorLetterValueBoxFill.TabIndex = 156
        '
        'DXTabPageGantt
        '
        Me.DXTabPageGantt.Controls.Add(Me.TLPanelGantt)
        Me.DXTabPageGantt.Name = "DXTabPageGantt"
        Me.DXTabPageGantt.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageGantt.Size = New System.Drawing.Size(377, 588)
        Me.DXTabPageGantt.Text = "G&antt"
        '
        'TLPanelGantt
        '
        Me.TLPanelGantt.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelGantt.ColumnCount = 1
        Me.TLPanelGantt.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelGantt.Controls.Add(Me.DXGroupCriticalPath, 0, 1)
        Me.TLPanelGantt.Controls.Add(Me.DXGroupGanttStatistics, 0, 2)
        Me.TLPanelGantt.Controls.Add(Me.DXGroupGanttDisplay, 0, 3)
        Me.TLPanelGantt.Controls.Add(Me.DXGroupGanttAutomaticColors, 0, 0)
        Me.TLPanelGantt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelGantt.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelGantt.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelGantt.Name = "TLPanelGantt"
        Me.TLPanelGantt.RowCount = 5
        Me.TLPanelGantt.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGantt.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGantt.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGantt.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGantt.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelGantt.Size = New System.Drawing.Size(367, 578)
        Me.TLPanelGantt.TabIndex = 165
        '
        'DXGroupCriticalPath
        '
        Me.DXGroupCriticalPath.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupCriticalPath.Appearance.Options.UseBackColor = True
        Me.DXGroupCriticalPath.AutoSize = True
        Me.DXGroupCriticalPath.Controls.Add(Me.tableLayoutPanel1)
        Me.DXGroupCriticalPath.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.DXGroupCriticalPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupCriticalPath.Location = New System.Drawing.Point(0, 305)
        Me.DXGroupCriticalPath.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupCriticalPath.Name = "DXGroupCriticalPath"
        Me.DXGroupCriticalPath.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupCriticalPath.Size = New System.Drawing.Size(367, 109)
        Me.DXGroupCriticalPath.TabIndex = 206
        Me.DXGroupCriticalPath.Text = "Critical Path"
        '
        'tableLayoutPanel1
        '
        Me.tableLayoutPanel1.AutoSize = True
        Me.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tableLayoutPanel1.ColumnCount = 3
        Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
        Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5!))
        Me.tableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5!))
        Me.tableLayoutPanel1.Controls.Add(Me.DXLabelCriticalPathColor, 2, 0)
        Me.tableLayoutPanel1.Controls.Add(Me.DXLabelCriticalPathPattern, 1, 0)
        Me.tableLayoutPanel1.Controls.Add(Me.PalColorCriticalPathIterationTasks, 2, 2)
        Me.tableLayoutPanel1.Controls.Add(Me.PalColorCriticalPathOriginalTasks, 2, 1)
        Me.tableLayoutPanel1.Controls.Add(Me.DXLabelCriticalPathIterationTasks, 0, 2)
        Me.tableLayoutPanel1.Controls.Add(Me.DXLabelCriticalPathOriginalTasks, 0, 1)
        Me.tableLayoutPanel1.Controls.Add(Me.PalFillStyleOriginalTasksPattern, 1, 1)
        Me.tableLayoutPanel1.Controls.Add(Me.PalFillStyleIterationTasksPattern, 1, 2)
        Me.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.tableLayoutPanel1.Location = New System.Drawing.Point(9, 28)
        Me.tableLayoutPanel1.Name = "tableLayoutPanel1"
        Me.tableLayoutPanel1.RowCount = 3
        Me.tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanel1.Size = New System.Drawing.Size(349, 74)
        Me.tableLayoutPanel1.TabIndex = 207
        '
        'DXLabelCriticalPathColor
        '
        Me.DXLabelCriticalPathColor.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DXLabelCriticalPathColor.Appearance.Options.UseFont = True
        Me.DXLabelCriticalPathColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelCriticalPathColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelCriticalPathColor.Location = New System.Drawing.Point(252, 6)
        Me.DXLabelCriticalPathColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelCriticalPathColor.Name = "DXLabelCriticalPathColor"
        Me.DXLabelCriticalPathColor.Size = New System.Drawing.Size(29, 13)
        Me.DXLabelCriticalPathColor.TabIndex = 209
        Me.DXLabelCriticalPathColor.Text = "Color"
        '
        'DXLabelCriticalPathPattern
        '
        Me.DXLabelCriticalPathPattern.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DXLabelCriticalPathPattern.Appearance.Options.UseFont = True
        Me.DXLabelCriticalPathPattern.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelCriticalPathPattern.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelCriticalPathPattern.Location = New System.Drawing.Point(153, 6)
        Me.DXLabelCriticalPathPattern.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelCriticalPathPattern.Name = "DXLabelCriticalPathPattern"
        Me.DXLabelCriticalPathPattern.Size = New System.Drawing.Size(43, 13)
        Me.DXLabelCriticalPathPattern.TabIndex = 208
        Me.DXLabelCriticalPathPattern.Text = "Pattern"
        '
        'PalColorCriticalPathIterationTasks
        '
        Me.PalColorCriticalPathIterationTasks.DefaultColor = System.Drawing.Color.Black
        Me.PalColorCriticalPathIterationTasks.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorCriticalPathIterationTasks.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorCriticalPathIterationTasks.Location = New System.Drawing.Point(252, 51)
        Me.PalColorCriticalPathIterationTasks.Name = "PalColorCriticalPathIterationTasks"
        Me.PalColorCriticalPathIterationTasks.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorCriticalPathIterationTasks.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorCriticalPathIterationTasks.SemitransparentDisplay = False
        Me.PalColorCriticalPathIterationTasks.Size = New System.Drawing.Size(94, 20)
        Me.PalColorCriticalPathIterationTasks.TabIndex = 218
        '
        'PalColorCriticalPathOriginalTasks
        '
        Me.PalColorCriticalPathOriginalTasks.DefaultColor = System.Drawing.Color.Black
        Me.PalColorCriticalPathOriginalTasks.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorCriticalPathOriginalTasks.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorCriticalPathOriginalTasks.Location = New System.Drawing.Point(252, 25)
        Me.PalColorCriticalPathOriginalTasks.Name = "PalColorCriticalPathOriginalTasks"
        Me.PalColorCriticalPathOriginalTasks.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorCriticalPathOriginalTasks.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorCriticalPathOriginalTasks.SemitransparentDisplay = False
        Me.PalColorCriticalPathOriginalTasks.Size = New System.Drawing.Size(94, 20)
        Me.PalColorCriticalPathOriginalTasks.TabIndex = 213
        '
        'DXLabelCriticalPathIterationTasks
        '
        Me.DXLabelCriticalPathIterationTasks.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelCriticalPathIterationTasks.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelCriticalPathIterationTasks.Location = New System.Drawing.Point(3, 54)
        Me.DXLabelCriticalPathIterationTasks.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelCriticalPathIterationTasks.Name = "DXLabelCriticalPathIterationTasks"
        Me.DXLabelCriticalPathIterationTasks.Size = New System.Drawing.Size(87, 13)
        Me.DXLabelCriticalPathIterationTasks.TabIndex = 215
        Me.DXLabelCriticalPathIterationTasks.Text = "Iteration Tasks Fill"
        '
        'DXLabelCriticalPathOriginalTasks
        '
        Me.DXLabelCriticalPathOriginalTasks.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelCriticalPathOriginalTasks.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelCriticalPathOriginalTasks.Location = New System.Drawing.Point(3, 28)
        Me.DXLabelCriticalPathOriginalTasks.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelCriticalPathOriginalTasks.Name = "DXLabelCriticalPathOriginalTasks"
        Me.DXLabelCriticalPathOriginalTasks.Size = New System.Drawing.Size(81, 13)
        Me.DXLabelCriticalPathOriginalTasks.TabIndex = 210
        Me.DXLabelCriticalPathOriginalTasks.Text = "Original Tasks Fill"
        '
        'PalFillStyleOriginalTasksPattern
        '
        Me.PalFillStyleOriginalTasksPattern.BackgroundColor = System.Drawing.Color.White
        Me.PalFillStyleOriginalTasksPattern.FillColor = System.Drawing.Color.LightGreen
        Me.PalFillStyleOriginalTasksPattern.Location = New System.Drawing.Point(153, 25)
        Me.PalFillStyleOriginalTasksPattern.Name = "PalFillStyleOriginalTasksPattern"
        Me.PalFillStyleOriginalTasksPattern.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalFillStyleOriginalTasksPattern.SelectedFillPattern = CType(0, DT.CoreUI.FillPattern)
        Me.PalFillStyleOriginalTasksPattern.Size = New System.Drawing.Size(93, 20)
        Me.PalFillStyleOriginalTasksPattern.TabIndex = 211
        '
        'PalFillStyleIterationTasksPattern
        '
        Me.PalFillStyleIterationTasksPattern.BackgroundColor = System.Drawing.Color.White
        Me.PalFillStyleIterationTasksPattern.FillColor = System.Drawing.Color.LightGreen
        Me.PalFillStyleIterationTasksPattern.Location = New System.Drawing.Point(153, 51)
        Me.PalFillStyleIterationTasksPattern.Name = "PalFillStyleIterationTasksPattern"
        Me.PalFillStyleIterationTasksPattern.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalFillStyleIterationTasksPattern.SelectedFillPattern = CType(0, DT.CoreUI.FillPattern)
        Me.PalFillStyleIterationTasksPattern.Size = New System.Drawing.Size(93, 20)
        Me.PalFillStyleIterationTasksPattern.TabIndex = 216
        '
        'DXGroupGanttStatistics
        '
        Me.DXGroupGanttStatistics.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupGanttStatistics.Appearance.Options.UseBackColor = True
        Me.DXGroupGanttStatistics.AutoSize = True
        Me.DXGroupGanttStatistics.Controls.Add(Me.TLPanelGanttStatistics)
        Me.DXGroupGanttStatistics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupGanttStatistics.Location = New System.Drawing.Point(0, 424)
        Me.DXGroupGanttStatistics.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupGanttStatistics.Name = "DXGroupGanttStatistics"
        Me.DXGroupGanttStatistics.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupGanttStatistics.Size = New System.Drawing.Size(367, 87)
        Me.DXGroupGanttStatistics.TabIndex = 220
        Me.DXGroupGanttStatistics.Text = "Statistics"
        '
        'TLPanelGanttStatistics
        '
        Me.TLPanelGanttStatistics.AutoSize = True
        Me.TLPanelGanttStatistics.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelGanttStatistics.ColumnCount = 3
        Me.TLPanelGanttStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
        Me.TLPanelGanttStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5!))
        Me.TLPanelGanttStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5!))
        Me.TLPanelGanttStatistics.Controls.Add(Me.PalComboGanttFinishPTail, 2, 1)
        Me.TLPanelGanttStatistics.Controls.Add(Me.DXLabelGanttPTails, 0, 1)
        Me.TLPanelGanttStatistics.Controls.Add(Me.PalComboGanttStartPTail, 1, 1)
        Me.TLPanelGanttStatistics.Controls.Add(Me.DXLabelGanttMiddlePoint, 0, 0)
        Me.TLPanelGanttStatistics.Controls.Add(Me.PalEnumComboGanttMiddlePoint, 1, 0)
        Me.TLPanelGanttStatistics.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelGanttStatistics.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelGanttStatistics.Name = "TLPanelGanttStatistics"
        Me.TLPanelGanttStatistics.RowCount = 3
        Me.TLPanelGanttStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttStatistics.Size = New System.Drawing.Size(349, 52)
        Me.TLPanelGanttStatistics.TabIndex = 221
        '
        'PalComboGanttFinishPTail
        '
        Me.PalComboGanttFinishPTail.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboGanttFinishPTail.EditValue = "95%"
        Me.PalComboGanttFinishPTail.Location = New System.Drawing.Point(252, 29)
        Me.PalComboGanttFinishPTail.Name = "PalComboGanttFinishPTail"
        Me.PalComboGanttFinishPTail.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboGanttFinishPTail.Size = New System.Drawing.Size(94, 20)
        Me.PalComboGanttFinishPTail.TabIndex = 228
        '
        'DXLabelGanttPTails
        '
        Me.DXLabelGanttPTails.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttPTails.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttPTails.Location = New System.Drawing.Point(3, 32)
        Me.DXLabelGanttPTails.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttPTails.Name = "DXLabelGanttPTails"
        Me.DXLabelGanttPTails.Size = New System.Drawing.Size(71, 13)
        Me.DXLabelGanttPTails.TabIndex = 225
        Me.DXLabelGanttPTails.Text = "Tail Percentiles"
        '
        'PalComboGanttStartPTail
        '
        Me.PalComboGanttStartPTail.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalComboGanttStartPTail.EditValue = "5%"
        Me.PalComboGanttStartPTail.Location = New System.Drawing.Point(153, 29)
        Me.PalComboGanttStartPTail.Name = "PalComboGanttStartPTail"
        Me.PalComboGanttStartPTail.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalComboGanttStartPTail.Size = New System.Drawing.Size(93, 20)
        Me.PalComboGanttStartPTail.TabIndex = 226
        '
        'DXLabelGanttMiddlePoint
        '
        Me.DXLabelGanttMiddlePoint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttMiddlePoint.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttMiddlePoint.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelGanttMiddlePoint.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttMiddlePoint.Name = "DXLabelGanttMiddlePoint"
        Me.DXLabelGanttMiddlePoint.Size = New System.Drawing.Size(93, 13)
        Me.DXLabelGanttMiddlePoint.TabIndex = 222
        Me.DXLabelGanttMiddlePoint.Text = "Middle Point Marker"
        '
        'PalEnumComboGanttMiddlePoint
        '
        Me.TLPanelGanttStatistics.SetColumnSpan(Me.PalEnumComboGanttMiddlePoint, 2)
        Me.PalEnumComboGanttMiddlePoint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboGanttMiddlePoint.Location = New System.Drawing.Point(153, 3)
        Me.PalEnumComboGanttMiddlePoint.Name = "PalEnumComboGanttMiddlePoint"
        Me.PalEnumComboGanttMiddlePoint.Properties.AutoComplete = False
        Me.PalEnumComboGanttMiddlePoint.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboGanttMiddlePoint.SelectedEnum = Integer.MinValue
        Me.PalEnumComboGanttMiddlePoint.Size = New System.Drawing.Size(193, 20)
        Me.PalEnumComboGanttMiddlePoint.TabIndex = 223
        '
        'DXGroupGanttDisplay
        '
        Me.DXGroupGanttDisplay.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupGanttDisplay.Appearance.Options.UseBackColor = True
        Me.DXGroupGanttDisplay.AutoSize = True
        Me.DXGroupGanttDisplay.Controls.Add(Me.TLPanelGanttDisplay)
        Me.DXGroupGanttDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupGanttDisplay.Location = New System.Drawing.Point(0, 521)
        Me.DXGroupGanttDisplay.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupGanttDisplay.Name = "DXGroupGanttDisplay"
        Me.DXGroupGanttDisplay.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupGanttDisplay.Size = New System.Drawing.Size(367, 61)
        Me.DXGroupGanttDisplay.TabIndex = 230
        Me.DXGroupGanttDisplay.Text = "Display"
        '
        'TLPanelGanttDisplay
        '
        Me.TLPanelGanttDisplay.AutoSize = True
        Me.TLPanelGanttDisplay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelGanttDisplay.ColumnCount = 3
        Me.TLPanelGanttDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TLPanelGanttDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TLPanelGanttDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TLPanelGanttDisplay.Controls.Add(Me.DXCheckGanttDisplayCriticalPath, 2, 0)
        Me.TLPanelGanttDisplay.Controls.Add(Me.DXCheckGanttDisplaySemiTransparentColors, 0, 0)
        Me.TLPanelGanttDisplay.Controls.Add(Me.DXCheckGanttDisplayTaskNames, 1, 0)
        Me.TLPanelGanttDisplay.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelGanttDisplay.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelGanttDisplay.Name = "TLPanelGanttDisplay"
        Me.TLPanelGanttDisplay.RowCount = 1
        Me.TLPanelGanttDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttDisplay.Size = New System.Drawing.Size(349, 26)
        Me.TLPanelGanttDisplay.TabIndex = 231
        '
        'DXCheckGanttDisplayCriticalPath
        '
        Me.DXCheckGanttDisplayCriticalPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckGanttDisplayCriticalPath.Location = New System.Drawing.Point(235, 3)
        Me.DXCheckGanttDisplayCriticalPath.Name = "DXCheckGanttDisplayCriticalPath"
        Me.DXCheckGanttDisplayCriticalPath.Properties.Caption = "Critical Path"
        Me.DXCheckGanttDisplayCriticalPath.Size = New System.Drawing.Size(111, 20)
        Me.DXCheckGanttDisplayCriticalPath.TabIndex = 234
        '
        'DXCheckGanttDisplaySemiTransparentColors
        '
        Me.DXCheckGanttDisplaySemiTransparentColors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckGanttDisplaySemiTransparentColors.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckGanttDisplaySemiTransparentColors.Name = "DXCheckGanttDisplaySemiTransparentColors"
        Me.DXCheckGanttDisplaySemiTransparentColors.Properties.Caption = "Semi-Transparent"
        Me.DXCheckGanttDisplaySemiTransparentColors.Size = New System.Drawing.Size(110, 20)
        Me.DXCheckGanttDisplaySemiTransparentColors.TabIndex = 232
        '
        'DXCheckGanttDisplayTaskNames
        '
        Me.DXCheckGanttDisplayTaskNames.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckGanttDisplayTaskNames.Location = New System.Drawing.Point(119, 3)
        Me.DXCheckGanttDisplayTaskNames.Name = "DXCheckGanttDisplayTaskNames"
        Me.DXCheckGanttDisplayTaskNames.Properties.Caption = "Task Names"
        Me.DXCheckGanttDisplayTaskNames.Size = New System.Drawing.Size(110, 20)
        Me.DXCheckGanttDisplayTaskNames.TabIndex = 233
        '
        'DXGroupGanttAutomaticColors
        '
        Me.DXGroupGanttAutomaticColors.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupGanttAutomaticColors.Appearance.Options.UseBackColor = True
        Me.DXGroupGanttAutomaticColors.AutoSize = True
        Me.DXGroupGanttAutomaticColors.Controls.Add(Me.TLPanelGanttAutomaticColors)
        Me.DXGroupGanttAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupGanttAutomaticColors.Location = New System.Drawing.Point(0, 8)
        Me.DXGroupGanttAutomaticColors.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
        Me.DXGroupGanttAutomaticColors.Name = "DXGroupGanttAutomaticColors"
        Me.DXGroupGanttAutomaticColors.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupGanttAutomaticColors.Size = New System.Drawing.Size(367, 287)
        Me.DXGroupGanttAutomaticColors.TabIndex = 166
        Me.DXGroupGanttAutomaticColors.Text = "Automatic Colors"
        '
        'TLPanelGanttAutomaticColors
        '
        Me.TLPanelGanttAutomaticColors.AutoSize = True
        Me.TLPanelGanttAutomaticColors.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelGanttAutomaticColors.ColumnCount = 3
        Me.TLPanelGanttAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
        Me.TLPanelGanttAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5!))
        Me.TLPanelGanttAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.5!))
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttTaskProbabilisticIteration, 2, 6)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttTaskProbabilisticOriginal, 1, 6)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttSummaryTaskProbabilisticIteration, 2, 5)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttTaskProbabilisticBar, 1, 7)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttTaskStandardIteration, 2, 2)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttTaskStandardOriginal, 1, 2)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttSummaryTaskProbabilisticOriginal, 1, 5)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttProbabilisticBarColor, 0, 7)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttTaskProbabilisticColor, 0, 6)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttSummaryTaskProbabilisticColor, 0, 5)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttModeProbabilistic, 0, 4)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttTaskStandardColor, 0, 2)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttModeStandard, 0, 0)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttSummaryTaskStandardColor, 0, 1)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttModeStandardIteration, 2, 0)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttModeProbabilisticIteration, 2, 4)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttTaskProbabilisticMarkers, 1, 9)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttTaskProbabilisticMarkersColor, 0, 9)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttTaskProbabilisticTails, 1, 8)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttTaskProbabilisticTailsColor, 0, 8)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttTaskBaselineOriginal, 2, 3)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttBaselineStandardColor, 0, 3)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttSummaryTaskStandardIteration, 2, 1)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttModeProbabilisticOriginal, 1, 4)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.DXLabelGanttModeStandardOriginal, 1, 0)
        Me.TLPanelGanttAutomaticColors.Controls.Add(Me.PalColorGanttSummaryTaskStandardOriginal, 1, 1)
        Me.TLPanelGanttAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelGanttAutomaticColors.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelGanttAutomaticColors.Name = "TLPanelGanttAutomaticColors"
        Me.TLPanelGanttAutomaticColors.RowCount = 10
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelGanttAutomaticColors.Size = New System.Drawing.Size(349, 252)
        Me.TLPanelGanttAutomaticColors.TabIndex = 167
        '
        'PalColorGanttTaskProbabilisticIteration
        '
        Me.PalColorGanttTaskProbabilisticIteration.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskProbabilisticIteration.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttTaskProbabilisticIteration.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttTaskProbabilisticIteration.Location = New System.Drawing.Point(252, 151)
        Me.PalColorGanttTaskProbabilisticIteration.Name = "PalColorGanttTaskProbabilisticIteration"
        Me.PalColorGanttTaskProbabilisticIteration.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskProbabilisticIteration.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttTaskProbabilisticIteration.SemitransparentDisplay = False
        Me.PalColorGanttTaskProbabilisticIteration.Size = New System.Drawing.Size(94, 20)
        Me.PalColorGanttTaskProbabilisticIteration.TabIndex = 195
        '
        'PalColorGanttTaskProbabilisticOriginal
        '
        Me.PalColorGanttTaskProbabilisticOriginal.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskProbabilisticOriginal.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttTaskProbabilisticOriginal.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttTaskProbabilisticOriginal.Location = New System.Drawing.Point(153, 151)
        Me.PalColorGanttTaskProbabilisticOriginal.Name = "PalColorGanttTaskProbabilisticOriginal"
        Me.PalColorGanttTaskProbabilisticOriginal.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskProbabilisticOriginal.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttTaskProbabilisticOriginal.SemitransparentDisplay = False
        Me.PalColorGanttTaskProbabilisticOriginal.Size = New System.Drawing.Size(93, 20)
        Me.PalColorGanttTaskProbabilisticOriginal.TabIndex = 193
        '
        'PalColorGanttSummaryTaskProbabilisticIteration
        '
        Me.PalColorGanttSummaryTaskProbabilisticIteration.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttSummaryTaskProbabilisticIteration.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttSummaryTaskProbabilisticIteration.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttSummaryTaskProbabilisticIteration.Location = New System.Drawing.Point(252, 125)
        Me.PalColorGanttSummaryTaskProbabilisticIteration.Name = "PalColorGanttSummaryTaskProbabilisticIteration"
        Me.PalColorGanttSummaryTaskProbabilisticIteration.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorGanttSummaryTaskProbabilisticIteration.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttSummaryTaskProbabilisticIteration.SemitransparentDisplay = False
        Me.PalColorGanttSummaryTaskProbabilisticIteration.Size = New System.Drawing.Size(94, 20)
        Me.PalColorGanttSummaryTaskProbabilisticIteration.TabIndex = 190
        '
        'PalColorGanttTaskProbabilisticBar
        '
        Me.TLPanelGanttAutomaticColors.SetColumnSpan(Me.PalColorGanttTaskProbabilisticBar, 2)
        Me.PalColorGanttTaskProbabilisticBar.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskProbabilisticBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttTaskProbabilisticBar.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttTaskProbabilisticBar.Location = New System.Drawing.Point(153, 177)
        Me.PalColorGanttTaskProbabilisticBar.Name = "PalColorGanttTaskProbabilisticBar"
        Me.PalColorGanttTaskProbabilisticBar.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskProbabilisticBar.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttTaskProbabilisticBar.SemitransparentDisplay = False
        Me.PalColorGanttTaskProbabilisticBar.Size = New System.Drawing.Size(193, 20)
        Me.PalColorGanttTaskProbabilisticBar.TabIndex = 198
        '
        'PalColorGanttTaskStandardIteration
        '
        Me.PalColorGanttTaskStandardIteration.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskStandardIteration.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttTaskStandardIteration.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttTaskStandardIteration.Location = New System.Drawing.Point(252, 51)
        Me.PalColorGanttTaskStandardIteration.Name = "PalColorGanttTaskStandardIteration"
        Me.PalColorGanttTaskStandardIteration.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskStandardIteration.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttTaskStandardIteration.SemitransparentDisplay = False
        Me.PalColorGanttTaskStandardIteration.Size = New System.Drawing.Size(94, 20)
        Me.PalColorGanttTaskStandardIteration.TabIndex = 179
        '
        'PalColorGanttTaskStandardOriginal
        '
        Me.PalColorGanttTaskStandardOriginal.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskStandardOriginal.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttTaskStandardOriginal.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttTaskStandardOriginal.Location = New System.Drawing.Point(153, 51)
        Me.PalColorGanttTaskStandardOriginal.Name = "PalColorGanttTaskStandardOriginal"
        Me.PalColorGanttTaskStandardOriginal.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskStandardOriginal.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttTaskStandardOriginal.SemitransparentDisplay = False
        Me.PalColorGanttTaskStandardOriginal.Size = New System.Drawing.Size(93, 20)
        Me.PalColorGanttTaskStandardOriginal.TabIndex = 177
        '
        'PalColorGanttSummaryTaskProbabilisticOriginal
        '
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.Location = New System.Drawing.Point(153, 125)
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.Name = "PalColorGanttSummaryTaskProbabilisticOriginal"
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.SemitransparentDisplay = False
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.Size = New System.Drawing.Size(93, 20)
        Me.PalColorGanttSummaryTaskProbabilisticOriginal.TabIndex = 188
        '
        'DXLabelGanttProbabilisticBarColor
        '
        Me.DXLabelGanttProbabilisticBarColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttProbabilisticBarColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttProbabilisticBarColor.Location = New System.Drawing.Point(3, 180)
        Me.DXLabelGanttProbabilisticBarColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttProbabilisticBarColor.Name = "DXLabelGanttProbabilisticBarColor"
        Me.DXLabelGanttProbabilisticBarColor.Size = New System.Drawing.Size(75, 13)
        Me.DXLabelGanttProbabilisticBarColor.TabIndex = 197
        Me.DXLabelGanttProbabilisticBarColor.Text = "Probabilistic Bar"
        '
        'DXLabelGanttTaskProbabilisticColor
        '
        Me.DXLabelGanttTaskProbabilisticColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttTaskProbabilisticColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttTaskProbabilisticColor.Location = New System.Drawing.Point(3, 154)
        Me.DXLabelGanttTaskProbabilisticColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttTaskProbabilisticColor.Name = "DXLabelGanttTaskProbabilisticColor"
        Me.DXLabelGanttTaskProbabilisticColor.Size = New System.Drawing.Size(22, 13)
        Me.DXLabelGanttTaskProbabilisticColor.TabIndex = 192
        Me.DXLabelGanttTaskProbabilisticColor.Text = "Task"
        '
        'DXLabelGanttSummaryTaskProbabilisticColor
        '
        Me.DXLabelGanttSummaryTaskProbabilisticColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttSummaryTaskProbabilisticColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttSummaryTaskProbabilisticColor.Location = New System.Drawing.Point(3, 128)
        Me.DXLabelGanttSummaryTaskProbabilisticColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttSummaryTaskProbabilisticColor.Name = "DXLabelGanttSummaryTaskProbabilisticColor"
        Me.DXLabelGanttSummaryTaskProbabilisticColor.Size = New System.Drawing.Size(69, 13)
        Me.DXLabelGanttSummaryTaskProbabilisticColor.TabIndex = 187
        Me.DXLabelGanttSummaryTaskProbabilisticColor.Text = "Summary Task"
        '
        'DXLabelGanttModeProbabilistic
        '
        Me.DXLabelGanttModeProbabilistic.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DXLabelGanttModeProbabilistic.Appearance.Options.UseFont = True
        Me.DXLabelGanttModeProbabilistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttModeProbabilistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttModeProbabilistic.Location = New System.Drawing.Point(3, 106)
        Me.DXLabelGanttModeProbabilistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttModeProbabilistic.Name = "DXLabelGanttModeProbabilistic"
        Me.DXLabelGanttModeProbabilistic.Size = New System.Drawing.Size(69, 13)
        Me.DXLabelGanttModeProbabilistic.TabIndex = 184
        Me.DXLabelGanttModeProbabilistic.Text = "Probabilistic"
        '
        'DXLabelGanttTaskStandardColor
        '
        Me.DXLabelGanttTaskStandardColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttTaskStandardColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttTaskStandardColor.Location = New System.Drawing.Point(3, 54)
        Me.DXLabelGanttTaskStandardColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttTaskStandardColor.Name = "DXLabelGanttTaskStandardColor"
        Me.DXLabelGanttTaskStandardColor.Size = New System.Drawing.Size(22, 13)
        Me.DXLabelGanttTaskStandardColor.TabIndex = 176
        Me.DXLabelGanttTaskStandardColor.Text = "Task"
        '
        'DXLabelGanttModeStandard
        '
        Me.DXLabelGanttModeStandard.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DXLabelGanttModeStandard.Appearance.Options.UseFont = True
        Me.DXLabelGanttModeStandard.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttModeStandard.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttModeStandard.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelGanttModeStandard.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttModeStandard.Name = "DXLabelGanttModeStandard"
        Me.DXLabelGanttModeStandard.Size = New System.Drawing.Size(52, 13)
        Me.DXLabelGanttModeStandard.TabIndex = 168
        Me.DXLabelGanttModeStandard.Text = "Standard"
        '
        'DXLabelGanttSummaryTaskStandardColor
        '
        Me.DXLabelGanttSummaryTaskStandardColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttSummaryTaskStandardColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttSummaryTaskStandardColor.Location = New System.Drawing.Point(3, 28)
        Me.DXLabelGanttSummaryTaskStandardColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttSummaryTaskStandardColor.Name = "DXLabelGanttSummaryTaskStandardColor"
        Me.DXLabelGanttSummaryTaskStandardColor.Size = New System.Drawing.Size(69, 13)
        Me.DXLabelGanttSummaryTaskStandardColor.TabIndex = 171
        Me.DXLabelGanttSummaryTaskStandardColor.Text = "Summary Task"
        '
        'DXLabelGanttModeStandardIteration
        '
        Me.DXLabelGanttModeStandardIteration.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DXLabelGanttModeStandardIteration.Appearance.Options.UseFont = True
        Me.DXLabelGanttModeStandardIteration.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttModeStandardIteration.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttModeStandardIteration.Location = New System.Drawing.Point(252, 6)
        Me.DXLabelGanttModeStandardIteration.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttModeStandardIteration.Name = "DXLabelGanttModeStandardIteration"
        Me.DXLabelGanttModeStandardIteration.Size = New System.Drawing.Size(51, 13)
        Me.DXLabelGanttModeStandardIteration.TabIndex = 170
        Me.DXLabelGanttModeStandardIteration.Text = "Iteration"
        '
        'DXLabelGanttModeProbabilisticIteration
        '
        Me.DXLabelGanttModeProbabilisticIteration.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DXLabelGanttModeProbabilisticIteration.Appearance.Options.UseFont = True
        Me.DXLabelGanttModeProbabilisticIteration.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttModeProbabilisticIteration.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttModeProbabilisticIteration.Location = New System.Drawing.Point(252, 106)
        Me.DXLabelGanttModeProbabilisticIteration.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttModeProbabilisticIteration.Name = "DXLabelGanttModeProbabilisticIteration"
        Me.DXLabelGanttModeProbabilisticIteration.Size = New System.Drawing.Size(51, 13)
        Me.DXLabelGanttModeProbabilisticIteration.TabIndex = 186
        Me.DXLabelGanttModeProbabilisticIteration.Text = "Iteration"
        '
        'PalColorGanttTaskProbabilisticMarkers
        '
        Me.TLPanelGanttAutomaticColors.SetColumnSpan(Me.PalColorGanttTaskProbabilisticMarkers, 2)
        Me.PalColorGanttTaskProbabilisticMarkers.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskProbabilisticMarkers.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttTaskProbabilisticMarkers.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttTaskProbabilisticMarkers.Location = New System.Drawing.Point(153, 229)
        Me.PalColorGanttTaskProbabilisticMarkers.Name = "PalColorGanttTaskProbabilisticMarkers"
        Me.PalColorGanttTaskProbabilisticMarkers.Properties.AutomaticColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskProbabilisticMarkers.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttTaskProbabilisticMarkers.SemitransparentDisplay = False
        Me.PalColorGanttTaskProbabilisticMarkers.Size = New System.Drawing.Size(193, 20)
        Me.PalColorGanttTaskProbabilisticMarkers.TabIndex = 204
        '
        'DXLabelGanttTaskProbabilisticMarkersColor
        '
        Me.DXLabelGanttTaskProbabilisticMarkersColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelGanttTaskProbabilisticMarkersColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttTaskProbabilisticMarkersColor.Location = New System.Drawing.Point(3, 232)
        Me.DXLabelGanttTaskProbabilisticMarkersColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttTaskProbabilisticMarkersColor.Name = "DXLabelGanttTaskProbabilisticMarkersColor"
        Me.DXLabelGanttTaskProbabilisticMarkersColor.Size = New System.Drawing.Size(97, 13)
        Me.DXLabelGanttTaskProbabilisticMarkersColor.TabIndex = 203
        Me.DXLabelGanttTaskProbabilisticMarkersColor.Text = "Probabilistic Markers"
        '
        'PalColorGanttTaskProbabilisticTails
        '
        Me.TLPanelGanttAutomaticColors.SetColumnSpan(Me.PalColorGanttTaskProbabilisticTails, 2)
        Me.PalColorGanttTaskProbabilisticTails.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskProbabilisticTails.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttTaskProbabilisticTails.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttTaskProbabilisticTails.Location = New System.Drawing.Point(153, 203)
        Me.PalColorGanttTaskProbabilisticTails.Name = "PalColorGanttTaskProbabilisticTails"
    End Sub
End Class
