' Stand-in for Excel's interop enums (Microsoft.Office.Interop.Excel); members the add-ins use, with Excel's values.
Namespace Global.Microsoft.Office.Interop.Excel
    Public Enum XlApplicationInternational
        xlCountryCode = 1
        xlCountrySetting = 2
        xlDecimalSeparator = 3
        xlThousandsSeparator = 4
        xlListSeparator = 5
        xlLeftBrace = 12
        xlRightBrace = 13
        xlColumnSeparator = 14
        xlRowSeparator = 15
        xlAlternateArraySeparator = 16
        xlDateSeparator = 17
        xlTimeSeparator = 18
        xlDateOrder = 32
        xlNonEnglishFunctions = 34
    End Enum
    Public Enum XlAxisCrosses
        xlAxisCrossesAutomatic = -4105
        xlAxisCrossesCustom = -4114
        xlAxisCrossesMaximum = 2
    End Enum
    Public Enum XlAxisGroup
        xlPrimary = 1
        xlSecondary = 2
    End Enum
    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum
    Public Enum XlBackground
        xlBackgroundTransparent = 2
    End Enum
    Public Enum XlBorderWeight
        xlHairline = 1
        xlThin = 2
        xlMedium = -4138
        xlThick = 4
    End Enum
    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum
    Public Enum XlBuiltInDialog
        xlDialogFunctionWizard = 450
    End Enum
    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum
    Public Enum XlCellType
        xlCellTypeConstants = 2
        xlCellTypeFormulas = -4123
        xlCellTypeBlanks = 4
        xlCellTypeLastCell = 11
    End Enum
    ''' <summary>
    ''' Each enum in this stub holds only some of Excel's members, with Excel's numbers. A value
    ''' outside them, such as another chart type, still converts but has no name here, so ToString
    ''' gives its number.
    ''' </summary>
    Public Enum XlChartType
        xlLine = 4
        xlColumnClustered = 51
        xlColumnStacked = 52
        xlBarClustered = 57
        xlBarStacked = 58
        xlXYScatterLines = 74
        xlXYScatterLinesNoMarkers = 75
        xlXYScatter = -4169
    End Enum
    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
        xlColorIndexNone = -4142
    End Enum
    Public Enum Constants
        xlAutomatic = -4105
        xlBar = 2
        xlBottom = -4107
        xlCenter = -4108
        xlGray50 = 17
        xlNone = -4142
    End Enum
    Public Enum XlConstants
        xlAutomatic = -4105
    End Enum
    Public Enum XlCutCopyMode
        xlCopy = 1
        xlCut = 2
    End Enum
    Public Enum XlDVAlertStyle
        xlValidAlertInformation = 3
    End Enum
    Public Enum XlDVType
        xlValidateList = 3
    End Enum
    Public Enum XlFormatConditionOperator
        xlBetween = 1
    End Enum
    Public Enum XlDataLabelPosition
        xlLabelPositionAbove = 0
        xlLabelPositionLeft = -4131
        xlLabelPositionRight = -4152
        xlLabelPositionOutsideEnd = 2
        xlLabelPositionInsideEnd = 3
        xlLabelPositionInsideBase = 4
    End Enum
    Public Enum XlDataLabelsType
        xlDataLabelsShowNone = -4142
        xlDataLabelsShowValue = 2
        xlDataLabelsShowLabel = 4
    End Enum
    Public Enum XlDeleteShiftDirection
        xlShiftUp = -4162
    End Enum
    Public Enum XlInsertShiftDirection
        xlShiftDown = -4121
        xlShiftToRight = -4161
    End Enum
    Public Enum XlDisplayUnit
        xlHundreds = -2
        xlThousands = -3
    End Enum
    Public Enum XlEnableCancelKey
        xlDisabled = 0
        xlInterrupt = 1
        xlErrorHandler = 2
    End Enum
    Public Enum XlEndStyleCap
        xlCap = 1
        xlNoCap = 2
    End Enum
    Public Enum XlErrorBarDirection
        xlX = -4168
        xlY = 1
    End Enum
    Public Enum XlErrorBarInclude
        xlErrorBarIncludeBoth = 1
        xlErrorBarIncludePlusValues = 2
        xlErrorBarIncludeMinusValues = 3
        xlErrorBarIncludeNone = -4142
    End Enum
    Public Enum XlErrorBarType
        xlErrorBarTypeCustom = -4114
        xlErrorBarTypeFixedValue = 1
        xlErrorBarTypePercent = 2
    End Enum
    Public Enum XlFileFormat
        xlAddIn = 18
        xlExcel5 = 39
        xlExcel9795 = 43
        xlOpenXMLWorkbook = 51
        xlOpenXMLWorkbookMacroEnabled = 52
        xlOpenXMLAddIn = 55
        xlExcel8 = 56
    End Enum
    Public Enum XlFindLookIn
        xlFormulas = -4123
        xlValues = -4163
    End Enum
    Public Enum XlFormatConditionType
        xlExpression = 2
    End Enum
    Public Enum XlHAlign
        xlHAlignGeneral = 1
        xlHAlignCenter = -4108
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
    End Enum
    Public Enum XlLegendPosition
        xlLegendPositionBottom = -4107
        xlLegendPositionRight = -4152
    End Enum
    Public Enum XlLineStyle
        xlContinuous = 1
        xlDashDot = 4
        xlDash = -4115
        xlDot = -4118
        xlDouble = -4119
        xlLineStyleNone = -4142
    End Enum
    Public Enum XlLinkType
        xlLinkTypeExcelLinks = 1
    End Enum
    Public Enum XlLookAt
        xlWhole = 1
        xlPart = 2
    End Enum
    Public Enum XlMarkerStyle
        xlMarkerStyleSquare = 1
        xlMarkerStyleDiamond = 2
        xlMarkerStyleTriangle = 3
        xlMarkerStyleCircle = 8
        xlMarkerStylePlus = 9
        xlMarkerStyleX = -4168
        xlMarkerStyleNone = -4142
    End Enum
    Public Enum XlMousePointer
        xlWait = 2
        xlDefault = -4143
    End Enum
    Public Enum XlOrientation
        xlHorizontal = -4128
        xlUpward = -4171
    End Enum
    Public Enum XlPasteSpecialOperation
        xlPasteSpecialOperationNone = -4142
    End Enum
    Public Enum XlPasteType
        xlPasteAll = -4104
        xlPasteFormats = -4122
        xlPasteFormulas = -4123
        xlPasteValues = -4163
    End Enum
    Public Enum XlPlacement
        xlMoveAndSize = 1
        xlMove = 2
        xlFreeFloating = 3
    End Enum
    Public Enum XlReferenceStyle
        xlA1 = 1
        xlR1C1 = -4150
    End Enum
    Public Enum XlRgbColor
        rgbBlack = 0
        rgbGray = 8421504
        rgbWhite = 16777215
    End Enum
    Public Enum XlRowCol
        xlRows = 1
        xlColumns = 2
    End Enum
    Public Enum XlScaleType
        xlScaleLinear = -4132
        xlScaleLogarithmic = -4133
    End Enum
    Public Enum XlSearchDirection
        xlNext = 1
        xlPrevious = 2
    End Enum
    Public Enum XlSearchOrder
        xlByRows = 1
        xlByColumns = 2
    End Enum
    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
    End Enum
    Public Enum XlSummaryColumn
        xlSummaryOnLeft = -4131
        xlSummaryOnRight = -4152
    End Enum
    Public Enum XlSummaryRow
        xlSummaryAbove = 0
        xlSummaryBelow = 1
    End Enum
    Public Enum XlThemeColor
        xlThemeColorLight1 = 2
        xlThemeColorDark2 = 3
        xlThemeColorLight2 = 4
        xlThemeColorAccent1 = 5
        xlThemeColorAccent3 = 7
    End Enum
    Public Enum XlThemeFont
        xlThemeFontMajor = 1
        xlThemeFontMinor = 2
    End Enum
    Public Enum XlTickLabelOrientation
        xlTickLabelOrientationHorizontal = -4128
        xlTickLabelOrientationUpward = -4171
        xlTickLabelOrientationVertical = -4166
    End Enum
    Public Enum XlTickLabelPosition
        xlTickLabelPositionLow = -4134
        xlTickLabelPositionNextToAxis = 4
        xlTickLabelPositionNone = -4142
    End Enum
    Public Enum XlTickMark
        xlTickMarkNone = -4142
        xlTickMarkOutside = 3
    End Enum
    Public Enum XlUnderlineStyle
        xlUnderlineStyleNone = -4142
    End Enum
    Public Enum XlVAlign
        xlVAlignBottom = -4107
        xlVAlignCenter = -4108
        xlVAlignTop = -4160
    End Enum
    Public Enum XlWindowState
        xlMinimized = -4140
        xlNormal = -4143
    End Enum
End Namespace
