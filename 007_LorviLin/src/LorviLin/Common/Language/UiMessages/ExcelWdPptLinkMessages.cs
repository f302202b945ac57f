#pragma warning disable CS1591

using System;

namespace LorviLin.Common.Language.UiMessages

{
    /// <summary>
    /// Root of the linking message tree; every field is readonly, so it can only be assigned in the
    /// constructor below, and an instance never mixes languages or changes after it is built.
    /// </summary>
    public class ExcelWdPptLinkMessages
    {
        /// <summary>
        /// Declared first but assigned last in the constructor, after the switch has already
        /// accepted the language code, by passing that same code to SizingGuideMessages.
        /// </summary>
        public readonly SizingGuideMessages SizingGuide;
        public readonly string TargetDeleted;
        /// <summary>
        /// This field and the next state two different selection rules: exactly one shape for the
        /// first, one or more shapes for the second.
        /// </summary>
        public readonly string SingleShapeMustBeSelected;
        public readonly string AtLeastOneShapeMustBeSelected;
        /// <summary>
        /// Paired with the next field as the zero and more-than-one cases of a selection that must
        /// hold a single Excel link.
        /// </summary>
        public readonly string NoLinkedTextSelected;
        public readonly string TooManyLinkedTextSelected;
        /// <summary>
        /// These two texts ask for a shape or linked text; the English wording differs only in
        /// "text field" versus "linked text", so pick the one that matches the check that failed.
        /// </summary>
        public readonly string NoFieldOrShapeSelected;
        public readonly string NoLinkedTextOrShapeSelected;
        public readonly string DataIsNoImport;
        public readonly string UnableToExportTable;
        /// <summary>
        /// The PowerPoint variant is a statement pointing to the sizing guide, while the Word
        /// variant is a yes/no question; RegularExport holds the short wording that matches that
        /// question.
        /// </summary>
        public readonly string TableIsToobigPpt;
        public readonly string TableIsToobigWord;
        public readonly string RegularExport;
        public readonly string SelectChartOrRange;
        public readonly string SelectUngroupedChartOrRange;
        public readonly string WbNeverSaved;
        public readonly string WbAlreadyOpened;
        /// <summary>
        /// Plain text with no format item, unlike SourceNotFoundInLastFile, which expects one
        /// argument.
        /// </summary>
        public readonly string SourceFileNotFoundOrOpened;
        /// <summary>
        /// Has one format item: whatever is passed as the first argument follows the colon, e.g.
        /// string.Format(SourceNotFoundInLastFile, "Sales.xlsx") gives "No source found in the last
        /// file used for update: Sales.xlsx".
        /// </summary>
        public readonly string SourceNotFoundInLastFile;
        public readonly string FileNotFound;
        /// <summary>
        /// UpdateWbList asks the user to refresh the source list, while WorkbookWasClosed says the
        /// list has already been refreshed; the two cover the same missing source.
        /// </summary>
        public readonly string UpdateWbList;
        public readonly string WorkbookWasClosed;
        public readonly string NoShapeSelectedInPowerPoint;
        public readonly string NoTextSelectedInPowerPoint;
        public readonly string NoTextSelectedInWord;
        public readonly string VBEMustBeClosed;
        public readonly string ChartObjOnChartSheet;
        /// <summary>
        /// A double line break splits the confirmation into a question and a separate paragraph on
        /// its consequence.
        /// </summary>
        public readonly string ConfirmForceLink;
        public readonly string RangeIsTooLarge;
        /// <summary>
        /// The @ prefix has no effect on this text because it contains no backslashes or doubled
        /// quotes.
        /// </summary>
        public readonly string BulkUpdateFailureTooManyImport;
        /// <summary>
        /// Unlike most fields this is a bare value rather than a sentence, and its English and
        /// French forms differ, so a plain string comparison against it only matches text produced
        /// with the same language.
        /// </summary>
        public readonly string EmptyTextExportString;
        public readonly string IncompatibleChartInChartSheet;
        public readonly string OpenPreviousExcelSource;
        /// <summary>
        /// Plain text with no format item; the nested UpdateResultsMessages has a field of the same
        /// name that is a format string instead.
        /// </summary>
        public readonly string UpdateFailed;
        public readonly string OpenLastSource;
        /// <summary>
        /// The title, the body and the two choice labels below belong to one close warning; the
        /// body has one line break between its two sentences.
        /// </summary>
        public readonly string WarnUserBeforeCloseTitle;
        public readonly string WarnUserBeforeCloseText;
        public readonly string WarnUserBeforeCloseSave;
        public readonly string WarnUserBeforeCloseWithoutSaving;
        /// <summary>
        /// Three success notifications, one per export kind: image, text and table.
        /// </summary>
        public readonly string ExcelLinkSuccessToasterMessageForImageExport;
        public readonly string ExcelLinkSuccessToasterMessageForTextExport;
        public readonly string ExcelLinkSuccessToasterMessageForTableExport;
        /// <summary>
        /// The 75 figure exists only in this text; nothing in this class checks a range size.
        /// </summary>
        public readonly string SelectRangeSmallerThan75RowsAndColumns;
        /// <summary>
        /// Break is the bare verb; the fields after it come in Singular and Plural pairs, and
        /// choosing between them is left to the caller.
        /// </summary>
        public readonly string Break;
        public readonly string BreakSelectedLinksConfirmationTitleSingular;
        public readonly string BreakSelectedLinksConfirmationTitlePlural;
        /// <summary>
        /// Concatenated literal with {0} for the count, e.g. a count of 1 formatted into this gives
        /// "You are about to break 1 link." followed by two more lines, while 3 goes into the
        /// Plural body as "You are about to break 3 links.".
        /// </summary>
        public readonly string BreakSelectedLinksConfirmationBodySingular;
        public readonly string BreakSelectedLinksConfirmationBodyPlural;
        /// <summary>
        /// Title and body for the case where no link could be broken; the body spans two lines.
        /// </summary>
        public readonly string SelectionDoesNotContainLinksToBreakTitle;
        public readonly string SelectionDoesNotContainLinksToBreakBody;
        /// <summary>
        /// Has one format item for the count: string.Format with 1 gives "1 Excel link successfully
        /// broken", and with 4 the Plural field gives "4 Excel links successfully broken".
        /// </summary>
        public readonly string XLinksSuccessfullyBrokenSingular;

