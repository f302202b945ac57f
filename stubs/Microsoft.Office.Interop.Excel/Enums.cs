// Stands in for Excel's interop enumerations (Office is a host these machines lack); the values are the ones Office
// documents.
namespace Microsoft.Office.Interop.Excel
{
    public enum XlChartType
    {
        xlColumnClustered = 51, xlColumnStacked = 52, xlColumnStacked100 = 53, xl3DColumnClustered = 54, xl3DColumnStacked = 55,
        xl3DColumnStacked100 = 56, xlBarClustered = 57, xlBarStacked = 58, xlBarStacked100 = 59, xl3DBarClustered = 60,
        xl3DBarStacked = 61, xl3DBarStacked100 = 62, xlLineStacked = 63, xlLineStacked100 = 64, xlLineMarkers = 65,
        xlLineMarkersStacked = 66, xlLineMarkersStacked100 = 67, xlPieOfPie = 68, xlPieExploded = 69, xl3DPieExploded = 70,
        xlBarOfPie = 71, xlXYScatterSmooth = 72, xlXYScatterSmoothNoMarkers = 73, xlXYScatterLines = 74, xlXYScatterLinesNoMarkers = 75,
        xlAreaStacked = 76, xlAreaStacked100 = 77, xl3DAreaStacked = 78, xl3DAreaStacked100 = 79, xlDoughnutExploded = 80,
        xlRadarMarkers = 81, xlRadarFilled = 82, xlSurface = 83, xlSurfaceWireframe = 84, xlSurfaceTopView = 85,
        xlSurfaceTopViewWireframe = 86, xlBubble = 15, xlBubble3DEffect = 87, xlStockHLC = 88, xlStockOHLC = 89, xlStockVHLC = 90,
        xlStockVOHLC = 91, xlCylinderColClustered = 92, xlCylinderColStacked = 93, xlCylinderColStacked100 = 94,
        xlCylinderBarClustered = 95, xlCylinderBarStacked = 96, xlCylinderBarStacked100 = 97, xlCylinderCol = 98,
        xlConeColClustered = 99, xlConeColStacked = 100, xlConeColStacked100 = 101, xlConeBarClustered = 102, xlConeBarStacked = 103,
        xlConeBarStacked100 = 104, xlConeCol = 105, xlPyramidColClustered = 106, xlPyramidColStacked = 107,
        xlPyramidColStacked100 = 108, xlPyramidBarClustered = 109, xlPyramidBarStacked = 110, xlPyramidBarStacked100 = 111,
        xlPyramidCol = 112, xl3DColumn = -4100, xlLine = 4, xl3DLine = -4101, xl3DPie = -4102, xlPie = 5, xlXYScatter = -4169,
        xl3DArea = -4098, xlArea = 1, xlDoughnut = -4120, xlRadar = -4151
    }

    public enum XlBordersIndex { xlDiagonalDown = 5, xlDiagonalUp = 6, xlEdgeLeft = 7, xlEdgeTop = 8, xlEdgeBottom = 9, xlEdgeRight = 10, xlInsideVertical = 11, xlInsideHorizontal = 12 }
    public enum XlPictureAppearance { xlScreen = 1, xlPrinter = 2 }
    public enum XlCopyPictureFormat { xlPicture = -4147, xlBitmap = 2 }
    public enum XlLineStyle { xlContinuous = 1, xlDash = -4115, xlDashDot = 4, xlDashDotDot = 5, xlDot = -4118, xlDouble = -4119, xlSlantDashDot = 13, xlLineStyleNone = -4142 }
    public enum XlAxisType { xlCategory = 1, xlValue = 2, xlSeriesAxis = 3 }
    public enum XlAxisGroup { xlPrimary = 1, xlSecondary = 2 }
    public enum XlSheetVisibility { xlSheetVisible = -1, xlSheetHidden = 0, xlSheetVeryHidden = 2 }

    public enum XlDataLabelPosition
    {
        xlLabelPositionCenter = -4108, xlLabelPositionAbove = 0, xlLabelPositionBelow = 1, xlLabelPositionLeft = -4131,
        xlLabelPositionRight = -4152, xlLabelPositionOutsideEnd = 2, xlLabelPositionInsideEnd = 3, xlLabelPositionInsideBase = 4,
        xlLabelPositionBestFit = 5, xlLabelPositionMixed = 6, xlLabelPositionCustom = 7
    }

    public enum XlColorIndex { xlColorIndexAutomatic = -4105, xlColorIndexNone = -4142 }
    public enum XlBorderWeight { xlHairline = 1, xlThin = 2, xlMedium = -4138, xlThick = 4 }
    public enum XlPattern { xlPatternAutomatic = -4105, xlPatternNone = -4142, xlPatternSolid = 1, xlPatternGray50 = -4125, xlPatternGray25 = -4124 }

