Partial Public Class GraphingPreferencesDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements Galvator.Risk.MainUI.IGraphingPreferencesDialog

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()

      DirectCast(Me.TLPanelDistributionAutomaticColors, System.Windows.Forms.Panel).AutoSize = True
      Me.TLPanelDistributionAutomaticColors.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
      Me.TLPanelDistributionAutomaticColors.ColumnCount = 2
      Me.TLPanelDistributionAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
      Me.TLPanelDistributionAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 57.0!))
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.PalColorDistributionRISKOptimizerOriginal, 1, 4)
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.DXLabelDistributionRISKOptimizerOriginal, 0, 4)
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.DXLabelDistributionSimulatedOutputColor, 0, 0)
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.DXLabelDistributionSimulatedInputColor, 0, 1)
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.DXLabelDistributionInputOverlayColor, 0, 2)
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.DXLabelDistributionTheoreticalColor, 0, 3)
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.PalColorDistributionSimulatedOutput, 1, 0)
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.PalColorDistributionSimulatedInput, 1, 1)
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.PalColorDistributionInputOverlay, 1, 2)
      Me.TLPanelDistributionAutomaticColors.Controls.Add(Me.PalColorDistributionTheoretical, 1, 3)
      Me.TLPanelDistributionAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
      Me.TLPanelDistributionAutomaticColors.Location = New System.Drawing.Point(9, 28)
      Me.TLPanelDistributionAutomaticColors.Name = "TLPanelDistributionAutomaticColors"
      Me.TLPanelDistributionAutomaticColors.RowCount = 5
      Me.TLPanelDistributionAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelDistributionAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelDistributionAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelDistributionAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelDistributionAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelDistributionAutomaticColors.Size = New System.Drawing.Size(349, 130)
      Me.TLPanelDistributionAutomaticColors.TabIndex = 7
      '
      'PalColorDistributionRISKOptimizerOriginal
      '
      Me.PalColorDistributionRISKOptimizerOriginal.DefaultColor = System.Drawing.Color.Black
      Me.PalColorDistributionRISKOptimizerOriginal.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorDistributionRISKOptimizerOriginal.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorDistributionRISKOptimizerOriginal.Location = New System.Drawing.Point(153, 107)
      Me.PalColorDistributionRISKOptimizerOriginal.Name = "PalColorDistributionRISKOptimizerOriginal"
      Me.PalColorDistributionRISKOptimizerOriginal.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorDistributionRISKOptimizerOriginal.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorDistributionRISKOptimizerOriginal.SemitransparentDisplay = False
      Me.PalColorDistributionRISKOptimizerOriginal.Size = New System.Drawing.Size(193, 20)
      Me.PalColorDistributionRISKOptimizerOriginal.TabIndex = 21
      '
      'DXLabelDistributionRISKOptimizerOriginal
      '
      Me.DXLabelDistributionRISKOptimizerOriginal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelDistributionRISKOptimizerOriginal.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelDistributionRISKOptimizerOriginal.Location = New System.Drawing.Point(3, 110)
      Me.DXLabelDistributionRISKOptimizerOriginal.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelDistributionRISKOptimizerOriginal.Name = "DXLabelDistributionRISKOptimizerOriginal"
      Me.DXLabelDistributionRISKOptimizerOriginal.Size = New System.Drawing.Size(126, 13)
      Me.DXLabelDistributionRISKOptimizerOriginal.TabIndex = 20
      Me.DXLabelDistributionRISKOptimizerOriginal.Text = "Original (Pr&e-Optimization)"
      '
      'DXLabelDistributionSimulatedOutputColor
      '
      Me.DXLabelDistributionSimulatedOutputColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelDistributionSimulatedOutputColor.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelDistributionSimulatedOutputColor.Location = New System.Drawing.Point(3, 6)
      Me.DXLabelDistributionSimulatedOutputColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelDistributionSimulatedOutputColor.Name = "DXLabelDistributionSimulatedOutputColor"
      Me.DXLabelDistributionSimulatedOutputColor.Size = New System.Drawing.Size(83, 13)
      Me.DXLabelDistributionSimulatedOutputColor.TabIndex = 8
      Me.DXLabelDistributionSimulatedOutputColor.Text = "Simulated &Output"
      '
      'DXLabelDistributionSimulatedInputColor
      '
      Me.DXLabelDistributionSimulatedInputColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelDistributionSimulatedInputColor.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelDistributionSimulatedInputColor.Location = New System.Drawing.Point(3, 32)
      Me.DXLabelDistributionSimulatedInputColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelDistributionSimulatedInputColor.Name = "DXLabelDistributionSimulatedInputColor"
      Me.DXLabelDistributionSimulatedInputColor.Size = New System.Drawing.Size(75, 13)
      Me.DXLabelDistributionSimulatedInputColor.TabIndex = 11
      Me.DXLabelDistributionSimulatedInputColor.Text = "Simulated &Input"
      '
      'DXLabelDistributionInputOverlayColor
      '
      Me.DXLabelDistributionInputOverlayColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelDistributionInputOverlayColor.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelDistributionInputOverlayColor.Location = New System.Drawing.Point(3, 58)
      Me.DXLabelDistributionInputOverlayColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelDistributionInputOverlayColor.Name = "DXLabelDistributionInputOverlayColor"
      Me.DXLabelDistributionInputOverlayColor.Size = New System.Drawing.Size(67, 13)
      Me.DXLabelDistributionInputOverlayColor.TabIndex = 14
      Me.DXLabelDistributionInputOverlayColor.Text = "Input O&verlay"
      '
      'DXLabelDistributionTheoreticalColor
      '
      Me.DXLabelDistributionTheoreticalColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelDistributionTheoreticalColor.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelDistributionTheoreticalColor.Location = New System.Drawing.Point(3, 84)
      Me.DXLabelDistributionTheoreticalColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelDistributionTheoreticalColor.Name = "DXLabelDistributionTheoreticalColor"
      Me.DXLabelDistributionTheoreticalColor.Size = New System.Drawing.Size(110, 13)
      Me.DXLabelDistributionTheoreticalColor.TabIndex = 17
      Me.DXLabelDistributionTheoreticalColor.Text = "T&heoretical Distribution"
      '
      'PalColorDistributionSimulatedOutput
      '
      Me.PalColorDistributionSimulatedOutput.DefaultColor = System.Drawing.Color.Black
      Me.PalColorDistributionSimulatedOutput.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorDistributionSimulatedOutput.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorDistributionSimulatedOutput.Location = New System.Drawing.Point(153, 3)
      Me.PalColorDistributionSimulatedOutput.Name = "PalColorDistributionSimulatedOutput"
      Me.PalColorDistributionSimulatedOutput.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorDistributionSimulatedOutput.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorDistributionSimulatedOutput.Properties.ShowSystemColors = False
      Me.PalColorDistributionSimulatedOutput.Properties.ShowWebColors = False
      Me.PalColorDistributionSimulatedOutput.SemitransparentDisplay = False
      Me.PalColorDistributionSimulatedOutput.Size = New System.Drawing.Size(193, 20)
      Me.PalColorDistributionSimulatedOutput.TabIndex = 9
      '
      'PalColorDistributionSimulatedInput
      '
      Me.PalColorDistributionSimulatedInput.DefaultColor = System.Drawing.Color.Black
      Me.PalColorDistributionSimulatedInput.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorDistributionSimulatedInput.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorDistributionSimulatedInput.Location = New System.Drawing.Point(153, 29)
      Me.PalColorDistributionSimulatedInput.Name = "PalColorDistributionSimulatedInput"
      Me.PalColorDistributionSimulatedInput.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorDistributionSimulatedInput.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorDistributionSimulatedInput.SemitransparentDisplay = False
      Me.PalColorDistributionSimulatedInput.Size = New System.Drawing.Size(193, 20)
      Me.PalColorDistributionSimulatedInput.TabIndex = 12
      '
      'PalColorDistributionInputOverlay
      '
      Me.PalColorDistributionInputOverlay.DefaultColor = System.Drawing.Color.Black
      Me.PalColorDistributionInputOverlay.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorDistributionInputOverlay.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorDistributionInputOverlay.Location = New System.Drawing.Point(153, 55)
      Me.PalColorDistributionInputOverlay.Name = "PalColorDistributionInputOverlay"
      Me.PalColorDistributionInputOverlay.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorDistributionInputOverlay.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorDistributionInputOverlay.SemitransparentDisplay = False
      Me.PalColorDistributionInputOverlay.Size = New System.Drawing.Size(193, 20)
      Me.PalColorDistributionInputOverlay.TabIndex = 15
      '
      'PalColorDistributionTheoretical
      '
      Me.PalColorDistributionTheoretical.DefaultColor = System.Drawing.Color.Black
      Me.PalColorDistributionTheoretical.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorDistributionTheoretical.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorDistributionTheoretical.Location = New System.Drawing.Point(153, 81)
      Me.PalColorDistributionTheoretical.Name = "PalColorDistributionTheoretical"
      Me.PalColorDistributionTheoretical.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorDistributionTheoretical.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorDistributionTheoretical.SemitransparentDisplay = False
      Me.PalColorDistributionTheoretical.Size = New System.Drawing.Size(193, 20)
      Me.PalColorDistributionTheoretical.TabIndex = 18
      '
      'DXTabPageTornado
      '
      Me.DXTabPageTornado.Controls.Add(Me.TLPanelTornado)
      Me.DXTabPageTornado.Name = "DXTabPageTornado"
      Me.DXTabPageTornado.Padding = New System.Windows.Forms.Padding(5)
      Me.DXTabPageTornado.Size = New System.Drawing.Size(772, 467)
      Me.DXTabPageTornado.Text = "&Tornado"
      '
      'TLPanelTornado
      '
      Me.TLPanelTornado.BackColor = System.Drawing.Color.Transparent
      Me.TLPanelTornado.ColumnCount = 1
      Me.TLPanelTornado.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
      Me.TLPanelTornado.Controls.Add(Me.DXGroupTornadoSensitivityCalculations, 0, 1)
      Me.TLPanelTornado.Controls.Add(Me.DXGroupTornadoScenarioCalculations, 0, 2)
      Me.TLPanelTornado.Controls.Add(Me.DXGroupTornadoAutomaticColors, 0, 0)
      Me.TLPanelTornado.Dock = System.Windows.Forms.DockStyle.Fill
      Me.TLPanelTornado.Location = New System.Drawing.Point(5, 5)
      Me.TLPanelTornado.Margin = New System.Windows.Forms.Padding(0)
      Me.TLPanelTornado.Name = "TLPanelTornado"
      Me.TLPanelTornado.RowCount = 4
      Me.TLPanelTornado.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTornado.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTornado.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTornado.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
      Me.TLPanelTornado.Size = New System.Drawing.Size(762, 457)
      Me.TLPanelTornado.TabIndex = 50
      '
      'DXGroupTornadoSensitivityCalculations
      '
      Me.DXGroupTornadoSensitivityCalculations.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
      Me.DXGroupTornadoSensitivityCalculations.Appearance.Options.UseBackColor = True
      Me.DXGroupTornadoSensitivityCalculations.AutoSize = True
      Me.DXGroupTornadoSensitivityCalculations.Controls.Add(Me.TLPanelTornadoSensitivityCalculations)
      Me.DXGroupTornadoSensitivityCalculations.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
      Me.DXGroupTornadoSensitivityCalculations.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXGroupTornadoSensitivityCalculations.Location = New System.Drawing.Point(0, 131)
      Me.DXGroupTornadoSensitivityCalculations.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
      Me.DXGroupTornadoSensitivityCalculations.Name = "DXGroupTornadoSensitivityCalculations"
      Me.DXGroupTornadoSensitivityCalculations.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
      Me.DXGroupTornadoSensitivityCalculations.Size = New System.Drawing.Size(762, 89)
      Me.DXGroupTornadoSensitivityCalculations.TabIndex = 62
      Me.DXGroupTornadoSensitivityCalculations.Text = "Sensitivity Calculations"
      '
      'TLPanelTornadoSensitivityCalculations
      '
      DirectCast(Me.TLPanelTornadoSensitivityCalculations, System.Windows.Forms.Panel).AutoSize = True
      Me.TLPanelTornadoSensitivityCalculations.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
      Me.TLPanelTornadoSensitivityCalculations.ColumnCount = 2
      Me.TLPanelTornadoSensitivityCalculations.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 38.0!))
      Me.TLPanelTornadoSensitivityCalculations.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 62.0!))
      Me.TLPanelTornadoSensitivityCalculations.Controls.Add(Me.PalEnumComboTornadoSensitivityCalculationMethod, 1, 0)
      Me.TLPanelTornadoSensitivityCalculations.Controls.Add(Me.DXLabelTornadoSensitivityCalculationMethod, 0, 0)
      Me.TLPanelTornadoSensitivityCalculations.Controls.Add(Me.DXButtonTornadoSensitivityDetails, 1, 1)
      Me.TLPanelTornadoSensitivityCalculations.Dock = System.Windows.Forms.DockStyle.Bottom
      Me.TLPanelTornadoSensitivityCalculations.Location = New System.Drawing.Point(9, 28)
      Me.TLPanelTornadoSensitivityCalculations.Name = "TLPanelTornadoSensitivityCalculations"
      Me.TLPanelTornadoSensitivityCalculations.RowCount = 2
      Me.TLPanelTornadoSensitivityCalculations.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTornadoSensitivityCalculations.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTornadoSensitivityCalculations.Size = New System.Drawing.Size(744, 54)
      Me.TLPanelTornadoSensitivityCalculations.TabIndex = 63
      '
      'PalEnumComboTornadoSensitivityCalculationMethod
      '
      Me.PalEnumComboTornadoSensitivityCalculationMethod.Dock = System.Windows.Forms.DockStyle.Fill
      Me.PalEnumComboTornadoSensitivityCalculationMethod.Location = New System.Drawing.Point(285, 3)
      Me.PalEnumComboTornadoSensitivityCalculationMethod.Name = "PalEnumComboTornadoSensitivityCalculationMethod"
      Me.PalEnumComboTornadoSensitivityCalculationMethod.Properties.AutoComplete = False
      Me.PalEnumComboTornadoSensitivityCalculationMethod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalEnumComboTornadoSensitivityCalculationMethod.SelectedEnum = Integer.MinValue
      Me.PalEnumComboTornadoSensitivityCalculationMethod.Size = New System.Drawing.Size(456, 20)
      Me.PalEnumComboTornadoSensitivityCalculationMethod.TabIndex = 65
      '
      'DXLabelTornadoSensitivityCalculationMethod
      '
      Me.DXLabelTornadoSensitivityCalculationMethod.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelTornadoSensitivityCalculationMethod.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelTornadoSensitivityCalculationMethod.Location = New System.Drawing.Point(3, 6)
      Me.DXLabelTornadoSensitivityCalculationMethod.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelTornadoSensitivityCalculationMethod.Name = "DXLabelTornadoSensitivityCalculationMethod"
      Me.DXLabelTornadoSensitivityCalculationMethod.Size = New System.Drawing.Size(91, 13)
      Me.DXLabelTornadoSensitivityCalculationMethod.TabIndex = 64
      Me.DXLabelTornadoSensitivityCalculationMethod.Text = "Calculation &Method"
      '
      'DXButtonTornadoSensitivityDetails
      '
      Me.DXButtonTornadoSensitivityDetails.AutoSize = True
      Me.DXButtonTornadoSensitivityDetails.Dock = System.Windows.Forms.DockStyle.Right
      Me.DXButtonTornadoSensitivityDetails.Location = New System.Drawing.Point(632, 29)
      Me.DXButtonTornadoSensitivityDetails.Name = "DXButtonTornadoSensitivityDetails"
      Me.DXButtonTornadoSensitivityDetails.Size = New System.Drawing.Size(109, 22)
      Me.DXButtonTornadoSensitivityDetails.TabIndex = 67
      Me.DXButtonTornadoSensitivityDetails.Text = "&Advanced Details..."
      '
      'DXGroupTornadoScenarioCalculations
      '
      Me.DXGroupTornadoScenarioCalculations.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
      Me.DXGroupTornadoScenarioCalculations.Appearance.Options.UseBackColor = True
      Me.DXGroupTornadoScenarioCalculations.AutoSize = True
      Me.DXGroupTornadoScenarioCalculations.Controls.Add(Me.TLPanelTornadoScenarioCalculations)
      Me.DXGroupTornadoScenarioCalculations.CustomHeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
      Me.DXGroupTornadoScenarioCalculations.Dock = System.Windows.Forms.DockStyle.Fill
      Me.DXGroupTornadoScenarioCalculations.Location = New System.Drawing.Point(0, 230)
      Me.DXGroupTornadoScenarioCalculations.Margin = New System.Windows.Forms.Padding(0)
      Me.DXGroupTornadoScenarioCalculations.Name = "DXGroupTornadoScenarioCalculations"
      Me.DXGroupTornadoScenarioCalculations.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
      Me.DXGroupTornadoScenarioCalculations.Size = New System.Drawing.Size(762, 101)
      Me.DXGroupTornadoScenarioCalculations.TabIndex = 68
      Me.DXGroupTornadoScenarioCalculations.Text = "Scenario Calculations"
      '
      'TLPanelTornadoScenarioCalculations
      '
      DirectCast(Me.TLPanelTornadoScenarioCalculations, System.Windows.Forms.Panel).AutoSize = True
      Me.TLPanelTornadoScenarioCalculations.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
      Me.TLPanelTornadoScenarioCalculations.ColumnCount = 2
      Me.TLPanelTornadoScenarioCalculations.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
      Me.TLPanelTornadoScenarioCalculations.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
      Me.TLPanelTornadoScenarioCalculations.Controls.Add(Me.PalLabelTornadoScenario3, 0, 2)
      Me.TLPanelTornadoScenarioCalculations.Controls.Add(Me.PalLabelTornadoScenario2, 0, 1)
      Me.TLPanelTornadoScenarioCalculations.Controls.Add(Me.DXButtonTornadoEditScenarios, 1, 0)
      Me.TLPanelTornadoScenarioCalculations.Controls.Add(Me.PalLabelTornadoScenario1, 0, 0)
      Me.TLPanelTornadoScenarioCalculations.Dock = System.Windows.Forms.DockStyle.Fill
      Me.TLPanelTornadoScenarioCalculations.Location = New System.Drawing.Point(9, 28)
      Me.TLPanelTornadoScenarioCalculations.Name = "TLPanelTornadoScenarioCalculations"
      Me.TLPanelTornadoScenarioCalculations.RowCount = 2
      Me.TLPanelTornadoScenarioCalculations.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTornadoScenarioCalculations.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
      Me.TLPanelTornadoScenarioCalculations.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
      Me.TLPanelTornadoScenarioCalculations.Size = New System.Drawing.Size(744, 66)
      Me.TLPanelTornadoScenarioCalculations.TabIndex = 69
      '
      'PalLabelTornadoScenario3
      '
      Me.PalLabelTornadoScenario3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.PalLabelTornadoScenario3.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalLabelTornadoScenario3.Location = New System.Drawing.Point(3, 50)
      Me.PalLabelTornadoScenario3.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.PalLabelTornadoScenario3.Name = "PalLabelTornadoScenario3"
      Me.PalLabelTornadoScenario3.Size = New System.Drawing.Size(50, 13)
      Me.PalLabelTornadoScenario3.TabIndex = 73
      Me.PalLabelTornadoScenario3.Text = "Scenario 3"
      Me.PalLabelTornadoScenario3.UseMnemonic = False
      '
      'PalLabelTornadoScenario2
      '
      Me.PalLabelTornadoScenario2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.PalLabelTornadoScenario2.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalLabelTornadoScenario2.Location = New System.Drawing.Point(3, 28)
      Me.PalLabelTornadoScenario2.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.PalLabelTornadoScenario2.Name = "PalLabelTornadoScenario2"
      Me.PalLabelTornadoScenario2.Size = New System.Drawing.Size(50, 13)
      Me.PalLabelTornadoScenario2.TabIndex = 72
      Me.PalLabelTornadoScenario2.Text = "Scenario 2"
      Me.PalLabelTornadoScenario2.UseMnemonic = False
      '
      'DXButtonTornadoEditScenarios
      '
      Me.DXButtonTornadoEditScenarios.AutoSize = True
      Me.DXButtonTornadoEditScenarios.Location = New System.Drawing.Point(648, 0)
      Me.DXButtonTornadoEditScenarios.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
      Me.DXButtonTornadoEditScenarios.Name = "DXButtonTornadoEditScenarios"
      Me.DXButtonTornadoEditScenarios.Size = New System.Drawing.Size(93, 22)
      Me.DXButtonTornadoEditScenarios.TabIndex = 71
      Me.DXButtonTornadoEditScenarios.Text = "&Edit Scenarios..."
      '
      'PalLabelTornadoScenario1
      '
      Me.PalLabelTornadoScenario1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.PalLabelTornadoScenario1.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalLabelTornadoScenario1.Location = New System.Drawing.Point(3, 6)
      Me.PalLabelTornadoScenario1.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.PalLabelTornadoScenario1.Name = "PalLabelTornadoScenario1"
      Me.PalLabelTornadoScenario1.Size = New System.Drawing.Size(50, 13)
      Me.PalLabelTornadoScenario1.TabIndex = 70
      Me.PalLabelTornadoScenario1.Text = "Scenario 1"
      Me.PalLabelTornadoScenario1.UseMnemonic = False
      '
      'DXGroupTornadoAutomaticColors
      '
      Me.DXGroupTornadoAutomaticColors.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
      Me.DXGroupTornadoAutomaticColors.Appearance.Options.UseBackColor = True
      Me.DXGroupTornadoAutomaticColors.AutoSize = True
      Me.DXGroupTornadoAutomaticColors.Controls.Add(Me.TLPanelTornadoAutomaticColors)
      Me.DXGroupTornadoAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXGroupTornadoAutomaticColors.Location = New System.Drawing.Point(0, 8)
      Me.DXGroupTornadoAutomaticColors.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
      Me.DXGroupTornadoAutomaticColors.Name = "DXGroupTornadoAutomaticColors"
      Me.DXGroupTornadoAutomaticColors.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
      Me.DXGroupTornadoAutomaticColors.Size = New System.Drawing.Size(762, 113)
      Me.DXGroupTornadoAutomaticColors.TabIndex = 51
      Me.DXGroupTornadoAutomaticColors.Text = "Automatic Colors"
      '
      'TLPanelTornadoAutomaticColors
      '
      DirectCast(Me.TLPanelTornadoAutomaticColors, System.Windows.Forms.Panel).AutoSize = True
      Me.TLPanelTornadoAutomaticColors.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
      Me.TLPanelTornadoAutomaticColors.ColumnCount = 2
      Me.TLPanelTornadoAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
      Me.TLPanelTornadoAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
      Me.TLPanelTornadoAutomaticColors.Controls.Add(Me.PalColorTornadoSensitivityBarComplementary, 1, 1)
      Me.TLPanelTornadoAutomaticColors.Controls.Add(Me.DXLabelTornadoSensitivityBarColorComplementary, 0, 1)
      Me.TLPanelTornadoAutomaticColors.Controls.Add(Me.DXLabelTornadoSensitivityBarColorPrimary, 0, 0)
      Me.TLPanelTornadoAutomaticColors.Controls.Add(Me.DXLabelTornadoScenarioBarColor, 0, 2)
      Me.TLPanelTornadoAutomaticColors.Controls.Add(Me.PalColorTornadoSensitivityBarPrimary, 1, 0)
      Me.TLPanelTornadoAutomaticColors.Controls.Add(Me.PalColorTornadoScenarioBar, 1, 2)
      Me.TLPanelTornadoAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
      Me.TLPanelTornadoAutomaticColors.Location = New System.Drawing.Point(9, 28)
      Me.TLPanelTornadoAutomaticColors.Name = "TLPanelTornadoAutomaticColors"
      Me.TLPanelTornadoAutomaticColors.RowCount = 3
      Me.TLPanelTornadoAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTornadoAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTornadoAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTornadoAutomaticColors.Size = New System.Drawing.Size(744, 78)
      Me.TLPanelTornadoAutomaticColors.TabIndex = 52
      '
      'PalColorTornadoSensitivityBarComplementary
      '
      Me.PalColorTornadoSensitivityBarComplementary.DefaultColor = System.Drawing.Color.Black
      Me.PalColorTornadoSensitivityBarComplementary.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorTornadoSensitivityBarComplementary.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorTornadoSensitivityBarComplementary.Location = New System.Drawing.Point(163, 29)
      Me.PalColorTornadoSensitivityBarComplementary.Name = "PalColorTornadoSensitivityBarComplementary"
      Me.PalColorTornadoSensitivityBarComplementary.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorTornadoSensitivityBarComplementary.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorTornadoSensitivityBarComplementary.SemitransparentDisplay = False
      Me.PalColorTornadoSensitivityBarComplementary.Size = New System.Drawing.Size(578, 20)
      Me.PalColorTornadoSensitivityBarComplementary.TabIndex = 57
      '
      'DXLabelTornadoSensitivityBarColorComplementary
      '
      Me.DXLabelTornadoSensitivityBarColorComplementary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelTornadoSensitivityBarColorComplementary.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelTornadoSensitivityBarColorComplementary.Location = New System.Drawing.Point(3, 32)
      Me.DXLabelTornadoSensitivityBarColorComplementary.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelTornadoSensitivityBarColorComplementary.Name = "DXLabelTornadoSensitivityBarColorComplementary"
      Me.DXLabelTornadoSensitivityBarColorComplementary.Size = New System.Drawing.Size(154, 13)
      Me.DXLabelTornadoSensitivityBarColorComplementary.TabIndex = 56
      Me.DXLabelTornadoSensitivityBarColorComplementary.Text = "Sensitivity Bar (C&omplementary)"
      '
      'DXLabelTornadoSensitivityBarColorPrimary
      '
      Me.DXLabelTornadoSensitivityBarColorPrimary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelTornadoSensitivityBarColorPrimary.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelTornadoSensitivityBarColorPrimary.Location = New System.Drawing.Point(3, 6)
      Me.DXLabelTornadoSensitivityBarColorPrimary.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelTornadoSensitivityBarColorPrimary.Name = "DXLabelTornadoSensitivityBarColorPrimary"
      Me.DXLabelTornadoSensitivityBarColorPrimary.Size = New System.Drawing.Size(115, 13)
      Me.DXLabelTornadoSensitivityBarColorPrimary.TabIndex = 53
      Me.DXLabelTornadoSensitivityBarColorPrimary.Text = "Sensitivit&y Bar (Primary)"
      '
      'DXLabelTornadoScenarioBarColor
      '
      Me.DXLabelTornadoScenarioBarColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelTornadoScenarioBarColor.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelTornadoScenarioBarColor.Location = New System.Drawing.Point(3, 58)
      Me.DXLabelTornadoScenarioBarColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelTornadoScenarioBarColor.Name = "DXLabelTornadoScenarioBarColor"
      Me.DXLabelTornadoScenarioBarColor.Size = New System.Drawing.Size(60, 13)
      Me.DXLabelTornadoScenarioBarColor.TabIndex = 59
      Me.DXLabelTornadoScenarioBarColor.Text = "Scenario B&ar"
      '
      'PalColorTornadoSensitivityBarPrimary
      '
      Me.PalColorTornadoSensitivityBarPrimary.DefaultColor = System.Drawing.Color.Black
      Me.PalColorTornadoSensitivityBarPrimary.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorTornadoSensitivityBarPrimary.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorTornadoSensitivityBarPrimary.Location = New System.Drawing.Point(163, 3)
      Me.PalColorTornadoSensitivityBarPrimary.Name = "PalColorTornadoSensitivityBarPrimary"
      Me.PalColorTornadoSensitivityBarPrimary.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorTornadoSensitivityBarPrimary.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorTornadoSensitivityBarPrimary.SemitransparentDisplay = False
      Me.PalColorTornadoSensitivityBarPrimary.Size = New System.Drawing.Size(578, 20)
      Me.PalColorTornadoSensitivityBarPrimary.TabIndex = 54
      '
      'PalColorTornadoScenarioBar
      '
      Me.PalColorTornadoScenarioBar.DefaultColor = System.Drawing.Color.Black
      Me.PalColorTornadoScenarioBar.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorTornadoScenarioBar.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorTornadoScenarioBar.Location = New System.Drawing.Point(163, 55)
      Me.PalColorTornadoScenarioBar.Name = "PalColorTornadoScenarioBar"
      Me.PalColorTornadoScenarioBar.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorTornadoScenarioBar.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorTornadoScenarioBar.SemitransparentDisplay = False
      Me.PalColorTornadoScenarioBar.Size = New System.Drawing.Size(578, 20)
      Me.PalColorTornadoScenarioBar.TabIndex = 60
      '
      'DXTabPageScatter
      '
      Me.DXTabPageScatter.Controls.Add(Me.TLPanelScatter)
      Me.DXTabPageScatter.Name = "DXTabPageScatter"
      Me.DXTabPageScatter.Padding = New System.Windows.Forms.Padding(5)
      Me.DXTabPageScatter.Size = New System.Drawing.Size(772, 467)
      Me.DXTabPageScatter.Text = "&Scatter"
      '
      'TLPanelScatter
      '
      Me.TLPanelScatter.BackColor = System.Drawing.Color.Transparent
      Me.TLPanelScatter.ColumnCount = 1
      Me.TLPanelScatter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
      Me.TLPanelScatter.Controls.Add(Me.DXGroupScatterDisplay, 0, 1)
      Me.TLPanelScatter.Controls.Add(Me.DXGroupScatterAutomaticColors, 0, 0)
      Me.TLPanelScatter.Dock = System.Windows.Forms.DockStyle.Fill
      Me.TLPanelScatter.Location = New System.Drawing.Point(5, 5)
      Me.TLPanelScatter.Margin = New System.Windows.Forms.Padding(0)
      Me.TLPanelScatter.Name = "TLPanelScatter"
      Me.TLPanelScatter.RowCount = 3
      Me.TLPanelScatter.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelScatter.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelScatter.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
      Me.TLPanelScatter.Size = New System.Drawing.Size(762, 457)
      Me.TLPanelScatter.TabIndex = 75
      '
      'DXGroupScatterDisplay
      '
      Me.DXGroupScatterDisplay.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
      Me.DXGroupScatterDisplay.Appearance.Options.UseBackColor = True
      Me.DXGroupScatterDisplay.AutoSize = True
      Me.DXGroupScatterDisplay.Controls.Add(Me.TLPanelScatterDisplay)
      Me.DXGroupScatterDisplay.Dock = System.Windows.Forms.DockStyle.Fill
      Me.DXGroupScatterDisplay.Location = New System.Drawing.Point(0, 131)
      Me.DXGroupScatterDisplay.Margin = New System.Windows.Forms.Padding(0)
      Me.DXGroupScatterDisplay.Name = "DXGroupScatterDisplay"
      Me.DXGroupScatterDisplay.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
      Me.DXGroupScatterDisplay.Size = New System.Drawing.Size(762, 87)
      Me.DXGroupScatterDisplay.TabIndex = 87
      Me.DXGroupScatterDisplay.Text = "Display"
      '
      'TLPanelScatterDisplay
      '
      DirectCast(Me.TLPanelScatterDisplay, System.Windows.Forms.Panel).AutoSize = True
      Me.TLPanelScatterDisplay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
      Me.TLPanelScatterDisplay.ColumnCount = 2
      Me.TLPanelScatterDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
      Me.TLPanelScatterDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 57.0!))
      Me.TLPanelScatterDisplay.Controls.Add(Me.DXCheckScatterDisplayDelimiters, 0, 0)
      Me.TLPanelScatterDisplay.Controls.Add(Me.PalEnumComboScatterLegendView, 1, 1)
      Me.TLPanelScatterDisplay.Controls.Add(Me.DXCheckScatterDisplayLegend, 0, 1)
      Me.TLPanelScatterDisplay.Dock = System.Windows.Forms.DockStyle.Top
      Me.TLPanelScatterDisplay.Location = New System.Drawing.Point(9, 28)
      Me.TLPanelScatterDisplay.Name = "TLPanelScatterDisplay"
      Me.TLPanelScatterDisplay.RowCount = 2
      Me.TLPanelScatterDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelScatterDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelScatterDisplay.Size = New System.Drawing.Size(744, 52)
      Me.TLPanelScatterDisplay.TabIndex = 88
      '
      'DXCheckScatterDisplayDelimiters
      '
      Me.DXCheckScatterDisplayDelimiters.Dock = System.Windows.Forms.DockStyle.Fill
      Me.DXCheckScatterDisplayDelimiters.Location = New System.Drawing.Point(3, 3)
      Me.DXCheckScatterDisplayDelimiters.Name = "DXCheckScatterDisplayDelimiters"
      Me.DXCheckScatterDisplayDelimiters.Properties.Caption = "D&elimiters"
      Me.DXCheckScatterDisplayDelimiters.Size = New System.Drawing.Size(313, 20)
      Me.DXCheckScatterDisplayDelimiters.TabIndex = 89
      '
      'PalEnumComboScatterLegendView
      '
      Me.PalEnumComboScatterLegendView.Dock = System.Windows.Forms.DockStyle.Fill
      Me.PalEnumComboScatterLegendView.Location = New System.Drawing.Point(322, 29)
      Me.PalEnumComboScatterLegendView.Name = "PalEnumComboScatterLegendView"
      Me.PalEnumComboScatterLegendView.Properties.AutoComplete = False
      Me.PalEnumComboScatterLegendView.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalEnumComboScatterLegendView.SelectedEnum = Integer.MinValue
      Me.PalEnumComboScatterLegendView.Size = New System.Drawing.Size(419, 20)
      Me.PalEnumComboScatterLegendView.TabIndex = 91
      '
      'DXCheckScatterDisplayLegend
      '
      Me.DXCheckScatterDisplayLegend.Location = New System.Drawing.Point(3, 29)
      Me.DXCheckScatterDisplayLegend.Name = "DXCheckScatterDisplayLegend"
      Me.DXCheckScatterDisplayLegend.Properties.Caption = "&Legend"
      Me.DXCheckScatterDisplayLegend.Size = New System.Drawing.Size(75, 20)
      Me.DXCheckScatterDisplayLegend.TabIndex = 90
      '
      'DXGroupScatterAutomaticColors
      '
      Me.DXGroupScatterAutomaticColors.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
      Me.DXGroupScatterAutomaticColors.Appearance.Options.UseBackColor = True
      Me.DXGroupScatterAutomaticColors.AutoSize = True
      Me.DXGroupScatterAutomaticColors.Controls.Add(Me.TLPanelScatterAutomaticColors)
      Me.DXGroupScatterAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXGroupScatterAutomaticColors.Location = New System.Drawing.Point(0, 8)
      Me.DXGroupScatterAutomaticColors.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
      Me.DXGroupScatterAutomaticColors.Name = "DXGroupScatterAutomaticColors"
      Me.DXGroupScatterAutomaticColors.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
      Me.DXGroupScatterAutomaticColors.Size = New System.Drawing.Size(762, 113)
      Me.DXGroupScatterAutomaticColors.TabIndex = 76
      Me.DXGroupScatterAutomaticColors.Text = "Automatic Colors"
      '
      'TLPanelScatterAutomaticColors
      '
      DirectCast(Me.TLPanelScatterAutomaticColors, System.Windows.Forms.Panel).AutoSize = True
      Me.TLPanelScatterAutomaticColors.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
      Me.TLPanelScatterAutomaticColors.ColumnCount = 2
      Me.TLPanelScatterAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
      Me.TLPanelScatterAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 57.0!))
      Me.TLPanelScatterAutomaticColors.Controls.Add(Me.DXLabelScatterNormalColor, 0, 0)
      Me.TLPanelScatterAutomaticColors.Controls.Add(Me.DXLabelScatterHighlightPrimaryColor, 0, 1)
      Me.TLPanelScatterAutomaticColors.Controls.Add(Me.DXLabelScatterHighlightSecondaryColor, 0, 2)
      Me.TLPanelScatterAutomaticColors.Controls.Add(Me.PalColorScatterNormal, 1, 0)
      Me.TLPanelScatterAutomaticColors.Controls.Add(Me.PalColorScatterHighlightPrimary, 1, 1)
      Me.TLPanelScatterAutomaticColors.Controls.Add(Me.PalColorScatterHighlightSecondary, 1, 2)
      Me.TLPanelScatterAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
      Me.TLPanelScatterAutomaticColors.Location = New System.Drawing.Point(9, 28)
      Me.TLPanelScatterAutomaticColors.Name = "TLPanelScatterAutomaticColors"
      Me.TLPanelScatterAutomaticColors.RowCount = 3
      Me.TLPanelScatterAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelScatterAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelScatterAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelScatterAutomaticColors.Size = New System.Drawing.Size(744, 78)
      Me.TLPanelScatterAutomaticColors.TabIndex = 77
      '
      'DXLabelScatterNormalColor
      '
      Me.DXLabelScatterNormalColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelScatterNormalColor.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelScatterNormalColor.Location = New System.Drawing.Point(3, 6)
      Me.DXLabelScatterNormalColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelScatterNormalColor.Name = "DXLabelScatterNormalColor"
      Me.DXLabelScatterNormalColor.Size = New System.Drawing.Size(78, 13)
      Me.DXLabelScatterNormalColor.TabIndex = 78
      Me.DXLabelScatterNormalColor.Text = "Standard &Values"
      '
      'DXLabelScatterHighlightPrimaryColor
      '
      Me.DXLabelScatterHighlightPrimaryColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelScatterHighlightPrimaryColor.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelScatterHighlightPrimaryColor.Location = New System.Drawing.Point(3, 32)
      Me.DXLabelScatterHighlightPrimaryColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelScatterHighlightPrimaryColor.Name = "DXLabelScatterHighlightPrimaryColor"
      Me.DXLabelScatterHighlightPrimaryColor.Size = New System.Drawing.Size(93, 13)
      Me.DXLabelScatterHighlightPrimaryColor.TabIndex = 81
      Me.DXLabelScatterHighlightPrimaryColor.Text = "&Highlights (Primary)"
      '
      'DXLabelScatterHighlightSecondaryColor
      '
      Me.DXLabelScatterHighlightSecondaryColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
      Me.DXLabelScatterHighlightSecondaryColor.Dock = System.Windows.Forms.DockStyle.Top
      Me.DXLabelScatterHighlightSecondaryColor.Location = New System.Drawing.Point(3, 58)
      Me.DXLabelScatterHighlightSecondaryColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
      Me.DXLabelScatterHighlightSecondaryColor.Name = "DXLabelScatterHighlightSecondaryColor"
      Me.DXLabelScatterHighlightSecondaryColor.Size = New System.Drawing.Size(108, 13)
      Me.DXLabelScatterHighlightSecondaryColor.TabIndex = 84
      Me.DXLabelScatterHighlightSecondaryColor.Text = "Hi&ghlights (Secondary)"
      '
      'PalColorScatterNormal
      '
      Me.PalColorScatterNormal.DefaultColor = System.Drawing.Color.Black
      Me.PalColorScatterNormal.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorScatterNormal.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorScatterNormal.Location = New System.Drawing.Point(322, 3)
      Me.PalColorScatterNormal.Name = "PalColorScatterNormal"
      Me.PalColorScatterNormal.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorScatterNormal.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorScatterNormal.SemitransparentDisplay = False
      Me.PalColorScatterNormal.Size = New System.Drawing.Size(419, 20)
      Me.PalColorScatterNormal.TabIndex = 79
      '
      'PalColorScatterHighlightPrimary
      '
      Me.PalColorScatterHighlightPrimary.DefaultColor = System.Drawing.Color.Black
      Me.PalColorScatterHighlightPrimary.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorScatterHighlightPrimary.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorScatterHighlightPrimary.Location = New System.Drawing.Point(322, 29)
      Me.PalColorScatterHighlightPrimary.Name = "PalColorScatterHighlightPrimary"
      Me.PalColorScatterHighlightPrimary.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorScatterHighlightPrimary.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorScatterHighlightPrimary.SemitransparentDisplay = False
      Me.PalColorScatterHighlightPrimary.Size = New System.Drawing.Size(419, 20)
      Me.PalColorScatterHighlightPrimary.TabIndex = 82
      '
      'PalColorScatterHighlightSecondary
      '
      Me.PalColorScatterHighlightSecondary.DefaultColor = System.Drawing.Color.Black
      Me.PalColorScatterHighlightSecondary.Dock = System.Windows.Forms.DockStyle.Top
      Me.PalColorScatterHighlightSecondary.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
      Me.PalColorScatterHighlightSecondary.Location = New System.Drawing.Point(322, 55)
      Me.PalColorScatterHighlightSecondary.Name = "PalColorScatterHighlightSecondary"
      Me.PalColorScatterHighlightSecondary.Properties.AutomaticColor = System.Drawing.Color.Black
      Me.PalColorScatterHighlightSecondary.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
      Me.PalColorScatterHighlightSecondary.SemitransparentDisplay = False
      Me.PalColorScatterHighlightSecondary.Size = New System.Drawing.Size(419, 20)
      Me.PalColorScatterHighlightSecondary.TabIndex = 85
      '
      'DXTabPageTrend
      '
      Me.DXTabPageTrend.Controls.Add(Me.TLPanelTrend)
      Me.DXTabPageTrend.Name = "DXTabPageTrend"
      Me.DXTabPageTrend.Padding = New System.Windows.Forms.Padding(5)
      Me.DXTabPageTrend.Size = New System.Drawing.Size(772, 467)
      Me.DXTabPageTrend.Text = "T&rend"
      '
      'TLPanelTrend
      '
      Me.TLPanelTrend.BackColor = System.Drawing.Color.Transparent
      Me.TLPanelTrend.ColumnCount = 1
      Me.TLPanelTrend.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
      Me.TLPanelTrend.Controls.Add(Me.DXGroupTrendStatistics, 0, 1)
      Me.TLPanelTrend.Controls.Add(Me.DXGroupTrendDisplay, 0, 2)
      Me.TLPanelTrend.Controls.Add(Me.DXGroupTrendAutomaticColors, 0, 0)
      Me.TLPanelTrend.Dock = System.Windows.Forms.DockStyle.Fill
      Me.TLPanelTrend.Location = New System.Drawing.Point(5, 5)
      Me.TLPanelTrend.Margin = New System.Windows.Forms.Padding(0)
      Me.TLPanelTrend.Name = "TLPanelTrend"
      Me.TLPanelTrend.RowCount = 4
      Me.TLPanelTrend.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTrend.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTrend.RowStyles.Add(New System.Windows.Forms.RowStyle())
      Me.TLPanelTrend.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
   End Sub

End Class