        public readonly string XLinksSuccessfullyBrokenPlural;
        /// <summary>
        /// These nested groups are readonly too and are created at the end of the outer constructor
        /// from the same language code.
        /// </summary>
        public readonly UpdateResultsMessages UpdateResults;
        public readonly PowerPointExportPrintMessages PowerPointExportPrint;
        public readonly UpDateAllFormMessages UpDateAllForm;
        public readonly WrongExcelSelectionMessages WrongExcelSelection;
        public readonly RemoveAllLorviLinLinksMessages RemoveAllLorviLinLinks;
        public readonly RecolorMessages Recolor;

        /// <summary>
        /// Status texts for an update run: most come as a full sentence plus a matching Short
        /// variant, and UpdateFailed, Conflict and Warning are prefixes that wrap a {0} detail.
        /// </summary>
        public class UpdateResultsMessages
        {
            public readonly string DateConflictShort;
            public readonly string MultipleSourceConflictShort;
            public readonly string Updated;
            public readonly string NoSourceShort;
            public readonly string UpdateFailed;
            public readonly string Conflict;
            public readonly string Warning;
            public readonly string AuthorLockingShort;
            public readonly string DateConflict;
            public readonly string MultipleSourceConflict;
            public readonly string NoSource;
            public readonly string AuthorLocking;
            public readonly string UnsupportedStoryType;
            public readonly string UnsupportedStoryTypeShort;
            public readonly string NullSizedChartErrorMessage;

