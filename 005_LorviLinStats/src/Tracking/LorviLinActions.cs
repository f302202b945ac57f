namespace LorviLin.Stats.Tracking
{
    /// <summary>
    /// Each member's number is set explicitly, so the order of the lines here has no effect on the
    /// values. Moving a member never changes what it stands for, but changing its number does,
    /// because the number identifies the action. The highest number in use is 493
    /// (ExcelLinkManagerSwitchBackSurveyClicked). Many lower numbers are unused, such as 2, 4, 5,
    /// 11 and 20, so check any new number against the whole list, not just the lines around where it is added.
    /// </summary>
    public enum LorviLinActions
    {
        /// <summary>
        /// NoTrack is 0, so default(LorviLinActions), an unassigned field of this type and
        /// (LorviLinActions)0 all equal NoTrack. It is marked NonUsage like the other entries that
        /// are not a use of a feature.
        /// </summary>
        [NonUsage]
        NoTrack = 0,
        /// <summary>
        /// Every member carries exactly one of ActiveUsage or NonUsage. A new member needs one of
        /// them as well, or it falls outside this split.
        /// </summary>
        [ActiveUsage]
        PPTInsertTemplate = 1,
        [ActiveUsage]
        PPTInsertInNewPresentation = 216,
        [ActiveUsage]
        slidesAccess = 476,
        [ActiveUsage]
        PPTReplacementSuggestionApproved = 291,
        [ActiveUsage]
        PPTReplacementSuggestionRejected = 296,
        [ActiveUsage]
        PPTReplacementSuggestionInserted = 297,
        [ActiveUsage]
        PPTInsertSection = 6,
        [ActiveUsage]
        PPTInsertSubSection = 7,
        [ActiveUsage]
        PPTInsert3rdLevelSection = 252,
        [ActiveUsage]
        PPTInsertTableOfContent = 8,
        [ActiveUsage]
        PPTOutline = 9,
        [ActiveUsage]
        PPTUpdateTableOfContent = 10,
        [ActiveUsage]
        PPTRefreshCrossReferences = 219,
        [ActiveUsage]
        PPTSubSectionsHaveDividerChange = 230,
        [ActiveUsage]
        PPTTOCHasSubSectionTitlesChange = 231,
        [ActiveUsage]
        PPTHideReminders = 232,
        [ActiveUsage]
        PPTToggleDisplayBreadcrumbs = 267,
        [ActiveUsage]
        PPTToggleDisplaySubsectionTitles = 281,
        [ActiveUsage]
        PPTToggleDisplayTitlesSectionDivider = 284,
        [ActiveUsage]
        PPTToggleDisplayTitlesSubDivider = 285,
        [ActiveUsage]
        PPTHideSectionDividersSlide = 358,
        [ActiveUsage]
        PPTAgendaSetupWizardClickOnSetup = 342,
        [ActiveUsage]
        PPTTOCHasSlideTitlesChange = 353,
        [ActiveUsage]
        PPTToggleDoNotCountHiddenSlidesInPagination = 359,
        [ActiveUsage]
        PPTTOCHideBreadcrumbs = 397,
        [ActiveUsage]
        PPTTOCEnableBreadcrumbs = 399,
        [ActiveUsage]
        PPTTOCAddMultipleSections = 400,
        [ActiveUsage]
        PPTPresentationOptionsOpenPane = 320,
        [ActiveUsage]
        PPTPresentationOptionsRefreshPreview = 321,
        /// <summary>
        /// Footer issues found in a presentation are NonUsage. They record something detected, not
        /// a feature the user started.
        /// </summary>
        [NonUsage]
        PPTFooterIssueDetectedSlideMissing = 322,
        [NonUsage]
        PPTFooterIssueDetectedShapeMissing = 323,
        [ActiveUsage]
        PPTBreakXLLinks = 401,
        [ActiveUsage]
        PPTUpdate = 12,
        [ActiveUsage]
        PPTUpdateAll = 13,
        [ActiveUsage]
        LaunchContentUpdater = 477,
        [ActiveUsage]
        PPTFindTheSource = 14,
        [ActiveUsage]
        PPTArrange = 15,
        [ActiveUsage]
        PPTArrangeSolutionApplied = 116,
        [ActiveUsage]
        PPTItemUpdated = 16,
        [ActiveUsage]
        PPTCheckPresentation = 102,
        [ActiveUsage]
        PPTFixWarning = 117,
        [ActiveUsage]
        PPTFixLinkedSlide = 262,
        [ActiveUsage]
        PPTGoToSourceIfUnique = 105,
        [ActiveUsage]
        PPTHideTextExports = 194,
        /// <summary>
        /// Numbers 365 to 372 come in display/fix pairs. Showing the toaster or a warning is
        /// NonUsage, and acting on it is ActiveUsage. Odd numbers display and the next even number
        /// fixes: 367/368 for a slide, 369/370 for a deck, 371/372 for a shape. The toaster follows
        /// the same split, with 365 NonUsage and 366 ActiveUsage.
        /// </summary>
        [NonUsage]
        PPTDisplayOutdatedSlidesOrDecksToaster = 365,
        [ActiveUsage]
        PPTCheckPresentationFromToaster = 366,
        [NonUsage]
        PPTDisplayOutdatedSlideWarning = 367,
        [ActiveUsage]
        PPTFixOutdatedSlideWarning = 368,
        [NonUsage]
        PPTDisplayOutdatedSlideDeckWarning = 369,
        [ActiveUsage]
        PPTFixOutdatedSlideDeckWarning = 370,
        [NonUsage]
        PPTDisplayOutdatedShapeWarning = 371,
        [ActiveUsage]
        PPTFixOutdatedShapeWarning = 372,
        [ActiveUsage]
        PPTXLLinkManagerOpened = 386,
        [ActiveUsage]
        PPTUpdateXLLinkManagerUpdate = 387,
        [ActiveUsage]
        PPTUpdateXLLinkManagerLinksUpdated = 388,
        [ActiveUsage]
        InfoNoAccessToDestinationStory = 488,
        [ActiveUsage]
        PPTXLLinkManagerRefreshed = 389,
        [ActiveUsage]
        PPTXLLinkManagerOptInPreview = 392,
        [ActiveUsage]
        PPTXLLinkManagerSwitchBackToUpdateAllPreview = 393,
        [ActiveUsage]
        ExcelLinkManagerSwitchBackSurveyClicked = 493,
        [ActiveUsage]
        PPTXLLinkManagerFilterValueSelection = 427,
        [ActiveUsage]
        PPTUpdateXLLinkManagerUsingFiltersOrSourcesView = 428,
        [ActiveUsage]
        PPTXLLinkManagerLastUpdateFilterSelection = 429,
        /// <summary>
        /// The survey answer sits among the XLLinkManager entries but is NonUsage, unlike its
        /// neighbours. At 460 it is currently the highest number.
        /// </summary>
        [NonUsage]
        AnswerSurveyXLLinkManager = 460,
        /// <summary>
        /// Opening a context menu is NonUsage (326, 360), while each command chosen from it is
        /// ActiveUsage (327, 328, 361 to 364).
        /// </summary>
        [NonUsage]
        PPTOpenXLLinkContextMenu = 326,
        [ActiveUsage]
        PPTCreateXLImageLinkContextMenu = 327,
        [ActiveUsage]
        PPTCreateXLTextLinkContextMenu = 328,
        [NonUsage]
        PPTOpenActionsOnXLLinkContextMenu = 360,
        [ActiveUsage]
        PPTUpdateXLLinkContextMenu = 361,
        [ActiveUsage]
        PPTGoToSourceXLLinkContextMenu = 362,
        [ActiveUsage]
        PPTLinkInfoXLLinkContextMenu = 363,
        [ActiveUsage]
        PPTUpdateAllXLLinkContextMenu = 364,
        [ActiveUsage]
        PPTSwapCenter = 17,
        [ActiveUsage]
        PPTSwapText = 383,
        [ActiveUsage]
        PPTSwapTopLeftCorner = 18,
        [ActiveUsage]
        PPTSmartPainter = 19,
        [ActiveUsage]
        PPTSmartPainterSingleApply = 265,
        [ActiveUsage]
        PPTSmartPainterMultiApply = 266,
        [ActiveUsage]
        PPTSmartPainterChangeRefShape = 276,
        [ActiveUsage]
        PPTSmartPainterGoToRefShape = 287,
        [ActiveUsage]
        PPTSmartPainterReset = 398,
        [ActiveUsage]
        PPTInsertFootnote = 390,
        [ActiveUsage]
        PPTUpdateFootnote = 391,
        [ActiveUsage]
        PPTFootnoteSelectNewShape = 404,
        [ActiveUsage]
        PPTApplyParagraphStyle = 309,
        /// <summary>
        /// Opening a dropdown or popup is NonUsage, and applying a style from it is ActiveUsage.
        /// The same split holds for table styles, where 316, 317 and 318 are NonUsage and 311, 312,
        /// 313 and 319 are ActiveUsage.
        /// </summary>
        [NonUsage]
        PPTClickParagraphDropdown = 310,
        [ActiveUsage]
        PPTApplyTableStylesPopup = 311,
        [ActiveUsage]
        PPTApplyTableStylesDropdown = 312,
        [ActiveUsage]
        PPTTableStylesApplied = 313,
        [NonUsage]
        PPTOpenTableStylesDropdown = 316,
        [NonUsage]
        PPTOpenTableStylesPopup = 317,
        [NonUsage]
        PPTCheckDisablePopup = 318,
        [ActiveUsage]
        PPTTableStylesPopupOpenedAndUsed = 319,
        /// <summary>
        /// Technical and load-time entries (374, 378 to 380, 416, 419) and the internal search
        /// entry (437) are all NonUsage. They sit in the same list as feature actions but are
        /// marked as non-usage events.
        /// </summary>
        [NonUsage]
        TechnicalStatWithMetadata = 374,
        [NonUsage]
        PowerPointLoadTime = 378,
        [NonUsage]
        ExcelLoadTime = 379,
        [NonUsage]
        WordLoadTime = 380,
        [NonUsage]
        PPTLibLoadTime = 416,
        [NonUsage]
        ShapeLibraryLoadSuccess = 478,
        [NonUsage]
        PPTLibLoadTimeIncludingWPF = 419,
        [NonUsage]
        ShapeLibraryContinueWithoutImportTax = 479,
        [NonUsage]
        SearchBarInternalPOC = 437,
        [ActiveUsage]
        PPTChangeSpellChecking = 21,
        [ActiveUsage]
        PPTLanguageSet = 299,
        [ActiveUsage]
        PPTSpreadHeight = 22,
        [ActiveUsage]
        PPTSpreadWidth = 23,
        [ActiveUsage]
        PPTAddShapeStyleAdmin = 110,
        [ActiveUsage]
        PPTAddShapeStyleUser = 113,
        [ActiveUsage]
        PPTApplyShapeStyle = 111,
        /// <summary>
        /// Deleting a shape style is NonUsage here, while adding (110, 113) and applying (111)
        /// shape styles are ActiveUsage. Opening the table styles manager and acting inside it
        /// (307, 308) are NonUsage as well.
        /// </summary>
        [NonUsage]
        PPTDeleteShapeStyleWindow = 112,
        [NonUsage]
        OpenFormatManagement = 463,
        [NonUsage]
        PPTOpenTableStylesManager = 307,
        [NonUsage]
        PPTActionsInTableStylesManager = 308,
        [ActiveUsage]
        PPTApplyMasterFormat = 114,
        [ActiveUsage]
        PPTSetDefaultTemplate = 268,
        [ActiveUsage]
        PPTPreviewApplyShapeStyle = 269,
        [ActiveUsage]
        PPTApplyTextStyle = 270,
        [ActiveUsage]
        PPTCreateTableStyle = 282,
        [ActiveUsage]
        PPTDeleteTableStyle = 286,
        [ActiveUsage]
        PPTInsertCustomShape = 438,
        [ActiveUsage]
        PPTCreateCustomShape = 439,
        [ActiveUsage]
        PPTDeleteCustomShape = 440,
        [ActiveUsage]
        PPTRenameCustomShape = 441,
        [ActiveUsage]
        PPTTemplateRenamed = 271,
        [ActiveUsage]
        PPTClickEditStaticTemplate = 272,
        [ActiveUsage]
        PPTStaticTemplateCreated = 277,
        [ActiveUsage]
        PPTDynamicTemplateCreated = 278,
        [ActiveUsage]
        PPTSingleTemplateRestored = 373,
        [ActiveUsage]
        PPTMoveTemplate = 377,
        [ActiveUsage]
        MoveTemplateFromLink = 472,
        [ActiveUsage]
        PPTClickLinkShareTemplate = 381,
        [ActiveUsage]
        PPTFacingAddFacingPage = 35,
        [ActiveUsage]
        PPTFacingCreatePrintVersion = 74,
        [NonUsage]
        PPTFacingPrintSettings = 75,
        [ActiveUsage]
        PPTTableSorter = 36,
        [ActiveUsage]
        PPTSlideConverterToLorvilinTemplate = 329,
        [ActiveUsage]
        PPTSlideConverterToOpenPresentation = 330,
        [ActiveUsage]
        MigrateSlides = 474,
        [ActiveUsage]
        PPTSlideConverterNumberConvertedSlides = 331,
        [ActiveUsage]
        SlideBanner_O_TOC_SLIDE_DELETED = 487,
        /// <summary>
        /// Showing a conversion tools tab is NonUsage, and applying a change on that tab is
        /// ActiveUsage: 332 pairs with 344, and 333 pairs with 334.
        /// </summary>
        [NonUsage]
        PPTConversionToolsDisplayColorsTab = 332,
        [ActiveUsage]
        PPTConversionToolsColorsTabApply = 344,
        [NonUsage]
        PPTConversionToolsDisplayLayoutTab = 333,
        [ActiveUsage]
        PPTConversionToolsLayoutTabLayoutChange = 334,
        [ActiveUsage]
        Notification_ClickSeeLog = 486,
        [NonUsage]
        PPTSlideConverterOptionChange = 335,
        [NonUsage]
        LayoutSpecificMigrationOptionsSaved = 473,
        /// <summary>
        /// 385 is listed before 384. This has no effect because order carries no meaning here.
        /// </summary>
        [ActiveUsage]
        PPTLibInsertAndResizeSlideDeck = 385,
        [ActiveUsage]
        PPTLibInsertAndResizeImagesAndShapes = 384,
        [NonUsage]
        ClickConversionToolsPaneButton = 324,
        [NonUsage]
        ClickConversionToolsDropdownButton = 325,
        [ActiveUsage]
        PPTGenerateGif = 189,
        /// <summary>
        /// The tombstone insert count is ActiveUsage, while showing the tombstone library is
        /// NonUsage.
        /// </summary>
        [ActiveUsage]
        PPTInsertedTombstonesCount = 107,
        [NonUsage]
        PPTShowTombstoneLibrary = 108,
        [ActiveUsage]
        PPTCreatePresentationFromTemplateWizard = 201,
        [ActiveUsage]
        PPTTemplateWizardSlideClones = 202,
        [ActiveUsage]
        PPTTemplateWizardSlidesFromLibrary = 203,
        [ActiveUsage]
        TemplateWizardCVPartner = 482,
        [ActiveUsage]
        PPTClickEditPOTXDynamicTemplate = 273,
        [ActiveUsage]
        PPTEditJSONDynTemplate = 275,
        [ActiveUsage]
        PPTDeleteTemplate = 280,
        [ActiveUsage]
        PPTExportPagePBI = 431,
        [ActiveUsage]
        PPTExportSingleVisualPBI = 448,
        [ActiveUsage]
        PPTImportPBIotherLanguage = 430,
        [ActiveUsage]
        PPTImportRefreshPBIreport = 432,
        [ActiveUsage]
        PPTUpdatePbiVisual = 237,
        [ActiveUsage]
        PPTEditPbiFilters = 289,
        [ActiveUsage]
        PPTEditandUpdateBasicSlicerPBI = 433,
        [ActiveUsage]
        PPTEditandUpdateDateSlicerPBI = 434,
        [ActiveUsage]
        PPTEditandUpdateHierachicalSlicerPBI = 435,
        [ActiveUsage]
        PPTImportPbiVisual = 236,
        [NonUsage]
        PPTPowerBIClickRibbon = 303,
        [ActiveUsage]
        PPT_AI_GenerateAbbreviationsGlossary = 410,
        [ActiveUsage]
        PPT_AI_UpdateAbbreviationsGlossary = 436,
        /// <summary>
        /// XLSUndo is NonUsage, unlike the formatting actions that follow it.
        /// </summary>
        [NonUsage]
        XLSUndo = 98,
        [ActiveUsage]
        XLSPasteNumberFormat = 210,
        [ActiveUsage]
        F4LorviLinXLFormattingFeatures = 382,
        [ActiveUsage]
        XLSClearAllFormats = 405,
        [ActiveUsage]
        XLSSmartFormatRange = 37,
        [ActiveUsage]
        XLSSmartFormatChart = 38,
        [ActiveUsage]
        XLSAutoSmartFormatCharts = 228,
        [ActiveUsage]
        XLSCustomStyles = 39,
        [ActiveUsage]
        XLSTitleStyles = 40,
        [ActiveUsage]
        XLSItemStyles = 41,
        [ActiveUsage]
        XLSResultStyles = 42,
        [ActiveUsage]
        XLSNumberFormat = 43,
        [ActiveUsage]
        XLSNumberFormatDropdown = 247,
        [ActiveUsage]
        XLSPercentFormat = 44,
        [ActiveUsage]
        XLSBackgroundColor = 45,
        [ActiveUsage]
        XLSBackgroundColorDropdown = 204,
        [ActiveUsage]
        BackgroundColorNoFill = 464,
        [ActiveUsage]
        XLSFontCycle = 211,
        [ActiveUsage]
        XLSChartFontButton = 222,
        [ActiveUsage]
        XLSFontDropdown = 212,
        [ActiveUsage]
        XLSChartFontDropdown = 223,
        [ActiveUsage]
        XLSChartBackgroundColorButton = 213,
        [ActiveUsage]
        XLSChartBackgroundColorDropdown = 214,
        [ActiveUsage]
        ChartNoFillBackground = 465,
        [ActiveUsage]
        XLSCustomBorders = 46,
        [ActiveUsage]
        XLSChartCustomBorders = 220,
        [ActiveUsage]
        XLSCustomBordersDropdown = 215,
        [ActiveUsage]
        XlBorders = 466,
        [ActiveUsage]
        XLSChartCustomBordersDropdown = 221,
        [ActiveUsage]
        XLSCustomBordersPreserveExistingBordersOption = 413,
        [ActiveUsage]
        XLSColumnWidth = 47,
        [ActiveUsage]
        XLSRowHeight = 48,
        [ActiveUsage]
        XLSBridge = 49,
        [ActiveUsage]
        XLSMarimekkoPercent = 50,
        [ActiveUsage]
        XLSMarimekkoValue = 51,
        [ActiveUsage]
        XLSLabelDesigner = 52,
        [NonUsage]
        XLSChartExampleForm = 53,
        [ActiveUsage]
        XLSUpdateCharts = 93,
        [ActiveUsage]
        XLSChangeWaterfallSourceData = 120,
        [ActiveUsage]
        XLSStackedWaterfall = 92,
        [ActiveUsage]
        XLSStackedWaterfallNewPreview = 411,
        [ActiveUsage]
        XLSStackWaterfallPillarsOption = 421,
        [ActiveUsage]
        XLSStackWaterfallVariationsOption = 422,
        [ActiveUsage]
        XLSExportPPT = 54,
        [ActiveUsage]
        XLSExportAsPPTTable = 412,
        [ActiveUsage]
        XLSExportAndResizePPT = 55,
        [ActiveUsage]
        XLSExportWord = 56,
        [ActiveUsage]
        XLSExportAndResizeWord = 57,
        [ActiveUsage]
        XLSOpenAdvExportDialog = 235,
        [ActiveUsage]
        EXCEL_ADVANCED_EXPORT_REQUEST = 470,
        [ActiveUsage]
        XLSHighlightLinks = 225,
        [ActiveUsage]
        XLSGoToLastExport = 226,
        /// <summary>
        /// A failed export is recorded under its own NonUsage number. The export actions themselves
        /// (54 to 57, 412) are ActiveUsage.
        /// </summary>
        [NonUsage]
        XLSExportFailed = 249,
        [NonUsage]
        UnsuccessfulExcelInfoUpdate = 483,
        [ActiveUsage]
        XLSPPTSizingGuideDisplay = 251,
        [ActiveUsage]
        XLSThemeEdited = 290,
        [ActiveUsage]
        XLSNewThemeCreated = 292,
        [ActiveUsage]
        XLSThemeDuplicated = 352,
        [ActiveUsage]
        XLSDeleteTheme = 295,
        [ActiveUsage]
        XLSMoveTheme = 301,
        [ActiveUsage]
        XlsRenameTheme = 302,
        [ActiveUsage]
        XLSOperationDivision = 63,
        [ActiveUsage]
        XLSOperationMultiplication = 64,
        [ActiveUsage]
        XLSOperationChangeSign = 65,
        [ActiveUsage]
        XLSSmartPrint = 66,
        [ActiveUsage]
        XLSEmail = 67,
        [NonUsage]
        XLSCleanDisplayForm = 97,
        [NonUsage]
        XLSPrepareDisplayForm = 257,
        [ActiveUsage]
        XLSCleanLaunch = 255,
        [ActiveUsage]
        XLSPrepareLaunch = 256,
        [ActiveUsage]
        XLSDisplayCagrOnChart = 99,
        [ActiveUsage]
        XLSInsertCagrInCell = 100,
        [ActiveUsage]
        XLSInsertIfError = 101,
        [ActiveUsage]
        XLSSmartTrack = 109,
        [ActiveUsage]
        XLSInsertToc = 118,
        [ActiveUsage]
        XLSExactCopyPaste = 205,
        [ActiveUsage]
        XLSDuplicateBlockCopyPaste = 206,
        [ActiveUsage]
        XLSFastFillRight = 207,
        [ActiveUsage]
        XLSFastFillDown = 208,
        [ActiveUsage]
        XLSPasteRowHeight = 209,
        [ActiveUsage]
        XLSExpSheetClick = 217,
        [ActiveUsage]
        XLSExpWorkbookClick = 218,
        [ActiveUsage]
        XLSChartLastSeriesAsTotals = 229,
        [NonUsage]
        XLSLoopOnWorkbookNames = 306,
        [ActiveUsage]
        WRDInsertTemplate = 76,
        [ActiveUsage]
        WRDUpdateAll = 77,
        [ActiveUsage]
        WRDUpdate = 79,
        [ActiveUsage]
        WRDFindTheSource = 81,
        [ActiveUsage]
        WRDItemUpdated = 32,
        [ActiveUsage]
        WRDSmartCheck = 94,
        [ActiveUsage]
        WRDNumberToLetters = 95,
        [ActiveUsage]
        WRDOpenAutodoc = 96,
        [ActiveUsage]
        WRDGoToSourceIfUnique = 106,
        [ActiveUsage]
        WRDUpdatePbiVisual = 305,
        [ActiveUsage]
        WRDImportPBIotherLanguage = 449,
        [ActiveUsage]
        WRDEditandUpdateBasicSlicerPBI = 450,
        [ActiveUsage]
        WRDEditandUpdateDateSlicerPBI = 451,
        [ActiveUsage]
        WRDEditandUpdateHierachicalSlicerPBI = 452,
        [ActiveUsage]
        WRDExportPagePBI = 453,
        [ActiveUsage]
        WRDExportSingleVisualPBI = 454,
        [ActiveUsage]
        WRDImportRefreshPBIreport = 455,
        [ActiveUsage]
        WRDImportPbiVisual = 304,
        [NonUsage]
        WRDAdminTemplateEditionForm = 88,
        [NonUsage]
        CustomizationInstall = 89,
        [NonUsage]
        CustomizationExport = 90,
        [NonUsage]
        Help = 91,
        /// <summary>
        /// Auto-update errors and forced updates (259, 260, 279) are NonUsage.
        /// </summary>
        [NonUsage]
        AutoUpdateUnpackError = 259,
        [NonUsage]
        AutoUpdateErrorMoveNewBin = 467,
        [NonUsage]
        ForceAutoUpdate = 260,
        [NonUsage]
        AutoUpdateInvalidNumberOfFilesError = 279,
        [NonUsage]
        FeedbackButtonClicked = 294,
        [NonUsage]
        DisplayVideoTutorialPage = 349,
        [NonUsage]
        DisplayUserGuidesPage = 350,
        [NonUsage]
        DisplayKeyboardShortcutsWindows = 351,
        [NonUsage]
        SendRequestActivationLicense = 394,
        [NonUsage]
        ClickWebinarPage = 395,
        [NonUsage]
        ActivatePreviewMode = 420,
        /// <summary>
        /// Showing a library (3, 165, 227) is NonUsage. Filtering, reading notifications, inserting
        /// and editing items in it are ActiveUsage.
        /// </summary>
        [NonUsage]
        LibShowPptLibrary = 3,
        [NonUsage]
        LibShowWordLibrary = 165,
        [NonUsage]
        XLSDisplayLibrary = 227,
        [ActiveUsage]
        LibFilterUsingTags = 246,
        [ActiveUsage]
        FilterDateApplied = 490,
        [ActiveUsage]
        LibNotificationRead = 245,
        [ActiveUsage]
        LibMostUsedListClick = 250,
        [ActiveUsage]
        LibTagCreated = 253,
        [ActiveUsage]
        LibTagDeleted = 254,
        [NonUsage]
        LibMarkAllNotificationsAsRead = 263,
        [NonUsage]
        LibSlideLinkBroken = 274,
        [NonUsage]
        DeleteOrReplaceSourceSlide = 469,
        [ActiveUsage]
        LibReplaceContentSuggestion = 288,
        [ActiveUsage]
        LibNonEmptyMessageSuggestion = 298,
        [ActiveUsage]
        InsertSection = 471,
        [ActiveUsage]
        LibAddFavorites = 442,
        [ActiveUsage]
        BrowserContextualMenuActionAddToFavorites = 468,
        [ActiveUsage]
        LibRemoveFavorites = 443,
        /// <summary>
        /// 456 is the ActiveUsage action, and 457 is a separate NonUsage count entry for the same
        /// thing. 458 and 459 follow the same pattern.
        /// </summary>
        [ActiveUsage]
        PPT_LibAdminpublishwithDL = 456,
        [NonUsage]
        PPT_LibCountAdminpublishwithDL = 457,
        [ActiveUsage]
        PPT_LibClickonFavPane = 446,
        [ActiveUsage]
        LibInsertShape = 122,
        [ActiveUsage]
        PpSlideBackgroundApply = 485,
        [ActiveUsage]
        InsertContent = 484,
        [ActiveUsage]
        LibSlideInserted = 125,
        [ActiveUsage]
        PPT_LibInsertSlideFromDeck = 426,
        [ActiveUsage]
        LibWorkbookInserted = 162,
        [ActiveUsage]
        LibSheetInserted = 163,
        [ActiveUsage]
        LibDocumentInserted = 168,
        [ActiveUsage]
        LibTextInserted = 170,
        [ActiveUsage]
        LibInsertOrRemoveShapeFromMaster = 164,
        [ActiveUsage]
        LibDynamicTemplateInserted = 198,
        [ActiveUsage]
        LibUpdatedLinkedDeckInserted = 264,
        [ActiveUsage]
        LibrarySlideLinkUpdate = 475,
        /// <summary>
        /// DynamicLibraryInsertionCount is ActiveUsage, unlike the count entries 457 and 459, which
        /// are NonUsage.
        /// </summary>
        [ActiveUsage]
        DynamicLibraryInsertionCount = 248,
        [ActiveUsage]
        DynamicLibraryArrangeApplySolution = 258,
        [ActiveUsage]
        DynamicLibraryApplySearch = 355,
        [ActiveUsage]
        DynamicLibraryApplySavedSearch = 356,
        [ActiveUsage]
        DynamicLibrarySaveSearch = 357,
        [ActiveUsage]
        PPT_ClickLoadMoreResultsLogoDB = 406,
        [ActiveUsage]
        PPT_ClickOnApplyBrandfetchDL = 407,
        [ActiveUsage]
        PPT_ClickRequestLogoBrandfetch = 408,
        [ActiveUsage]
        PPT_InsertLogoFromBrandfetchDL = 409,
        [ActiveUsage]
        PPT_LibUserInsertFavItem = 447,
        [ActiveUsage]
        PPT_LibUserInsertItemwithDL = 458,
        /// <summary>
        /// This is the NonUsage count companion of 458, matching the 456/457 pair.
        /// </summary>
        [NonUsage]
        PPT_LibCountUserInsertItemwithDL = 459,
        [ActiveUsage]
        LibDeleteShape = 126,
        [ActiveUsage]
        LibDeleteSlideDeck = 127,
        [ActiveUsage]
        LibRenameShape = 128,
        [ActiveUsage]
        ShapeEdit = 492,
        [ActiveUsage]
        LibRenameSlideDeck = 129,
        [ActiveUsage]
        EditSlideDeck = 491,
        [ActiveUsage]
        LibReplaceByShape = 130,
        [ActiveUsage]
        LibReplaceBySlides = 131,
        [ActiveUsage]
        LibRenameSheetDeck = 154,
        [ActiveUsage]
        LibDeleteSheetDeck = 156,
        [ActiveUsage]
        LibRenameWorkbook = 155,
        [ActiveUsage]
        LibDeleteWorkbook = 157,
        [ActiveUsage]
        LibEditWorkbook = 158,
        [ActiveUsage]
        LibEditSheetDeck = 160,
        [ActiveUsage]
        LibPublishCurrentWorkbook = 178,
        [ActiveUsage]
        LibPublishSelectedSheets = 179,
        [ActiveUsage]
        LibAddSelectedSheets = 180,
        [ActiveUsage]
        LibAddSelectedSheetsIndividually = 240,
        [ActiveUsage]
        LibPublishSelectedShapes = 147,
        [ActiveUsage]
        LibPublishSelectedSlides = 148,
        [ActiveUsage]
        LibPublishSelectedSlidesAsLinkedDeck = 261,
        [ActiveUsage]
        LibShapePublished = 134,
        [ActiveUsage]
        LibSlidePublished = 135,
        [ActiveUsage]
        DynamicContentCalledWhenPublishing = 489,
        [ActiveUsage]
        LibAddShape = 136,
        [ActiveUsage]
        LibAddSlides = 137,
        [ActiveUsage]
        AddSlideAsNewItem = 462,
        [ActiveUsage]
        AddLinkedSlideIndividually = 461,
        [ActiveUsage]
        PPT_PublishLockSlide = 423,
        [ActiveUsage]
        PPT_PublishAdvancedSlideInd = 424,
        [ActiveUsage]
        PPT_PublishAdvancedDeck = 425,
        [ActiveUsage]
        Library_StoreSlide_AsDeck = 480,
        [ActiveUsage]
        LibPublishCurrentDocument = 166,
        [ActiveUsage]
        LibPublishSelectedText = 169,
        [ActiveUsage]
        PPTClickViewDependentSlides = 402,
        [ActiveUsage]
        PPTViewSourceSlides = 403,
        [ActiveUsage]
        LibEditDocument = 167,
        [ActiveUsage]
        LibDeleteDocument = 171,
        [ActiveUsage]
        LibAddRange = 172,
        [ActiveUsage]
        LibEditRange = 181,
        [ActiveUsage]
        LibDeleteRange = 182,
        [ActiveUsage]
        LibRenameRange = 183,
        [ActiveUsage]
        LibRenameDocument = 184,
        [ActiveUsage]
        LibShowFileInExplorer = 138,
        [ActiveUsage]
        LibShowFolderInExplorer = 139,
        [ActiveUsage]
        LibCreateNewFolder = 149,
        [ActiveUsage]
        LibRenameFolder = 150,
        [ActiveUsage]
        LibRenameFile = 151,
        [ActiveUsage]
        LibItemMoved = 239,
        [ActiveUsage]
        LibDeleteFolder = 152,
        [ActiveUsage]
        LibDeleteFile = 153,
        [ActiveUsage]
        LibDeleteDynamicTemplate = 199,
        [ActiveUsage]
        LibRenameDynamicTemplate = 200,
        [ActiveUsage]
        LibNotificationSend = 244,
        [ActiveUsage]
        LibSuggestionNotification = 300,
        [ActiveUsage]
        SmartSearched = 481,
        [ActiveUsage]
        LibItemInsertedWithTextSearchOn = 140,
        [ActiveUsage]
        LibItemInsertedWithFilterToggleOn = 141,
        /// <summary>
        /// Each view size from -2 to 2 has its own number, 142 to 146 in order, so view size v maps
        /// to 144 + v. For example, -1 gives 143 and 2 gives 146.
        /// </summary>
        [ActiveUsage]
        LibItemInsertedWithViewSizeMinusTwo = 142,
        [ActiveUsage]
        LibItemInsertedWithViewSizeMinusOne = 143,
        [ActiveUsage]
        LibItemInsertedWithViewSizeZero = 144,
        [ActiveUsage]
        LibItemInsertedWithViewSizeOne = 145,
        [ActiveUsage]
        LibItemInsertedWithViewSizeTwo = 146,
        [ActiveUsage]
        Lib_SearchItem = 444,
        /// <summary>
        /// All onboarding and demonstration entries (159, 173 to 177, 190 to 192, 241 to 243, 354)
        /// are NonUsage. 241 is listed after 242 and 243, which has no effect.
        /// </summary>
        [NonUsage]
        ManualOnboardingLaunch = 159,
        [NonUsage]
        StartScreenDisplayed = 173,
        [NonUsage]
        ActivationScreenDisplayed = 174,
        [NonUsage]
        DiscoveryScreensDisplayed = 175,
        [NonUsage]
        OnboardingCompleted = 176,
        [NonUsage]
        OnboardingAborted = 177,
        [NonUsage]
        FreshIconsDemontrationCompleted = 190,
        [NonUsage]
        FreshIconsDemontrationAborted = 191,
        [NonUsage]
        ManualNewIconsOnboarding = 192,
        [NonUsage]
        LinkEvolutionDemonstrationCompleted = 242,
        [NonUsage]
        LinkEvolutionDemonstrationAborted = 243,
        [NonUsage]
        ManualLinkEvolutionOnboarding = 241,
        [NonUsage]
        OnboardingLearnMoreButtonClicked = 354,
        /// <summary>
        /// Showing the cross-reference pane and marking a void reference as invalid are NonUsage.
        /// Inserting a reference is ActiveUsage.
        /// </summary>
        [NonUsage]
        PPTShowCrossReferencingPane = 185,
        [ActiveUsage]
        PPTInsertCrossReference = 186,
        [NonUsage]
        PPTVoidCrossReferenceMarkedAsInvalid = 187,
        [ActiveUsage]
        PPTSendMail = 188,
        [ActiveUsage]
        PPTFinalizePresentation = 193,
        [ActiveUsage]
        PPTFinalizeWithPDF = 336,
        [ActiveUsage]
        PPTSendMailWithPDF = 337,
        [ActiveUsage]
        PPTFinalizeNumberAddedPDF = 339,
        [ActiveUsage]
        PPTSendNumberAddedPDF = 340,
        /// <summary>
        /// 195 to 197 give one NonUsage entry per host prefix for native buttons.
        /// </summary>
        [NonUsage]
        WRDNativeButtons = 195,
        [NonUsage]
        XLSNativeButtons = 196,
        [NonUsage]
        PPTNativeButtons = 197,
        /// <summary>
        /// 375 and 376 have no host prefix. They record an update-all run with one of two options
        /// set, and both are ActiveUsage.
        /// </summary>
        [ActiveUsage]
        UpdateAllWithIncludeOpenDocuments = 375,
        [ActiveUsage]
        UpdateAllWithIgnoreOutdatedData = 376
    }
}
