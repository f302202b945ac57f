using System;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Holds every user-facing string for one language, chosen once in the constructor. All
    /// properties are get-only and are assigned only in constructors, so an instance never changes
    /// language. Showing another language means building a new instance. Every nested group
    /// receives the same language string, so the whole tree of messages is always in one language.
    /// </summary>
    public class ExcelMessages
    {
        /// <summary>
        ///     Constructor, choose the language as parameter
        /// </summary>
        /// <param name="language">The language to use for the messages</param>
        public ExcelMessages(string language)
        {
            #region LANGUAGES

            // The switch compares strings ordinally and case-sensitively, so only the exact values
            // of the two constants are accepted. A value differing only in case, or with extra
            // spaces, falls through to the default branch and throws. Using these constants as
            // case labels requires them to be compile-time string constants.
            switch (language)
            {
                // Every property assigned in this case must also be assigned in the French case. A
                // get-only auto-property in a class is not checked for assignment. A property
                // missed in one branch therefore stays null for that language, and this only shows
                // when that message is displayed.
                case Constants.Wording.EnglishLanguage:
                    WbMissing = "A workbook must be opened.";

                    LeaveProtectedView =
                        "Your workbook is in Protected View.\r\n" +
                        "Please click on 'Enable Editing' to use LorviLin features.";

                    LeaveFinalView =
                        "Your workbook is marked as final.\r\n" +
                        "Please click on 'Edit Anyway' to use LorviLin features.";

                    WbIsShared =
                        "This action cannot be carried out on a shared workbook. Please deactivate sharing.";

                    ExcelInEditMode = "Please leave the edition mode before performing this action.";
                    ExcelUnhandledBehavior = "The application encountered an error, please restart Excel.";

                    WbProtected =
                        "This action cannot be carried out on a protected workbook.";

                    WsProtected =
                        "This action cannot be carried out on a protected sheet.";
                    CloseWorkGroup = "A workgroup is currently active. Please select a single sheet.";
                    ExcelMissing = "An Excel workbook must be opened to execute this action.";
                    ModalFormDisplayed = "Please close any opened dialog box before performing out this action.";
                    WrongFormat = "The file type of the workbook does not allow the insertion of a custom workbook.";
                    // The text ends with a line break, so whatever is appended after it starts on
                    // a line of its own. The French text keeps the same trailing break.
                    TemplateAlreadyOpened = "Please close this file before carrying out this action:\r\n";

                    WbWithSameNameAlreadyOpen =
                        "A workbook with the same name is already opened, please close it manually.";

                    ChartCannotBeresized =
                        "Impossible to resize charts on a dedicated worksheet. Please move the chart on a worksheet before resizing.";

                    AChartMustBeSelected = "A chart must be selected to perform this action.";
                    RangeOrChartMustBeSelected = "A range or chart must be selected to perform this action.";
                    ChartMustContainOneSerie = "Please select a chart containing at least one data series.";
                    RangeMustBeContinuous = "Please select a continuous range to perform this action.";

                    // {0} is filled in by string.Format with the cell-count threshold. For
                    // example, 10000 gives "You have selected more than 10000 cells." The French
                    // text uses the same single index. Translations must keep the same placeholder
                    // indices, because an index beyond the supplied arguments throws
                    // FormatException at display time.
                    LargeRangeWarning = "You have selected more than {0} cells. If you continue with this " +
                                        "operation, it might take a few minutes to complete. Do you " +
                                        "wish to continue anyway?";

                    RangeTooLarge = "The selection contains too many cells.";

                    TooManyCellsForUndo = "You have selected a large number of cells. The action might take a long " +
                                          "time to complete, and Excel might crash as a result.\r\nIt is " +
                                          "recommended you save your work first.\r\n\r\nDo you wish to continue?";

                    RangeCannotContainMergedCells =
                        "Cannot perform this action on a range containing merge cells.";

                    PleaseSelectRange = "Select data range";

                    PleaseClosePreviewPane = "Excel cannot perform this operation. If the preview pane is open in " +
                                             "your explorer windows, please close it and try again.";

                    SaveBeforeContinue = "Please save your workbook before continuing.";
                    CouldNotSave = "The workbook could not be saved.";
                    CouldNotOpen = "The workbook could not be opened.";

                    // The address inside this message is split over two literals joined by + with
                    // nothing in between. Any edit must keep the join free of spaces or breaks, or
                    // the address shown to the user no longer matches the intended page.
                    NoPrinterDrivers = "A printer driver must be installed in order to use the smart print\r\n" +
                                       "Please check the link below for more information:\r\n" +
                                       "https://support.microsoft.com/en-us/help/291298/you-cannot-use-page-" +
                                       "setup-properties-in-excel-if-no-printers-were-inst";

                    ExportFallback =
                        "Because your display settings have changed, LorviLin link will produce images of poor quality. " +
                        "Please log off from Windows, log in and update to fix this.";
                    CannotExportAsPrinted = "Please configure a valid default printer in Windows, and retry.";

                    SourceRangeIsTooLargeForDestination = "The source range is too large to be pasted here.";

                    LinkMissingDestinationInfo =
                        "This export was created with a previous version of LorviLin that did not support " +
                        "this feature. Please update this link in order to make it compatible.";

                    // {0} is the location of the file of last export/update and {1} the date of
                    // that export, in that order. The French text uses the same order, so one
                    // argument list fits both languages. This text and its neighbours separate
                    // lines with "\n" only, while most other messages use "\r\n".
                    LastExportDestinationFileNotFound =
                        "Unable to find the file of last export/update at {0}." +
                        "\n\nIt may have been moved or renamed since the last export/update on {1}.";

                    GoToDestinationFailed = "Unable to reach exported item in the file of last export/update.";

                    // {0} is filled with the name of the application in which a dialog must be
                    // closed. It is the only placeholder.
                    LastExportDestinationInEditionMode =
                        "Unable to reach exported item in the file of last export/update." +
                        "\n\nPlease close any dialog window in {0}.";

                    LastExportDestinationInSlideShowMode =
                        "Unable to reach exported item in the file of last export/update." +
                        "\n\nPlease close slideshow window in Powerpoint.";

                    // {0} is the file location and {1} the last export date. For example, a path
                    // and a date string give "...at C:\Decks\Q3.pptx.\n\nLast export date: 12/03"
                    // style output.
                    LastExportDestinationNotOpened =
                        "Unable to open the file of last export/update at {0}." +
                        "\n\nLast export date: {1}";

                    LinkNotFoundInFile =
                        "Unable to find exported item in the file of last export/update." +
                        "\n\nIt may have been deleted since the last export/update.";

                    LastExportDestinationNotSaved =
                        "Unable to find the file of last export/update because it was not saved before the export.";

                    SingleCellExportUnavailable = "Advanced Export is not available when exporting a single cell";
                    ExcelRelatedLinkFailure =
                        "Link operation failed. Your Office installation is preventing use of the Link feature for Excel charts. Please contact LorviLin support.";

                    break;

                case Constants.Wording.FrenchLanguage:
                    WbMissing = "Veuillez ouvrir un classeur avant d'effectuer cette action.";

                    LeaveProtectedView =
                        "Votre classeur est en mode protégé.\r\n" +
                        "Veuillez cliquer sur 'Activer la modification' pour utiliser les fonctions d'LorviLin.";

                    LeaveFinalView =
                        "Votre classeur est marqué comme final.\r\n" +
                        "Veuillez cliquer sur 'Modifier quand même' pour utiliser les fonctions d'LorviLin.";

                    WbIsShared =
                        "Impossible d'effectuer cette action lorsque le classeur est partagé. " +
                        "Veuillez désactiver le partage et recommencer.";

                    ExcelInEditMode = "Veuillez quitter le mode d'édition avant d'effectuer cette action.";
                    ExcelUnhandledBehavior = "Une erreur est survenue, veuillez redémarrer l'application.";

                    WbProtected =
                        "Impossible d'effectuer cette action lorsque le classeur est protégé. " +
                        "Veuillez désactiver la protection et recommencer.";

                    WsProtected =
                        "Impossible d'effectuer cette action lorsque l'onglet actif est protégé. " +
                        "Veuillez désactiver la protection et recommencer.";

                    CloseWorkGroup = "Veuillez sélectionner un unique onglet avant de faire appel à cette fonction.";
                    ExcelMissing = "Veuillez ouvrir un document Excel avant de faire appel à cette fonction";
                    ModalFormDisplayed = "Veuillez fermer la boîte de dialogue avant d'effectuer cette action.";

                    WrongFormat =
                        "Le format du classeur ne permet pas l'insertion d'un tableau type.";

                    // Keeps the trailing line break of the English version so appended text lands
                    // on its own line in both languages.
                    TemplateAlreadyOpened = "Veuillez fermer le fichier suivant avant d'exécuter cette fonction :\r\n";

                    WbWithSameNameAlreadyOpen =
                        "Un classeur du même nom est déjà ouvert, veuillez le fermer avant d'effectuer cette action.";

                    ChartCannotBeresized =
                        "Le redimensionnement de graphiques sur une feuille dédiée n'est pas autorisé. " +
                        "Veuillez déplacer le graphique sur un onglet de calcul " +
                        "puis le redimensionner.";

                    AChartMustBeSelected = "Un graphique doit être sélectionné pour exécuter cette action.";

                    RangeOrChartMustBeSelected =
                        "Un graphique ou une plage de cellules doit être sélectionné pour exécuter cette action.";

                    ChartMustContainOneSerie = "Veuillez sélectionner un graphique contenant au moins une série de données.";
                    RangeMustBeContinuous = "Veuillez sélectionner une plage continue pour exécuter cette action.";

                    // Same {0} as the English text; both branches must keep exactly this one
                    // placeholder so the same call formats either language.
                    LargeRangeWarning = "Attention, vous avez sélectionné plus de {0} cellules. " +
                                        "Si vous continuez cette opération, vous risquez " +
                                        "de perdre temporairement le contrôle d'Excel. Voulez vous continuer?";

                    RangeTooLarge = "La sélection comporte un trop grand nombre de cellules.";

                    TooManyCellsForUndo = "Vous avez sélectionné un grand nombre de cellules. Excel pourrait se " +
                                          "bloquer pendant l'exécution.\r\nNous vous recommandons de sauver votre " +
                                          "travail avant de continuer.\r\n\r\nSouhaitez-vous continuer ?";

                    RangeCannotContainMergedCells =
                        "Cette action est impossible lorsque la sélection contient des cellules fusionnées.";

                    PleaseSelectRange = "Sélection d'une plage de données";

                    PleaseClosePreviewPane = "Excel a rencontré une erreur lors de l'exécution. Si le volet de prévisualisation " +
                                             "est ouvert dans vos fenêtres de l'explorateur Windows, veuillez le fermer " +
                                             "et réessayer.";

                    SaveBeforeContinue = "Veuillez sauvegarder votre classeur avant de continuer.";
                    CouldNotSave = "Le classeur n'a pas pu être sauvegardé.";
                    CouldNotOpen = "Le classeur n'a pas pu être ouvert.";

                    // Same split-literal rule as the English text: the two halves of the address
                    // must stay joined with nothing between them.
                    NoPrinterDrivers = "Un pilote d'imprimante doit être installé pour pouvoir utiliser le smart print.\r\n" +
                                       "Consultez le lien ci-dessous pour plus d'informations :\r\n" +
                                       "https://support.microsoft.com/fr-fr/help/291298/you-cannot-use-page-" +
                                       "setup-properties-in-excel-if-no-printers-were-inst";

                    ExportFallback =
                        "Vos configurations d'affichage ayant changé, le lien LorviLin va produire des images " +
                        "de qualité dégradée. Veuillez vous déconnecter de Windows, vous reconnecter puis " +
                        "mettre à jour pour résoudre le problème.";

                    CannotExportAsPrinted = "Veuillez configurer une imprimante par défaut valide dans Windows et réessayer.";

                    SourceRangeIsTooLargeForDestination = "La plage de cellules source est trop grande pour être collée ici.";

                    LinkMissingDestinationInfo =
                        "Cet export a été créé avec une version précédente d'LorviLin qui ne possédait pas cette fonctionnalité. " +
                        "Veuillez le mettre à jour afin de le rendre compatible.";

                    // Same two placeholders in the same order as the English text: {0} location,
                    // {1} date.
                    LastExportDestinationFileNotFound =
                        "Impossible de trouver le fichier de dernier export/mise à jour à l'emplacement {0}." +
                        "\n\nLe fichier a pu être déplacé ou renommé depuis le dernier export/mise à jour le {1}.";

                    GoToDestinationFailed = "Impossible d'atteindre l'objet exporté dans le fichier de dernier export/mise à jour.";

                    // Same single {0} as the English version.
                    LastExportDestinationInEditionMode =
                        "Impossible d'atteindre l'objet exporté dans le fichier de dernier export/mise à jour." +
                        "\n\nVeuillez fermer toute fenêtre de dialogue ouverte dans {0}.";

                    LastExportDestinationInSlideShowMode =
                        "Impossible d'atteindre l'objet exporté dans le fichier de dernier export/mise à jour." +
                        "\n\nVeuillez fermer tout diaporama ouvert dans Powerpoint.";

                    // Same indices as the English text; the French wording says last update where
                    // the English says last export date, with {1} in both.
                    LastExportDestinationNotOpened =
                        "Impossible d'ouvrir le fichier de dernier export/mise à jour à l'emplacement {0}." +
                        "\n\nDernière mise à jour le {1}.";

                    LinkNotFoundInFile =
                        "Impossible de trouver l'objet exporté dans le fichier de dernier export/mise à jour." +
                        "\n\nL'objet a pu être supprimé depuis le dernier export/mise à jour.";

                    LastExportDestinationNotSaved =
                        "Impossible de trouver le fichier de dernier export/mise à jour car il n'a pas été sauvegardé avant l'export.";

                    SingleCellExportUnavailable =
                        "L'export avancé n'est pas disponible pour une seule cellule";
                    ExcelRelatedLinkFailure =
                        "L'opération a échoué. Votre installation de Microsoft Office empêche le bon fonctionnement du lien. " +
                        "Veuillez contacter le support LorviLin.";
                    break;

                default:
                    // A null language also ends up here, because no case label matches null. The
                    // ?? puts the word null into the message, since plain concatenation would
                    // leave the value blank. This throw happens before any nested group is built,
                    // so an unknown language never produces a partly filled object.
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }

            #endregion LANGUAGES

            // CREATE INNER CLASSES FOR READABILITY
            Anonymizing = new AnonymizingMessages(language);
            // Nested groups are built only after the outer switch has accepted the language. Each
            // group runs its own switch on the same value. Adding a language therefore means
            // adding a case to every group. A group without that case throws ArgumentException
            // from inside this constructor, and the whole ExcelMessages construction fails.
            Undo = new UndoMessages(language);
            Modeling = new ModelingMessages(language);
            StyleLib = new StyleLibMessages(language);
            SheetLib = new SheetLibMessages(language);
            ExcelChartsContextualMenu = new ExcelChartsContextualMenuMessages(language);
            Waterfall = new WaterfallMessages(language);
            LinkContextualMenu = new ExcelLinkContextualMenuMessages(language);
        }

        /// <summary>
        ///     A workbook must be opened
        /// </summary>
        public string WbMissing { get; }

        /// <summary>
        ///     Open workbook is in protected view
        /// </summary>
        public string LeaveProtectedView { get; }

        /// <summary>
        ///     Open workbook is flagged as final state.
        /// </summary>
        public string LeaveFinalView { get; }

        /// <summary>
        ///     The workbook is shared, only a single user can use it at a time
        /// </summary>
        public string WbIsShared { get; }

        /// <summary>
        ///     Excel is in cell edit mode
        /// </summary>
        public string ExcelInEditMode { get; }

        /// <summary>
        ///     An unhandled internal error occured
        /// </summary>
        public string ExcelUnhandledBehavior { get; }

        /// <summary>
        ///     The workbook is protected
        /// </summary>
        public string WbProtected { get; }

        /// <summary>
        ///     The active worksheet is protected
        /// </summary>
        public string WsProtected { get; }

        /// <summary>
        ///     Several sheets are selected as a workgroup
        /// </summary>
        public string CloseWorkGroup { get; }

        /// <summary>
        ///     No open Excel document available
        /// </summary>
        public string ExcelMissing { get; }

        /// <summary>
        ///     A modal form is displayed
        /// </summary>
        public string ModalFormDisplayed { get; }

        /// <summary>
        ///     Only xlsx and xlsm formats allow to add custom parameters
        /// </summary>
        public string WrongFormat { get; }

        /// <summary>
        ///     The workbook is already opened
        /// </summary>
        public string TemplateAlreadyOpened { get; }

        /// <summary>
        ///     Another workbook contains the same name at the active one
        /// </summary>
        public string WbWithSameNameAlreadyOpen { get; }

        /// <summary>
        ///     No resize on chart sheets
        /// </summary>
        public string ChartCannotBeresized { get; }

        /// <summary>
        ///     No chart selection
        /// </summary>
        public string AChartMustBeSelected { get; }

        /// <summary>
        ///     No chart/range selection
        /// </summary>
        public string RangeOrChartMustBeSelected { get; }

        /// <summary>
        ///     No serie in the chart being resized
        /// </summary>
        public string ChartMustContainOneSerie { get; }

        /// <summary>
        ///     Selection contain several ranges
        /// </summary>
        public string RangeMustBeContinuous { get; }

        /// <summary>
        ///     Warning if too many cells are selected
        /// </summary>
        public string LargeRangeWarning { get; }

        /// <summary>
        ///     RangeTooLarge
        /// </summary>
        public string RangeTooLarge { get; }

        /// <summary>
        ///     Displayed to the user when too many cells are selected, and that
        ///     the call to SaveForUndo() might make Excel crash
        /// </summary>
        public string TooManyCellsForUndo { get; }

        /// <summary>
        ///     Displayed to the user when the selected range contains merged cells
        /// </summary>
        public string RangeCannotContainMergedCells { get; }

        /// <summary>
        ///     PleaseSelectRange
        /// </summary>
        public string PleaseSelectRange { get; }

        /// <summary>
        ///     PleaseClosePreviewPane
        /// </summary>
        public string PleaseClosePreviewPane { get; }

        /// <summary>
        ///     Displayed to the user when the workbook needs to be saved
        /// </summary>
        public string SaveBeforeContinue { get; }

        /// <summary>
        ///     Displayed to the user when a save operation fails
        /// </summary>
        public string CouldNotSave { get; }

        /// <summary>
        ///     Displayed to the user when opening a workbook fails
        /// </summary>
        public string CouldNotOpen { get; }

        /// <summary>
        ///     The print operation failed: no active printer, or smart print not enabled
        /// </summary>
        public string NoPrinterDrivers { get; }

        /// <summary>
        ///     Displayed when a screen mode change prevented using the preferred export mode
        /// </summary>
        public string ExportFallback { get; }

        /// <summary>
        /// Shown when export as printed is not possible; no placeholder, so it can be displayed
        /// without string.Format.
        /// </summary>
        public string CannotExportAsPrinted { get; }

        /// <summary>
        /// No placeholder; the text does not say how large the source or destination is.
        /// </summary>
        public string SourceRangeIsTooLargeForDestination { get; }

        /// <summary>
        /// No placeholder. Both translations refer to links made by an earlier release lacking
        /// destination details.
        /// </summary>
        public string LinkMissingDestinationInfo { get; }

        /// <summary>
        /// Takes {0} (file location) and {1} (date); see the English assignment in the constructor
        /// for the order.
        /// </summary>
        public string LastExportDestinationFileNotFound { get; }

        /// <summary>
        /// No placeholder; it shares its wording with the first sentence of the edition-mode and
        /// slideshow messages.
        /// </summary>
        public string GoToDestinationFailed { get; }

        /// <summary>
        ///     Go to failed on a workbook that was in edit mode
        /// </summary>
        public string LastExportDestinationInEditionMode { get; }

        /// <summary>
        ///     Go to failed on a powerpoint that was in slideshow mode
        /// </summary>
        public string LastExportDestinationInSlideShowMode { get; }

        /// <summary>
        /// Takes {0} (file location) and {1} (last export date).
        /// </summary>
        public string LastExportDestinationNotOpened { get; }

        /// <summary>
        /// No placeholder.
        /// </summary>
        public string LinkNotFoundInFile { get; }

        /// <summary>
        /// No placeholder; it covers the case where the destination had never been saved when the
        /// export ran.
        /// </summary>
        public string LastExportDestinationNotSaved { get; }

        /// <summary>
        /// No placeholder; the English text has no closing full stop, nor does the French one.
        /// </summary>
        public string SingleCellExportUnavailable { get; }

        /// <summary>
        /// No placeholder; shown when the link operation for Excel charts fails.
        /// </summary>
        public string ExcelRelatedLinkFailure { get; }

        /// <summary>
        ///     The inner messages for the anonymizing process
        /// </summary>
        public AnonymizingMessages Anonymizing { get; }

        /// <summary>
        ///     The inner messages for the undo process
        /// </summary>
        public UndoMessages Undo { get; }

        /// <summary>
        ///     The inner messages for the modeling process
        /// </summary>
        public ModelingMessages Modeling { get; }

        /// <summary>
        ///     The inner messages for the style library
        /// </summary>
        public StyleLibMessages StyleLib { get; }


        /// <summary>
        ///     The inner messages for the sheet library
        /// </summary>
        public SheetLibMessages SheetLib { get; }

        /// <summary>
        ///     The inner messages for Excel chart contextual menu
        /// </summary>
        public ExcelChartsContextualMenuMessages ExcelChartsContextualMenu { get; }

        /// <summary>
        ///     The inner messages for the Waterfall Save Intermediary
        /// </summary>
        public WaterfallMessages Waterfall { get; }

        /// <summary>
        ///     The inner messages for Range Link contextual menu
        /// </summary>
        public ExcelLinkContextualMenuMessages LinkContextualMenu { get; }

        #region Inner Classes

        /// <summary>
        /// Public nested types are still reachable only inside this assembly, because the enclosing
        /// class is internal. The same holds for every group below.
        /// </summary>
        public class AnonymizingMessages
        {
            /// <summary>
            ///     Constructor
            /// </summary>
            /// <param name="language">The language to use for the messages</param>
            public AnonymizingMessages(string language)
            {
                #region LANGUAGES

                // Same rules as the outer switch: exact, case-sensitive match on the two
                // constants. Null or any other value throws ArgumentException naming the
                // parameter.
                switch (language)
                {
                    case Constants.Wording.EnglishLanguage:

                        // Ends with a line break so the list of sheet names placed after it starts
                        // on a new line.
                        CouldNotAnonymizeProtectedSheets =
                            "Some worksheets are protected and could not be anonymized. " +
                            "Please unprotect the following sheets if needed:\r\n";

                        // Ends with a line break for the same reason as the protected-sheets
                        // message: appended text starts on its own line.
                        CouldNotAnonymizeSheets =
                            "Some worksheets could not be anonymized because of an unexpected error:\r\n";

                        break;

                    case Constants.Wording.FrenchLanguage:

                        CouldNotAnonymizeProtectedSheets =
                            "Certaines feuilles sont protégées et n'ont pas pu être anonymisées. " +
                            "Veuillez si besoin déprotéger les feuilles suivantes :\r\n";

                        // French counterpart; it keeps the trailing line break, with no space
                        // before the colon, unlike the line above.
                        CouldNotAnonymizeSheets =
                            "Certaines feuilles n'ont pas pu être anonymisées à cause d'une erreur inattendue:\r\n";

                        break;

                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }

                #endregion LANGUAGES
            }

            /// <summary>
            ///     Displayed when the anonymizing of protected sheets failed
            /// </summary>
            public string CouldNotAnonymizeProtectedSheets { get; }

            /// <summary>
            ///     Displayed when the anonymizing of sheets failed
            /// </summary>
            public string CouldNotAnonymizeSheets { get; }
        }

        public class UndoMessages
        {
            /// <summary>
            ///     Constructor
            /// </summary>
            /// <param name="language">The language to use for the messages</param>
            public UndoMessages(string language)
            {
                #region LANGUAGES
                // Same language check as the other groups. The three properties must be set in
                // both branches, or the undo texts are null for one language.
                switch (language)
                {
                    case Constants.Wording.EnglishLanguage:

                        // The label ends in a colon and a space, so text placed after it reads as
                        // a suffix of the label. The French value has a space before the colon,
                        // following French punctuation.
                        LorvilinUndoDesciption = "LorviLin: ";
                        // Used as a message box title, so it has no trailing punctuation in either
                        // language.
                        UndoFailedTitle = "Undo Failed";
                        UndoFailedMessage =
                            "Excel could not successfully undo the operation. " +
                            "Your data may be partially restored. Please check it for inconsistencies.";

                        break;

                    case Constants.Wording.FrenchLanguage:

                        LorvilinUndoDesciption = "LorviLin : ";
                        UndoFailedTitle = "Erreur lors de l'annulation";
                        UndoFailedMessage =
                            "Excel a rencontré une erreur lors de l'annulation. " +
                            "Il est possible que l'opération ne soit pas entièrement annulée. " +
                            "Veuillez vérifier vos données.";
                        break;

                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }

                #endregion LANGUAGES
            }

            /// <summary>
            ///     Label of the undo action
            /// </summary>
            public string LorvilinUndoDesciption { get; }

            /// <summary>
            ///     Title of the undo failed message box
            /// </summary>
            public string UndoFailedTitle { get; }

            /// <summary>
            ///     Message of the undo failed message box
            /// </summary>
            public string UndoFailedMessage { get; }
        }

        /// <summary>
        /// This group has no switch of its own. An unknown language is rejected by the first child
        /// built in its constructor.
        /// </summary>
        public class ModelingMessages
        {
            /// <summary>
            ///     Constructor
            /// </summary>
            /// <param name="language">The language to use for the messages</param>
            public ModelingMessages(string language)
            {
                // SmartTrackMessages is built first, so for an unknown language it throws before
                // the other modeling groups are created.
                SmartTrack = new SmartTrackMessages(language);
                IfError = new IfErrorMessages(language);
                Clean = new CleanMessages(language);
                Autocolor = new AutocolorMessages(language);
                Cagr = new CagrMessages(language);
                Toc = new TocMessages(language);
            }

            /// <summary>
            ///     Messages for the SmartTrack
            /// </summary>
            public SmartTrackMessages SmartTrack { get; }

            /// <summary>
            ///     Messages for the IfError
            /// </summary>
            public IfErrorMessages IfError { get; }

            /// <summary>
            ///     Message for the Clean action
            /// </summary>
            public CleanMessages Clean { get; }

            /// <summary>
            ///     Messages for the AutoColor
            /// </summary>
            public AutocolorMessages Autocolor { get; }

            /// <summary>
            ///     Messages for CAGR
            /// </summary>
            public CagrMessages Cagr { get; }

            /// <summary>
            ///     Messages for ToC
            /// </summary>
            public TocMessages Toc { get; }

            public class SmartTrackMessages
            {
                /// <summary>
                ///     Constructor
                /// </summary>
                /// <param name="language">The language to use for the messages</param>
                public SmartTrackMessages(string language)
                {
                    // Exact, case-sensitive match as elsewhere. The arrow characters in the focus
                    // description are literal Unicode characters, so the source file must be saved
                    // and compiled with an encoding that keeps them.
                    switch (language)
                    {
                        case Constants.Wording.EnglishLanguage:

                            HelpButtonTooltip = "Display the Shortcut Help";
                            HelpWindowTitle = "SmartTrack Shortcuts";

                            // The arrows here and in the French text are part of the string.
                            // Replacing them with key names changes what the user sees in both
                            // languages only if both branches are edited.
                            SmartTrackFocusDescription =
                                "When the SmartTrack pane is focused, you can use arrows (← ↑ → ↓) and other shortcuts to navigate it.";

                            SmartTrackFocusName = "Focus SmartTrack pane";
                            PrecedentTaskPaneTitle = "Smart Track - Precedents";
                            DependentTaskPaneTitle = "Smart Track - Dependents";
                            SingleCellSelectionRequired = "Please select a single cell.";
                            ProtectedSheetOrBook = "SmartTrack doesn't work on protected workbooks or worksheets.";

                            CannotNavigateTorange =
                                "LorviLin could not access the selected range. Please reload the Smart Track pane.";

                            LastAuditedCellNotFound = "The last audited cell cannot be found.";

                            RangeNotFoundPleaseRestart =
                                "The cell your are trying to audit can't be found. Please close and reopen the Smart Track pane.";

                            break;

                        case Constants.Wording.FrenchLanguage:

                            HelpButtonTooltip = "Affiche l'aide des raccourcis";
                            HelpWindowTitle = "Raccourcis SmartTrack";

                            SmartTrackFocusDescription =
                                "Quand l'onglet SmartTrack est sélectionné, vous pouvez utiliser les flèches directionnelles (← ↑ → ↓) et d'autres raccourcis pour y naviguer.";

                            SmartTrackFocusName = "Sélectionner l'onglet SmartTrack";
                            PrecedentTaskPaneTitle = "Smart Track - Antécédents";
                            DependentTaskPaneTitle = "Smart Track - Dépendants";
                            SingleCellSelectionRequired = "Veuillez sélectionner une unique cellule.";

                            ProtectedSheetOrBook =
                                "Le SmartTrack ne fonctionne pas lorsque la feuille ou le classeur est protégé.";

                            CannotNavigateTorange =
                                "LorviLin ne peut pas accéder à la plage de cellule sélectionnée. Veuillez relancer le Smart Track.";

                            LastAuditedCellNotFound = "LorviLin ne peut pas accéder à la dernière cellule auditée.";

                            RangeNotFoundPleaseRestart =
                                "LorviLin ne peut pas accéder à la cellule que vous voulez auditer. Veuillez fermer puis rouvrir le Smart Track.";

                            break;
                        default:
                            throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                    }
                }

                /// <summary>
                ///     Tooltip for the 'Display Help' button on SmartTrack pane
                /// </summary>
                public string HelpButtonTooltip { get; }

                /// <summary>
                ///     Title of the shortcuts helper window
                /// </summary>
                public string HelpWindowTitle { get; }

                /// <summary>
                ///     Description of the shortcut to reach SmartTrack pane by keyboard
                /// </summary>
                public string SmartTrackFocusDescription { get; }

                /// <summary>
                ///     Name of the action to reach SmartTrack pane by keyboard
                /// </summary>
                public string SmartTrackFocusName { get; }

                /// <summary>
                ///     Title of the SmartTrack pane in precedent mode
                /// </summary>
                public string PrecedentTaskPaneTitle { get; }

                /// <summary>
                ///     Title of the SmartTrack pane in dependent mode
                /// </summary>
                public string DependentTaskPaneTitle { get; }

                /// <summary>
                ///     Displayed to the user when selected range in SmartTrack pane is too long
                /// </summary>
                public string SingleCellSelectionRequired { get; }

                /// <summary>
                ///     Displayed to the user when auditing cells that are inside protected
                ///     worksheets or workbooks
                /// </summary>
                public string ProtectedSheetOrBook { get; }


                /// <summary>
                ///     Displayed to the user when range cannot be accessed during region integrity etc..
                /// </summary>
                public string CannotNavigateTorange { get; }


                /// <summary>
                ///     Displayed to the user when the task pane cannot identify the source cell
                /// </summary>
                public string RangeNotFoundPleaseRestart { get; }


                /// <summary>
                ///     Displayed to the user when the last audited cell cannot be found during navigation
                /// </summary>
                public string LastAuditedCellNotFound { get; }
            }

            public class IfErrorMessages
            {
                /// <summary>
                ///     Constructor
                /// </summary>
                /// <param name="language">The language to use for the messages</param>
                public IfErrorMessages(string language)
                {
                    // Same language check; all four properties must be assigned in each branch.
                    switch (language)
                    {
                        case Constants.Wording.EnglishLanguage:

                            Title = "IfError Function";
                            Message = "Please enter the text to display if error";
                            // Same value in both languages. It prefills the input box, so a change
                            // intended for both must be made in both branches.
                            DefaultErrorMessage = "n.a.";

                            // Unlike the outer LargeRangeWarning, this text has no {0}. It is not
                            // interchangeable with that one when passed to string.Format with a
                            // count.
                            LargeRangeWarning =
                                "Applying or removing the IfError on a large range can be very slow depending " +
                                "on the cell contents. We recommend applying it to ranges of a few " +
                                "thousands cells maximum. "
                                + "Do you wish to continue?";

                            break;

                        case Constants.Wording.FrenchLanguage:

                            Title = "SiErreur";
                            Message = "Entrez le texte à afficher en cas d'erreur s'il vous plaît";
                            DefaultErrorMessage = "n.a.";

                            LargeRangeWarning =
                                "Appliquer ou enlever le SiErreur sur une grande sélection peut être lent " +
                                "en fonction du contenu des cellules. Nous recommandons de ne pas traiter plus " +
                                "de quelques milliers de cellules à la fois. Voulez-vous continuer ?";

                            break;

                        default:
                            throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                    }
                }

                /// <summary>
                ///     IfError function
                /// </summary>
                public string Title { get; }

                /// <summary>
                ///     Message of the IfError input box
                /// </summary>
                public string Message { get; }

                /// <summary>
                ///     Default message to fill in the IfError input box
                /// </summary>
                public string DefaultErrorMessage { get; }

                /// <summary>
                ///     Displayed to the user when too many cells are selected
                /// </summary>
                public string LargeRangeWarning { get; }
            }

            public class CleanMessages
            {
                /// <summary>
                ///     Constructor
                /// </summary>
                /// <param name="language">The language to use for the messages</param>
                public CleanMessages(string language)
                {
                    // Same language check. The nested report groups are built only after this
                    // switch, so an unknown language throws here first.
                    switch (language)
                    {
                        case Constants.Wording.EnglishLanguage:

                            Cancel = "Cancel remaining operations";
                            CancelDescription = "Is the operation too long?";
                            Failed = "A clean action failed. Please restart Excel.";
                            FailedShortMessage = "A clean action failed";
                            CleanErrorPreamble = "Your file could not be cleaned correctly.";
                            CleanErrorTryAgain = "Please try again.";
                            CleanErrorGeneralSuggestion = "Something went wrong.";
                            CleanErrorCannotOpenCopy = "A copy of the workbook could not be opened.";
                            SelectAtLeastOneAction = "Please select at least one clean action.";
                            SaveBeforeContinueText = "LorviLin needs to save the workbook before continuing. Do you wish to continue?";

                            // No placeholder, unlike the outer LargeRangeWarning. The number of
                            // cells is not shown.
                            RangeTooLarge = "The workbook uses a large number of cells. "
                                            + "Cleaning the workbook could take several minutes, or even fail.\r\n\r\n"
                                            + "Do you wish to proceed?";

                            break;

                        case Constants.Wording.FrenchLanguage:

                            Cancel = "Annuler les opérations restantes";
                            CancelDescription = "Cette opération est-elle trop longue ?";

                            Failed = "Le nettoyage du classeur n'a pas pu être effectué avec succès. " +
                                     "Veuillez redémarrer Excel.";

                            FailedShortMessage = "Le nettoyage a échoué";
                            CleanErrorPreamble = "Votre fichier n'a pas pu être nettoyé correctement.";
                            CleanErrorTryAgain = "Veuillez réessayer.";
                            CleanErrorGeneralSuggestion = "Quelque chose s'est mal passé.";
                            CleanErrorCannotOpenCopy = "Impossible d'ouvrir une copie du classeur.";
                            SelectAtLeastOneAction = "Veuillez sélectionner au moins une action de nettoyage.";
                            SaveBeforeContinueText =
                                "Le classeur doit être sauvegardé avant de continuer. Souhaitez-vous continuer ?";

                            RangeTooLarge = "Le classeur contient un grand nombre de cellules utilisées. "
                                            + "Le nettoyage risque de durer plusieurs minutes et peut échouer."
                                            + "\r\n\r\nSouhaitez-vous continuer ?";

                            break;

                        default:
                            throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                    }

                    // CleanAction, CleanReport and FinalReport each repeat the language check. A
                    // language added here but not in them makes this constructor throw.
                    CleanAction = new CleanActionMessages(language);
                    CleanReport = new CleanReportMessages(language);
                    FinalReport = new FinalReportMessages(language);
                }

                /// <summary>
                ///     Message displayed when the operation is too long and can't be cancelled
                /// </summary>
                public string Cancel { get; }

                /// <summary>
                ///     Description of the button related when it can't be cancelled
                /// </summary>
                public string CancelDescription { get; }

                /// <summary>
                ///     General failure message
                /// </summary>
                public string Failed { get; }

                /// <summary>
                ///     Shorter failure message
                /// </summary>
                public string FailedShortMessage { get; }

                /// <summary>
                ///     First sentence of the 'General Failure' message
                /// </summary>
                public string CleanErrorPreamble { get; }

                /// <summary>
                ///     Message suggesting the user to try again
                /// </summary>
                public string CleanErrorTryAgain { get; }

                /// <summary>
                ///     Message suggesting that an unhandled situation has occurred
                /// </summary>
                public string CleanErrorGeneralSuggestion { get; }

                /// <summary>
                ///     Message detailing a failure where the workbook copy can't be opened
                /// </summary>
                public string CleanErrorCannotOpenCopy { get; }

                /// <summary>
                ///     Displayed when no action are selected
                /// </summary>
                public string SelectAtLeastOneAction { get; }

                /// <summary>
                ///     Displayed to the user when the auto clean action needs to be saved
                /// </summary>
                public string SaveBeforeContinueText { get; }

                /// <summary>
                ///     Displayed when the workbook is too large
                /// </summary>
                public string RangeTooLarge { get; }

                /// <summary>
                ///     The inner messages for each clean action
                /// </summary>
                public CleanActionMessages CleanAction { get; }

                /// <summary>
                ///     The inner messages for the clean report window
                /// </summary>
                public CleanReportMessages CleanReport { get; }

                /// <summary>
                ///     The inner messages for the final report
                /// </summary>
                public FinalReportMessages FinalReport { get; }

                public class CleanActionMessages
                {
                    /// <summary>
                    ///     Constructor
                    /// </summary>
                    /// <param name="language">The language to use for the messages</param>
                    public CleanActionMessages(string language)
                    {
                        // Same language check; every description and failure text must exist in
                        // both branches.
                        switch (language)
                        {
                            case Constants.Wording.EnglishLanguage:

                                ConvertThemeColorsToFixedColorsDescription = "Convert the colors from a theme to a fixed value";
                                CropAction = "Cropping each worksheet to its actual used range";
                                // {0} is the position of the worksheet being cropped and {1} the
                                // total. For example, 3 and 12 give "Worksheet 3 out of 12" and
                                // "Feuille 3 sur 12".
                                CropProgress = "Worksheet {0} out of {1}";
                                CropFailure = "Worksheet cropping failed.";
                                DeleteAllNamesDescription = "Remove all names";
                                DeleteNamesAction = "Removing names";
                                NameDeletionFailure = "Name deletion failed.";
                                DeleteHiddenRowsColumnsAndSheetsDescription = "Delete hidden rows, columns and sheets";
                                RemoveAutocolorDescription = "Remove the styles applied using autocolor";
                                RemoveAllLinksDescription = "Remove all links";
                                RemoveCommentsDescription = "Remove all comments";
                                RemoveFormulasDescription = "Replace formulas by their values";
                                RemoveUnusedStylesAction = "Removing all unused styles";
                                UnusedStylesDeletionFailure = "Unused styles deletion failed.";
                                RemoveWatchesDescription = "Remove all watches";
                                SelectFirstCellDescription = "Select the first cell (A1) on every worksheet";
                                SelectFirstSheetDescription = "Select the first worksheet";
                                ZoomResetDescription = "Reset the zoom level";

                                break;

                            case Constants.Wording.FrenchLanguage:

                                ConvertThemeColorsToFixedColorsDescription = "Convertir les couleurs du thème à une valeur fixe";
                                CropAction = "Redimensionnement de chaque feuille selon sa zone utilisée";
                                // Same two indices in the same order as the English progress text.
                                CropProgress = "Feuille {0} sur {1}";
                                CropFailure = "Le redimensionnement des feuilles a échoué.";
                                DeleteAllNamesDescription = "Supprimer tous les noms";
                                DeleteNamesAction = "Suppression des noms";
                                NameDeletionFailure = "La suppression des noms a échouée.";
                                DeleteHiddenRowsColumnsAndSheetsDescription = "Supprimer les lignes, colonnes et onglets cachés";
                                RemoveAutocolorDescription = "Supprimer les styles appliqués par l'autocolor";
                                RemoveAllLinksDescription = "Supprimer tous les liens";
                                RemoveCommentsDescription = "Supprimer tous les commentaires";
                                RemoveFormulasDescription = "Remplacer les formules par leur valeur";
                                RemoveUnusedStylesAction = "Suppression de tout style non utilisé";
                                UnusedStylesDeletionFailure = "La suppression des styles non utilisés a échouée.";
                                RemoveWatchesDescription = "Supprimer tous les espions";
                                SelectFirstCellDescription = "Sélectionner A1 sur toutes les feuilles";
                                SelectFirstSheetDescription = "Sélectionner la première feuille";
                                ZoomResetDescription = "Réinitialiser le niveau de zoom";

                                break;

                            default:
                                throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                        }
                    }

                    /// <summary>
                    ///     Name of the clean action to convertThemeColors into fixed colors
                    /// </summary>
                    public string ConvertThemeColorsToFixedColorsDescription { get; }

                    /// <summary>
                    ///     Displayed when cropping (Resize Excel worksheets to the cells that are used)
                    /// </summary>
                    public string CropAction { get; }

                    /// <summary>
                    ///     Displayed when cropping is progressing
                    /// </summary>
                    public string CropProgress { get; }

                    /// <summary>
                    ///     Displayed when cropping fails
                    /// </summary>
                    public string CropFailure { get; }

                    /// <summary>
                    ///     Name of the clean action to remove all names
                    /// </summary>
                    public string DeleteAllNamesDescription { get; }

                    /// <summary>
                    ///     Displayed when removing names
                    /// </summary>
                    public string DeleteNamesAction { get; }

                    /// <summary>
                    ///     Displayed when the deletion of names fails
                    /// </summary>
                    public string NameDeletionFailure { get; }

                    /// <summary>
                    ///     Displayed to the user when unused rows and columns are deleted
                    /// </summary>
                    public string DeleteHiddenRowsColumnsAndSheetsDescription { get; }

                    /// <summary>
                    ///     Name of the clean action to remove autocolor
                    /// </summary>
                    public string RemoveAutocolorDescription { get; }

                    /// <summary>
                    ///     Name of the clean action to remove all links
                    /// </summary>
                    public string RemoveAllLinksDescription { get; }

                    /// <summary>
                    ///     Name of the clean action to remove all comments
                    /// </summary>
                    public string RemoveCommentsDescription { get; }

                    /// <summary>
                    ///     Name of the clean action to remove formulas
                    /// </summary>
                    public string RemoveFormulasDescription { get; }

                    /// <summary>
                    ///     Displayed when removing unused styles
                    /// </summary>
                    public string RemoveUnusedStylesAction { get; }

                    /// <summary>
                    ///     Displayed when unused styles removal fails
                    /// </summary>
                    public string UnusedStylesDeletionFailure { get; }

                    /// <summary>
                    ///     Name of the clean action to remove all watches
                    /// </summary>
                    public string RemoveWatchesDescription { get; }

                    /// <summary>
                    ///     Name of the clean action to select the first cell
                    /// </summary>
                    public string SelectFirstCellDescription { get; }

                    /// <summary>
                    ///     Name of the clean action to select the first sheet
                    /// </summary>
                    public string SelectFirstSheetDescription { get; }

                    /// <summary>
                    ///     Name of the clean action to reset the zoom level
                    /// </summary>
                    public string ZoomResetDescription { get; }
                }

                public class CleanReportMessages
                {
                    /// <summary>
                    /// Constructor
                    /// </summary>
                    /// <param name="language">The language to use for the messages</param>
                    public CleanReportMessages(string language)
                    {
                        // Around forty report texts are assigned in each branch. The two lists
                        // must hold the same properties, or the missing ones are null for that
                        // language.
                        switch (language)
                        {
                            case Constants.Wording.EnglishLanguage:

                                // No placeholder; it is a bare phrase meant to sit before a
                                // counted report text.
                                AtLeast = "At least";
                                NotUnexecuted = "This action was not executed";
                                // Each action has a singular and a Plural text, and each takes
                                // only {0}, the count. For example, 1 with the singular text gives
                                // "1 cell updated." and 5 with the Plural text gives "5 cells
                                // updated." Which count picks which text is decided by the caller.
                                ConvertThemeColorsToFixedColorsSuccess = "{0} cell updated.";
                                ConvertThemeColorsToFixedColorsFailure = "{0} cell could not be updated.";
                                ConvertThemeColorsToFixedColorsSuccessPlural = "{0} cells updated.";
                                ConvertThemeColorsToFixedColorsFailurePlural = "{0} cells could not be updated.";
                                DeleteNamesSuccess = "{0} name deleted.";
                                DeleteNamesFailure = "{0} name could not be deleted.";
                                DeleteNamesSuccessPlural = "{0} names deleted.";
                                DeleteNamesFailurePlural = "{0} names could not be deleted.";
                                // {0}, {1} and {2} are the counts of rows, columns and sheets.
                                // {3}, {4} and {5} are the plural suffixes for each. With 2, 1, 0
                                // and "s", "", "" the text reads "2 hidden rows, 1 hidden column
                                // and 0 hidden sheet were deleted."
                                DeleteHiddenRowsColumnsAndSheetsSuccess = "{0} hidden row{3}, {1} hidden column{4} and {2} hidden sheet{5} were deleted.";
                                // Same six indices and meanings as the success text.
                                DeleteHiddenRowsColumnsAndSheetsFailure = "{0} hidden row{3}, {1} hidden column{4} and {2} hidden sheet{5} could not be deleted.";
                                RemoveAllLinksSuccess = "{0} link deleted.";
                                RemoveAllLinksFailure = "{0} link could not be deleted.";
                                RemoveAllLinksSuccessPlural = "{0} links deleted.";
                                RemoveAllLinksFailurePlural = "{0} links could not be deleted.";
                                // {0} is the number of sheets and {1} the plural suffix. For
                                // example, 3 and "s" give "3 sheets processed...". The French text
                                // repeats {1} on noun and participle, giving "3 feuilles
                                // traitées...".
                                RemoveAutocolorSheets = "{0} sheet{1} processed...";
                                // The success texts for autocolor count cells, while the failure
                                // texts count sheets. The number passed must match the unit in the
                                // chosen text.
                                RemoveAutocolorSuccess = "{0} cell uncolored.";
                                RemoveAutocolorFailure = "{0} sheet could not be entirely uncolored.";
                                RemoveAutocolorSuccessPlural = "{0} cells uncolored.";
                                RemoveAutocolorFailurePlural = "{0} sheets could not be entirely uncolored.";
                                // For comments, success counts comments and failure counts sheets.
                                // The French failure wording says the sheet still has comments,
                                // with the same {0}.
                                RemoveCommentsSuccess = "{0} comment deleted.";
                                RemoveCommentsFailure = "{0} sheet could not be cleaned of its comments.";
                                RemoveCommentsSuccessPlural = "{0} comments deleted.";
                                RemoveCommentsFailurePlural = "{0} sheets could not be cleaned of their comments.";
                                RemoveFormulasSuccess = "{0} sheet updated.";
                                RemoveFormulasFailure = "{0} sheet could not be updated.";
                                RemoveFormulasSuccessPlural = "{0} sheets updated.";
                                RemoveFormulasFailurePlural = "{0} sheets could not be updated.";
                                RemoveWatchesSuccess = "{0} watch deleted.";
                                RemoveWatchesFailure = "{0} watch could not be deleted.";
                                RemoveWatchesSuccessPlural = "{0} watches deleted.";
                                RemoveWatchesFailurePlural = "{0} watches could not be deleted.";
                                SelectFirstCellSuccess = "{0} sheet updated.";
                                SelectFirstCellFailure = "{0} sheet could not be updated.";
                                SelectFirstCellSuccessPlural = "{0} sheets updated.";
                                SelectFirstCellFailurePlural = "{0} sheets could not be updated.";
                                // No placeholder. The Skipped texts take {0}, the number of hidden
                                // sheets passed over. For example, 2 with the Plural text gives
                                // "Skipped 2 hidden sheets and selected the first visible sheet."
                                SelectFirstSheetSuccess = "Selected the first sheet.";
                                SelectFirstSheetSkipped = "Skipped {0} hidden sheet and selected the first visible sheet.";
                                SelectFirstSheetSkippedPlural = "Skipped {0} hidden sheets and selected the first visible sheet.";
                                SelectFirstSheetFailure = "Could not select the first sheet.";
                                ZoomResetSuccess = "{0} sheet updated.";
                                ZoomResetFailure = "{0} sheet could not be updated.";
                                ZoomResetSuccessPlural = "{0} sheets updated.";
                                ZoomResetFailurePlural = "{0} sheets could not be updated.";

                                break;

                            case Constants.Wording.FrenchLanguage:

                                AtLeast = "Au moins";
                                NotUnexecuted = "Cette action n'a pas été effectuée";
                                ConvertThemeColorsToFixedColorsSuccess = "{0} cellule mise à jour.";
                                ConvertThemeColorsToFixedColorsFailure = "{0} cellule n'a pas pu être mise à jour.";
                                ConvertThemeColorsToFixedColorsSuccessPlural = "{0} cellules mises à jour.";
                                ConvertThemeColorsToFixedColorsFailurePlural = "{0} cellules n'ont pas pu être mises à jour.";
                                DeleteNamesSuccess = "{0} nom supprimé.";
                                DeleteNamesFailure = "{0} nom n'a pas pu être supprimé.";
                                DeleteNamesSuccessPlural = "{0} noms supprimés.";
                                DeleteNamesFailurePlural = "{0} noms n'ont pas pu être supprimés.";
                                // Each suffix index appears twice here, after the noun and after
                                // the adjective. With the same arguments as the English text ("s"
                                // for rows) this gives "2 lignes cachées". A suffix passed for
                                // both languages must therefore be valid on both French words.
                                DeleteHiddenRowsColumnsAndSheetsSuccess = "{0} ligne{3} cachée{3}, {1} colonne{4} cachée{4} et {2} feuille{5} cachée{5} supprimées.";
                                DeleteHiddenRowsColumnsAndSheetsFailure = "{0} ligne{3} cachée{3}, {1} colonne{4} cachée{4} et {2} feuille{5} cachée{5} n'ont pas pu être supprimées.";
                                RemoveAllLinksSuccess = "{0} lien supprimé.";
                                RemoveAllLinksFailure = "{0} liens n'a pas été supprimé.";
                                RemoveAllLinksSuccessPlural = "{0} liens supprimés.";
                                RemoveAllLinksFailurePlural = "{0} liens n'ont pas été supprimés.";
                                RemoveAutocolorSheets = "{0} feuille{1} traitée{1}...";
                                RemoveAutocolorSuccess = "{0} cellule avec autocolor nettoyée.";
                                RemoveAutocolorFailure = "{0} feuille n'a pas pu être entièrement nettoyée.";
                                RemoveAutocolorSuccessPlural = "{0} cellules avec autocolor nettoyées.";
                                RemoveAutocolorFailurePlural = "{0} feuilles n'ont pas pu être entièrement nettoyées.";
                                RemoveCommentsSuccess = "{0} commentaire supprimé.";
                                RemoveCommentsFailure = "{0} feuille possède encore des commentaires.";
                                RemoveCommentsSuccessPlural = "{0} commentaires supprimés.";
                                RemoveCommentsFailurePlural = "{0} feuilles possèdent encore des commentaires.";
                                RemoveFormulasSuccess = "{0} feuille mise à jour.";
                                RemoveFormulasFailure = "{0} feuille n'a pas pu être mise à jour.";
                                RemoveFormulasSuccessPlural = "{0} feuilles mises à jour.";
                                RemoveFormulasFailurePlural = "{0} feuilles n'ont pas pu être mises à jour.";
                                RemoveWatchesSuccess = "{0} espion supprimé.";
                                RemoveWatchesFailure = "{0} espion n'a pas pu être supprimé.";
                                RemoveWatchesSuccessPlural = "{0} espions supprimés.";
                                RemoveWatchesFailurePlural = "{0} espions n'ont pas pu être supprimés.";
                                SelectFirstCellSuccess = "{0} feuille mise à jour.";
                                SelectFirstCellFailure = "{0} feuille n'a pas pu être mise à jour.";
                                SelectFirstCellSuccessPlural = "{0} feuilles mises à jour.";
                                SelectFirstCellFailurePlural = "{0} feuilles n'ont pas pu être mises à jour.";
                                SelectFirstSheetSuccess = "Première feuille sélectionnée.";
                                // French puts the count in parentheses after the main clause, but
                                // it is still index {0}, so the same argument serves both
                                // languages.
                                SelectFirstSheetSkipped = "Première feuille visible sélectionnée ({0} feuille cachée sautée).";
                                SelectFirstSheetSkippedPlural = "Première feuille visible sélectionnée ({0} feuilles cachées sautées).";
                                SelectFirstSheetFailure = "Aucune feuille n'a pu être sélectionnée.";
                                ZoomResetSuccess = "{0} feuille mise à jour.";
                                ZoomResetFailure = "{0} feuille n'a pas pu être mise à jour.";
                                ZoomResetSuccessPlural = "{0} feuilles mises à jour.";
                                ZoomResetFailurePlural = "{0} feuilles n'ont pas pu être mises à jour.";

                                break;

                            default:
                                throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                        }
                    }

                    /// <summary>
                    /// The phrase appearing before the "at least X" messages (like ConvertThemeColorsToFixedColorsSuccessPlural
                    /// and ConvertThemeColorsToFixedColorsFailurePlural)
                    /// </summary>
                    public string AtLeast { get; }

                    /// <summary>
                    /// The phrase used when the action report is still empty
                    /// </summary>
                    public string NotUnexecuted { get; }

                    /// <summary>
                    /// Message when the operation succeeded
                    /// </summary>
                    public string ConvertThemeColorsToFixedColorsSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed for some cells
                    /// </summary>
                    public string ConvertThemeColorsToFixedColorsFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded on multiple cells
                    /// </summary>
                    public string ConvertThemeColorsToFixedColorsSuccessPlural { get; }

                    /// <summary>
                    /// Message when the operation failed on multiple cells
                    /// </summary>
                    public string ConvertThemeColorsToFixedColorsFailurePlural { get; }

                    /// <summary>
                    /// Message when the operation succeeded for one name
                    /// </summary>
                    public string DeleteNamesSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed for one name
                    /// </summary>
                    public string DeleteNamesFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded on multiple names
                    /// </summary>
                    public string DeleteNamesSuccessPlural { get; }

                    /// <summary>
                    /// Message when the operation failed on multiple names
                    /// </summary>
                    public string DeleteNamesFailurePlural { get; }

                    /// <summary>
                    /// Message when the operation succeeded rows, columns and sheets were removed
                    /// </summary>
                    public string DeleteHiddenRowsColumnsAndSheetsSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed rows, columns and sheets could not be removed
                    /// </summary>
                    public string DeleteHiddenRowsColumnsAndSheetsFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded for one link
                    /// </summary>
                    public string RemoveAllLinksSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed for one link
                    /// </summary>
                    public string RemoveAllLinksFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded on multiple links
                    /// </summary>
                    public string RemoveAllLinksSuccessPlural { get; }

                    /// <summary>
                    /// Message when the operation failed on multiple links
                    /// </summary>
                    public string RemoveAllLinksFailurePlural { get; }

                    /// <summary>
                    /// Message before returning the number of sheets recolored
                    /// </summary>
                    public string RemoveAutocolorSheets { get; }

                    /// <summary>
                    /// Message when the operation succeeded for one cell
                    /// </summary>
                    public string RemoveAutocolorSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed for one sheet
                    /// </summary>
                    public string RemoveAutocolorFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded on multiple cells
                    /// </summary>
                    public string RemoveAutocolorSuccessPlural { get; }

                    /// <summary>
                    /// Message when the operation failed on multiple sheets
                    /// </summary>
                    public string RemoveAutocolorFailurePlural { get; }

                    /// <summary>
                    /// Message when the operation succeeded for one comment
                    /// </summary>
                    public string RemoveCommentsSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed for one sheet
                    /// </summary>
                    public string RemoveCommentsFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded on multiple comments
                    /// </summary>
                    public string RemoveCommentsSuccessPlural { get; }

                    /// <summary>
                    /// Message when the operation failed on multiple sheets
                    /// </summary>
                    public string RemoveCommentsFailurePlural { get; }

                    /// <summary>
                    /// Message when the operation succeeded for one sheet
                    /// </summary>
                    public string RemoveFormulasSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed for one sheet
                    /// </summary>
                    public string RemoveFormulasFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded on multiple sheets
                    /// </summary>
                    public string RemoveFormulasSuccessPlural { get; }

                    /// <summary>
                    /// Message when the operation failed on multiple sheets
                    /// </summary>
                    public string RemoveFormulasFailurePlural { get; }

                    /// <summary>
                    /// Message when the operation succeeded for one watch
                    /// </summary>
                    public string RemoveWatchesSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed for one watch
                    /// </summary>
                    public string RemoveWatchesFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded on multiple watches
                    /// </summary>
                    public string RemoveWatchesSuccessPlural { get; }

                    /// <summary>
                    /// Message when the operation failed on multiple watches
                    /// </summary>
                    public string RemoveWatchesFailurePlural { get; }

                    /// <summary>
                    /// Message when the operation succeeded for one sheet
                    /// </summary>
                    public string SelectFirstCellSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed for one sheet
                    /// </summary>
                    public string SelectFirstCellFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded on multiple sheets
                    /// </summary>
                    public string SelectFirstCellSuccessPlural { get; }

                    /// <summary>
                    /// Message when the operation failed on multiple sheets
                    /// </summary>
                    public string SelectFirstCellFailurePlural { get; }

                    /// <summary>
                    /// Message when the operation succeeded with no hidden visible sheet
                    /// </summary>
                    public string SelectFirstSheetSuccess { get; }

                    /// <summary>
                    /// Message when the operation succeeded with hidden visible sheets
                    /// </summary>
                    public string SelectFirstSheetSkipped { get; }

                    /// <summary>
                    /// Message when the operation succeeded with hidden visible sheets
                    /// </summary>
                    public string SelectFirstSheetSkippedPlural { get; }

                    /// <summary>
                    /// Message when the operation failed
                    /// </summary>
                    public string SelectFirstSheetFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded for one sheet
                    /// </summary>
                    public string ZoomResetSuccess { get; }

                    /// <summary>
                    /// Message when the operation failed for one sheet
                    /// </summary>
                    public string ZoomResetFailure { get; }

                    /// <summary>
                    /// Message when the operation succeeded on multiple sheets
                    /// </summary>
                    public string ZoomResetSuccessPlural { get; }

                    /// <summary>
                    /// Message when the operation failed on multiple sheets
                    /// </summary>
                    public string ZoomResetFailurePlural { get; }
                }

                public class FinalReportMessages
                {
                    /// <summary>
                    ///     Constructor
                    /// </summary>
                    /// <param name="language">The language to use for the messages</param>
                    public FinalReportMessages(string language)
                    {
                        // Same language check; the three texts must exist in both branches.
                        switch (language)
                        {
                            case Constants.Wording.EnglishLanguage:

                                // {0} has no format specifier, so the argument's own ToString
                                // decides the layout. A TimeSpan of ninety seconds, for example,
                                // prints as "00:01:30".
                                TimeSpent = "Clean was successfully completed in {0}";
                                // {0} is the name of the failed operation, shown between single
                                // quotes.
                                FailedAction = "The operation '{0}' failed. The workbook could not be cleaned.";
                                // {0} has no specifier and prints as given. {1} and {2} use n0:
                                // group separators and no decimals, rounded, following the culture
                                // string.Format uses, which is the current culture unless a
                                // provider is passed. For example, 25, 2048 and 1536 give
                                // "Workbook size reduction: 25% (2,048 KB => 1,536 KB)" under an
                                // English culture. A double such as 25.37 for {0} prints all its
                                // digits.
                                FileSizeReduction = "Workbook size reduction: {0}% ({1:n0} KB => {2:n0} KB)";

                                break;

                            case Constants.Wording.FrenchLanguage:

                                TimeSpent = "Nettoyage effectué avec succès en {0}";
                                FailedAction = "l'opération '{0}' a échoué. Le fichier n'a pas été nettoyé.";
                                // Same three indices and n0 formats. The unit is written "ko"; the
                                // digit grouping still comes from the formatting culture, not from
                                // the language chosen here.
                                FileSizeReduction = "Réduction de taille : {0}% ({1:n0} ko => {2:n0} ko)";

                                break;

                            default:
                                throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                        }
                    }

                    /// <summary>
                    ///     Displayed in the table when the clean process is successful
                    /// </summary>
                    public string TimeSpent { get; }

                    /// <summary>
                    ///     Message when a sub-part of the operation could not be performed.
                    /// </summary>
                    public string FailedAction { get; }

                    /// <summary>
                    ///     Displayed in the table when the workbook was partially or fully cleaned and saved
                    /// </summary>
                    public string FileSizeReduction { get; }
                }
            }

            public class AutocolorMessages
            {
                /// <summary>
                ///     Constructor
                /// </summary>
                /// <param name="language">The language to use for the messages</param>
                public AutocolorMessages(string language)
                {
                    // Same language check; both properties must be set in each branch.
                    switch (language)
                    {
                        case Constants.Wording.EnglishLanguage:

                            // No placeholder. The "few hundred cells" advice is prose only and is
                            // not tied to any number used in this file.
                            LargeRangeWarning =
                                "Applying or removing autocolor on a range can be very slow depending " +
                                "on your settings and the cell contents. We recommend applying it to " +
                                "ranges of a few hundred cells maximum. Do you wish to continue?";

                            StatusBarApplyColor = "Applying autocolor";

                            break;

                        case Constants.Wording.FrenchLanguage:

                            LargeRangeWarning =
                                "Appliquer ou enlever l'autocolor sur une sélection peut être lent en fonction de vos " +
                                "paramètres et du contenu des cellules. Nous recommandons de ne pas traiter plus de " +
                                "quelques centaines de cellules à la fois. Voulez-vous continuer ?";

                            StatusBarApplyColor = "Mise en forme automatique";

                            break;

                        default:
                            throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                    }
                }

                /// <summary>
                ///     Message displayed when the selection is too large
                /// </summary>
                public string LargeRangeWarning { get; }

                /// <summary>
                ///     Message displayed when a range gets processed by Autocolor
                /// </summary>
                public string StatusBarApplyColor { get; }
            }

            public class CagrMessages
            {
                /// <summary>
                ///     Constructor
                /// </summary>
                /// <param name="language">The language to use for the messages</param>
                public CagrMessages(string language)
                {
                    // Same language check as the other groups.
                    switch (language)
                    {
                        case Constants.Wording.EnglishLanguage:

                            // The three conditions are user-facing text only, and nothing here
                            // enforces them. Both translations list the same three, so a change to
                            // one list belongs in the other too.
                            InvalidDataRange =
                                "Please select a valid data range. It must contain:\r\n" +
                                "  - A single column or a single row.\r\n" +
                                "  - Only numerical data.\r\n" +
                                "  - At least 2 non empty cells.";

                            // No placeholder. It shares its name with the other LargeRangeWarning
                            // texts but carries no count and no question.
                            LargeRangeWarning = "The range is too large.";

                            break;

                        case Constants.Wording.FrenchLanguage:

                            InvalidDataRange =
                                "Veuillez sélectionner une plage de cellules appropriée :\r\n" +
                                "  - Une ligne ou une colonne au maximum.\r\n" +
                                "  - Uniquement des données numériques.\r\n" +
                                "  - Au minimum 2 cellules non vides.";

                            LargeRangeWarning = "La sélection est trop grande.";

                            break;

                        default:
                            throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                    }
                }

                /// <summary>
                ///     Displayed when the selected range is not valid for CAGR
                /// </summary>
                public string InvalidDataRange { get; }

                /// <summary>
                ///     Message displayed when the selection is too large
                /// </summary>
                public string LargeRangeWarning { get; }
            }

            public class TocMessages
            {
                /// <summary>
                ///     Constructor
                /// </summary>
                /// <param name="language">The language to use for the messages</param>
                public TocMessages(string language)
                {
                    // Same language check as the other groups.
                    switch (language)
                    {
                        case Constants.Wording.EnglishLanguage:

                            // No closing full stop in either language.
                            WorkbookMustContainAtLeastTwoVisibleWorksheets =
                                "The workbook must contain at least two visible worksheets";

                            // Title and body are a pair for one save prompt. Both must be set in
                            // each branch for the prompt to show complete text.
                            WorkbookMustBeSavedToInsertTocTitle = "Save your Excel workbook?";

                            WorkbookMustBeSavedToInsertTocBody =
                                "To insert a table of contents, you need to save your Excel workbook beforehand.";

                            break;

                        case Constants.Wording.FrenchLanguage:

                            WorkbookMustContainAtLeastTwoVisibleWorksheets =
                                "Le classeur doit contenir au moins deux feuilles visibles";

                            WorkbookMustBeSavedToInsertTocTitle = "Sauvegarder votre fichier Excel ?";

                            WorkbookMustBeSavedToInsertTocBody =
                                "Pour insérer une table des matières, vous devez d'abord sauvegarder votre fichier Excel.";

                            break;

                        default:
                            throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                    }
                }

                /// <summary>
                ///     Displayed when too few worksheets are visible in the ToC process
                /// </summary>
                public string WorkbookMustContainAtLeastTwoVisibleWorksheets { get; }

                /// <summary>
                ///     Title of the save popup
                /// </summary>
                public string WorkbookMustBeSavedToInsertTocTitle { get; }

                /// <summary>
                ///     Content of the save popup
                /// </summary>
                public string WorkbookMustBeSavedToInsertTocBody { get; }
            }
        }


        public class StyleLibMessages
        {
            /// <summary>
            ///     Constructor
            /// </summary>
            /// <param name="language">The language to use for the messages</param>
            /// <exception cref="ArgumentException">Unknown language message</exception>
            public StyleLibMessages(string language)
            {
                // Same language check; the five texts must be set in both branches.
                switch (language)
                {
                    case Constants.Wording.EnglishLanguage:

                        FileUsedForEditionIsNotValid =
                            "This file is not recognized as a style template file, please use the file provided by LorviLin.";

                        StyleLibraryIsCorrupted = "LorviLin style library is corrupted.";

                        // The background, border and font texts share the same second sentence.
                        // Each is a complete message, not a fragment joined to another.
                        BackgroundNotSupportedOnChartElement =
                            "Applying a custom background color is not supported on this chart part. " +
                            "Please select another part.";

                        BorderNotSupportedOnChartElement =
                            "Applying a custom border is not supported on this chart part. " +
                            "Please select another part.";

                        FontNotSupportedOnChartElement =
                            "Applying a custom font is not supported on this chart part. " +
                            "Please select another part.";

                        break;

                    case Constants.Wording.FrenchLanguage:

                        FileUsedForEditionIsNotValid =
                            "Impossible d'éditer le style à partir du fichier sélectionné, veuillez utiliser le fichier fourni par LorviLin.";

                        StyleLibraryIsCorrupted = "La bibliothèque de styles est corrompue.";

                        BackgroundNotSupportedOnChartElement =
                            "Impossible d'appliquer une couleur de remplissage à cet élément du graphique. " +
                            "Veuillez sélectionner un autre élément.";

                        BorderNotSupportedOnChartElement =
                            "Impossible d'appliquer une bordure à cet élément du graphique. " +
                            "Veuillez sélectionner un autre élément.";

                        FontNotSupportedOnChartElement =
                            "Impossible d'appliquer une police à cet élément du graphique. " +
                            "Veuillez sélectionner un autre élément.";

                        break;

                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }

            /// <summary>
            ///     Message displayed when edition of a style file is not possible
            /// </summary>
            public string FileUsedForEditionIsNotValid { get; }

            /// <summary>
            ///     Displayed when the basic style library cannot be reloaded
            /// </summary>
            public string StyleLibraryIsCorrupted { get; }

            /// <summary>
            ///     Displayed on customization apply when chart part cannot be back ground customized
            /// </summary>
            public string BackgroundNotSupportedOnChartElement { get; }

            /// <summary>
            ///     Displayed on customization apply when chart part cannot be border customized
            /// </summary>
            public string BorderNotSupportedOnChartElement { get; }

            /// <summary>
            ///     Displayed on customization apply when chart part cannot be font customized
            /// </summary>
            public string FontNotSupportedOnChartElement { get; }
        }


        public class SheetLibMessages
        {
            /// <summary>
            ///     Constructor
            /// </summary>
            /// <param name="language">The language to use for the messages</param>
            /// <exception cref="ArgumentException">Unknown language message</exception>
            public SheetLibMessages(string language)
            {
                // Same language check as the other groups.
                switch (language)
                {
                    case Constants.Wording.EnglishLanguage:

                        // No placeholder. The number of detected instances is not part of the
                        // message.
                        SeveralExcelInstanceDetected = "Several instances of Excel are detected. This might " +
                                                       "result in errors when editing the customization. Please " +
                                                       "close all extra instances (you might have to use the Task Manager).";

                        // No placeholder. The item limit behind this message is not stated in the
                        // text.
                        MaxNumberOfItemReached =
                            "For performance issues, you cannot add additional items to this directory. " +
                            "Please remove existing items or create a new directory.";

                        break;

                    case Constants.Wording.FrenchLanguage:

                        SeveralExcelInstanceDetected = "Plusieurs instances d'Excel sont détectées. Cette " +
                                                       "situation peut entrainer des erreurs lors de " +
                                                       "l'édition du paramétrage. Veuillez supprimer les " +
                                                       "instances superflues (éventuellement à l'aide du " +
                                                       "gestionnaire des taches).";

                        MaxNumberOfItemReached =
                            "Pour des raisons de performances, vous ne pouvez pas ajouter d'éléments " +
                            "supplémentaires à ce répertoire. Veuillez supprimer un élément existant ou " +
                            "créer un nouveau répertoire.";

                        break;

                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }

            /// <summary>
            ///     Message displayed when several excel instances where detected
            /// </summary>
            public string SeveralExcelInstanceDetected { get; }

            /// <summary>
            ///     Message displayed when impossible to add a category or items
            /// </summary>
            public string MaxNumberOfItemReached { get; }
        }

        /// <summary>
        /// The properties are declared before the constructor here, unlike most groups. Options has
        /// the same value in both languages.
        /// </summary>
        public class ExcelChartsContextualMenuMessages
        {
            /// <summary>
            ///     Tooltip contextual menu
            /// </summary>
            public string Options { get; }

            /// <summary>
            ///     Tooltip contextual menu
            /// </summary>
            public string OptionsTooltip { get; }

            /// <summary>
            ///     Menu choice to resize a chart so that decomposition of pillars could be shown
            /// </summary>
            public string StackPillars { get; }

            /// <summary>
            ///     Menu choice to resize a chart so that decomposition of variations could be shown
            /// </summary>
            public string StackVariations { get; }

            /// <summary>
            ///     Constructor
            /// </summary>
            /// <param name="language">The language to use for the messages</param>
            public ExcelChartsContextualMenuMessages(string language)
            {
                #region LANGUAGES
                // Same exact-match language check; all four menu texts must be set in each branch.
                switch (language)
                {
                    case Constants.Wording.EnglishLanguage:

                        Options = "Options";
                        OptionsTooltip = "Use the options drop-down menu to decompose the pillars.";
                        StackPillars = "Stack pillars";
                        StackVariations = "Stack variations";

                        break;

                    case Constants.Wording.FrenchLanguage:

                        Options = "Options";
                        OptionsTooltip = "Utilisez le menu déroulant des options pour décomposer les piliers.";
                        StackPillars = "Décomposer les piliers";
                        StackVariations = "Décomposer les variations";

                        break;

                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }

                #endregion LANGUAGES
            }
        }

        public class WaterfallMessages
        {
            /// <summary>
            ///     Constructor
            /// </summary>
            /// <param name="language">The language to use for the messages</param>
            public WaterfallMessages(string language)
            {
                #region LANGUAGES

                // Same language check as the other groups.
                switch (language)
                {
                    case Constants.Wording.EnglishLanguage:

                        // No placeholder. The text tells the user that rows are inserted above the
                        // chosen cell.
                        PleaseSelectTopLeftPosition =
                            "Please select the top left cell of the waterfall chart. New rows will be inserted above.";

                        // {0} is the waterfall's name and {1} its id. For example, "Sales" and 7
                        // give "Intermediary data for waterfall 'Sales' (id: 7)". The French text
                        // calls it a bridge and keeps both indices in the same order.
                        IntermediaryWaterfallData = "Intermediary data for waterfall '{0}' (id: {1})";

                        break;

                    case Constants.Wording.FrenchLanguage:

                        PleaseSelectTopLeftPosition =
                            "Veuillez sélectionner la cellule en haut à gauche du bridge (de nouvelles lignes seront insérées au-dessus).";

                        IntermediaryWaterfallData = "Données intermédiaires du bridge '{0}' (id : {1})";
                        break;

                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }

                #endregion LANGUAGES
            }

            /// <summary>
            ///     Displayed to the user to specify the top-left cell of the waterfall data
            /// </summary>
            public string PleaseSelectTopLeftPosition { get; }

            /// <summary>
            ///     Label of the intermediary data saved for a waterfall
            /// </summary>
            public string IntermediaryWaterfallData { get; }
        }

        /// <summary>
        /// Labels for the link context menu. LinkToExcel and LinkedToExcel are two states of one
        /// entry, one before and one after a link exists.
        /// </summary>
        public class ExcelLinkContextualMenuMessages
        {
            /// <summary>
            ///     Creates a new link Excel range to PowerPoint when that link doesn't exist.
            /// </summary>
            public string LinkToExcel { get; }

            /// <summary>
            ///     Creates a new link Excel range to PowerPoint when that link already exists.
            /// </summary>
            public string LinkedToExcel { get; }

            /// <summary>
            ///     Title of the save popup
            /// </summary>
            public string SaveMessageBoxTitle { get; }

            /// <summary>
            ///     Content of the save popup
            /// </summary>
            public string SaveMessageBoxBody { get; }

            /// <summary>
            ///     Menu Choice to update linked Excel content
            /// </summary>
            public string Update { get; }

            /// <summary>
            ///     Menu Title for update linked Excel content
            /// </summary>
            public string UpdateLink { get; }

            /// <summary>
            ///     Menu Choice to open the linked Excel source
            /// </summary>
            public string GoToSource { get; }

            /// <summary>
            ///     Menu Choice to open Link management
            /// </summary>
            public string LinkInformation { get; }

            /// <summary>
            ///     Menu Choice to update all links
            /// </summary>
            public string UpdateAll { get; }

            /// <summary>
            ///     Menu Title for link management
            /// </summary>
            public string ExcelLinkManager { get; }

            /// <summary>
            ///     Menu Title for link break
            /// </summary>
            public string BreakLink { get; }

            /// <summary>
            ///     Constructor
            /// </summary>
            /// <param name="language">The language to use for the messages</param>
            public ExcelLinkContextualMenuMessages(string language)
            {
                // Same language check. All eleven labels must be set in each branch;
                // ExcelLinkManager keeps the same value in both languages.
                switch (language)
                {
                    case Constants.Wording.EnglishLanguage:

                        LinkToExcel = "Link to Excel";
                        LinkedToExcel = "Linked to Excel";
                        // Title and body form one save prompt, so they are set together in each
                        // branch.
                        SaveMessageBoxTitle = "Save your Excel source file?";
                        SaveMessageBoxBody = "To create an Excel link, you need to save the Excel source file.";
                        GoToSource = "Go to Source";
                        LinkInformation = "Link Information";
                        Update = "Update";
                        UpdateLink = "Update Link";
                        UpdateAll = "Update All";
                        ExcelLinkManager = "Excel Link Manager";
                        BreakLink = "Break Link";

                        break;

                    case Constants.Wording.FrenchLanguage:

                        LinkToExcel = "Lier à Excel";
                        LinkedToExcel = "Lié à Excel";
                        SaveMessageBoxTitle = "Sauvegarder votre fichier source Excel ?";
                        SaveMessageBoxBody = "Pour créer un lien Excel, vous devez enregistrer le fichier source Excel.";
                        GoToSource = "Afficher la source";
                        LinkInformation = "Informations sur le lien";
                        Update = "Mise à jour";
                        UpdateLink = "Mise à jour du lien";
                        UpdateAll = "Mise à jour groupée";
                        ExcelLinkManager = "Excel Link Manager";
                        BreakLink = "Briser le lien";

                        break;

                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }
        }

        #endregion Inner Classes
    }
}