            /// <summary>
            /// Fills every field from the language code; because all fields are readonly, this
            /// switch is the only place they can be set.
            /// </summary>
            public UpdateResultsMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        DateConflictShort = "Outdated data?";
                        MultipleSourceConflictShort = "Multiple sources";
                        Updated = "Updated";
                        NoSourceShort = "No Source";
                        // Format strings: string.Format(Conflict, MultipleSourceConflictShort) in
                        // English gives "Conflict: Multiple sources"; the French versions put a
                        // space before the colon.
                        UpdateFailed = "Error: {0}";
                        Conflict = "Conflict: {0}";
                        Warning = "Warning: {0}";
                        AuthorLockingShort = "Paragraph is locked";
                        DateConflict = "Existing data seems to be more recent than the data available in Excel. You will need to confirm update manually.";
                        MultipleSourceConflict = "Several potential sources are available in Excel.";
                        NoSource = "No source could be found in all opened Excel documents.";
                        AuthorLocking = "Another user blocked edition of the selected data in Word.";
                        UnsupportedStoryType = "The exported data cannot be updated here. Please move it in the text.";
                        UnsupportedStoryTypeShort = "Cannot update data in this location.";
                        // The \n splits the text into two lines, the second being the instruction
                        // to resize and retry.
                        NullSizedChartErrorMessage = "The chart you are trying to update/export has a width or a height of zero.\nPlease change its size and retry updating/exporting";


                        break;
                    case "fr":
                        DateConflictShort = "Données périmées ?";
                        MultipleSourceConflictShort = "Sources multiples";
                        Updated = "Mis à jour";
                        NoSourceShort = "Pas de source";
                        AuthorLockingShort = "Paragraphe bloqué par un autre utilisateur";
                        UpdateFailed = "Erreur : {0}";
                        Conflict = "Conflit : {0}";
                        Warning = "Attention : {0}";
                        DateConflict = "Les données Excel semblent périmées (antérieures aux données existantes). Vous devrez confirmer manuellement la mise à jour.";
                        MultipleSourceConflict = "Plusieurs sources potentielles sont détectées.";
                        NoSource = "Les documents Excel ouverts ne contiennent pas de source pour les données sélectionnées.";
                        AuthorLocking = "Un utilisateur a bloqué l'accès aux données sélectionnées dans Word.";
                        UnsupportedStoryType = "La mise à jour n'est pas possible ici. Veuillez déplacer les données dans le texte.";
                        UnsupportedStoryTypeShort = "Mise à jour impossible à cet endroit";
                        NullSizedChartErrorMessage = "Le graphique à mettre à jour / exporter a une hauteur ou une largeur nulle.\nVeuillez changer sa taille puis réessayer.";

                        break;
                    default:
                        // The null-coalescing keeps the message readable for a null code, giving
                        // "Unknown value: null", and nameof sets the parameter name to "language".
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }
        }

        /// <summary>
        /// Texts for a report about links in a PowerPoint presentation; the first one takes two
        /// format arguments.
        /// </summary>
        public class PowerPointExportPrintMessages
        {
            public readonly string FailedToRecoverLink;
            public readonly string OriginalLinkContent;
            public readonly string NewContent;
            public readonly string UnnamedShape;

