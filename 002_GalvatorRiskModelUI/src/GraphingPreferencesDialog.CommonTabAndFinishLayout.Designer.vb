Partial Public Class GraphingPreferencesDialog
	Inherits Galvator.DT.CoreUI.GalvatorDialog
	Implements Galvator.Risk.MainUI.IGraphingPreferencesDialog

	' NOTE: The following procedure is required by the Windows Form Designer
	' It can be modified using the Windows Form Designer.  
	' Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponentPart5()
        CType(Me.PalColorGanttTaskProbabilisticTails.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        CType(Me.PalColorGanttTaskProbabilisticTails.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttTaskProbabilisticTails.SemitransparentDisplay = False
        Me.PalColorGanttTaskProbabilisticTails.Size = New System.Drawing.Size(193, 20)
        Me.PalColorGanttTaskProbabilisticTails.TabIndex = 201
        Me.DXLabelGanttTaskProbabilisticTailsColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelGanttTaskProbabilisticTailsColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttTaskProbabilisticTailsColor.Location = New System.Drawing.Point(3, 206)
        Me.DXLabelGanttTaskProbabilisticTailsColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttTaskProbabilisticTailsColor.Name = "DXLabelGanttTaskProbabilisticTailsColor"
        Me.DXLabelGanttTaskProbabilisticTailsColor.Size = New System.Drawing.Size(80, 13)
        Me.DXLabelGanttTaskProbabilisticTailsColor.TabIndex = 200
        Me.DXLabelGanttTaskProbabilisticTailsColor.Text = "Probabilistic Tails"
        Me.PalColorGanttTaskBaselineOriginal.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttTaskBaselineOriginal.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttTaskBaselineOriginal.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttTaskBaselineOriginal.Location = New System.Drawing.Point(252, 77)
        Me.PalColorGanttTaskBaselineOriginal.Name = "PalColorGanttTaskBaselineOriginal"
        CType(Me.PalColorGanttTaskBaselineOriginal.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        CType(Me.PalColorGanttTaskBaselineOriginal.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttTaskBaselineOriginal.SemitransparentDisplay = False
        Me.PalColorGanttTaskBaselineOriginal.Size = New System.Drawing.Size(94, 20)
        Me.PalColorGanttTaskBaselineOriginal.TabIndex = 182
        Me.DXLabelGanttBaselineStandardColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelGanttBaselineStandardColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttBaselineStandardColor.Location = New System.Drawing.Point(3, 80)
        Me.DXLabelGanttBaselineStandardColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttBaselineStandardColor.Name = "DXLabelGanttBaselineStandardColor"
        Me.DXLabelGanttBaselineStandardColor.Size = New System.Drawing.Size(39, 13)
        Me.DXLabelGanttBaselineStandardColor.TabIndex = 181
        Me.DXLabelGanttBaselineStandardColor.Text = "Baseline"
        Me.PalColorGanttSummaryTaskStandardIteration.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttSummaryTaskStandardIteration.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttSummaryTaskStandardIteration.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttSummaryTaskStandardIteration.Location = New System.Drawing.Point(252, 25)
        Me.PalColorGanttSummaryTaskStandardIteration.Name = "PalColorGanttSummaryTaskStandardIteration"
        CType(Me.PalColorGanttSummaryTaskStandardIteration.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        CType(Me.PalColorGanttSummaryTaskStandardIteration.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttSummaryTaskStandardIteration.SemitransparentDisplay = False
        Me.PalColorGanttSummaryTaskStandardIteration.Size = New System.Drawing.Size(94, 20)
        Me.PalColorGanttSummaryTaskStandardIteration.TabIndex = 174
        Me.DXLabelGanttModeProbabilisticOriginal.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DXLabelGanttModeProbabilisticOriginal.Appearance.Options.UseFont = True
        Me.DXLabelGanttModeProbabilisticOriginal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelGanttModeProbabilisticOriginal.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttModeProbabilisticOriginal.Location = New System.Drawing.Point(153, 106)
        Me.DXLabelGanttModeProbabilisticOriginal.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttModeProbabilisticOriginal.Name = "DXLabelGanttModeProbabilisticOriginal"
        Me.DXLabelGanttModeProbabilisticOriginal.Size = New System.Drawing.Size(43, 13)
        Me.DXLabelGanttModeProbabilisticOriginal.TabIndex = 185
        Me.DXLabelGanttModeProbabilisticOriginal.Text = "Original"
        Me.DXLabelGanttModeStandardOriginal.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DXLabelGanttModeStandardOriginal.Appearance.Options.UseFont = True
        Me.DXLabelGanttModeStandardOriginal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DXLabelGanttModeStandardOriginal.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelGanttModeStandardOriginal.Location = New System.Drawing.Point(153, 6)
        Me.DXLabelGanttModeStandardOriginal.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelGanttModeStandardOriginal.Name = "DXLabelGanttModeStandardOriginal"
        Me.DXLabelGanttModeStandardOriginal.Size = New System.Drawing.Size(43, 13)
        Me.DXLabelGanttModeStandardOriginal.TabIndex = 169
        Me.DXLabelGanttModeStandardOriginal.Text = "Original"
        Me.PalColorGanttSummaryTaskStandardOriginal.DefaultColor = System.Drawing.Color.Black
        Me.PalColorGanttSummaryTaskStandardOriginal.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorGanttSummaryTaskStandardOriginal.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorGanttSummaryTaskStandardOriginal.Location = New System.Drawing.Point(153, 25)
        Me.PalColorGanttSummaryTaskStandardOriginal.Name = "PalColorGanttSummaryTaskStandardOriginal"
        CType(Me.PalColorGanttSummaryTaskStandardOriginal.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        CType(Me.PalColorGanttSummaryTaskStandardOriginal.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorGanttSummaryTaskStandardOriginal.SemitransparentDisplay = False
        Me.PalColorGanttSummaryTaskStandardOriginal.Size = New System.Drawing.Size(93, 20)
        Me.PalColorGanttSummaryTaskStandardOriginal.TabIndex = 172
        Me.DXTabPageCommon.Controls.Add(Me.TLPanelCommon)
        Me.DXTabPageCommon.Name = "DXTabPageCommon"
        Me.DXTabPageCommon.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageCommon.Size = New System.Drawing.Size(377, 588)
        Me.DXTabPageCommon.Text = "&Common"
        Me.TLPanelCommon.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelCommon.ColumnCount = 1
        Me.TLPanelCommon.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelCommon.Controls.Add(Me.DXGroupCommonTickOrientation, 0, 0)
        Me.TLPanelCommon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelCommon.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelCommon.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelCommon.Name = "TLPanelCommon"
        Me.TLPanelCommon.RowCount = 2
        Me.TLPanelCommon.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelCommon.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelCommon.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelCommon.Size = New System.Drawing.Size(367, 578)
        Me.TLPanelCommon.TabIndex = 236
        Me.DXGroupCommonTickOrientation.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupCommonTickOrientation.Appearance.Options.UseBackColor = True
        Me.DXGroupCommonTickOrientation.AutoSize = True
        Me.DXGroupCommonTickOrientation.Controls.Add(Me.TLPanelCommonTickOrientation)
        Me.DXGroupCommonTickOrientation.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupCommonTickOrientation.Location = New System.Drawing.Point(0, 8)
        Me.DXGroupCommonTickOrientation.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
        Me.DXGroupCommonTickOrientation.Name = "DXGroupCommonTickOrientation"
        Me.DXGroupCommonTickOrientation.Padding = New System.Windows.Forms.Padding(3, 0, 7, 0)
        Me.DXGroupCommonTickOrientation.Size = New System.Drawing.Size(367, 77)
        Me.DXGroupCommonTickOrientation.TabIndex = 237
        Me.DXGroupCommonTickOrientation.Text = "X-Axis Tick Label Orientation"
        Me.TLPanelCommonTickOrientation.AutoSize = True
        Me.TLPanelCommonTickOrientation.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelCommonTickOrientation.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelCommonTickOrientation.ColumnCount = 1
        Me.TLPanelCommonTickOrientation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelCommonTickOrientation.Controls.Add(Me.PalRadioGroupCommonTickOrientation, 0, 0)
        Me.TLPanelCommonTickOrientation.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelCommonTickOrientation.Location = New System.Drawing.Point(5, 23)
        Me.TLPanelCommonTickOrientation.Name = "TLPanelCommonTickOrientation"
        Me.TLPanelCommonTickOrientation.RowCount = 1
        Me.TLPanelCommonTickOrientation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelCommonTickOrientation.Size = New System.Drawing.Size(353, 52)
        Me.TLPanelCommonTickOrientation.TabIndex = 238
        Me.PalRadioGroupCommonTickOrientation.Location = New System.Drawing.Point(0, 2)
        Me.PalRadioGroupCommonTickOrientation.Margin = New System.Windows.Forms.Padding(0, 2, 3, 0)
        Me.PalRadioGroupCommonTickOrientation.Name = "PalRadioGroupCommonTickOrientation"
        Me.PalRadioGroupCommonTickOrientation.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PalRadioGroupCommonTickOrientation.Properties.Appearance.Options.UseBackColor = True
        Me.PalRadioGroupCommonTickOrientation.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PalRadioGroupCommonTickOrientation.Properties.Columns = 1
        Me.PalRadioGroupCommonTickOrientation.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Horizontal"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "&Vertical")})
        Me.PalRadioGroupCommonTickOrientation.Size = New System.Drawing.Size(300, 50)
        Me.PalRadioGroupCommonTickOrientation.TabIndex = 239
        Me.Appearance.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(389, 652)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "GraphingPreferencesDialog"
        Me.Controls.SetChildIndex(Me.DXPanelRoot, 0)
        CType(Me.DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelMain.ResumeLayout(False)
        CType(Me.DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXPanelRoot.ResumeLayout(False)
        CType(Me.DXTabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabMain.ResumeLayout(False)
        Me.DXTabPageDistribution.ResumeLayout(False)
        Me.TLPanelDistribution.ResumeLayout(False)
        Me.TLPanelDistribution.PerformLayout()
        CType(Me.DXGroupDistributionCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupDistributionCurves.ResumeLayout(False)
        Me.DXGroupDistributionCurves.PerformLayout()
        Me.TLPanelDistributionCurves.ResumeLayout(False)
        Me.TLPanelDistributionCurves.PerformLayout()
        CType(Me.PalEnumComboDistributionNumHistogramBins.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboDistributionPreferredFormat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboDistributionCumulativeOverlay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupDistributionDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupDistributionDisplay.ResumeLayout(False)
        Me.DXGroupDistributionDisplay.PerformLayout()
        Me.TLPanelDistributionDisplay.ResumeLayout(False)
        Me.TLPanelDistributionDisplay.PerformLayout()
        CType(Me.DXCheckDistributionSuppressYAxisForNonCumulativeGraphs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckDistributionDisplayMarkers.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckDistributionDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckDistributionDisplayDelimiters.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboDistributionLegendView.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalDistDelimiterEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalDistMarkedValuesEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalDistLegendStatisticsEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupDistributionAutomaticColors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupDistributionAutomaticColors.ResumeLayout(False)
        Me.DXGroupDistributionAutomaticColors.PerformLayout()
        Me.TLPanelDistributionAutomaticColors.ResumeLayout(False)
        Me.TLPanelDistributionAutomaticColors.PerformLayout()
        CType(Me.PalColorDistributionRISKOptimizerOriginal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorDistributionSimulatedOutput.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorDistributionSimulatedInput.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorDistributionInputOverlay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorDistributionTheoretical.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageTornado.ResumeLayout(False)
        Me.TLPanelTornado.ResumeLayout(False)
        Me.TLPanelTornado.PerformLayout()
        CType(Me.DXGroupTornadoSensitivityCalculations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupTornadoSensitivityCalculations.ResumeLayout(False)
        Me.DXGroupTornadoSensitivityCalculations.PerformLayout()
        Me.TLPanelTornadoSensitivityCalculations.ResumeLayout(False)
        Me.TLPanelTornadoSensitivityCalculations.PerformLayout()
        CType(Me.PalEnumComboTornadoSensitivityCalculationMethod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupTornadoScenarioCalculations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupTornadoScenarioCalculations.ResumeLayout(False)
        Me.DXGroupTornadoScenarioCalculations.PerformLayout()
        Me.TLPanelTornadoScenarioCalculations.ResumeLayout(False)
        Me.TLPanelTornadoScenarioCalculations.PerformLayout()
        CType(Me.DXGroupTornadoAutomaticColors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupTornadoAutomaticColors.ResumeLayout(False)
        Me.DXGroupTornadoAutomaticColors.PerformLayout()
        Me.TLPanelTornadoAutomaticColors.ResumeLayout(False)
        Me.TLPanelTornadoAutomaticColors.PerformLayout()
        CType(Me.PalColorTornadoSensitivityBarComplementary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorTornadoSensitivityBarPrimary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorTornadoScenarioBar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageScatter.ResumeLayout(False)
        Me.TLPanelScatter.ResumeLayout(False)
        Me.TLPanelScatter.PerformLayout()
        CType(Me.DXGroupScatterDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupScatterDisplay.ResumeLayout(False)
        Me.DXGroupScatterDisplay.PerformLayout()
        Me.TLPanelScatterDisplay.ResumeLayout(False)
        CType(Me.DXCheckScatterDisplayDelimiters.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboScatterLegendView.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckScatterDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupScatterAutomaticColors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupScatterAutomaticColors.ResumeLayout(False)
        Me.DXGroupScatterAutomaticColors.PerformLayout()
        Me.TLPanelScatterAutomaticColors.ResumeLayout(False)
        Me.TLPanelScatterAutomaticColors.PerformLayout()
        CType(Me.PalColorScatterNormal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorScatterHighlightPrimary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorScatterHighlightSecondary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageTrend.ResumeLayout(False)
        Me.TLPanelTrend.ResumeLayout(False)
        Me.TLPanelTrend.PerformLayout()
        CType(Me.DXGroupTrendStatistics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupTrendStatistics.ResumeLayout(False)
        Me.DXGroupTrendStatistics.PerformLayout()
        Me.TLPanelTrendStatistics.ResumeLayout(False)
        Me.TLPanelTrendStatistics.PerformLayout()
        CType(Me.PalEnumComboTrendOuterBandStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboTrendCenterlineStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboTrendInnerBandStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupTrendDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupTrendDisplay.ResumeLayout(False)
        Me.DXGroupTrendDisplay.PerformLayout()
        Me.TLPanelTrendDisplay.ResumeLayout(False)
        CType(Me.DXCheckTrendDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupTrendAutomaticColors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupTrendAutomaticColors.ResumeLayout(False)
        Me.DXGroupTrendAutomaticColors.PerformLayout()
        Me.TLPanelTrendAutomaticColors.ResumeLayout(False)
        Me.TLPanelTrendAutomaticColors.PerformLayout()
        CType(Me.PalColorTrendHistoricalData.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorTrendSamplePath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorTrendCenterline.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorTrendInnerBand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorTrendOuterBand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageBoxplot.ResumeLayout(False)
        Me.TLPanelBoxplot.ResumeLayout(False)
        Me.TLPanelBoxplot.PerformLayout()
        CType(Me.DXGroupBoxplotStatistics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupBoxplotStatistics.ResumeLayout(False)
        Me.DXGroupBoxplotStatistics.PerformLayout()
        Me.TLPanelBoxplotStatistics.ResumeLayout(False)
        Me.TLPanelBoxplotStatistics.PerformLayout()
        CType(Me.PalEnumComboBoxplotOuterBandStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboBoxplotCenterlineStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboBoxplotInnerBandStatistic.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupBoxplotDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupBoxplotDisplay.ResumeLayout(False)
        Me.DXGroupBoxplotDisplay.PerformLayout()
        Me.TLPanelBoxplotDisplay.ResumeLayout(False)
        CType(Me.PalEnumComboBoxplotLegendView.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckBoxplotDisplayOutliers.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckBoxplotDisplayCenterlineLabels.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckBoxplotDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupBoxplotAutomaticColors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupBoxplotAutomaticColors.ResumeLayout(False)
        Me.DXGroupBoxplotAutomaticColors.PerformLayout()
        Me.TLPanelBoxplotAutomaticColors.ResumeLayout(False)
        Me.TLPanelBoxplotAutomaticColors.PerformLayout()
        CType(Me.PalColorBoxplotBoxFill.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageLetterValue.ResumeLayout(False)
        Me.TLPanelLetterValue.ResumeLayout(False)
        Me.TLPanelLetterValue.PerformLayout()
        CType(Me.DXGroupLetterValueDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupLetterValueDisplay.ResumeLayout(False)
        Me.DXGroupLetterValueDisplay.PerformLayout()
        Me.TLPanelLetter.ResumeLayout(False)
        CType(Me.PalEnumComboLetterValueLegendView.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckLetterValueDisplayCenterlineLabels.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckLetterValueDisplayLegend.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupLetterValueAutomaticColors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupLetterValueAutomaticColors.ResumeLayout(False)
        Me.DXGroupLetterValueAutomaticColors.PerformLayout()
        Me.TLPanelLetterValueAutomaticColors.ResumeLayout(False)
        Me.TLPanelLetterValueAutomaticColors.PerformLayout()
        CType(Me.PalColorLetterValueBoxFill.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageGantt.ResumeLayout(False)
        Me.TLPanelGantt.ResumeLayout(False)
        Me.TLPanelGantt.PerformLayout()
        CType(Me.DXGroupCriticalPath, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupCriticalPath.ResumeLayout(False)
        Me.DXGroupCriticalPath.PerformLayout()
        Me.tableLayoutPanel1.ResumeLayout(False)
        Me.tableLayoutPanel1.PerformLayout()
        CType(Me.PalColorCriticalPathIterationTasks.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorCriticalPathOriginalTasks.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalFillStyleOriginalTasksPattern.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalFillStyleIterationTasksPattern.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupGanttStatistics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupGanttStatistics.ResumeLayout(False)
        Me.DXGroupGanttStatistics.PerformLayout()
        Me.TLPanelGanttStatistics.ResumeLayout(False)
        Me.TLPanelGanttStatistics.PerformLayout()
        CType(Me.PalComboGanttFinishPTail.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalComboGanttStartPTail.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalEnumComboGanttMiddlePoint.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupGanttDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupGanttDisplay.ResumeLayout(False)
        Me.DXGroupGanttDisplay.PerformLayout()
        Me.TLPanelGanttDisplay.ResumeLayout(False)
        CType(Me.DXCheckGanttDisplayCriticalPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckGanttDisplaySemiTransparentColors.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXCheckGanttDisplayTaskNames.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DXGroupGanttAutomaticColors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupGanttAutomaticColors.ResumeLayout(False)
        Me.DXGroupGanttAutomaticColors.PerformLayout()
        Me.TLPanelGanttAutomaticColors.ResumeLayout(False)
        Me.TLPanelGanttAutomaticColors.PerformLayout()
        CType(Me.PalColorGanttTaskProbabilisticIteration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttTaskProbabilisticOriginal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttSummaryTaskProbabilisticIteration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttTaskProbabilisticBar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttTaskStandardIteration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttTaskStandardOriginal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttSummaryTaskProbabilisticOriginal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttTaskProbabilisticMarkers.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttTaskProbabilisticTails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttTaskBaselineOriginal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttSummaryTaskStandardIteration.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PalColorGanttSummaryTaskStandardOriginal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXTabPageCommon.ResumeLayout(False)
        Me.TLPanelCommon.ResumeLayout(False)
        Me.TLPanelCommon.PerformLayout()
        CType(Me.DXGroupCommonTickOrientation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DXGroupCommonTickOrientation.ResumeLayout(False)
        Me.DXGroupCommonTickOrientation.PerformLayout()
        Me.TLPanelCommonTickOrientation.ResumeLayout(False)
        CType(Me.PalRadioGroupCommonTickOrientation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BehaviorManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
