// Stands in for PowerPoint's interop enumerations (Office is a host these machines lack); the values are the ones
// Office documents.
namespace Microsoft.Office.Interop.PowerPoint
{
    public enum PpBorderType { ppBorderTop = 1, ppBorderLeft = 2, ppBorderBottom = 3, ppBorderRight = 4, ppBorderDiagonalDown = 5, ppBorderDiagonalUp = 6 }

    public enum PpViewType
    {
        ppViewMixed = -2, ppViewSlide = 1, ppViewSlideMaster = 2, ppViewNotesPage = 3, ppViewHandoutMaster = 4, ppViewNotesMaster = 5,
        ppViewOutline = 6, ppViewSlideSorter = 7, ppViewTitleMaster = 8, ppViewNormal = 9, ppViewPrintPreview = 10, ppViewThumbnails = 11,
        ppViewMasterThumbnails = 12, ppViewNone = 0
    }

    public enum PpSlideShowRangeType { ppShowAll = 1, ppShowSlideRange = 2, ppShowNamedSlideShow = 3 }

    public enum PpSelectionType { ppSelectionNone = 0, ppSelectionSlides = 1, ppSelectionShapes = 2, ppSelectionText = 3 }

    public enum PpParagraphAlignment
    {
        ppAlignmentMixed = -2, ppAlignLeft = 1, ppAlignCenter = 2, ppAlignRight = 3, ppAlignJustify = 4, ppAlignDistribute = 5,
        ppAlignThaiDistribute = 6, ppAlignJustifyLow = 7
    }

    public enum PpAlertLevel { ppAlertsNone = 1, ppAlertsAll = 2 }

    public enum PpSaveAsFileType
    {
        ppSaveAsPresentation = 1, ppSaveAsTemplate = 5, ppSaveAsRTF = 6, ppSaveAsShow = 7, ppSaveAsAddIn = 8, ppSaveAsDefault = 11,
        ppSaveAsHTML = 12, ppSaveAsGIF = 16, ppSaveAsJPG = 17, ppSaveAsPNG = 18, ppSaveAsBMP = 19, ppSaveAsTIF = 21, ppSaveAsEMF = 23,
        ppSaveAsOpenXMLPresentation = 24, ppSaveAsOpenXMLPresentationMacroEnabled = 25, ppSaveAsOpenXMLTemplate = 26,
        ppSaveAsOpenXMLTemplateMacroEnabled = 27, ppSaveAsOpenXMLShow = 28, ppSaveAsPDF = 32, ppSaveAsXPS = 33
    }

    public enum PpBulletType { ppBulletMixed = -2, ppBulletNone = 0, ppBulletUnnumbered = 1, ppBulletNumbered = 2, ppBulletPicture = 3 }
    public enum PpAutoSize { ppAutoSizeMixed = -2, ppAutoSizeNone = 0, ppAutoSizeShapeToFitText = 1 }

    public enum PpPlaceholderType
    {
        ppPlaceholderMixed = -2, ppPlaceholderTitle = 1, ppPlaceholderBody = 2, ppPlaceholderCenterTitle = 3, ppPlaceholderSubtitle = 4,
        ppPlaceholderVerticalTitle = 5, ppPlaceholderVerticalBody = 6, ppPlaceholderObject = 7, ppPlaceholderChart = 8,
        ppPlaceholderBitmap = 9, ppPlaceholderMediaClip = 10, ppPlaceholderOrgChart = 11, ppPlaceholderTable = 12,
        ppPlaceholderSlideNumber = 13, ppPlaceholderHeader = 14, ppPlaceholderFooter = 15, ppPlaceholderDate = 16,
        ppPlaceholderVerticalObject = 17, ppPlaceholderPicture = 18
    }

    public enum PpWindowState { ppWindowNormal = 1, ppWindowMinimized = 2, ppWindowMaximized = 3 }

    public enum PpPasteDataType
    {
        ppPasteDefault = 0, ppPasteBitmap = 1, ppPasteEnhancedMetafile = 2, ppPasteMetafilePicture = 3, ppPasteGIF = 4, ppPasteJPG = 5,
        ppPastePNG = 6, ppPasteText = 7, ppPasteHTML = 8, ppPasteRTF = 9, ppPasteOLEObject = 10, ppPasteShape = 11
    }

