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
	''' <summary>
	''' Names other parts use: new images, then names that spell an existing image another way.
	''' </summary>
	AddButton16x16
	ArrowDown
	ArrowUp
	BINoteEdit
	BootstrapAnalysis
	BoxPlot
	BriefcaseEmpty
	Bullet_Cross_23x23
	CloseWatcher
	CorrelationMatrix
	CumDist
	CumDistProDist
	DataSummary
	Delete
	DeleteButton16x16
	DeleteRed
	DistDisplayFormat
	DistDisplayFormat_CumulativeDefaultAscending
	DistDisplayFormat_CumulativeDefaultDescending
	DistDisplayFormat_CumulativeOverlayAscending
	DistDisplayFormat_CumulativeOverlayDescending
	DistDisplayFormat_DiscreteProbability
	DistDisplayFormat_ProbabilityDensity
	DistDisplayFormat_RelativeFrequency
	DistributionGraphMasterGraph
	Distributions
	Dropdown
	DropdownExplore
	Edit
	EditButton16x16
	Edit_DropDownMenu
	Empty
	ErrorPoint
	Excel
	ExcelGraph
	FailingDialogIcon
	Fit
	FitSummaryTable
	Galvator
	GearWheel
	Go
	GraphTypeDistribution
	Grid
	GridExport
	IMG_COLLAPSE
	IMG_EXPAND
	InstancesTable
	Issues
	IterationStep
	LetterValuePlot
	Lightbulb
	List
	MainlineExcel
	Minimize
	MoveDownButton16x16
	MoveUpButton16x16
	NextPage
	OverlayGraph
	Pause
	PauseEnabled
	PauseProcess
	PauseSimulation
	Play
	PlusBlue
	PreviousPage
	Print
	ProDist
	ProModelLockedIcon
	Range
	RangeSelection
	Report
	ReportWorksheetReportEq
	ResumeEnabled
	RiskDistributionSettings
	RiskOptimizeWatcherDisplayWindow
	RunProcess
	SelectCell
	ShowExcelRecalculations
	ShowWatcher
	Simulation
	SingleCellSourceRange
	SolverWarningsIcon
	StartSimulation
	[Stop]
	StopEnabled
	StopProcess
	StopSimulation
	SubsetFilter
	Summary
	SummaryLeftEgde
	SummaryRightEdge
	SummaryTrendGraph
	THIGanttProbalistic
	THIGanttStandard
	THIregression
	TableSourceRange
	Taskcomplete
	Taskstart
	TrendGraph
	WarnColumn
	XLSelect
	XLSelectPlus
	XLSelectPlusOpen
	XRev
	YRev
	fileRange
	ic_Error
	ic_Locked
	ic_Warning
	xlicon
	ExcelCellRange = ExcelRangeSelector
	ViewPP = FitPPPlot
	ViewQQ = FitQQPlot
	NoImage = None
	Move_Up = MoveUp
	Move_Down = MoveDown
End Enum
