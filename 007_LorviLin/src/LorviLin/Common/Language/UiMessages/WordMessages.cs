/*
 * Builds every Word-side text for one language as a tree of readonly groups. The root holds error
 * texts about the state of Word and the document, then builds four child groups: undo-record
 * names, templates, library and wrong-selection texts. The template group builds AutoDoc texts,
 * which build SIREN lookup texts. The root's own switch runs before any child is built, so an
 * unknown or null code throws there and no child is created. Several texts are composite format
 * strings with {0}/{1} placeholders, or prefixes meant to have more text appended.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class WordMessages
    {
        /// <summary>
        /// All root texts are readonly fields, settable only in this constructor. A reader that
        /// keeps a reference sees one language for the life of the object.
        /// </summary>
        public readonly string NoDocumentOpened;
        public readonly string ViewIsNotNormal;
        public readonly string DocumentReadOnly;
        public readonly string WordMissing;
        public readonly string SeveralInstanceDetected;
        public readonly string IncorrectSelection;
        public readonly string NoSelection;
        public readonly string EmptyRangeSelection;
        public readonly string BlockSelection;
        public readonly string DocIsProtected;
        public readonly string ContentIsProtected;
        public readonly string WordDocumentLockedBy;
        public readonly string ModalFormMustBeClosed;
        public readonly string SelectionIsContentControl;
        public readonly string SelectionIsHeaderOrFooter;
        public readonly string TargetDocumentIsFinal;
        /// <summary>
        /// These groups are built after the switch and hold the same language code as the root.
        /// </summary>
        public readonly UndoRecordMessages UndoRecord;
        public readonly TemplateMessages Template;
        public readonly LibraryMessages Library;
        public readonly WrongSelectionMessages WrongSelection;

        public WordMessages(string language)
        {
            // The match is case-sensitive and exact. Only "en" and "fr" are accepted.
            switch (language)
            {
                case "en":
                    NoDocumentOpened = "A Word document must be opened to perform this action.";
                    WordMissing = "Please start Word before performing this action.";
                    // Asks the user to close the extra Word instances through the Task Manager.
                    SeveralInstanceDetected = "Several instances of Word are detected. This might result in errors. Please close all extra instances using the Task Manager.";
                    ViewIsNotNormal = "Please switch the active Word Window to normal view.";
                    DocumentReadOnly = "Cannot perform this action on a read-only document.";
                    IncorrectSelection = "Cannot perform this action. The selection is not supported.";
                    NoSelection = "Cannot perform this action when nothing is selected.";
                    EmptyRangeSelection = "Please select some text to perform this action.";
                    BlockSelection = "Cannot perform this action when non-continuous text is selected.";
                    DocIsProtected = "Cannot perform this action on a protected document.";
                    ContentIsProtected = "Cannot perform this action on protected content.";
                    ModalFormMustBeClosed = "For this action to complete, please close any dialog form opened in Word.";
                    WordDocumentLockedBy = "Cannot perform this action. The Word document is blocked by the following authors:"; // Should be followed by BR + usernames
                    SelectionIsContentControl = "Cannot perform this action when a document property is selected in Word.";
                    SelectionIsHeaderOrFooter = "Cannot perform this action when headers and footers are being edited in Word.";
                    // English wording here is "Impossible action", while the French text reads
                    // "Action impossible".
                    TargetDocumentIsFinal = "Impossible action. The target document is marked as final.";

                    break;
                case "fr":
                    NoDocumentOpened = "Un document Word doit être ouvert pour effectuer cette action.";
                    WordMissing = "Veuillez démarrer Word avant de faire appel à cette fonction.";
                    SeveralInstanceDetected = "Plusieurs instances de Word sont détectées. Cette situation peut entrainer des erreurs. Veuillez supprimer les instances superflues à l'aide du gestionnaire des taches.";
                    ViewIsNotNormal = "Veuillez passer la fenêtre Word active en affichage normal avant de faire appel à cette fonction.";
                    DocumentReadOnly = "Impossible d'exécuter cette action sur un document en lecture seule.";
                    IncorrectSelection = "Impossible d'exécuter cette action. La sélection dans Word est inadaptée.";
                    NoSelection = "Impossible d'exécuter cette action en l'absence d'une sélection.";
                    EmptyRangeSelection = "Veuillez sélectionner du texte pour effectuer cette action.";
                    BlockSelection = "Impossible d'exécuter cette action pour une sélection discontinue.";
                    DocIsProtected = "Action impossible lorsque le document est protégé.";
                    ContentIsProtected = "Cette action est impossible sur du contenu protégé.";
                    ModalFormMustBeClosed = "Veuillez fermer les boîtes de dialogue actives dans Word avant d'effectuer cette action.";
                    WordDocumentLockedBy = "Action impossible. Le document Word est bloqué par les utilisateurs suivants :"; // Should be followed by BR + usernames
                    SelectionIsContentControl = "Action impossible lorsque une propriété du document est sélectionnée dans Word.";
                    SelectionIsHeaderOrFooter = "Action impossible lorsque les en-têtes ou les pieds de page sont en édition dans Word.";
                    TargetDocumentIsFinal = "Action impossible. Le document de destination est marqué comme final.";
                    break;
                default:
                    throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
            }

            // The child groups run in this order. Each repeats its own switch on the
            // already-checked code, so they cannot throw unless the root accepted a code they
            // lack.
            UndoRecord = new UndoRecordMessages(language);
            Template = new TemplateMessages(language);
            Library = new LibraryMessages(language);
            WrongSelection = new WrongSelectionMessages(language);

        }


        /// <summary>
        /// Holds names for undoable actions, the labels shown for those actions in Word's undo
        /// list.
        /// </summary>
        public class UndoRecordMessages
        {
            public readonly string Export;
            public readonly string Update;
            public readonly string SmartCheckFix;
            public readonly string NumberToLetter;
            public readonly string AutodocRefresh;

            public UndoRecordMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        Export = "LorviLin Export";
                        Update = "LorviLin Update";
                        SmartCheckFix = "SmartCheck Fix: "; // Should be followed by the rule description
                        NumberToLetter = "Number to letter";
                        AutodocRefresh = "Refresh AutoDoc";
                        break;
                    case "fr":
                        Export = "Export LorviLin";
                        Update = "Mise à jour LorviLin";
                        // The French prefix also ends in a space after the colon. Appending "Règle
                        // X" gives "Correction SmartCheck : Règle X".
                        SmartCheckFix = "Correction SmartCheck : ";
                        NumberToLetter = "Écrire en toutes lettres";
                        AutodocRefresh = "Actualiser l'AutoDoc";
                        break;
                    default:
                        throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                }
            }
        }

        /// <summary>
        /// Holds template management texts: errors, dialog titles, confirmations, plus the nested
        /// AutoDoc group.
        /// </summary>
        public class TemplateMessages
        {
            public readonly string AddError;
            public readonly string DeleteError;
            public readonly string RenameError;
            public readonly string EditError;

            public readonly string AddWindowName;
            public readonly string RenameWindowName;

            public readonly string ConfirmDeletion;
            public readonly string ConfirmReplace;

            public readonly string RestartBeforeDelete;
            public readonly AutoDocMessages AutoDoc;

            public TemplateMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // Each error prefix ends with a colon and no trailing space. Any detail
                        // joined to it needs its own separator.
                        AddError = "The template could not be added:";
                        DeleteError = "The template could not be deleted:";
                        RenameError = "The template could not be renamed:";
                        EditError = "The template could not be edited:";
                        AddWindowName = "Add";
                        RenameWindowName = "Rename";
                        // Both confirmations warn that the action cannot be undone. The French
                        // versions put "?" right after the last word.
                        ConfirmDeletion = "Warning, this action cannot be undone, are you sure you want to delete the selected template?";
                        ConfirmReplace = "Warning, this action cannot be undone, are you sure you want to replace the selected template by the active document?";
                        RestartBeforeDelete = "Please restart Word before deleting this template.";
                        break;
                    case "fr":
                        AddError = "Le modèle n'a pas pu être ajouté :";
                        DeleteError = "Le modèle n'a pas pu être supprimé :";
                        RenameError = "Le modèle n'a pas pu être renommé :";
                        EditError = "Le modèle n'a pas pu être modifié :";
                        AddWindowName = "Ajouter";
                        RenameWindowName = "Renommer";
                        ConfirmDeletion = "Attention cette action est irréversible, souhaitez-vous réellement supprimer ce modèle?";
                        ConfirmReplace = "Attention cette action est irréversible, souhaitez-vous réellement remplacer ce modèle par le document actif?";
                        RestartBeforeDelete = "Veuillez redémarrer Word avant de pouvoir supprimer ce modèle.";

                        break;
                    default:
                        throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                }


                // AutoDoc is built only after this switch succeeds, so its own check runs second.
                AutoDoc = new AutoDocMessages(language);
            }

            /// <summary>
            /// Holds the AutoDoc texts: parameter editing, progress, conflicts and type names.
            /// Several are composite format strings.
            /// </summary>
            public class AutoDocMessages
            {
                public readonly string ChoiceFor;

                public readonly string ConfirmDeleteGroup;

                public readonly string DeleteGroup;

                public readonly string RenameGroup;

                public readonly string RenameOption;
                public readonly string ReadOnly;

                public readonly string AllOptionsFilled;
                public readonly string FindNextIncompleteButton;

                public readonly string UpdatingOptions;
                public readonly string UpdatingOption;
                public readonly string CannotAddOccurence;
                public readonly string CannotAddOption;
                public readonly string PageLine;
                public readonly string TemplateWasRenamed;
                public readonly string TextType;
                public readonly string SingleChoiceType;
                public readonly string BoolType;
                public readonly string ManuallyDeletedOccurrence;

                public readonly SirenFinderMessages SirenFinder;

                public AutoDocMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            ChoiceFor = "Choice for {0}: {1}"; // parameter: [key] + choice

                            // string.Format(ConfirmDeleteGroup, "Intro") gives "...delete the
                            // group 'Intro' along with...". The French text puts no quotes around
                            // the name.
                            ConfirmDeleteGroup = "Do you really want to delete the group '{0}' along with all its parameters?"; // parameter: name
                            DeleteGroup = "Delete whole group";
                            RenameGroup = "Rename group";

                            RenameOption = "Rename parameter";
                            ReadOnly = "The current document is in READ-ONLY mode, please unprotect it before editing.";

                            AllOptionsFilled = "All parameters have been filled.";
                            FindNextIncompleteButton = "Find next incomplete parameter";

                            UpdatingOptions = "Updating parameters...";
                            // string.Format(UpdatingOption, "Date") gives "Updating parameter
                            // Date" in English and "Mise à jour du paramètre Date..." in French.
                            // Only the French adds the ellipsis.
                            UpdatingOption = "Updating parameter {0}"; // parameter: [key]
                            CannotAddOccurence = "Cannot add an occurrence at the specified position because it would conflict with another occurrence";
                            CannotAddOption = "Cannot add a parameter at the specified position because it would conflict with another occurrence";

                            PageLine = "Page {0}, line {1}"; // parameter: page, line
                            TemplateWasRenamed = "The file could not be regenerated because the associated template could not be found. This probably happened because the template was renamed.";
                            // These three name parameter types: text, single-choice list and
                            // boolean.
                            TextType = "Text";
                            SingleChoiceType = "List";
                            BoolType = "Tickbox";
                            ManuallyDeletedOccurrence = "Manually deleted occurrence";

                            break;
                        case "fr":
                            // string.Format(ChoiceFor, "Color", "Blue") gives "Choix pour Color :
                            // Blue", with a space before the colon in French.
                            ChoiceFor = "Choix pour {0} : {1}"; // parameter: [key] + choice

                            ConfirmDeleteGroup = "Êtes-vous sûr de vouloir supprimer le groupe {0} ainsi que tous ses paramètres?";  // parameter: name
                            DeleteGroup = "Supprimer le groupe";
                            RenameGroup = "Renommer le groupe";

                            RenameOption = "Renommer le paramètre";
                            ReadOnly = "Le document actif est en mode lecture seule : action impossible.";

                            AllOptionsFilled = "Tous les paramètres ont été remplis.";
                            FindNextIncompleteButton = "Trouver le prochain paramètre vide";

                            UpdatingOptions = "Mise à jour des paramètres...";
                            UpdatingOption = "Mise à jour du paramètre {0}..."; // parameter: [key]
                            CannotAddOccurence = "Impossible d'ajouter une occurrence à la position choisie : Une autre occurrence existe déjà à cet endroit.";
                            CannotAddOption = "Impossible d'ajouter un paramètre à la position choisie : Une autre occurrence existe déjà à cet endroit.";

                            PageLine = "page {0}, ligne {1}";// parameter: page, line
                            TemplateWasRenamed = "Le fichier n'a pas pu être régénéré car le modèle LorviLin associé n'a pas pu être trouvé. Le modèle a probablement été renommé.";
                            TextType = "Texte";
                            SingleChoiceType = "Liste";
                            // BoolType is "Tickbox" in both languages. It is the only AutoDoc text
                            // not translated.
                            BoolType = "Tickbox";
                            ManuallyDeletedOccurrence = "Occurrence supprimée manuellement";

                            break;
                        default:
                            throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                    }

                    // The SIREN group is the deepest node in the tree and is built last.
                    SirenFinder = new SirenFinderMessages(language);
                }

                /// <summary>
                /// Holds the texts for looking up a SIREN number: empty input, bad format, failed
                /// check and response problems from the InfoGreffe site.
                /// </summary>
                public class SirenFinderMessages
                {
                    public readonly string NullSiren;
                    public readonly string InvalidSirenFormat;
                    public readonly string InvalidSirenLuhn;
                    public readonly string InvalidResponse;
                    public readonly string FailureResponse;
                    public readonly string TooManyResultsResponse;

                    public SirenFinderMessages(string language)
                    {
                        switch (language)
                        {
                            case "en":
                                NullSiren = "Please enter a SIREN number.";
                                // The \r\n splits the format error into two lines. The second line
                                // gives the rule: 9 digits, with spaces allowed.
                                InvalidSirenFormat = "The SIREN number format is invalid.\r\nA SIREN number must be 9 digits long, and may contain empty spaces.";
                                InvalidSirenLuhn = "The number is not a valid SIREN number.";
                                InvalidResponse = "Cannot understand the response from the InfoGreffe website.";
                                FailureResponse = "The SIREN number could not be found in the database. Please check the number.";
                                TooManyResultsResponse = "Found more than one result matching the SIREN number.";
                                break;
                            case "fr":
                                NullSiren = "Veuillez entrer un numéro SIREN.";
                                InvalidSirenFormat = "Le format du numéro SIREN est invalide.\r\nUn numéro SIREN est composé de 9 chiffres, éventuellement séparés par des espaces.";
                                InvalidSirenLuhn = "Le numéro n'est pas un numéro SIREN valide.";
                                InvalidResponse = "Impossible de lire la réponse du site InfoGreffe. Format invalide.";
                                FailureResponse = "Le numéro SIREN n'a pas pu être retrouvé. Veuillez vérifier le numéro.";
                                TooManyResultsResponse = "Plusieurs résultats correspondent au numéro SIREN entré.";

                                break;
                            default:
                                throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Holds two library texts: one asks the user to select the anchor text of a shape that is
        /// not in-line, the other asks them to save before publishing.
        /// </summary>
        public class LibraryMessages
        {
            public readonly string IncorrectSelectionShape;
            public readonly string DocMustBeSaved;

            public LibraryMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        IncorrectSelectionShape = "Cannot add a shape which is not in-line with text. To do so, please select the anchor text for this shape.";
                        DocMustBeSaved = "Please save the document before publishing.";
                        break;
                    case "fr":
                        IncorrectSelectionShape = "Impossible d'insérer directement une forme non alignée avec le texte. Si vous souhaitez insérer cette forme, veuillez sélectionner le texte lui servant d'ancrage.";
                        DocMustBeSaved = "Veuillez sauvegarder le document avant de publier.";
                        break;
                    default:
                        throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                }
            }
        }

        /// <summary>
        /// Holds the texts for a rejected number selection.
        /// </summary>
        public class WrongSelectionMessages
        {
            public readonly string NotAPositiveNumber;
            public readonly string NumberTooBig;

            public WrongSelectionMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        // NumberTooBig is set before NotAPositiveNumber, the reverse of
                        // declaration order. Both are set in each case, so the order has no
                        // effect.
                        NumberTooBig = "The selected number is too large to perform this action.";
                        // The accepted form in this text is a positive number with at most two
                        // decimals. For example, 12.5 fits, while -3 or 1.234 do not.
                        NotAPositiveNumber = "Incorrect selection. Please select a positive number with two or fewer decimals to perform this action.";
                        break;
                    case "fr":
                        NumberTooBig = "Le nombre sélectionné est trop grand pour effectuer cette action.";
                        NotAPositiveNumber = "Sélection incorrecte. Veuillez sélectionner un nombre positif ayant au plus deux décimales pour effectuer cette action.";
                        break;
                    default:
                        throw new ArgumentException("Unknown value " + (language ?? "null"), nameof(language));
                }
            }
        }
    }
}