            public PowerPointExportPrintMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // The items appear in reverse order, so the shape argument comes first and
                        // the slide second: string.Format(FailedToRecoverLink, "Chart 2", 5) gives
                        // "Slide 5, shape Chart 2", and the French text keeps the same argument
                        // order.
                        FailedToRecoverLink = "Slide {1}, shape {0}";
                        // The escaped quotes put literal double quotes around the value, e.g.
                        // "abc" becomes Original link content was "abc"; the French strings below
                        // have no quotes around {0}.
                        OriginalLinkContent = "Original link content was \"{0}\"";
                        NewContent = "New content is \"{0}\"";
                        UnnamedShape = "unnamed";
                        break;
                    case "fr":
                        FailedToRecoverLink = "Diapositive {1}, forme {0}";
                        OriginalLinkContent = "Le contenu du lien précédent était {0}";
                        NewContent = "Le nouveau contenu est {0}";
                        UnnamedShape = "sans nom";
                        break;
                    default:
                        // Same rule as the other groups: only "en" and "fr" are accepted.
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));

                }
            }
        }

        /// <summary>
        /// Texts for a progress window of an update run, including a cancel confirmation.
        /// </summary>
        public class UpDateAllFormMessages
        {
            public readonly string UpdatedCount;
            public readonly string OpeningSourceFiles;
            public readonly string ConfirmCancel;

            public UpDateAllFormMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // XX and YY are literal letters, not format items, so string.Format leaves
                        // them untouched; they must be replaced as text, e.g. replacing XX with 3
                        // and YY with 10 gives "Progress: 3/10".
                        UpdatedCount = "Progress: XX/YY";
                        OpeningSourceFiles = "Opening the source files, please wait.";
                        // Phrased as a yes/no question about stopping the remaining updates.
                        ConfirmCancel = "This will cancel remaining updates. Do you want to exit anyway?";
                        break;
                    case "fr":
                        UpdatedCount = "Avancement : XX/YY";
                        OpeningSourceFiles = "Ouverture des fichiers sources, veuillez patienter.";
                        ConfirmCancel = "Les mises à jours restantes ne seront pas effectuées. Souhaitez-vous tout de même quitter ?";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));

                }
            }
        }
        /// <summary>
        /// Texts for an Excel source that cannot be used: several come as a full sentence plus a
        /// Short variant, and a few are yes/no prompts about hidden sheets or ranges.
        /// </summary>
        public class WrongExcelSelectionMessages
        {
            public readonly string CannotUpdateFromGroupedChart;
            public readonly string CannotUpdateFromGroupedChartShort;
            public readonly string SourceShProtected;
            public readonly string SourceShProtectedShort;
            public readonly string ExcelWbUnavailable;
            public readonly string ExcelWbUnavailableShort;
            public readonly string ExcelAppUnavailable;
            public readonly string AskToShowHiddenSource;
            public readonly string AskToShowHiddenRange;
            public readonly string TitleConfirmShowSourceSheet;
            public readonly string SourceIsHidden;
            public readonly string SourceIsHiddenShort;
            public readonly string SheetHiddenAndCannotBeShown;
            public readonly string RangeHiddenAndCannotBeShown;
            public readonly string ExcelIsInPrintPreview;
            public readonly string ExcelIsInProtectedView;
            public readonly string UnhideAndUpdate;

            public WrongExcelSelectionMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // A single literal split across two lines of code; it has no line break of
                        // its own.
                        CannotUpdateFromGroupedChart =
                            "Cannot update from a chart member of a shape group. Please ungroup in Excel before updating.";
                        CannotUpdateFromGroupedChartShort = "Source chart is grouped";
                        SourceShProtected = "The source sheet is protected. The export cannot complete.";
                        SourceShProtectedShort = "Source sheet is protected";
                        ExcelWbUnavailable =
                            "The source cannot be used for update as its workbook cannot be edited.";
                        ExcelWbUnavailableShort = "Source workbook cannot be edited";
                        ExcelAppUnavailable =
                            "Please quit Excel edition mode, ensure that a single sheet is selected, and close any opened dialog box in Excel.";
                        // This prompt and the next are questions about hidden sources; the title
                        // and "Unhide & Update" wording that follow share the same hidden-source
                        // topic.
                        AskToShowHiddenSource = "Excel source sheet hidden. Do you want to unhide and update?";
                        AskToShowHiddenRange =
                            "The data you are trying to reach is currently in hidden rows and/or columns. Do you wish to make them visible?";
                        TitleConfirmShowSourceSheet = "Hidden source";
                        SourceIsHidden = "The update could not proceed because the source is hidden.";
                        SourceIsHiddenShort = "Source is hidden";
                        // These two statements cover the case where the hidden sheet or range
                        // cannot be made visible, and each names the protection that may block it.
                        SheetHiddenAndCannotBeShown =
                            "Source is hidden and cannot be shown. The workbook might be protected.";
                        RangeHiddenAndCannotBeShown =
                            "Range is hidden and cannot be shown. The worksheet might be protected.";
                        // Two statements for Excel states that block an action: print preview and
                        // protected view.
                        ExcelIsInPrintPreview =
                            "This action cannot be performed when print preview is active in Excel.";
                        ExcelIsInProtectedView =
                            "This action cannot be performed when protected view is active in Excel.";
                        UnhideAndUpdate = "Unhide & Update";
                        break;
                    case "fr":
                        CannotUpdateFromGroupedChart =
                            "Impossible de mettre à jour à partir d'un graphique membre d'un groupe. Veuillez dégrouper les formes dans Excel et recommencer.";
                        CannotUpdateFromGroupedChartShort = "Graphique source groupé";
                        SourceShProtected =
                            "L'onglet source est protégé. Impossible d'effectuer l'export.";
                        SourceShProtectedShort = "Onglet source protégé";
                        ExcelWbUnavailable =
                            "Le classeur source ne peut pas être modifié, impossible de l'utiliser pour la mise à jour.";
                        ExcelWbUnavailableShort = "Classeur source non modifiable";
                        ExcelAppUnavailable =
                            "Veuillez quitter le mode édition, vous assurer qu'un unique onglet est sélectionné, et fermer les boîtes de dialogue actives dans Excel avant d'exécuter cette action.";
                        AskToShowHiddenSource =
                            "Feuille Excel source cachée. Voulez-vous afficher la feuille et mettre à jour ?";
                        AskToShowHiddenRange =
                            "Les données que vous essayez d'atteindre se trouvent dans des colonnes et/ou lignes cachées. Souhaitez-vous les afficher ?";
                        TitleConfirmShowSourceSheet = "Source cachée";
                        SourceIsHidden = "La mise à jour n'a pas pu être réalisée car la source n'est pas visible.";
                        SourceIsHiddenShort = "Onglet source caché";
                        SheetHiddenAndCannotBeShown =
                            "L'onglet source est caché et ne peut pas être affiché. Le classeur est peut-être protégé.";
                        RangeHiddenAndCannotBeShown =
                            "La plage de cellules source est cachée et ne peut pas être affichée. La feuille est peut-être protégée.";
                        ExcelIsInPrintPreview =
                            "Impossible de réaliser cette action lorsqu'un aperçu avant impression est actif dans Excel.";
                        ExcelIsInProtectedView =
                            "Impossible de réaliser cette action lorsque Excel est en mode protégé.";
                        UnhideAndUpdate = "Afficher et mettre à jour";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }
        }

        /// <summary>
        /// Holds one warning text shown before every link in a document is removed.
        /// </summary>
        public class RemoveAllLorviLinLinksMessages
        {
            public readonly string WarningMessage;

            public RemoveAllLorviLinLinksMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // The literals are joined into one string; the English text uses \r\n
                        // breaks, with blank lines setting off the opening and the closing
                        // question, while the French text has no opening line and only one blank
                        // line.
                        WarningMessage = "Please read carefully.\r\n\r\n" +
                            "You are about to delete all of the LorviLin links in your document (tables, charts, text).\r\n" +
                            "This action cannot be undone.\r\n\r\n" +
                            "Are you sure you want to continue?";
                        break;
                    case "fr":
                        WarningMessage = "Vous êtes sur le point de " +
                            "briser tous les liens LorviLin de ce document (tableaux, graphiques, texte)" +
                            ". Cette action est irréversible.\r\n\r\n" +
                            "Êtes-vous certain de vouloir continuer ?";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }
        }

        /// <summary>
        /// Holds the text for a selection too large to export with recoloring turned on.
        /// </summary>
        public class RecolorMessages
        {
            public readonly string MoreThan2K;

            public RecolorMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // The 2000-cell limit exists only in this text; nothing in this class
                        // counts cells.
                        MoreThan2K = "LorviLin cannot export more than 2000 cells. To export the selection, please deactivate recolor on Export.";
                        break;
                    case "fr":
                        MoreThan2K = "LorviLin ne peut pas exporter plus de 2000 cellules. Pour exporter la sélection, veuillez désactiver la modification des couleurs à l'export.";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));

                }
            }
        }

        /// <summary>
        /// Sets the direct string fields in one language, then builds the nested groups; an unknown
        /// code throws from this switch before any nested group is created, so the nested
        /// constructors only ever receive "en" or "fr".
        /// </summary>
        public ExcelWdPptLinkMessages(string language)
        {
            switch (language)
            {
                case "en":
                    TargetDeleted = "The target is no longer found in the destination document.";
                    SingleShapeMustBeSelected = "A single shape must be selected to perform this action.";
                    AtLeastOneShapeMustBeSelected = "At least one shape must be selected to perform this action.";
                    NoLinkedTextSelected = "Selection must contain data linked to Excel.";
                    TooManyLinkedTextSelected = "Selection must contain a single link to Excel.";
                    NoFieldOrShapeSelected = "The Selection must contain a shape or a text field linked to Excel.";
                    NoLinkedTextOrShapeSelected = "The Selection must contain a shape or a linked text to Excel.";

                    DataIsNoImport = "This object has not been imported from Excel by LorviLin.";
                    UnableToExportTable = "Unable to Export Table";
                    // The \n keeps the pointer to the sizing guide on its own line.
                    TableIsToobigPpt = "This table is too big for the destination placeholder.\nPlease use the Sizing Guide to adjust it.";
                    // The question form here matches the RegularExport wording set just below.
                    TableIsToobigWord = "The selected range is too large for Resize and Export.\nWould you like to proceed with a regular Export?";
                    RegularExport = "Regular Export";
                    SelectChartOrRange = "Please select a table or a chart.";
                    SelectUngroupedChartOrRange = "Export failed. Please ungroup the chart and retry.";
                    WbNeverSaved = "The workbook used for last update has never been saved.";
                    WbAlreadyOpened = "The workbook used for last update is already open.";
                    FileNotFound = "The file last used for update cannot be opened. It has been renamed, deleted or moved.";
                    UpdateWbList = "The selected source was not found. Please refresh the list of potential sources.";
                    WorkbookWasClosed = "The selected source was not found, probably because it was closed.\nThe list of potential sources has been updated.";
                    NoShapeSelectedInPowerPoint = "No shape selected in PowerPoint";
                    NoTextSelectedInPowerPoint = "No text was selected in PowerPoint";
                    NoTextSelectedInWord = "No text was selected in Word.";
                    SourceFileNotFoundOrOpened = "The source file could not be opened or found.";
                    SourceNotFoundInLastFile = "No source found in the last file used for update: {0}";
                    VBEMustBeClosed = "The macro editor prevents execution of this action, please close it and retry.";
                    // Plain text wrapped across two lines of code; it has no format item.
                    ChartObjOnChartSheet =
                        "Cannot export this chart, please move it on a worksheet and try again.";
                    ConfirmForceLink =
                        "Please confirm source affectation. This action cannot be undone.\n\nShould you choose to permanently assign the source, you will prevent any later update using another source.";
                    RangeIsTooLarge = "The range of selected cells is too large to be exported.";
                    BulkUpdateFailureTooManyImport = @"Update Failure: Excel stopped responding. If this problem persists, please select fewer shapes to update.";
                    // Assigned the same way as the fields around it, but its value is a marker
                    // string rather than a sentence.
                    EmptyTextExportString = @"#Empty Source Cell#";
                    IncompatibleChartInChartSheet = "This action is impossible with this type of chart on its own worksheet. Please move it to a regular worksheet in order to perform an export.";
                    OpenPreviousExcelSource = "No source found in the open workbooks. Do you want to open the last file used as source?";
                    UpdateFailed = "Update failed";
                    OpenLastSource = "Open last source?";
                    WarnUserBeforeCloseTitle = "Close without saving?";
                    WarnUserBeforeCloseText =
                        "This file was used as a source for Excel links.\nIf you close the file without saving it, your links will be damaged.";
                    WarnUserBeforeCloseSave = "Save & Close";
                    WarnUserBeforeCloseWithoutSaving = "Close without saving";
                    ExcelLinkSuccessToasterMessageForImageExport = "Excel link successfully created";
                    ExcelLinkSuccessToasterMessageForTextExport = "Excel text link successfully created";
                    ExcelLinkSuccessToasterMessageForTableExport = "Excel table link successfully created";
                    SelectRangeSmallerThan75RowsAndColumns = "Please select a range smaller than 75 rows/columns.";

                    Break = "Break";

                    BreakSelectedLinksConfirmationTitleSingular = "Permanently break selected link?";
                    BreakSelectedLinksConfirmationTitlePlural = "Permanently break selected links?";
                    // Three literals joined with \n; {0} takes the count, so the caller formats
                    // this text with the number of links.
                    BreakSelectedLinksConfirmationBodySingular =
                        "You are about to break {0} link.\n" +
                        "Once a link is broken, it cannot be updated or restored.\n" +
                        "Are you sure you want to continue?";
                    BreakSelectedLinksConfirmationBodyPlural =
                        "You are about to break {0} links.\n" +
                        "Once a link is broken, it cannot be updated or restored.\n" +
                        "Are you sure you want to continue?";
                    SelectionDoesNotContainLinksToBreakTitle = "No links were broken";
                    SelectionDoesNotContainLinksToBreakBody = "Selection does not contain any LorviLin links.\n" +
                        "Please select at least one.";

                    // Both forms put the count first, so one string.Format call with the count
                    // covers either one.
                    XLinksSuccessfullyBrokenSingular = "{0} Excel link successfully broken";
                    XLinksSuccessfullyBrokenPlural = "{0} Excel links successfully broken";
                    break;
                case "fr":
                    TargetDeleted = "La zone d'export n'a pas été trouvée dans le document cible.";
                    SingleShapeMustBeSelected =
                        "Veuillez sélectionner une unique forme et recommencer.";
                    AtLeastOneShapeMustBeSelected =
                        "Veuillez sélectionner au moins une forme et recommencer.";
                    NoLinkedTextSelected = "Veuillez sélectionner un élément lié à Excel.";
                    TooManyLinkedTextSelected = "Veuillez sélectionner un unique élément lié à Excel.";
                    NoFieldOrShapeSelected = "Veuillez sélectionner une forme ou une zone de texte liée à Excel.";
                    NoLinkedTextOrShapeSelected = "Veuillez sélectionner une forme ou un texte lié à Excel.";
                    DataIsNoImport = "Cet objet n'est pas reconnu comme un import de données Excel.";
                    UnableToExportTable = "Impossible d'exporter le tableau";
                    // The French text has the same \n break as the English one, before the pointer
                    // to the sizing guide.
                    TableIsToobigPpt =
                       "Ce tableau est trop grand pour l'espace réservé sur PowerPoint.\nUtilisez le guide de dimensionnement pour l'ajuster.";
                    TableIsToobigWord = "LorviLin ne peut réduire suffisamment le tableau pour l'adapter à la sélection dans Word.\nSouhaitez-vous l'exporter sans redimensionner ?";
                    RegularExport = "Exporter sans redimensionner";
                    SelectChartOrRange = "Veuillez sélectionner un tableau ou un graphique à exporter.";
                    SelectUngroupedChartOrRange = "Impossible d'exporter la sélection. Veuillez dégrouper le graphique et recommencer.";
                    WbNeverSaved = "Le classeur utilisé pour la dernière mise à jour n'a jamais été sauvegardé.";
                    WbAlreadyOpened = "Le classeur utilisé pour la dernière mise à jour est déjà ouvert.";
                    FileNotFound = "Impossible d'ouvrir le dernier fichier utilisé pour la mise à jour. Il a été renommé ou déplacé.";
                    UpdateWbList = "La source sélectionnée pour la mise à jour est introuvable. Veuillez actualiser la liste des sources potentielles.";
                    WorkbookWasClosed =
                        "La source sélectionnée est introuvable. Il est probable qu'elle ait été fermée.\nLa liste des sources potentielles a été actualisée.";
                    NoShapeSelectedInPowerPoint = "Aucune forme n'est sélectionnée dans PowerPoint.";
                    NoTextSelectedInPowerPoint = "Aucun texte n'est sélectionné dans PowerPoint.";
                    NoTextSelectedInWord = "Aucun texte n'est sélectionné dans Word.";
                    // In French the format item also comes last, after the colon, so callers pass
                    // the same argument in both languages.
                    SourceNotFoundInLastFile = "Le dernier fichier utilisé pour la mise à jour ne contient plus de source : {0}";
                    SourceFileNotFoundOrOpened = "Le fichier source est introuvable ou impossible à ouvrir";
                    VBEMustBeClosed = "L'éditeur de Macro empêche l'exécution de cette action. Veuillez le fermer puis recommencer.";
                    ChartObjOnChartSheet =
                        "Impossible d'exporter ce graphique, veuillez le déplacer sur une feuille de calcul et recommencer.";
                    ConfirmForceLink =
                        "Cette action est irréversible. Souhaitez-vous affecter définitivement cet import à la source sélectionnée ?\n\nUne fois la source affectée, le graphique/tableau sélectionné ne pourra plus être mis à jour à partir d'une autre source.";
                    RangeIsTooLarge = "La plage de cellules sélectionnée est trop large pour être exportée.";
                    BulkUpdateFailureTooManyImport = @"La mise à jour groupée a échoué car Excel ne répond plus. Si ce problème persiste, veuillez diminuer le nombre de formes sélectionnées pour la mise à jour.";
                    EmptyTextExportString = @"#Cellule source vide#";
                    IncompatibleChartInChartSheet = "Impossible d'exporter ce type de graphique sur une feuille dédiée. Veuillez le déplacer dans un onglet.";
                    OpenPreviousExcelSource = "Aucune source trouvée parmi les classeurs ouverts. Voulez-vous ouvrir le dernier fichier source utilisé ?";
                    // This is the plain-text UpdateFailed of the outer class, not the "Erreur :
                    // {0}" format string of the nested group.
                    UpdateFailed = "Mise à jour impossible";
                    OpenLastSource = "Ouvrir dernière source ?";
                    WarnUserBeforeCloseTitle = "Fermer sans sauvegarder ?";
                    WarnUserBeforeCloseText =
                        "Ce fichier a été utilisé comme source pour des liens Excel.\nSi vous fermez le fichier sans le sauvegarder, vos liens seront endommagés.";
                    WarnUserBeforeCloseSave = "Sauvegarder et fermer";
                    WarnUserBeforeCloseWithoutSaving = "Fermer sans sauvegarder";
                    ExcelLinkSuccessToasterMessageForImageExport = "Lien Excel créé avec succès";
                    ExcelLinkSuccessToasterMessageForTextExport = "Lien textuel créé avec succès";
                    ExcelLinkSuccessToasterMessageForTableExport = "Lien tableau Excel créé avec succès";
                    SelectRangeSmallerThan75RowsAndColumns = "Veuillez sélectionner une plage de moins de 75 lignes/colonnes.";

                    Break = "Briser";

                    BreakSelectedLinksConfirmationTitleSingular = "Briser définitivement le lien sélectionné ?";
                    BreakSelectedLinksConfirmationTitlePlural = "Briser définitivement les liens sélectionnés ?";
                    // Same three-line layout as the English body, with {0} taking the count in the
                    // first line.
                    BreakSelectedLinksConfirmationBodySingular =
                        "Vous êtes sur le point de briser {0} lien.\n" +
                        "Une fois qu'un lien est brisé, il ne peut plus être mis à jour ni restauré.\n" +
                        "Êtes-vous sûr de vouloir continuer ?";
                    BreakSelectedLinksConfirmationBodyPlural =
                        "Vous êtes sur le point de briser {0} liens.\n" +
                        "Une fois qu'un lien est brisé, il ne peut plus être mis à jour ni restauré.\n" +
                        "Êtes-vous sûr de vouloir continuer ?";
                    SelectionDoesNotContainLinksToBreakTitle = "Aucun lien n'a été supprimé";
                    SelectionDoesNotContainLinksToBreakBody = "La sélection ne contient aucun lien LorviLin.\n" +
                        "Veuillez en sélectionner au moins un.";

                    // French puts the count first as well, so formatting with 1 gives "1 lien
                    // Excel brisé avec succès".
                    XLinksSuccessfullyBrokenSingular = "{0} lien Excel brisé avec succès";
                    XLinksSuccessfullyBrokenPlural = "{0} liens Excel brisés avec succès";
                    break;
                default:
                    // Reached for any code other than "en" or "fr", and for null.
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
            // Each nested constructor runs its own switch on the same code; they run in this
            // order, after every direct field has been set.
            UpdateResults = new UpdateResultsMessages(language);
            PowerPointExportPrint = new PowerPointExportPrintMessages(language);
            UpDateAllForm = new UpDateAllFormMessages(language);
            WrongExcelSelection = new WrongExcelSelectionMessages(language);
            RemoveAllLorviLinLinks = new RemoveAllLorviLinLinksMessages(language);
            Recolor = new RecolorMessages(language);
            // Assigned last even though the field is declared first; the order of assignment does
            // not depend on the order of declaration.
            SizingGuide = new SizingGuideMessages(language);
        }
    }

}
