/*
 * Builds an immutable tree of localized user-interface strings for one language code, either "en"
 * or "fr". The outer class holds general dialog texts and button labels. It also creates one
 * nested message object for each area (file saving, shortcuts, properties pane, task pane,
 * language names, settings, generic labels, name validation), passing the same code to each. Every
 * constructor picks its texts in a switch and throws ArgumentException for any other code, null
 * included, so callers get a complete tree or an exception. After construction, callers only read
 * properties, and some of them fill {0}/{1} placeholders or concatenate other text around a
 * message.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Root of the message tree. One instance carries every string for one language, and the nested
    /// classes below group the texts by feature so callers can write paths such as
    /// Settings.Exportoptions.Recolor.AddEdit.Title.
    /// </summary>
    public class CommonMessages
    {
        /// <summary>
        /// Sets every text property from the switch and then builds the nested groups. The match on
        /// language is exact and case-sensitive, so "en" and "fr" are accepted while "EN" or
        /// "fr-FR" reach the default branch and throw. Get-only auto-properties in a class do not
        /// have to be assigned, so the compiler will not complain if a property is set in one case
        /// and not the other. Such a property would silently stay null for that language, which is
        /// why each new property must be assigned in both branches.
        /// </summary>
        public CommonMessages(string language)
        {
            // A null language matches neither case label, so it also falls to the default branch.
            // That branch turns it into the text "null" for the exception message.
            switch (language)
            {
                case "en":

                    NameCantExceed50Chars = "Item name cannot contain more than 50 characters.";
                    // Composite-format text whose {0} takes the limit. For example,
                    // string.Format(InputCantExceedNChars, 30) gives "This item cannot contain
                    // more than 30 characters."
                    InputCantExceedNChars = "This item cannot contain more than {0} characters.";
                    ConfirmCustomizationReload =
                        "A part of LorviLin customization needs to be re-generated. Do you wish do re-generate these files? (This could take a few minutes)";
                    ReplaceConfirmMessage =
                        "Please confirm the replacement, this action cannot be undone";
                    TitleActionImpossible = "Impossible Action";
                    TitleError = "An error occurred";
                    TitleWarning = "Warning";
                    TitleSuccess = "Success";
                    LorviLinCustomizationCorrupted = "LorviLin installation has been corrupted. Please reinstall.";
                    Add = "Add";
                    Edit = "Edit";
                    Rename = "Rename";
                    // Two placeholders are used: {0} is the item name and {1} the folder. For
                    // example, formatting with "Logo" and "Shapes" gives "An item with the name
                    // Logo already exists in Shapes folder."
                    ItemAlreadyExists = "An item with the name {0} already exists in {1} folder.";
                    NameAlreadyTaken = "An item with the same name already exists.";
                    NameCannotBeEmpty = "Please enter a name with a least one character.";
                    // The leading space and lowercase start mean this text reads correctly only
                    // after a prefix such as a file name. For example, "Report.xlsx" +
                    // UnableToAccessFile reads "Report.xlsx could not be accessed by LorviLin.
                    // ..." The French text keeps the same leading space.
                    UnableToAccessFile = " could not be accessed by LorviLin. Please try again or restart your office application.";
                    SaveFailNoDestination = "LorviLin failed to save the file. No destination is specified.";
                    // The trailing Environment.NewLine makes whatever is appended after this text,
                    // such as the blocking window's name, start on its own line.
                    ProcessBlocksClipboard =
                        "The following window blocks access to the clipboard. Please close it and/or retry." +
                        Environment.NewLine;
                    ClipboardBlockedForUnknownReason =
                        "Clipboard access is blocked for an unknown reason, please close and restart Office applications." +
                        Environment.NewLine;
                    // Ends with a literal CRLF, so the error details appended after it start on a
                    // new line below the "Error Details:" heading. The French counterpart ends
                    // with " : " instead, so there the details continue on the same line.
                    UnidentifiedError = "Microsoft Office encountered an error.\r\nIf the problem persists, click the Send button to report the problem to LorviLin support.\r\n\r\nError Details:\r\n";
                    Cancel = "Cancel";
                    Save = "Save";
                    SaveAndCreate = "Save & Create";
                    Replace = "Replace";
                    Delete = "Delete";
                    Proceed = "Proceed";
                    Continue = "Continue";
                    // Two Environment.NewLine values leave one blank line between the warning and
                    // the confirmation question in the dialog body.
                    RestoreMachineWarning = "Your are about to reset LorviLin to how it was just after installation. This will close the current application." +
                                            Environment.NewLine + Environment.NewLine +
                                            "Are you sure you want to continue?";
                    // The separator is kept per language rather than hard-coded. English puts no
                    // space before a colon, so label + Colon gives "Name:".
                    Colon = ":";
                    break;
                case "fr":
                    NameCantExceed50Chars = "Le nom de l'élément ne peut dépasser 50 caractères";
                    InputCantExceedNChars = "Cet élément ne peut pas dépasser {0} caractères";
                    ConfirmCustomizationReload =
                        "Certains fichiers de paramétrage d'LorviLin doivent être régénérés. Cela peut prendre plusieurs minutes. Souhaitez-vous continuer?";
                    ReplaceConfirmMessage =
                        "Êtes-vous sûr de vouloir remplacer ? Cette action ne peut pas être annulée.";
                    LorviLinCustomizationCorrupted = "L'installation d'LorviLin est corrompue. Veuillez réinstaller le logiciel.";
                    TitleActionImpossible = "Action impossible";
                    TitleError = "Une erreur est survenue";
                    TitleWarning = "Attention";
                    TitleSuccess = "Succès";
                    ItemAlreadyExists = "Un élément nommé {0} existe déjà dans le dossier {1}.";
                    NameAlreadyTaken = "Un élément de même nom existe déjà.";
                    NameCannotBeEmpty = "Action impossible. Le nom de cet élément doit contenir au moins un caractère.";
                    UnableToAccessFile = " n'a pas pu être édité par LorviLin. Veuillez réessayer ou redémarrer votre application office.";
                    SaveFailNoDestination = "LorviLin n'a pas pu sauvegarder le fichier. Aucune destination n'est spécifiée.";
                    ProcessBlocksClipboard =
                        "La fenêtre ci-dessous empêche LorviLin d'accéder au presse-papier. Veuillez la fermer et/ou recommencer." +
                        Environment.NewLine;
                    ClipboardBlockedForUnknownReason =
                        "L'accès au presse-papier est bloqué pour une raison inconnue. Veuillez fermer et redémarrer les applications Office." +
                        Environment.NewLine;
                    UnidentifiedError = "Microsoft Office a rencontré une erreur.\r\nSi le problème persiste, cliquez sur Envoyer pour signaler votre erreur au support LorviLin.\r\n\r\nDétail de l'erreur : ";
                    Cancel = "Annuler";
                    Save = "Sauvegarder";
                    SaveAndCreate = "Enregistrer & Créer";
                    Replace = "Remplacer";
                    Delete = "Supprimer";
                    Proceed = "Poursuivre";
                    Continue = "Continuer";
                    Add = "Ajouter";
                    Edit = "Éditer";
                    Rename = "Renommer";
                    RestoreMachineWarning = "Vous êtes sur le point de restaurer LorviLin tel qu'il était juste après installation. Cela va quitter l'application en cours." +
                                            Environment.NewLine + Environment.NewLine +
                                            ".Êtes-vous certain·e de vouloir continuer ?";
                    // French typography places a space before a colon, so the same concatenation
                    // gives "Nom :" here.
                    Colon = " :";
                    break;
                // Reached for any code other than the two handled above. The exception names the
                // parameter through nameof(language), so the message points at the argument that
                // was rejected.
                default:
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
            // These run only after the switch has accepted the code, and each receives that same
            // code. Each nested constructor has its own switch, so a language added here must also
            // be added to every nested class, or that nested class will throw during construction.
            IO = new IOMessages(language);
            Shortcuts = new ShortcutsMessages(language);
            PropertiesPane = new LibPropertiesPaneMessages(language);
            TaskPaneWrapper = new TaskPaneWrapperMessages(language);
            Language = new LanguageMessages(language);
            Settings = new SettingsMessages(language);
            UI = new UIMessages(language);
            PathAndFileNameValidation = new PathAndFileNameValidationMessages(language);
        }

        /// <summary>
        /// Every text below is read-only once the constructor finishes. An instance can therefore
        /// be shared and read from anywhere without the values changing.
        /// </summary>
        public string NameCantExceed50Chars { get; }

        public string InputCantExceedNChars { get; }

        public string ConfirmCustomizationReload { get; }

        public string ReplaceConfirmMessage { get; }

        public string LorviLinCustomizationCorrupted { get; }

        public string TitleActionImpossible { get; }

        public string TitleError { get; }

        public string TitleWarning { get; }

        public string TitleSuccess { get; }

        public string Add { get; }

        public string Edit { get; }

        public string Rename { get; }

        public string ItemAlreadyExists { get; }

        public string NameAlreadyTaken { get; }

        public string NameCannotBeEmpty { get; }

        public string UnableToAccessFile { get; }

        public string SaveFailNoDestination { get; }

        public string ProcessBlocksClipboard { get; }

        public string ClipboardBlockedForUnknownReason { get; }

        public string UnidentifiedError { get; }

        public string Cancel { get; }

        public string Save { get; }

        public string SaveAndCreate { get; }

        public string Replace { get; }

        public string Delete { get; }

        public string Proceed { get; }

        public string Continue { get; }

        public string RestoreMachineWarning { get; }

        /// <summary>
        /// Callers concatenate this after a label instead of writing ":" themselves, so the spacing
        /// follows the rule of the chosen language.
        /// </summary>
        public string Colon { get; }

        /// <summary>
        /// Nested groups are created once by the outer constructor and never replaced. Each one is
        /// built for the same language as its parent.
        /// </summary>
        public IOMessages IO { get; }
        public ShortcutsMessages Shortcuts { get; }

        public LibPropertiesPaneMessages PropertiesPane { get; }

        public TaskPaneWrapperMessages TaskPaneWrapper { get; }

        public LanguageMessages Language { get; }
        public SettingsMessages Settings { get; }
        public UIMessages UI { get; }
        public PathAndFileNameValidationMessages PathAndFileNameValidation { get; }

        /// <summary>
        /// Texts for failures when a file name is chosen or a document is written. The constructor
        /// validates the language code on its own, like every other group.
        /// </summary>
        public class IOMessages
        {
            public IOMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        CannotFindAnAppropriateName = "Cannot find an appropriate name.";
                        DocumentCouldNotBeSaved = "The document could not be saved.";
                        break;
                    case "fr":
                        CannotFindAnAppropriateName = "Impossible de trouver un nom de fichier disponible.";
                        DocumentCouldNotBeSaved = "Le document n'a pas été sauvegardé.";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }

            public string CannotFindAnAppropriateName { get; }
            public string DocumentCouldNotBeSaved { get; }
        }

        /// <summary>
        /// Names, descriptions and warnings shown when users view or assign keyboard shortcuts,
        /// including the setting for the key used with Alt to open the add-in's ribbon tab.
        /// </summary>
        public class ShortcutsMessages
        {
            public ShortcutsMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        SelectKey = "Select a shortcut in the list.";
                        // The trailing space is part of the text, so a shortcut owner's name can
                        // be appended directly. For example, "Already used by " + "Library" reads
                        // "Already used by Library".
                        AlreadyUsedBy = "Already used by ";
                        OpenLogPaneShortcutName = "Debug Pane";
                        OpenLogPaneShortcutDescription = "Open the debug pane.";
                        OpenLibraryShortcutName = "Library";
                        OpenLibraryShortcutDescription = "Open the library.";
                        SlideCheckName = "Slide Check";
                        SlideCheckDescription = "Open the Slide Check.";
                        ShiftKeyLabel = "Shift";
                        // Rejection message for the Ctrl+Shift+numeric-keypad combinations. It is
                        // a plain sentence with no placeholder.
                        NotSupportedByWindows = "Ctrl+Shift+NumpadX shortcuts are not supported by Windows.";
                        LorviLinTabKeytipConfigurationName = "Configure LorviLin Tab Shortcut";
                        // Literal CRLF pairs split the description into three lines: what the
                        // setting does, the default key, and the need to restart.
                        LorviLinTabKeytipConfigurationDescription = "Update the key to use in combination with Alt to access LorviLin tab.\r\nDefault shortcut is Alt+U\r\nRestart the application to apply the new value.";
                        // {0} takes the maximum key length. With 2, for example, it reads "The
                        // shortcut cannot be longer than 2 characters."
                        LorviLinTabKeytipConfigurationErrorMessage = "The shortcut cannot be longer than {0} characters.";
                        break;
                    case "fr":
                        SelectKey = "Sélectionnez un raccourci.";
                        AlreadyUsedBy = "Déjà utilisé par ";
                        OpenLogPaneShortcutName = "Panneau de Log";
                        OpenLogPaneShortcutDescription = "Ouvre le panneau de log.";
                        OpenLibraryShortcutName = "Bibliothèque";
                        OpenLibraryShortcutDescription = "Ouvre la bibliothèque de formes et de diapositives.";
                        SlideCheckName = "Slide Check";
                        SlideCheckDescription = "Ouvre le Slide Check.";
                        // Label for the Shift key, which differs by language ("Maj" on French
                        // keyboards), so a displayed key combination should be built from this
                        // value rather than from a fixed word.
                        ShiftKeyLabel = "Maj";
                        NotSupportedByWindows = "Les raccourcis de type Ctrl+Maj+NumpadX ne sont pas supportés par Windows.";
                        LorviLinTabKeytipConfigurationName = "Configuration du KeyTip de la tab LorviLin";
                        LorviLinTabKeytipConfigurationDescription = "Changez la touche à utiliser avec Alt pour accéder au ruban LorviLin.\r\nLe raccourci par défaut est Alt+U.\r\nRedémarrez l'application pour appliquer la nouvelle valeur.";
                        LorviLinTabKeytipConfigurationErrorMessage = "Le raccourci ne peut dépasser {0} caractères.";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }

            public string SelectKey { get; }
            public string AlreadyUsedBy { get; }
            public string OpenLogPaneShortcutName { get; }
            public string OpenLogPaneShortcutDescription { get; }
            public string OpenLibraryShortcutName { get; }
            public string OpenLibraryShortcutDescription { get; }
            public string ShiftKeyLabel { get; }
            public string SlideCheckName { get; }
            public string SlideCheckDescription { get; }
            public string NotSupportedByWindows { get; }
            public string LorviLinTabKeytipConfigurationName { get; }

            public string LorviLinTabKeytipConfigurationDescription {
                get;
            }
            public string LorviLinTabKeytipConfigurationErrorMessage { get; }
        }

        /// <summary>
        /// Toggle labels and the placeholder text for the library's properties pane.
        /// </summary>
        public class LibPropertiesPaneMessages
        {
            public LibPropertiesPaneMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // More and Less hold the two states of one toggle: show properties while
                        // they are hidden, and hide them while they are shown.
                        More = "Show Properties";
                        Less = "Hide Properties";
                        DefaultTextTocNav = "No Section selected";
                        break;
                    case "fr":
                        More = "Afficher les propriétés";
                        Less = "Masquer les propriétés";
                        DefaultTextTocNav = "Aucune section n'est sélectionnée";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }

            public string More { get; }
            public string Less { get; }
            public string DefaultTextTocNav { get; }
        }

        /// <summary>
        /// Holds the single message shown when a task pane cannot open because it is already open
        /// elsewhere.
        /// </summary>
        public class TaskPaneWrapperMessages
        {
            public TaskPaneWrapperMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // {0} takes the name of the item the pane is open for and {1} the window's
                        // name. The escaped quotes make both appear in double quotes, for example
                        // The pane is already open for "Deck.pptx" on window "Main".
                        PaneAlreadyOpenOnAnotherWindow = "The pane is already open for \"{0}\" on window \"{1}\".";
                        break;
                    case "fr":
                        PaneAlreadyOpenOnAnotherWindow =
                            "Le panneau est déjà ouvert pour \"{0}\" dans la fenêtre \"{1}\".";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }

            public string PaneAlreadyOpenOnAnotherWindow { get; }
        }

        /// <summary>
        /// Display names for languages, shown in the user's interface language. The English branch
        /// mixes nameof expressions and plain literals, and both give the same kind of string.
        /// </summary>
        public class LanguageMessages
        {
            public LanguageMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // nameof(Dutch) is the compile-time string "Dutch", taken from the
                        // property's identifier. Renaming the property would therefore change the
                        // English text shown to users.
                        Dutch = nameof(Dutch);
                        EnglishUS = "English (US)";
                        EnglishUK = "English (UK)";
                        English = nameof(English);
                        French = nameof(French);
                        German = nameof(German);
                        Italian = nameof(Italian);
                        Polish = nameof(Polish);
                        Portuguese = nameof(Portuguese);
                        Russian = nameof(Russian);
                        Spanish = nameof(Spanish);
                        // From here on, the English names are written as literals, so they do not
                        // depend on the property identifiers.
                        Bulgarian = "Bulgarian";
                        Czech = "Czech";
                        Danish = "Danish";
                        Greek = "Greek";
                        Estonian = "Estonian";
                        Finnish = "Finnish";
                        Hungarian = "Hungarian";
                        Japanese = "Japanese";
                        Lithuanian = "Lithuanian";
                        Latvian = "Latvian";
                        Romanian = "Romanian";
                        Slovak = "Slovak";
                        Slovenian = "Slovenian";
                        Swedish = "Swedish";
                        Chinese = "Chinese";
                        break;
                    case "fr":
                        Dutch = "Néerlandais";
                        EnglishUS = "Anglais (US)";
                        EnglishUK = "Anglais (UK)";
                        English = "Anglais";
                        French = "Français";
                        German = "Allemand";
                        Italian = "Italien";
                        Polish = "Polonais";
                        Portuguese = "Portugais";
                        Russian = "Russe";
                        Spanish = "Espagnol";
                        Bulgarian = "Bulgare";
                        Czech = "Tchèque";
                        Danish = "Danois";
                        Greek = "Grec";
                        Estonian = "Estonien";
                        Finnish = "Finlandais";
                        Hungarian = "Hongrois";
                        Japanese = "Japonais";
                        Lithuanian = "Lituanien";
                        Latvian = "Letton";
                        Romanian = "Roumain";
                        Slovak = "Slovaque";
                        Slovenian = "Slovène";
                        Swedish = "Suédois";
                        Chinese = "Chinois";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }

            /// <summary>
            /// One property per displayed language name. Multi-word names such as "English (US)"
            /// cannot come from nameof and are literals in both branches.
            /// </summary>
            public string Dutch { get; }
            public string EnglishUS { get; }
            public string EnglishUK { get; }
            public string English { get; }
            public string French { get; }
            public string German { get; }
            public string Italian { get; }
            public string Spanish { get; }
            public string Polish { get; }
            public string Portuguese { get; }
            public string Russian { get; }
            public string Bulgarian { get; }
            public string Czech { get; }
            public string Danish { get; }
            public string Greek { get; }
            public string Estonian { get; }
            public string Finnish { get; }
            public string Hungarian { get; }
            public string Japanese { get; }
            public string Lithuanian { get; }
            public string Latvian { get; }
            public string Romanian { get; }
            public string Slovak { get; }
            public string Slovenian { get; }
            public string Swedish { get; }
            public string Chinese { get; }
        }


        /// <summary>
        /// Labels and tooltips for the export and print settings. The constructor also builds the
        /// export-options subtree, using the same language code.
        /// </summary>
        public class SettingsMessages
        {
            public SettingsMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        PleaseRestartApplication = "This action will take effect when you next restart the application.";
                        ExportRestartOffice = "Please restart Excel, PowerPoint and Word to apply the changes.";
                        ResizeRatio = "Resize ratio:";
                        // Tooltips use literal CRLF pairs to break long explanations into lines.
                        // Those breaks appear as written when the text is shown.
                        ResizeRatioToolTip = "When exporting from Excel to PowerPoint or Word, an image is created.\r\nLorviLin will apply this ratio to the source data in Excel to compute its size.";
                        ResizeChartsHeight = "Resize chart height";
                        ResizeChartsHeightToolTip = "'Resize and Export' will change both the chart width and height in Excel before export.\r\nThis will change the aspect ratio but the chart will fit exactly in Word or PowerPoint.";
                        RemoveAutocolorBeforeExport = "Undo autocolor on Export";
                        RemoveAutocolorBeforeExportToolTip = "When autocolor feature is active in Excel, the formatting of each cell is modified according to its content (for example, constant in blue and dates in green).\r\nUse this option to export the original formatting of the cells instead of the autocolored one.";
                        RestoreCommentsVisibility = "Restore Excel comments visibility";
                        RestoreCommentsVisibilityToolTip =
                            "Enable this option to restore all comments visibility (indicator or full comments) once the export is complete.\r\nComments must be hidden for export to function, but restoring them one by one may be very slow.";
                        RecolorOnExport = "Custom Recolor on Export";
                        RecolorOnExportToolTip =
                            "Use this option to force a custom formatting on the exported image.\r\nThe source Excel cells will keep their formatting, but the resulting image will undergo a series of formatting action.";
                        ExportAsPrinted = "Appearance:";
                        ExportReplaceDestination = "Replace empty selection at destination.";
                        ExportReplaceDestinationTooltip = "Automatically replace the selection at export (when the selection is an empty placeholder in PowerPoint or an empty text area in Word).";
                        CopyAsDisplayed = "As shown on screen";
                        CopyAsDisplayedToolTip = "The picture is copied to resemble its display on the screen as closely as possible.";
                        CopyAsPrinted = "As shown when printed";
                        CopyAsPrintedToolTip = "The picture is copied as it will look when it's printed.\r\nThis option can solve display issues (such as spacing between chars). However it will not function properly unless your printer is correctly configured.\r\nThis is the recommended value.";
                        UseAccountSettingsFromServer = "Use team settings";
                        UseAccountSettingsFromServerToolTip = "Retrieve team settings from LorviLin server. This is automatically done daily, but can also be forced by checking this box.";
                        TwoSidePrintingToolTip = "Include blank facing pages in print version";
                        FacingPagesLayoutToolTip = "By default, new Facing Pages will have the following layout.\r\nYou can still change the layout of each Facing Page separately, as with any other slide.";
                        LayoutForAutogeneratedFacingPagesToolTip = "The autogenerated Facing Pages are the Facing Pages added automatically\r\nto your presentation when creating a print version.\r\n\r\nIf unchecked, autogenerated Facing Pages will be covered by\r\na white rectangular shape to make them appear empty.";
                        RedundantDividersTocToolTip = "If subsection dividers are displayed, remove the section dividers\r\nlocated just before a subsection divider.";
                        AddRule = "Add rule";
                        break;
                    case "fr":
                        PleaseRestartApplication = "Cette action prendra effet au prochain redémarrage de l'application.";
                        ExportRestartOffice = "Veuillez redémarrer Excel, PowerPoint et Word pour appliquer les modifications.";
                        ResizeRatio = "Ratio de redimensionnement :";
                        ResizeRatioToolTip = "Ce ratio sera automatiquement appliqué à l'image dans Word ou PowerPoint. Un ratio de 1 signifie que l'image a la même taille que la source Excel.";
                        RestoreCommentsVisibility = "Rétablir la visibilité des commentaires dans Excel";
                        RestoreCommentsVisibilityToolTip = "Les commentaires doivent être cachés au moment de l'export.\r\nPar défaut, si certains sont visibles alors que d'autres ne sont matérialisé que par des indicateurs, leurs visibilités respectives ne seront pas restaurées.\r\nCette option permet de restaurer la visibilité au dépend de la performance.";
                        ResizeChartsHeight = "Redimensionner la hauteur des graphiques";
                        ResizeChartsHeightToolTip = "'Redimensionner et exporter' modifiera non seulement la largeur, mais également la hauteur du graphique Excel sélectionné\r\npour que l'image générée colle exactement à l'espace disponible.";
                        RemoveAutocolorBeforeExport = "Annuler l'autocolor avant d'exporter";
                        RemoveAutocolorBeforeExportToolTip =
                            "L'autocolor modifie le format des cellules en fonction de leur contenu.\r\nCette option permet d'exporter le format original plutôt que le résultat de l'autocolor.";
                        RecolorOnExport = "Modifier les couleurs de l'export";
                        RecolorOnExportToolTip =
                            "Permet d'appliquer une série d'actions de mise en forme à l'image exportée.\r\nLe tableau source conservera sa mise en forme dans Excel.";
                        ExportAsPrinted = "Apparence :";
                        ExportReplaceDestination = "Remplacer la sélection vide dans la destination.";
                        ExportReplaceDestinationTooltip = "Remplace automatiquement la sélection lors de l'export (lorsque celle-ci est une zone de texte vide dans word ou un espace réservé dans powerpoint).";
                        CopyAsDisplayed = "Telle qu'à l'écran";
                        CopyAsDisplayedToolTip = "L'image est copiée de façon à ressembler autant que possible à son affichage à l'écran.";
                        CopyAsPrinted = "Telle qu'à l'impression";
                        CopyAsPrintedToolTip = "L'image est copiée telle qu'elle apparaît une fois imprimée.\r\nCette option peut résoudre des problèmes graphiques (notamment des problèmes d'espacement entre les caractères). En revanche, elle ne fonctionnera correctement qu'en présence d'une imprimante bien configurée.\r\nC'est la valeur par défaut.";
                        UseAccountSettingsFromServer = "Utiliser les paramètres d'équipe";
                        UseAccountSettingsFromServerToolTip = "Récupérer les paramètres d'équipe depuis le serveur LorviLin. Le serveur est consulté quotidiennement, mais également lorsque cette case est décochée puis cochée.";
                        TwoSidePrintingToolTip = "Lorsque vous créez une version destinée à l'impression,\nLorviLin ajuste automatiquement la numérotation afin\nd'ignorer les Facing Pages. De plus, si cette option est\ncochée, LorviLin insérera des Facing Pages pour toutes vos\ndiapositives.";
                        FacingPagesLayoutToolTip = "Par défaut, une nouvelle Facing Page utilisera la disposition suivante.\r\nVous pourrez toujours sélectionner des dispositions différentes pour chaque Facing Page,\r\ncomme c'est le cas avec toute autre diapositive.";
                        LayoutForAutogeneratedFacingPagesToolTip = "Les Facing Pages autogénérées sont les pages versos ajoutées automatiquement\r\nlors de la création d'une version d'impression.\r\n\r\nPar défaut, la case est décochée, et les Facing Pages autogénérées sont recouvertes d'un\r\nrectangle blanc les faisant apparaître vides.";
                        RedundantDividersTocToolTip = "Si les sous-sections ont des séparateurs, les séparateurs de sections précédant\r\nun séparateur de sous-section seront supprimés.";
                        AddRule = "Ajouter une règle";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
                // This runs only after this group's own switch has accepted the code. The next
                // level down therefore sees only "en" or "fr" when it is reached from here.
                Exportoptions = new ExportoptionsMessages(language);
            }

            public string PleaseRestartApplication { get; }
            public string ExportRestartOffice { get; }
            public string ResizeRatio { get; }
            public string ResizeRatioToolTip { get; }
            public string ResizeChartsHeight { get; }
            public string ResizeChartsHeightToolTip { get; }
            public string RemoveAutocolorBeforeExport { get; }
            public string RemoveAutocolorBeforeExportToolTip { get; }
            public string RestoreCommentsVisibility { get; }
            public string RestoreCommentsVisibilityToolTip { get; }
            public string RecolorOnExport { get; }
            public string RecolorOnExportToolTip { get; }
            public string ExportAsPrinted { get; }
            public string ExportReplaceDestination { get; }
            public string ExportReplaceDestinationTooltip { get; }
            public string CopyAsDisplayed { get; }
            public string CopyAsDisplayedToolTip { get; }
            public string CopyAsPrinted { get; }
            public string CopyAsPrintedToolTip { get; }
            public string AddRule { get; }
            public string UseAccountSettingsFromServer { get; }
            public string UseAccountSettingsFromServerToolTip { get; }
            public string TwoSidePrintingToolTip { get; }

            public string FacingPagesLayoutToolTip {
                get;
            }

            public string LayoutForAutogeneratedFacingPagesToolTip {
                get;
            }

            public string RedundantDividersTocToolTip {
                get;
            }

            public ExportoptionsMessages Exportoptions { get; }


            /// <summary>
            /// A grouping level with no texts of its own and no switch. It does not check the
            /// language itself and relies on RecolorMessages to throw for an unknown code.
            /// </summary>
            public class ExportoptionsMessages
            {
                public ExportoptionsMessages(string language)
                {
                    // The only work in this constructor. An invalid language surfaces from
                    // RecolorMessages and passes through this constructor unchanged.
                    Recolor = new RecolorMessages(language);
                }

                public RecolorMessages Recolor { get; }

                /// <summary>
                /// Tooltips and category names for the list of recolor actions applied to exported
                /// images. It also owns the texts of the add/edit dialog.
                /// </summary>
                public class RecolorMessages
                {
                    public RecolorMessages(string language)
                    {
                        switch (language)
                        {
                            case "en":
                                DeleteTooltip = "Delete recolor action";
                                MoveUpTooltip = "Move recolor action up";
                                MoveDownTooltip = "Move recolor action down";
                                // nameof yields the identifier text, so the English category names
                                // "Fonts", "Borders" and "Fills" are tied to these property names.
                                Fonts = nameof(Fonts);
                                Borders = nameof(Borders);
                                Fills = nameof(Fills);
                                break;
                            case "fr":
                                DeleteTooltip = "Supprimer l'action de coloration";
                                MoveUpTooltip = "Monter l'action de coloration";
                                MoveDownTooltip = "Descendre l'action de coloration";
                                Fonts = "Polices";
                                Borders = "Bordures";
                                Fills = "Fonds";
                                break;
                            default:
                                throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                        }

                        // Built after the switch, with the same code. It is the deepest level of
                        // the settings subtree.
                        AddEdit = new AddEditMessages(language);
                    }

                    public string Fonts { get; }
                    public string Borders { get; }
                    public string Fills { get; }
                    public string DeleteTooltip { get; }
                    public string MoveUpTooltip { get; }
                    public string MoveDownTooltip { get; }

                    public AddEditMessages AddEdit { get; }

                    /// <summary>
                    /// Words and titles for the dialog that creates or edits one recolor action.
                    /// For, In and Color are short labels, and ToColor, ToTransparent and DoNothing
                    /// name the choices for a color.
                    /// </summary>
                    public class AddEditMessages
                    {
                        public AddEditMessages(string language)
                        {
                            switch (language)
                            {
                                case "en":
                                    For = "For";
                                    // nameof(In) gives "In", the identifier itself. The French
                                    // branch uses the literal "En".
                                    In = nameof(In);
                                    AllRemaining = "All remaining colors";
                                    Color = "Color";
                                    ToColor = "Convert to color";
                                    ToTransparent = "Convert to transparent";
                                    DoNothing = "Do nothing";
                                    AddTitle = "New recolor action";
                                    EditTitle = "Edit recolor action";
                                    break;
                                case "fr":
                                    For = "Pour";
                                    In = "En";
                                    AllRemaining = "Toutes les couleurs restantes";
                                    Color = "Couleur";
                                    ToColor = "Convertir de la couleur";
                                    ToTransparent = "Convertir en transparent";
                                    DoNothing = "Ne rien faire";
                                    AddTitle = "Nouvelle action de coloration";
                                    EditTitle = "Éditer l'action de coloration";
                                    break;
                                default:
                                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                            }
                        }

                        public string For { get; }
                        public string In { get; }
                        public string AllRemaining { get; }
                        public string Color { get; }
                        public string ToColor { get; }
                        public string ToTransparent { get; }
                        public string DoNothing { get; }
                        public string AddTitle { get; }
                        public string EditTitle { get; }
                    }
                }
            }
        }

        /// <summary>
        /// Generic interface labels shared across windows. At present it holds only the name
        /// field's label.
        /// </summary>
        public class UIMessages
        {
            public UIMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // The colon is already part of the label, with a space before it in
                        // French, so this label should not be combined with Colon.
                        NameLabel = "Name:";
                        break;
                    case "fr":
                        NameLabel = "Nom :";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }

            public string NameLabel { get; }
        }


        /// <summary>
        /// Messages for the checks on a file or path name: empty, forbidden characters, a trailing
        /// full stop, and reserved names.
        /// </summary>
        public class PathAndFileNameValidationMessages
        {
            public PathAndFileNameValidationMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        NameMustContainText = "Name cannot be empty.";
                        // Ends with Environment.NewLine so that the list of forbidden characters,
                        // appended by the caller, appears on the line below the sentence.
                        NameMustNotContainInvalidCharacters = "Name cannot contain any of the following characters:" + Environment.NewLine;
                        NameMustNotEndWithFullStop = "Name cannot end with a full stop.";
                        NameMustNotBeReserved = "This name is a reserved name and cannot be used.";
                        break;
                    case "fr":
                        NameMustContainText = "Le nom ne peut pas être vide.";
                        NameMustNotContainInvalidCharacters = "Le nom ne peut pas contenir les caractères suivants :" + Environment.NewLine;
                        NameMustNotEndWithFullStop = "Le nom ne peut pas finir par un point.";
                        NameMustNotBeReserved = "Ce nom est réservé et ne peut pas être utilisé.";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }
            /// <summary>
            /// One message per kind of name check. Each is a complete sentence with no placeholder,
            /// except the invalid-characters text, which expects the character list to be appended.
            /// </summary>
            public string NameMustContainText { get; }
            public string NameMustNotContainInvalidCharacters { get; }
            public string NameMustNotEndWithFullStop { get; }
            public string NameMustNotBeReserved { get; }
        }
    }
}
