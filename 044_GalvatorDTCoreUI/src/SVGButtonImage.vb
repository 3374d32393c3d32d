''' <summary>
''' Used to identify the images contained in the SVGImageList.
''' </summary>
''' <remarks></remarks>
Public Enum SVGButtonImage
	'TOOLBARS
	None
	''' <summary>
	''' Values are implicit, counting up from None = 0, so AnimateGraph is 1. Inserting or
	''' reordering members renumbers every later one, which breaks anything that stores these
	''' values or matches them to image positions.
	''' </summary>
	AnimateGraph
	ArtistCumul
	ArtistCumulD
	ArtistDiscrete
	ArtistDrawCurve
	ArtistGeneral
	ArtistHistogram
	BrowseCallout
	CorrelationAdjustmentView
	CorrelationCoefficientView
	CorrelationGraphView
	CorrelationInstanceView
	DataStep
	IssuesView
	DistributionSimCumAsc
	DistributionSimCumAscOverlay
	DistributionSimCumDes
	DistributionSimCumDesOverlay
	DistributionSimDiscrete
	DistributionSimHistogram
	DistributionTheoCumAsc
	DistributionTheoCumAscOverlay
	DistributionTheoCumDes
	DistributionTheoCumDesOverlay
	DistributionTheoDensity
	DistributionTheoDiscrete
	DistributionTheoRelativeFreq
	EditAccept
	EditAdd
	EditCancel
	EditDefinition
	EditText
	[Error]
	Explore
	Export
	ExcelRangeSelector
	Filter
	FitBootstrap
	FitComparison
	FitPPPlot
	FitQQPlot
	FunctionProperties
	Heart
	Help
	Info
	Lock
	LogoAtRiskLarge 'non-toolbar glyphs
	LogoAtRiskSmall
	LogoEvolverLarge
	LogoNeuralToolsLarge
	LogoPrecisionTreeLarge
	LogoStatToolsLarge
	LogoTopRankLarge
	LogoCydavio
	ModelList
	MoveBack
	MoveBottom
	MoveDown
	MoveNext
	MoveReverse
	MoveTop
	MoveUp
	MultipleSimulations
	OperationPause
	OperationStart
	OperationStop
	Options
	Overlay
	ProductRiskSmallFormat
	Scenario
	Settings
	Spider
	SummaryBoxPlot
	SummaryLetterValue
	SummaryTrend
	TableView
	Tornado
	Warning
	''' <summary>
	''' Entries from here on follow the alphabetical run; add new names at the end.
	''' </summary>
	DropArrowDown
	DropArrowUp
	Watcher
	HideWatcher
	GanttStandard
	GanttProbabilistic
	GanttMarkerStart
	GanttMarkerEnd
	RecalculateResults
	WhatIfAnalysis
	PredictFolderOpen
	PredictFolderClose
End Enum