    public enum PpShapeFormat { ppShapeFormatGIF = 0, ppShapeFormatJPG = 1, ppShapeFormatPNG = 2, ppShapeFormatBMP = 3, ppShapeFormatWMF = 4, ppShapeFormatEMF = 5 }
    public enum PpExportMode { ppRelativeToSlide = 1, ppClipRelativeToSlide = 2, ppScaleToFit = 3, ppScaleXY = 4 }
    public enum PpMouseActivation { ppMouseClick = 1, ppMouseOver = 2 }
    public enum PpActionType { ppActionMixed = -2, ppActionNone = 0, ppActionNextSlide = 1, ppActionPreviousSlide = 2, ppActionFirstSlide = 3, ppActionLastSlide = 4, ppActionLastSlideViewed = 5, ppActionEndShow = 6, ppActionHyperlink = 7, ppActionRunMacro = 8, ppActionRunProgram = 9 }
    public enum PpFixedFormatType { ppFixedFormatTypeXPS = 1, ppFixedFormatTypePDF = 2 }
    public enum PpFixedFormatIntent { ppFixedFormatIntentScreen = 1, ppFixedFormatIntentPrint = 2 }
    public enum PpPrintHandoutOrder { ppPrintHandoutVerticalFirst = 1, ppPrintHandoutHorizontalFirst = 2 }

    public enum PpPrintOutputType
    {
        ppPrintOutputSlides = 1, ppPrintOutputTwoSlideHandouts = 2, ppPrintOutputThreeSlideHandouts = 3, ppPrintOutputSixSlideHandouts = 4,
        ppPrintOutputNotesPages = 5, ppPrintOutputOutline = 6, ppPrintOutputBuildSlides = 7, ppPrintOutputFourSlideHandouts = 8,
        ppPrintOutputNineSlideHandouts = 9, ppPrintOutputOneSlideHandouts = 10
    }

    public enum PpPrintRangeType { ppPrintAll = 1, ppPrintSelection = 2, ppPrintCurrent = 3, ppPrintSlideRange = 4, ppPrintNamedSlideShow = 5 }
    public enum PpBaselineAlignment { ppBaselineAlignMixed = -2, ppBaselineAlignBaseline = 1, ppBaselineAlignTop = 2, ppBaselineAlignCenter = 3, ppBaselineAlignFarEast50 = 4, ppBaselineAlignAuto = 5 }
    public enum PpPaneType { ppPaneNone = 0, ppPaneOutline = 1, ppPaneSlide = 2, ppPaneNotes = 3, ppPaneThumbnails = 4 }
    public enum PpColorSchemeIndex { ppSchemeColorMixed = -2, ppNotSchemeColor = 0, ppBackground = 1, ppForeground = 2, ppShadow = 3, ppTitle = 4, ppFill = 5, ppAccent1 = 6, ppAccent2 = 7, ppAccent3 = 8 }
    public enum PpAdvanceMode { ppAdvanceModeMixed = -2, ppAdvanceOnClick = 1, ppAdvanceOnTime = 2 }
    public enum PpAfterEffect { ppAfterEffectMixed = -2, ppAfterEffectNothing = 0, ppAfterEffectHide = 1, ppAfterEffectDim = 2, ppAfterEffectHideOnClick = 3 }
    public enum PpEntryEffect { ppEffectMixed = -2, ppEffectNone = 0 }
    public enum PpTextLevelEffect { ppAnimateLevelMixed = -2, ppAnimateLevelNone = 0, ppAnimateByFirstLevel = 1, ppAnimateBySecondLevel = 2, ppAnimateByThirdLevel = 3, ppAnimateByFourthLevel = 4, ppAnimateByFifthLevel = 5, ppAnimateByAllLevels = 16 }
    public enum PpTextUnitEffect { ppAnimateUnitMixed = -2, ppAnimateByParagraph = 0, ppAnimateByWord = 1, ppAnimateByCharacter = 2 }
    public enum PpNumberedBulletStyle { ppBulletStyleMixed = -2, ppBulletAlphaLCPeriod = 0, ppBulletAlphaUCPeriod = 1, ppBulletArabicParenRight = 2, ppBulletArabicPeriod = 3 }
    public enum PpGuideOrientation { ppHorizontalGuide = 1, ppVerticalGuide = 2 }
    public enum PpSlideLayout { ppLayoutMixed = -2, ppLayoutTitle = 1, ppLayoutText = 2, ppLayoutTwoColumnText = 3, ppLayoutTable = 4, ppLayoutTitleOnly = 11, ppLayoutBlank = 12, ppLayoutCustom = 32 }
    public enum PpDirection { ppDirectionMixed = -2, ppDirectionLeftToRight = 1, ppDirectionRightToLeft = 2 }
}
