Partial Public Class GraphingPreferencesDialog

    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements Galvator.Risk.MainUI.IGraphingPreferencesDialog

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()

        Me.TLPanelTrend.Size = New System.Drawing.Size(762, 457)
        Me.TLPanelTrend.TabIndex = 94

        'DXGroupTrendStatistics
        Me.DXGroupTrendStatistics.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupTrendStatistics.Appearance.Options.UseBackColor = True
        Me.DXGroupTrendStatistics.AutoSize = True
        Me.DXGroupTrendStatistics.Controls.Add(Me.TLPanelTrendStatistics)
        Me.DXGroupTrendStatistics.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupTrendStatistics.Location = New System.Drawing.Point(0, 183)
        Me.DXGroupTrendStatistics.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupTrendStatistics.Name = "DXGroupTrendStatistics"
        Me.DXGroupTrendStatistics.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupTrendStatistics.Size = New System.Drawing.Size(762, 113)
        Me.DXGroupTrendStatistics.TabIndex = 112
        Me.DXGroupTrendStatistics.Text = "Statistics"

        'TLPanelTrendStatistics
        Me.TLPanelTrendStatistics.AutoSize = True
        Me.TLPanelTrendStatistics.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelTrendStatistics.ColumnCount = 2
        Me.TLPanelTrendStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
        Me.TLPanelTrendStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 57.0!))
        Me.TLPanelTrendStatistics.Controls.Add(Me.PalEnumComboTrendOuterBandStatistic, 1, 2)
        Me.TLPanelTrendStatistics.Controls.Add(Me.PalEnumComboTrendCenterlineStatistic, 1, 0)
        Me.TLPanelTrendStatistics.Controls.Add(Me.DXLabelTrendCenterlineStatistic, 0, 0)
        Me.TLPanelTrendStatistics.Controls.Add(Me.DXLabelTrendOuterBandStatistic, 0, 2)
        Me.TLPanelTrendStatistics.Controls.Add(Me.DXLabelTrendInnerBandStatistic, 0, 1)
        Me.TLPanelTrendStatistics.Controls.Add(Me.PalEnumComboTrendInnerBandStatistic, 1, 1)
        Me.TLPanelTrendStatistics.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelTrendStatistics.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelTrendStatistics.Name = "TLPanelTrendStatistics"
        Me.TLPanelTrendStatistics.RowCount = 3
        Me.TLPanelTrendStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelTrendStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelTrendStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelTrendStatistics.Size = New System.Drawing.Size(744, 78)
        Me.TLPanelTrendStatistics.TabIndex = 113

        'PalEnumComboTrendOuterBandStatistic
        Me.PalEnumComboTrendOuterBandStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboTrendOuterBandStatistic.Location = New System.Drawing.Point(322, 55)
        Me.PalEnumComboTrendOuterBandStatistic.Name = "PalEnumComboTrendOuterBandStatistic"
        DirectCast(Me.PalEnumComboTrendOuterBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).AutoComplete = False
        DirectCast(Me.PalEnumComboTrendOuterBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        DirectCast(Me.PalEnumComboTrendOuterBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).DropDownRows = 8
        Me.PalEnumComboTrendOuterBandStatistic.SelectedEnum = Integer.MinValue
        Me.PalEnumComboTrendOuterBandStatistic.Size = New System.Drawing.Size(419, 20)
        Me.PalEnumComboTrendOuterBandStatistic.TabIndex = 121

        'PalEnumComboTrendCenterlineStatistic
        Me.PalEnumComboTrendCenterlineStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboTrendCenterlineStatistic.Location = New System.Drawing.Point(322, 3)
        Me.PalEnumComboTrendCenterlineStatistic.Name = "PalEnumComboTrendCenterlineStatistic"
        DirectCast(Me.PalEnumComboTrendCenterlineStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).AutoComplete = False
        DirectCast(Me.PalEnumComboTrendCenterlineStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboTrendCenterlineStatistic.SelectedEnum = Integer.MinValue
        Me.PalEnumComboTrendCenterlineStatistic.Size = New System.Drawing.Size(419, 20)
        Me.PalEnumComboTrendCenterlineStatistic.TabIndex = 115

        'DXLabelTrendCenterlineStatistic
        Me.DXLabelTrendCenterlineStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendCenterlineStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendCenterlineStatistic.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelTrendCenterlineStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendCenterlineStatistic.Name = "DXLabelTrendCenterlineStatistic"
        Me.DXLabelTrendCenterlineStatistic.Size = New System.Drawing.Size(49, 13)
        Me.DXLabelTrendCenterlineStatistic.TabIndex = 114
        Me.DXLabelTrendCenterlineStatistic.Text = "Ce&nterline"

        'DXLabelTrendOuterBandStatistic
        Me.DXLabelTrendOuterBandStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendOuterBandStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendOuterBandStatistic.Location = New System.Drawing.Point(3, 58)
        Me.DXLabelTrendOuterBandStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendOuterBandStatistic.Name = "DXLabelTrendOuterBandStatistic"
        Me.DXLabelTrendOuterBandStatistic.Size = New System.Drawing.Size(55, 13)
        Me.DXLabelTrendOuterBandStatistic.TabIndex = 120
        Me.DXLabelTrendOuterBandStatistic.Text = "O&uter Band"

        'DXLabelTrendInnerBandStatistic
        Me.DXLabelTrendInnerBandStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendInnerBandStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendInnerBandStatistic.Location = New System.Drawing.Point(3, 32)
        Me.DXLabelTrendInnerBandStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendInnerBandStatistic.Name = "DXLabelTrendInnerBandStatistic"
        Me.DXLabelTrendInnerBandStatistic.Size = New System.Drawing.Size(53, 13)
        Me.DXLabelTrendInnerBandStatistic.TabIndex = 117
        Me.DXLabelTrendInnerBandStatistic.Text = "Inner B&and"

        'PalEnumComboTrendInnerBandStatistic
        Me.PalEnumComboTrendInnerBandStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboTrendInnerBandStatistic.Location = New System.Drawing.Point(322, 29)
        Me.PalEnumComboTrendInnerBandStatistic.Name = "PalEnumComboTrendInnerBandStatistic"
        DirectCast(Me.PalEnumComboTrendInnerBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).AutoComplete = False
        DirectCast(Me.PalEnumComboTrendInnerBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        DirectCast(Me.PalEnumComboTrendInnerBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).DropDownRows = 8
        Me.PalEnumComboTrendInnerBandStatistic.SelectedEnum = Integer.MinValue
        Me.PalEnumComboTrendInnerBandStatistic.Size = New System.Drawing.Size(419, 20)
        Me.PalEnumComboTrendInnerBandStatistic.TabIndex = 118

        'DXGroupTrendDisplay
        Me.DXGroupTrendDisplay.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupTrendDisplay.Appearance.Options.UseBackColor = True
        Me.DXGroupTrendDisplay.AutoSize = True
        Me.DXGroupTrendDisplay.Controls.Add(Me.TLPanelTrendDisplay)
        Me.DXGroupTrendDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupTrendDisplay.Location = New System.Drawing.Point(0, 306)
        Me.DXGroupTrendDisplay.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupTrendDisplay.Name = "DXGroupTrendDisplay"
        Me.DXGroupTrendDisplay.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupTrendDisplay.Size = New System.Drawing.Size(762, 61)
        Me.DXGroupTrendDisplay.TabIndex = 123
        Me.DXGroupTrendDisplay.Text = "Display"

        'TLPanelTrendDisplay
        Me.TLPanelTrendDisplay.AutoSize = True
        Me.TLPanelTrendDisplay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelTrendDisplay.ColumnCount = 1
        Me.TLPanelTrendDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelTrendDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelTrendDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelTrendDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelTrendDisplay.Controls.Add(Me.DXCheckTrendDisplayLegend, 0, 0)
        Me.TLPanelTrendDisplay.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelTrendDisplay.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelTrendDisplay.Name = "TLPanelTrendDisplay"
        Me.TLPanelTrendDisplay.RowCount = 1
        Me.TLPanelTrendDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelTrendDisplay.Size = New System.Drawing.Size(744, 26)
        Me.TLPanelTrendDisplay.TabIndex = 124

        'DXCheckTrendDisplayLegend
        Me.DXCheckTrendDisplayLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckTrendDisplayLegend.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckTrendDisplayLegend.Name = "DXCheckTrendDisplayLegend"
        Me.DXCheckTrendDisplayLegend.Properties.Caption = "&Legend"
        Me.DXCheckTrendDisplayLegend.Size = New System.Drawing.Size(738, 20)
        Me.DXCheckTrendDisplayLegend.TabIndex = 125

        'DXGroupTrendAutomaticColors
        Me.DXGroupTrendAutomaticColors.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupTrendAutomaticColors.Appearance.Options.UseBackColor = True
        Me.DXGroupTrendAutomaticColors.AutoSize = True
        Me.DXGroupTrendAutomaticColors.Controls.Add(Me.TLPanelTrendAutomaticColors)
        Me.DXGroupTrendAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupTrendAutomaticColors.Location = New System.Drawing.Point(0, 8)
        Me.DXGroupTrendAutomaticColors.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
        Me.DXGroupTrendAutomaticColors.Name = "DXGroupTrendAutomaticColors"
        Me.DXGroupTrendAutomaticColors.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupTrendAutomaticColors.Size = New System.Drawing.Size(762, 165)
        Me.DXGroupTrendAutomaticColors.TabIndex = 95
        Me.DXGroupTrendAutomaticColors.Text = "Automatic Colors"

        'TLPanelTrendAutomaticColors
        Me.TLPanelTrendAutomaticColors.AutoSize = True
        Me.TLPanelTrendAutomaticColors.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelTrendAutomaticColors.ColumnCount = 2
        Me.TLPanelTrendAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
        Me.TLPanelTrendAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 57.0!))
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.DXLabelTrendHistoricalDataColor, 0, 4)
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.PalColorTrendHistoricalData, 1, 4)
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.DXLabelTrendSamplePathColor, 0, 3)
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.PalColorTrendSamplePath, 1, 3)
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.DXLabelTrendCenterlineColor, 0, 0)
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.DXLabelTrendInnerBandColor, 0, 1)
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.DXLabelTrendOuterBandColor, 0, 2)
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.PalColorTrendCenterline, 1, 0)
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.PalColorTrendInnerBand, 1, 1)
        Me.TLPanelTrendAutomaticColors.Controls.Add(Me.PalColorTrendOuterBand, 1, 2)
        Me.TLPanelTrendAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelTrendAutomaticColors.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelTrendAutomaticColors.Name = "TLPanelTrendAutomaticColors"
        Me.TLPanelTrendAutomaticColors.RowCount = 5
        Me.TLPanelTrendAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelTrendAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelTrendAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelTrendAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelTrendAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelTrendAutomaticColors.Size = New System.Drawing.Size(744, 130)
        Me.TLPanelTrendAutomaticColors.TabIndex = 96

        'DXLabelTrendHistoricalDataColor
        Me.DXLabelTrendHistoricalDataColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendHistoricalDataColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendHistoricalDataColor.Location = New System.Drawing.Point(3, 110)
        Me.DXLabelTrendHistoricalDataColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendHistoricalDataColor.Name = "DXLabelTrendHistoricalDataColor"
        Me.DXLabelTrendHistoricalDataColor.Size = New System.Drawing.Size(69, 13)
        Me.DXLabelTrendHistoricalDataColor.TabIndex = 109
        Me.DXLabelTrendHistoricalDataColor.Text = "&Historical Data"

        'PalColorTrendHistoricalData
        Me.PalColorTrendHistoricalData.DefaultColor = System.Drawing.Color.Black
        Me.PalColorTrendHistoricalData.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorTrendHistoricalData.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorTrendHistoricalData.Location = New System.Drawing.Point(322, 107)
        Me.PalColorTrendHistoricalData.Name = "PalColorTrendHistoricalData"
        DirectCast(Me.PalColorTrendHistoricalData.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        DirectCast(Me.PalColorTrendHistoricalData.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorTrendHistoricalData.SemitransparentDisplay = False
        Me.PalColorTrendHistoricalData.Size = New System.Drawing.Size(419, 20)
        Me.PalColorTrendHistoricalData.TabIndex = 110

        'DXLabelTrendSamplePathColor
        Me.DXLabelTrendSamplePathColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendSamplePathColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendSamplePathColor.Location = New System.Drawing.Point(3, 84)
        Me.DXLabelTrendSamplePathColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendSamplePathColor.Name = "DXLabelTrendSamplePathColor"
        Me.DXLabelTrendSamplePathColor.Size = New System.Drawing.Size(59, 13)
        Me.DXLabelTrendSamplePathColor.TabIndex = 106
        Me.DXLabelTrendSamplePathColor.Text = "Sample &Path"

        'PalColorTrendSamplePath
        Me.PalColorTrendSamplePath.DefaultColor = System.Drawing.Color.Black
        Me.PalColorTrendSamplePath.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorTrendSamplePath.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorTrendSamplePath.Location = New System.Drawing.Point(322, 81)
        Me.PalColorTrendSamplePath.Name = "PalColorTrendSamplePath"
        DirectCast(Me.PalColorTrendSamplePath.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        DirectCast(Me.PalColorTrendSamplePath.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorTrendSamplePath.SemitransparentDisplay = False
        Me.PalColorTrendSamplePath.Size = New System.Drawing.Size(419, 20)
        Me.PalColorTrendSamplePath.TabIndex = 107

        'DXLabelTrendCenterlineColor
        Me.DXLabelTrendCenterlineColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendCenterlineColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendCenterlineColor.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelTrendCenterlineColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendCenterlineColor.Name = "DXLabelTrendCenterlineColor"
        Me.DXLabelTrendCenterlineColor.Size = New System.Drawing.Size(49, 13)
        Me.DXLabelTrendCenterlineColor.TabIndex = 97
        Me.DXLabelTrendCenterlineColor.Text = "C&enterline"

        'DXLabelTrendInnerBandColor
        Me.DXLabelTrendInnerBandColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendInnerBandColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendInnerBandColor.Location = New System.Drawing.Point(3, 32)
        Me.DXLabelTrendInnerBandColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendInnerBandColor.Name = "DXLabelTrendInnerBandColor"
        Me.DXLabelTrendInnerBandColor.Size = New System.Drawing.Size(53, 13)
        Me.DXLabelTrendInnerBandColor.TabIndex = 100
        Me.DXLabelTrendInnerBandColor.Text = "&Inner Band"

        'DXLabelTrendOuterBandColor
        Me.DXLabelTrendOuterBandColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelTrendOuterBandColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelTrendOuterBandColor.Location = New System.Drawing.Point(3, 58)
        Me.DXLabelTrendOuterBandColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelTrendOuterBandColor.Name = "DXLabelTrendOuterBandColor"
        Me.DXLabelTrendOuterBandColor.Size = New System.Drawing.Size(55, 13)
        Me.DXLabelTrendOuterBandColor.TabIndex = 103
        Me.DXLabelTrendOuterBandColor.Text = "&Outer Band"

        'PalColorTrendCenterline
        Me.PalColorTrendCenterline.DefaultColor = System.Drawing.Color.Black
        Me.PalColorTrendCenterline.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorTrendCenterline.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorTrendCenterline.Location = New System.Drawing.Point(322, 3)
        Me.PalColorTrendCenterline.Name = "PalColorTrendCenterline"
        DirectCast(Me.PalColorTrendCenterline.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        DirectCast(Me.PalColorTrendCenterline.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorTrendCenterline.SemitransparentDisplay = False
        Me.PalColorTrendCenterline.Size = New System.Drawing.Size(419, 20)
        Me.PalColorTrendCenterline.TabIndex = 98

        'PalColorTrendInnerBand
        Me.PalColorTrendInnerBand.DefaultColor = System.Drawing.Color.Black
        Me.PalColorTrendInnerBand.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorTrendInnerBand.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorTrendInnerBand.Location = New System.Drawing.Point(322, 29)
        Me.PalColorTrendInnerBand.Name = "PalColorTrendInnerBand"
        DirectCast(Me.PalColorTrendInnerBand.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        DirectCast(Me.PalColorTrendInnerBand.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorTrendInnerBand.SemitransparentDisplay = False
        Me.PalColorTrendInnerBand.Size = New System.Drawing.Size(419, 20)
        Me.PalColorTrendInnerBand.TabIndex = 101

        'PalColorTrendOuterBand
        Me.PalColorTrendOuterBand.DefaultColor = System.Drawing.Color.Black
        Me.PalColorTrendOuterBand.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorTrendOuterBand.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorTrendOuterBand.Location = New System.Drawing.Point(322, 55)
        Me.PalColorTrendOuterBand.Name = "PalColorTrendOuterBand"
        DirectCast(Me.PalColorTrendOuterBand.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        DirectCast(Me.PalColorTrendOuterBand.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorTrendOuterBand.SemitransparentDisplay = False
        Me.PalColorTrendOuterBand.Size = New System.Drawing.Size(419, 20)
        Me.PalColorTrendOuterBand.TabIndex = 104

        'DXTabPageBoxplot
        Me.DXTabPageBoxplot.Controls.Add(Me.TLPanelBoxplot)
        Me.DXTabPageBoxplot.Name = "DXTabPageBoxplot"
        Me.DXTabPageBoxplot.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageBoxplot.Size = New System.Drawing.Size(772, 467)
        Me.DXTabPageBoxplot.Text = "&Boxplot"

        'TLPanelBoxplot
        Me.TLPanelBoxplot.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelBoxplot.ColumnCount = 1
        Me.TLPanelBoxplot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelBoxplot.Controls.Add(Me.DXGroupBoxplotStatistics, 0, 1)
        Me.TLPanelBoxplot.Controls.Add(Me.DXGroupBoxplotDisplay, 0, 2)
        Me.TLPanelBoxplot.Controls.Add(Me.DXGroupBoxplotAutomaticColors, 0, 0)
        Me.TLPanelBoxplot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelBoxplot.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelBoxplot.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelBoxplot.Name = "TLPanelBoxplot"
        Me.TLPanelBoxplot.RowCount = 4
        Me.TLPanelBoxplot.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplot.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplot.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelBoxplot.Size = New System.Drawing.Size(762, 457)
        Me.TLPanelBoxplot.TabIndex = 127

        'DXGroupBoxplotStatistics
        Me.DXGroupBoxplotStatistics.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupBoxplotStatistics.Appearance.Options.UseBackColor = True
        Me.DXGroupBoxplotStatistics.AutoSize = True
        Me.DXGroupBoxplotStatistics.Controls.Add(Me.TLPanelBoxplotStatistics)
        Me.DXGroupBoxplotStatistics.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupBoxplotStatistics.Location = New System.Drawing.Point(0, 79)
        Me.DXGroupBoxplotStatistics.Margin = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.DXGroupBoxplotStatistics.Name = "DXGroupBoxplotStatistics"
        Me.DXGroupBoxplotStatistics.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupBoxplotStatistics.Size = New System.Drawing.Size(762, 113)
        Me.DXGroupBoxplotStatistics.TabIndex = 133
        Me.DXGroupBoxplotStatistics.Text = "Statistics"

        'TLPanelBoxplotStatistics
        Me.TLPanelBoxplotStatistics.AutoSize = True
        Me.TLPanelBoxplotStatistics.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelBoxplotStatistics.ColumnCount = 2
        Me.TLPanelBoxplotStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
        Me.TLPanelBoxplotStatistics.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 57.0!))
        Me.TLPanelBoxplotStatistics.Controls.Add(Me.PalEnumComboBoxplotOuterBandStatistic, 1, 2)
        Me.TLPanelBoxplotStatistics.Controls.Add(Me.PalEnumComboBoxplotCenterlineStatistic, 1, 0)
        Me.TLPanelBoxplotStatistics.Controls.Add(Me.DXLabelBoxplotCenterlineStatistic, 0, 0)
        Me.TLPanelBoxplotStatistics.Controls.Add(Me.DXLabelBoxplotOuterBandStatistic, 0, 2)
        Me.TLPanelBoxplotStatistics.Controls.Add(Me.DXLabelBoxplotInnerBandStatistic, 0, 1)
        Me.TLPanelBoxplotStatistics.Controls.Add(Me.PalEnumComboBoxplotInnerBandStatistic, 1, 1)
        Me.TLPanelBoxplotStatistics.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelBoxplotStatistics.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelBoxplotStatistics.Name = "TLPanelBoxplotStatistics"
        Me.TLPanelBoxplotStatistics.RowCount = 3
        Me.TLPanelBoxplotStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplotStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplotStatistics.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplotStatistics.Size = New System.Drawing.Size(744, 78)
        Me.TLPanelBoxplotStatistics.TabIndex = 134

        'PalEnumComboBoxplotOuterBandStatistic
        Me.PalEnumComboBoxplotOuterBandStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboBoxplotOuterBandStatistic.Location = New System.Drawing.Point(322, 55)
        Me.PalEnumComboBoxplotOuterBandStatistic.Name = "PalEnumComboBoxplotOuterBandStatistic"
        DirectCast(Me.PalEnumComboBoxplotOuterBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).AutoComplete = False
        DirectCast(Me.PalEnumComboBoxplotOuterBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboBoxplotOuterBandStatistic.SelectedEnum = Integer.MinValue
        Me.PalEnumComboBoxplotOuterBandStatistic.Size = New System.Drawing.Size(419, 20)
        Me.PalEnumComboBoxplotOuterBandStatistic.TabIndex = 142

        'PalEnumComboBoxplotCenterlineStatistic
        Me.PalEnumComboBoxplotCenterlineStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboBoxplotCenterlineStatistic.Location = New System.Drawing.Point(322, 3)
        Me.PalEnumComboBoxplotCenterlineStatistic.Name = "PalEnumComboBoxplotCenterlineStatistic"
        DirectCast(Me.PalEnumComboBoxplotCenterlineStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).AutoComplete = False
        DirectCast(Me.PalEnumComboBoxplotCenterlineStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboBoxplotCenterlineStatistic.SelectedEnum = Integer.MinValue
        Me.PalEnumComboBoxplotCenterlineStatistic.Size = New System.Drawing.Size(419, 20)
        Me.PalEnumComboBoxplotCenterlineStatistic.TabIndex = 136

        'DXLabelBoxplotCenterlineStatistic
        Me.DXLabelBoxplotCenterlineStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelBoxplotCenterlineStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelBoxplotCenterlineStatistic.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelBoxplotCenterlineStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelBoxplotCenterlineStatistic.Name = "DXLabelBoxplotCenterlineStatistic"
        Me.DXLabelBoxplotCenterlineStatistic.Size = New System.Drawing.Size(49, 13)
        Me.DXLabelBoxplotCenterlineStatistic.TabIndex = 135
        Me.DXLabelBoxplotCenterlineStatistic.Text = "Ce&nterline"

        'DXLabelBoxplotOuterBandStatistic
        Me.DXLabelBoxplotOuterBandStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelBoxplotOuterBandStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelBoxplotOuterBandStatistic.Location = New System.Drawing.Point(3, 58)
        Me.DXLabelBoxplotOuterBandStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelBoxplotOuterBandStatistic.Name = "DXLabelBoxplotOuterBandStatistic"
        Me.DXLabelBoxplotOuterBandStatistic.Size = New System.Drawing.Size(55, 13)
        Me.DXLabelBoxplotOuterBandStatistic.TabIndex = 141
        Me.DXLabelBoxplotOuterBandStatistic.Text = "&Outer Band"

        'DXLabelBoxplotInnerBandStatistic
        Me.DXLabelBoxplotInnerBandStatistic.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelBoxplotInnerBandStatistic.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelBoxplotInnerBandStatistic.Location = New System.Drawing.Point(3, 32)
        Me.DXLabelBoxplotInnerBandStatistic.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelBoxplotInnerBandStatistic.Name = "DXLabelBoxplotInnerBandStatistic"
        Me.DXLabelBoxplotInnerBandStatistic.Size = New System.Drawing.Size(53, 13)
        Me.DXLabelBoxplotInnerBandStatistic.TabIndex = 138
        Me.DXLabelBoxplotInnerBandStatistic.Text = "&Inner Band"

        'PalEnumComboBoxplotInnerBandStatistic
        Me.PalEnumComboBoxplotInnerBandStatistic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboBoxplotInnerBandStatistic.Location = New System.Drawing.Point(322, 29)
        Me.PalEnumComboBoxplotInnerBandStatistic.Name = "PalEnumComboBoxplotInnerBandStatistic"
        DirectCast(Me.PalEnumComboBoxplotInnerBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).AutoComplete = False
        DirectCast(Me.PalEnumComboBoxplotInnerBandStatistic.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboBoxplotInnerBandStatistic.SelectedEnum = Integer.MinValue
        Me.PalEnumComboBoxplotInnerBandStatistic.Size = New System.Drawing.Size(419, 20)
        Me.PalEnumComboBoxplotInnerBandStatistic.TabIndex = 139

        'DXGroupBoxplotDisplay
        Me.DXGroupBoxplotDisplay.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupBoxplotDisplay.Appearance.Options.UseBackColor = True
        Me.DXGroupBoxplotDisplay.AutoSize = True
        Me.DXGroupBoxplotDisplay.Controls.Add(Me.TLPanelBoxplotDisplay)
        Me.DXGroupBoxplotDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupBoxplotDisplay.Location = New System.Drawing.Point(0, 202)
        Me.DXGroupBoxplotDisplay.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupBoxplotDisplay.Name = "DXGroupBoxplotDisplay"
        Me.DXGroupBoxplotDisplay.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupBoxplotDisplay.Size = New System.Drawing.Size(762, 113)
        Me.DXGroupBoxplotDisplay.TabIndex = 144
        Me.DXGroupBoxplotDisplay.Text = "Display"

        'TLPanelBoxplotDisplay
        Me.TLPanelBoxplotDisplay.AutoSize = True
        Me.TLPanelBoxplotDisplay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelBoxplotDisplay.ColumnCount = 2
        Me.TLPanelBoxplotDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelBoxplotDisplay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TLPanelBoxplotDisplay.Controls.Add(Me.PalEnumComboBoxplotLegendView, 1, 0)
        Me.TLPanelBoxplotDisplay.Controls.Add(Me.DXCheckBoxplotDisplayOutliers, 0, 2)
        Me.TLPanelBoxplotDisplay.Controls.Add(Me.DXCheckBoxplotDisplayCenterlineLabels, 0, 1)
        Me.TLPanelBoxplotDisplay.Controls.Add(Me.DXCheckBoxplotDisplayLegend, 0, 0)
        Me.TLPanelBoxplotDisplay.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelBoxplotDisplay.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelBoxplotDisplay.Name = "TLPanelBoxplotDisplay"
        Me.TLPanelBoxplotDisplay.RowCount = 3
        Me.TLPanelBoxplotDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplotDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplotDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplotDisplay.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TLPanelBoxplotDisplay.Size = New System.Drawing.Size(744, 78)
        Me.TLPanelBoxplotDisplay.TabIndex = 145

        'PalEnumComboBoxplotLegendView
        Me.PalEnumComboBoxplotLegendView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboBoxplotLegendView.Location = New System.Drawing.Point(375, 3)
        Me.PalEnumComboBoxplotLegendView.Name = "PalEnumComboBoxplotLegendView"
        DirectCast(Me.PalEnumComboBoxplotLegendView.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).AutoComplete = False
        DirectCast(Me.PalEnumComboBoxplotLegendView.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboBoxplotLegendView.SelectedEnum = Integer.MinValue
        Me.PalEnumComboBoxplotLegendView.Size = New System.Drawing.Size(366, 20)
        Me.PalEnumComboBoxplotLegendView.TabIndex = 147

        'DXCheckBoxplotDisplayOutliers
        Me.TLPanelBoxplotDisplay.SetColumnSpan(Me.DXCheckBoxplotDisplayOutliers, 2)
        Me.DXCheckBoxplotDisplayOutliers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckBoxplotDisplayOutliers.Location = New System.Drawing.Point(3, 55)
        Me.DXCheckBoxplotDisplayOutliers.Name = "DXCheckBoxplotDisplayOutliers"
        Me.DXCheckBoxplotDisplayOutliers.Properties.Caption = "Outli&ers"
        Me.DXCheckBoxplotDisplayOutliers.Size = New System.Drawing.Size(738, 20)
        Me.DXCheckBoxplotDisplayOutliers.TabIndex = 150

        'DXCheckBoxplotDisplayCenterlineLabels
        Me.TLPanelBoxplotDisplay.SetColumnSpan(Me.DXCheckBoxplotDisplayCenterlineLabels, 2)
        Me.DXCheckBoxplotDisplayCenterlineLabels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckBoxplotDisplayCenterlineLabels.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckBoxplotDisplayCenterlineLabels.Name = "DXCheckBoxplotDisplayCenterlineLabels"
        Me.DXCheckBoxplotDisplayCenterlineLabels.Properties.Caption = "Centerline L&abels"
        Me.DXCheckBoxplotDisplayCenterlineLabels.Size = New System.Drawing.Size(738, 20)
        Me.DXCheckBoxplotDisplayCenterlineLabels.TabIndex = 149

        'DXCheckBoxplotDisplayLegend
        Me.DXCheckBoxplotDisplayLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckBoxplotDisplayLegend.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckBoxplotDisplayLegend.Name = "DXCheckBoxplotDisplayLegend"
        Me.DXCheckBoxplotDisplayLegend.Properties.Caption = "&Legend"
        Me.DXCheckBoxplotDisplayLegend.Size = New System.Drawing.Size(366, 20)
        Me.DXCheckBoxplotDisplayLegend.TabIndex = 146

        'DXGroupBoxplotAutomaticColors
        Me.DXGroupBoxplotAutomaticColors.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupBoxplotAutomaticColors.Appearance.Options.UseBackColor = True
        Me.DXGroupBoxplotAutomaticColors.AutoSize = True
        Me.DXGroupBoxplotAutomaticColors.Controls.Add(Me.TLPanelBoxplotAutomaticColors)
        Me.DXGroupBoxplotAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupBoxplotAutomaticColors.Location = New System.Drawing.Point(0, 8)
        Me.DXGroupBoxplotAutomaticColors.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
        Me.DXGroupBoxplotAutomaticColors.Name = "DXGroupBoxplotAutomaticColors"
        Me.DXGroupBoxplotAutomaticColors.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupBoxplotAutomaticColors.Size = New System.Drawing.Size(762, 61)
        Me.DXGroupBoxplotAutomaticColors.TabIndex = 128
        Me.DXGroupBoxplotAutomaticColors.Text = "Automatic Colors"

        'TLPanelBoxplotAutomaticColors
        Me.TLPanelBoxplotAutomaticColors.AutoSize = True
        Me.TLPanelBoxplotAutomaticColors.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelBoxplotAutomaticColors.ColumnCount = 2
        Me.TLPanelBoxplotAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
        Me.TLPanelBoxplotAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 57.0!))
        Me.TLPanelBoxplotAutomaticColors.Controls.Add(Me.DXLabelBoxplotBoxFillColor, 0, 0)
        Me.TLPanelBoxplotAutomaticColors.Controls.Add(Me.PalColorBoxplotBoxFill, 1, 0)
        Me.TLPanelBoxplotAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelBoxplotAutomaticColors.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelBoxplotAutomaticColors.Name = "TLPanelBoxplotAutomaticColors"
        Me.TLPanelBoxplotAutomaticColors.RowCount = 1
        Me.TLPanelBoxplotAutomaticColors.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelBoxplotAutomaticColors.Size = New System.Drawing.Size(744, 26)
        Me.TLPanelBoxplotAutomaticColors.TabIndex = 129

        'DXLabelBoxplotBoxFillColor
        Me.DXLabelBoxplotBoxFillColor.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DXLabelBoxplotBoxFillColor.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXLabelBoxplotBoxFillColor.Location = New System.Drawing.Point(3, 6)
        Me.DXLabelBoxplotBoxFillColor.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.DXLabelBoxplotBoxFillColor.Name = "DXLabelBoxplotBoxFillColor"
        Me.DXLabelBoxplotBoxFillColor.Size = New System.Drawing.Size(33, 13)
        Me.DXLabelBoxplotBoxFillColor.TabIndex = 130
        Me.DXLabelBoxplotBoxFillColor.Text = "Box &Fill"

        'PalColorBoxplotBoxFill
        Me.PalColorBoxplotBoxFill.DefaultColor = System.Drawing.Color.Black
        Me.PalColorBoxplotBoxFill.Dock = System.Windows.Forms.DockStyle.Top
        Me.PalColorBoxplotBoxFill.EditValue = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PalColorBoxplotBoxFill.Location = New System.Drawing.Point(322, 3)
        Me.PalColorBoxplotBoxFill.Name = "PalColorBoxplotBoxFill"
        DirectCast(Me.PalColorBoxplotBoxFill.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).AutomaticColor = System.Drawing.Color.Black
        DirectCast(Me.PalColorBoxplotBoxFill.Properties, DevExpress.XtraEditors.Repository.RepositoryItemColorPickEdit).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalColorBoxplotBoxFill.SemitransparentDisplay = False
        Me.PalColorBoxplotBoxFill.Size = New System.Drawing.Size(419, 20)
        Me.PalColorBoxplotBoxFill.TabIndex = 131

        'DXTabPageLetterValue
        Me.DXTabPageLetterValue.Controls.Add(Me.TLPanelLetterValue)
        Me.DXTabPageLetterValue.Name = "DXTabPageLetterValue"
        Me.DXTabPageLetterValue.Padding = New System.Windows.Forms.Padding(5)
        Me.DXTabPageLetterValue.Size = New System.Drawing.Size(772, 467)
        Me.DXTabPageLetterValue.Text = "Letter &Value"

        'TLPanelLetterValue
        Me.TLPanelLetterValue.BackColor = System.Drawing.Color.Transparent
        Me.TLPanelLetterValue.ColumnCount = 1
        Me.TLPanelLetterValue.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelLetterValue.Controls.Add(Me.DXGroupLetterValueDisplay, 0, 2)
        Me.TLPanelLetterValue.Controls.Add(Me.DXGroupLetterValueAutomaticColors, 0, 0)
        Me.TLPanelLetterValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TLPanelLetterValue.Location = New System.Drawing.Point(5, 5)
        Me.TLPanelLetterValue.Margin = New System.Windows.Forms.Padding(0)
        Me.TLPanelLetterValue.Name = "TLPanelLetterValue"
        Me.TLPanelLetterValue.RowCount = 4
        Me.TLPanelLetterValue.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLetterValue.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLetterValue.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLetterValue.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TLPanelLetterValue.Size = New System.Drawing.Size(762, 457)
        Me.TLPanelLetterValue.TabIndex = 152

        'DXGroupLetterValueDisplay
        Me.DXGroupLetterValueDisplay.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupLetterValueDisplay.Appearance.Options.UseBackColor = True
        Me.DXGroupLetterValueDisplay.AutoSize = True
        Me.DXGroupLetterValueDisplay.Controls.Add(Me.TLPanelLetter)
        Me.DXGroupLetterValueDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXGroupLetterValueDisplay.Location = New System.Drawing.Point(0, 79)
        Me.DXGroupLetterValueDisplay.Margin = New System.Windows.Forms.Padding(0)
        Me.DXGroupLetterValueDisplay.Name = "DXGroupLetterValueDisplay"
        Me.DXGroupLetterValueDisplay.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupLetterValueDisplay.Size = New System.Drawing.Size(762, 87)
        Me.DXGroupLetterValueDisplay.TabIndex = 158
        Me.DXGroupLetterValueDisplay.Text = "Display"

        'TLPanelLetter
        Me.TLPanelLetter.AutoSize = True
        Me.TLPanelLetter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelLetter.ColumnCount = 2
        Me.TLPanelLetter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.23912!))
        Me.TLPanelLetter.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 56.76088!))
        Me.TLPanelLetter.Controls.Add(Me.PalEnumComboLetterValueLegendView, 1, 0)
        Me.TLPanelLetter.Controls.Add(Me.DXCheckLetterValueDisplayCenterlineLabels, 0, 1)
        Me.TLPanelLetter.Controls.Add(Me.DXCheckLetterValueDisplayLegend, 0, 0)
        Me.TLPanelLetter.Dock = System.Windows.Forms.DockStyle.Top
        Me.TLPanelLetter.Location = New System.Drawing.Point(9, 28)
        Me.TLPanelLetter.Name = "TLPanelLetter"
        Me.TLPanelLetter.RowCount = 3
        Me.TLPanelLetter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLetter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLetter.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TLPanelLetter.Size = New System.Drawing.Size(744, 52)
        Me.TLPanelLetter.TabIndex = 159

        'PalEnumComboLetterValueLegendView
        Me.PalEnumComboLetterValueLegendView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PalEnumComboLetterValueLegendView.Location = New System.Drawing.Point(324, 3)
        Me.PalEnumComboLetterValueLegendView.Name = "PalEnumComboLetterValueLegendView"
        DirectCast(Me.PalEnumComboLetterValueLegendView.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).AutoComplete = False
        DirectCast(Me.PalEnumComboLetterValueLegendView.Properties, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PalEnumComboLetterValueLegendView.SelectedEnum = Integer.MinValue
        Me.PalEnumComboLetterValueLegendView.Size = New System.Drawing.Size(417, 20)
        Me.PalEnumComboLetterValueLegendView.TabIndex = 161

        'DXCheckLetterValueDisplayCenterlineLabels
        Me.TLPanelLetter.SetColumnSpan(Me.DXCheckLetterValueDisplayCenterlineLabels, 2)
        Me.DXCheckLetterValueDisplayCenterlineLabels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckLetterValueDisplayCenterlineLabels.Location = New System.Drawing.Point(3, 29)
        Me.DXCheckLetterValueDisplayCenterlineLabels.Name = "DXCheckLetterValueDisplayCenterlineLabels"
        Me.DXCheckLetterValueDisplayCenterlineLabels.Properties.Caption = "Centerline L&abels"
        Me.DXCheckLetterValueDisplayCenterlineLabels.Size = New System.Drawing.Size(738, 20)
        Me.DXCheckLetterValueDisplayCenterlineLabels.TabIndex = 163

        'DXCheckLetterValueDisplayLegend
        Me.DXCheckLetterValueDisplayLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DXCheckLetterValueDisplayLegend.Location = New System.Drawing.Point(3, 3)
        Me.DXCheckLetterValueDisplayLegend.Name = "DXCheckLetterValueDisplayLegend"
        Me.DXCheckLetterValueDisplayLegend.Properties.Caption = "&Legend"
        Me.DXCheckLetterValueDisplayLegend.Size = New System.Drawing.Size(315, 20)
        Me.DXCheckLetterValueDisplayLegend.TabIndex = 160

        'DXGroupLetterValueAutomaticColors
        Me.DXGroupLetterValueAutomaticColors.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.DXGroupLetterValueAutomaticColors.Appearance.Options.UseBackColor = True
        Me.DXGroupLetterValueAutomaticColors.AutoSize = True
        Me.DXGroupLetterValueAutomaticColors.Controls.Add(Me.TLPanelLetterValueAutomaticColors)
        Me.DXGroupLetterValueAutomaticColors.Dock = System.Windows.Forms.DockStyle.Top
        Me.DXGroupLetterValueAutomaticColors.Location = New System.Drawing.Point(0, 8)
        Me.DXGroupLetterValueAutomaticColors.Margin = New System.Windows.Forms.Padding(0, 8, 0, 10)
        Me.DXGroupLetterValueAutomaticColors.Name = "DXGroupLetterValueAutomaticColors"
        Me.DXGroupLetterValueAutomaticColors.Padding = New System.Windows.Forms.Padding(7, 5, 7, 5)
        Me.DXGroupLetterValueAutomaticColors.Size = New System.Drawing.Size(762, 61)
        Me.DXGroupLetterValueAutomaticColors.TabIndex = 153
        Me.DXGroupLetterValueAutomaticColors.Text = "Automatic Colors"

        'TLPanelLetterValueAutomaticColors
        Me.TLPanelLetterValueAutomaticColors.AutoSize = True
        Me.TLPanelLetterValueAutomaticColors.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TLPanelLetterValueAutomaticColors.ColumnCount = 2
        Me.TLPanelLetterValueAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.0!))
        Me.TLPanelLetterValueAutomaticColors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 57.0!))
        Me.TLPanelLetterValueAutomaticColors.Controls.Add(Me.DXLabelLetterValueBoxFillColor, 0, 0)
        Me.TLPanelLetterValueAutomaticColors.Controls.Add(Me.PalColorLetterValueBoxFill, 1, 0)

    End Sub

#End Region
End Class