    public enum XlThemeColor
    {
        xlThemeColorDark1 = 1, xlThemeColorLight1 = 2, xlThemeColorDark2 = 3, xlThemeColorLight2 = 4, xlThemeColorAccent1 = 5,
        xlThemeColorAccent2 = 6, xlThemeColorAccent3 = 7, xlThemeColorAccent4 = 8, xlThemeColorAccent5 = 9, xlThemeColorAccent6 = 10,
        xlThemeColorHyperlink = 11, xlThemeColorFollowedHyperlink = 12
    }

    public enum XlUnderlineStyle { xlUnderlineStyleNone = -4142, xlUnderlineStyleSingle = 2, xlUnderlineStyleDouble = -4119, xlUnderlineStyleSingleAccounting = 4, xlUnderlineStyleDoubleAccounting = 5 }
    public enum XlHAlign { xlHAlignCenter = -4108, xlHAlignCenterAcrossSelection = 7, xlHAlignDistributed = -4117, xlHAlignFill = 5, xlHAlignGeneral = 1, xlHAlignJustify = -4130, xlHAlignLeft = -4131, xlHAlignRight = -4152 }
    public enum XlVAlign { xlVAlignBottom = -4107, xlVAlignCenter = -4108, xlVAlignDistributed = -4117, xlVAlignJustify = -4130, xlVAlignTop = -4160 }
    public enum Constants { xlAutomatic = -4105, xlCombination = -4111, xlNone = -4142, xlTop = -4160, xlBottom = -4107, xlLeft = -4131, xlRight = -4152, xlCenter = -4108 }
    public enum XlDirection { xlDown = -4121, xlToLeft = -4159, xlToRight = -4161, xlUp = -4162 }
    public enum XlTickMark { xlTickMarkCross = 4, xlTickMarkInside = 2, xlTickMarkNone = -4142, xlTickMarkOutside = 3 }
    public enum XlThemeFont { xlThemeFontNone = 0, xlThemeFontMajor = 1, xlThemeFontMinor = 2 }
    public enum XlCalculation { xlCalculationAutomatic = -4105, xlCalculationManual = -4135, xlCalculationSemiautomatic = 2 }

    public enum XlFileFormat
    {
        xlAddIn = 18, xlCSV = 6, xlCSVMac = 22, xlCSVMSDOS = 24, xlCSVWindows = 23, xlCurrentPlatformText = -4158, xlDBF2 = 7, xlDBF3 = 8,
        xlDBF4 = 11, xlDIF = 9, xlExcel12 = 50, xlExcel2 = 16, xlExcel2FarEast = 27, xlExcel3 = 29, xlExcel4 = 33, xlExcel4Workbook = 35,
        xlExcel5 = 39, xlExcel8 = 56, xlExcel9795 = 43, xlHtml = 44, xlOpenDocumentSpreadsheet = 60, xlOpenXMLAddIn = 55,
        xlOpenXMLTemplate = 54, xlOpenXMLTemplateMacroEnabled = 53, xlOpenXMLWorkbook = 51, xlOpenXMLWorkbookMacroEnabled = 52,
        xlSYLK = 2, xlTemplate = 17, xlTextMac = 19, xlTextMSDOS = 21, xlTextPrinter = 36, xlTextWindows = 20, xlUnicodeText = 42,
        xlWebArchive = 45, xlWJ2WD1 = 14, xlWJ3 = 40, xlWJ3FJ3 = 41, xlWK1 = 5, xlWK1ALL = 31, xlWK1FMT = 30, xlWK3 = 15, xlWK3FM3 = 32,
        xlWK4 = 38, xlWKS = 4, xlWorkbookNormal = -4143, xlWorks2FarEast = 28, xlWQ1 = 34, xlXMLSpreadsheet = 46, xlWorkbookDefault = 51
    }

    public enum XlMarkerStyle { xlMarkerStyleAutomatic = -4105, xlMarkerStyleNone = -4142, xlMarkerStyleSquare = 1, xlMarkerStyleDiamond = 2, xlMarkerStyleTriangle = 3, xlMarkerStyleX = -4168, xlMarkerStyleStar = 5, xlMarkerStyleDot = -4118, xlMarkerStyleDash = -4115, xlMarkerStyleCircle = 8, xlMarkerStylePlus = 9, xlMarkerStylePicture = -4147 }
    public enum XlCellType { xlCellTypeConstants = 2, xlCellTypeFormulas = -4123, xlCellTypeBlanks = 4, xlCellTypeLastCell = 11, xlCellTypeVisible = 12, xlCellTypeComments = -4144 }
    public enum XlSpecialCellsValue { xlNumbers = 1, xlTextValues = 2, xlLogical = 4, xlErrors = 16 }
    public enum XlReferenceStyle { xlA1 = 1, xlR1C1 = -4150 }
    public enum XlWindowState { xlMaximized = -4137, xlMinimized = -4140, xlNormal = -4143 }
    public enum XlPlacement { xlMoveAndSize = 1, xlMove = 2, xlFreeFloating = 3 }
    public enum XlDataLabelsType { xlDataLabelsShowNone = -4142, xlDataLabelsShowValue = 2, xlDataLabelsShowPercent = 3, xlDataLabelsShowLabel = 4, xlDataLabelsShowLabelAndPercent = 5, xlDataLabelsShowBubbleSizes = 6 }
    public enum XlCorruptLoad { xlNormalLoad = 0, xlRepairFile = 1, xlExtractData = 2 }
    public enum XlLink { xlExcelLinks = 1, xlOLELinks = 2, xlPublishers = 5, xlSubscribers = 6 }
    public enum XlLinkType { xlLinkTypeExcelLinks = 1, xlLinkTypeOLELinks = 2 }
    public enum XlTickLabelPosition { xlTickLabelPositionHigh = -4127, xlTickLabelPositionLow = -4134, xlTickLabelPositionNextToAxis = 4, xlTickLabelPositionNone = -4142 }
    public enum XlAxisCrosses { xlAxisCrossesAutomatic = -4105, xlAxisCrossesCustom = -4114, xlAxisCrossesMaximum = 2, xlAxisCrossesMinimum = 4 }
    public enum XlLegendPosition { xlLegendPositionBottom = -4107, xlLegendPositionCorner = 2, xlLegendPositionCustom = -4161, xlLegendPositionLeft = -4131, xlLegendPositionRight = -4152, xlLegendPositionTop = -4160 }
    public enum XlChartElementPosition { xlChartElementPositionAutomatic = -4105, xlChartElementPositionCustom = -4114 }
    public enum XlSaveAction { xlSaveChanges = 1, xlDoNotSaveChanges = 2 }
    public enum XlWindowView { xlNormalView = 1, xlPageBreakPreview = 2, xlPageLayoutView = 3 }
    public enum XlPrintErrors { xlPrintErrorsDisplayed = 0, xlPrintErrorsBlank = 1, xlPrintErrorsDash = 2, xlPrintErrorsNA = 3 }
    public enum XlPasteType { xlPasteAll = -4104, xlPasteAllUsingSourceTheme = 13, xlPasteAllExceptBorders = 7, xlPasteColumnWidths = 8, xlPasteFormats = -4122, xlPasteFormulas = -4123, xlPasteValues = -4163 }
    public enum XlPasteSpecialOperation { xlPasteSpecialOperationNone = -4142, xlPasteSpecialOperationAdd = 2, xlPasteSpecialOperationSubtract = 3, xlPasteSpecialOperationMultiply = 4, xlPasteSpecialOperationDivide = 5 }
    public enum XlBackground { xlBackgroundAutomatic = -4105, xlBackgroundOpaque = 3, xlBackgroundTransparent = 2 }
    public enum XlErrorBarDirection { xlX = -4168, xlY = 1 }
    public enum XlErrorBarInclude { xlErrorBarIncludeBoth = 1, xlErrorBarIncludeMinusValues = 3, xlErrorBarIncludePlusValues = 2, xlErrorBarIncludeNone = -4142 }
    public enum XlErrorBarType { xlErrorBarTypeCustom = -4114, xlErrorBarTypeFixedValue = 1, xlErrorBarTypePercent = 2, xlErrorBarTypeStDev = -4155, xlErrorBarTypeStError = 4 }
    public enum XlEndStyleCap { xlCap = 1, xlNoCap = 2 }
    public enum XlSheetType { xlChart = -4109, xlDialogSheet = -4116, xlExcel4IntlMacroSheet = 4, xlExcel4MacroSheet = 3, xlWorksheet = -4167 }
    public enum XlWBATemplate { xlWBATChart = -4109, xlWBATExcel4IntlMacroSheet = 4, xlWBATExcel4MacroSheet = 3, xlWBATWorksheet = -4167 }
    public enum XlDisplayDrawingObjects { xlDisplayShapes = -4104, xlHide = 3, xlPlaceholders = 2 }
    public enum XlRowCol { xlColumns = 2, xlRows = 1 }
    public enum XlSearchOrder { xlByColumns = 2, xlByRows = 1 }
    public enum XlLookAt { xlPart = 2, xlWhole = 1 }
    public enum XlFindLookIn { xlFormulas = -4123, xlValues = -4163, xlComments = -4144 }
    public enum XlSearchDirection { xlNext = 1, xlPrevious = 2 }
    public enum XlInsertShiftDirection { xlShiftDown = -4121, xlShiftToRight = -4161 }
    public enum XlDeleteShiftDirection { xlShiftToLeft = -4159, xlShiftUp = -4162 }
    public enum XlDisplayBlanksAs { xlInterpolated = 3, xlNotPlotted = 1, xlZero = 2 }
}

namespace Microsoft.Office.Interop.Excel
{
    public enum XlCommentDisplayMode { xlNoIndicator = 0, xlCommentIndicatorOnly = -1, xlCommentAndIndicator = 1 }
}
