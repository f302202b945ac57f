/*
 * Supplies the user-facing text for several features (server requests, online file storage,
 * tombstone databases, a punctuation checker, mail sending and wait screens) in English or French.
 * Each class is built once for a language code, and its constructor fills every text member from
 * one switch branch, so after construction a class holds text in a single language only. Only "en"
 * and "fr" are accepted; any other code, including null, makes the constructor throw
 * ArgumentException. Members containing {0}, {1} or {2} are composite-format templates that the
 * caller fills with string.Format. SmartCheckMessages and its UIMessages nest further message
 * groups, built with the same language code.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Texts for sending a request to a server; RequestSentOn carries one format slot for the send
    /// moment.
    /// </summary>
    public class ServerRequestMessages
    {
        /// <summary>
        /// Get-only auto-property, so like the readonly fields below it can only be assigned inside
        /// the constructor.
        /// </summary>
        public string SendRequest { get; }
        public readonly string RequestSent;
        /// <summary>
        /// Template with one slot: string.Format(RequestSentOn, "Monday") gives "Request sent on
        /// Monday" for "en".
        /// </summary>
        public readonly string RequestSentOn;

        /// <summary>
        /// Builds every text for one language; the three members get no value unless one of the two
        /// known branches runs, so there is no partially filled instance.
        /// </summary>
        public ServerRequestMessages(string language)
        {
            // A switch on strings compares exactly and is case-sensitive, so "EN", "fr-FR" or "
            // en" fall to the default branch and throw instead of picking a language.
            switch (language) {
                case "en":
                    SendRequest = "Send request";
                    RequestSent = $"Request sent";
                    RequestSentOn = "Request sent on {0}";
                    break;
                case "fr":
                    SendRequest = "Envoyer une demande";
                    RequestSent = $"Demande envoyée";
                    RequestSentOn = "Demande envoyée le {0}";
                    break;
                default:
                    // Null is shown as the word "null" in the message, so an unset language gives
                    // "Unknown value: null" rather than an empty value. The parameter name is
                    // attached through nameof, so it stays correct if the parameter is renamed.
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }

    /// <summary>
    /// Error texts for folder and file operations on a network location; each template has a single
    /// {0} slot for the item, path or library concerned.
    /// </summary>
    public class OnlineFileStorageMessages
    {
        /// <summary>
        /// {0} takes the name that clashes, e.g. string.Format(FolderAlreadyExists, "Reports")
        /// gives "An item with the name Reports already exists. Please find another name."
        /// </summary>
        public readonly string FolderAlreadyExists;
        public readonly string NoConnection;
        public readonly string NoPermissions;
        /// <summary>
        /// ServerError and CannotRetrieveFile share their second sentence and differ only in how
        /// they introduce {0}.
        /// </summary>
        public readonly string ServerError;
        public readonly string CannotRetrieveFile;

        public OnlineFileStorageMessages(string language)
        {
            switch (language) {
                case "en":
                    FolderAlreadyExists = "An item with the name {0} already exists. Please find another name.";
                    NoConnection = "The network path {0} was not found. Please check your connection.";
                    NoPermissions = "You don't have the necessary permissions to perform this action in {0}.";
                    ServerError = "An error occurred with {0}. The operation could not be completed by the server.";
                    CannotRetrieveFile = "Cannot retrieve file {0}. The operation could not be completed by the server.";
                    break;
                case "fr":
                    FolderAlreadyExists = "Un élément possédant le nom {0} existe déjà. Veuillez utiliser un autre nom.";
                    NoConnection = "Le chemin réseau {0} est introuvable. Veuillez vérifier votre connexion.";
                    NoPermissions = "Vous ne disposez pas des autorisations requises pour éditer la bibliothèque {0}.";
                    ServerError = "Une erreur est survenue lors du traitement de l'élément {0}. Le serveur n'a pas pu réaliser l'opération.";
                    CannotRetrieveFile = "Impossible de récupérer l'élément {0}. Le serveur n'a pas pu réaliser l'opération.";
                    break;
                default:
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }

    /// <summary>
    /// Texts for tombstone databases: export, import errors for spreadsheet rows or slides,
    /// duplicate detection, and display names for the database and date columns.
    /// </summary>
    public class TombstoneMessages
    {
        /// <summary>
        /// Constants for both languages are public, so callers can read a name in a fixed language
        /// without building an instance. The constructor copies the matching pair into the instance
        /// fields below.
        /// </summary>
        public const string DatabaseFriendlyNameFr = "Base de données";
        public const string CreationDateFriendlyNameFr = "Date de création";
        public const string LastModificationDateFriendlyNameFr = "Date de dernière modification";
        public const string DatabaseFriendlyNameEn = "Database";
        public const string CreationDateFriendlyNameEn = "Creation date";
        public const string LastModificationDateFriendlyNameEn = "Last modification date";

        /// <summary>
        /// {0} takes the database name shown in the export title.
        /// </summary>
        public readonly string DatabaseExportTitle;
        /// <summary>
        /// Two slots: {0} is the local version and {1} the remote one, e.g. arguments 3 and 5 give
        /// "...version (3) is older than the remote database version (5)...".
        /// </summary>
        public readonly string DatabaseExportVersionNumberConfirmation;
        public readonly string ExportDatabaseAccessRemoteFolderDenied;
        public readonly string RemoteDatabaseNotFound;
        public readonly string ImpossibleActionWithDynamicFields;
        /// <summary>
        /// Copied from the constants above. The three fields stay readonly, so they cannot change
        /// once the instance exists.
        /// </summary>
        public readonly string CreationDateFriendlyName;
        public readonly string LastModificationDateFriendlyName;
        public readonly string DatabaseFriendlyName;
        public readonly string ImportFieldDoesNotExistOnDatabaseExcel;
        public readonly string ImportFieldDoesNotExistOnDatabasePpt;
        public readonly string ImportUnknownDatabaseExcel;
        public readonly string ImportUnknownDatabasePpt;
        /// <summary>
        /// The Excel variant always names column 1 (A), so {1} only needs the ID value, not a
        /// column.
        /// </summary>
        public readonly string ImportUnknownIDExcel;
        public readonly string ImportUnknownIDPpt;
        /// <summary>
        /// {1} receives the missing field names as one piece of text; joining several names into it
        /// is left to the caller.
        /// </summary>
        public readonly string ImportMissingRequiredFieldsExcel;
        public readonly string ImportMissingRequiredFieldsPpt;
        /// <summary>
        /// The header template has one {0} slot where the duplicate list goes, followed by a blank
        /// line and instructions.
        /// </summary>
        public readonly string DuplicatedDatabasesFoundInLibraries;
        /// <summary>
        /// Each bullet starts with its own line break, so formatting it once per duplicate with {0}
        /// = database name and {1} = location and concatenating the results yields one line per
        /// duplicate directly after the colon in the header's {0}.
        /// </summary>
        public readonly string DuplicatedDatabasesFoundInLibrariesBullet;

        public TombstoneMessages(string language)
        {
            switch (language) {
                case "en":
                    DatabaseExportTitle = "Share {0} with team";
                    DatabaseExportVersionNumberConfirmation = "Your local tombstone database version ({0}) is older than the remote database version ({1}). If you proceed, you could lose data. Do you really want to continue?";
                    ExportDatabaseAccessRemoteFolderDenied = "Unable to access {0}. Please verify that this directory is currently reachable and that you have write access permissions.";
                    RemoteDatabaseNotFound = "Export failed for database {0}. Please check your network connection.";
                    ImpossibleActionWithDynamicFields = "This action is impossible with the database {0} because it contains dynamic fields.";
                    CreationDateFriendlyName = CreationDateFriendlyNameEn;
                    LastModificationDateFriendlyName = LastModificationDateFriendlyNameEn;
                    DatabaseFriendlyName = DatabaseFriendlyNameEn;
                    ImportFieldDoesNotExistOnDatabaseExcel = "Error at line {0}: field {1} does not exist on database {2}";
                    ImportFieldDoesNotExistOnDatabasePpt = "Error at slide {0}: field {1} does not exist on database {2}";
                    ImportUnknownDatabaseExcel = "Error at line {0}: database {1} does not exist.";
                    ImportUnknownDatabasePpt = "Error at slide {0}: database {1} does not exist.";
                    ImportUnknownIDExcel = "Error at line {0} column 1 (A): Unknown ID {1}.";
                    ImportUnknownIDPpt = "Error at slide {0}: Unknown ID {1}.";
                    ImportMissingRequiredFieldsExcel = "Error at line {0}, a value is missing for the following fields: {1}.";
                    ImportMissingRequiredFieldsPpt = "Error at slide {0}, a value is missing for the following fields: {1}.";
                    // Built with Environment.NewLine at run time, which is why these members are
                    // readonly fields and not const: a string joined with Environment.NewLine is
                    // not a compile-time constant. Environment.NewLine is "\r\n" on Windows.
                    DuplicatedDatabasesFoundInLibraries = "LorviLin detected duplicated databases in your libraries: {0}" + Environment.NewLine + Environment.NewLine +
                                                          "Please delete or rename the duplicates, and restart PowerPoint." + Environment.NewLine +
                                                          "To keep backups of your databases, just copy the folder without the tombstoneDB.json file.";
                    // The leading line break (not a trailing one) keeps the first bullet off the
                    // header line and leaves no empty line after the last bullet.
                    DuplicatedDatabasesFoundInLibrariesBullet = Environment.NewLine + "- Database '{0}' in {1}";
                    break;
                case "fr":
                    DatabaseExportTitle = "Partager {0} avec l'équipe";
                    DatabaseExportVersionNumberConfirmation = "La version de votre base de donnée des tombstones locale ({0}) est antérieure à la version de la base de donnée distante ({1}). Si vous l'exportez, vous risquez de perdre des données. Souhaitez-vous vraiment continuer ?";
                    ExportDatabaseAccessRemoteFolderDenied = "Impossible d'atteindre {0}.  Veuillez vérifier que ce dossier est accessible et que vous possédez les droits en écriture.";
                    RemoteDatabaseNotFound = "L'export de la base {0} a échoué. Veuillez vérifier votre connexion réseau.";
                    ImpossibleActionWithDynamicFields = "Cette action est impossible avec la base de données {0} car elle contient des champs dynamiques.";
                    CreationDateFriendlyName = CreationDateFriendlyNameFr;
                    LastModificationDateFriendlyName = LastModificationDateFriendlyNameFr;
                    DatabaseFriendlyName = DatabaseFriendlyNameFr;
                    ImportFieldDoesNotExistOnDatabaseExcel = "Une erreur est survenue ligne {0} : le champ {1} n'existe pas sur la base de données {2}";
                    ImportFieldDoesNotExistOnDatabasePpt = "Une erreur est survenue sur la diapositive {0} : le champ {1} n'existe pas sur la base de données {2}";
                    ImportUnknownDatabaseExcel = "Une erreur est survenue ligne {0} : la base de données {1} n'existe pas.";
                    ImportUnknownDatabasePpt = "Une erreur est survenue sur la diapositive {0} : la base de données {1} n'existe pas.";
                    ImportUnknownIDExcel = "Une erreur est survenue ligne {0}, colonne 1 (A) avec le message : ID inconnu {1}.";
                    ImportUnknownIDPpt = "Une erreur est survenue sur la diapositive {0}: ID inconnu {1}.";
                    ImportMissingRequiredFieldsExcel = "Une erreur est survenue ligne {0}, les champs suivants sont manquants: {1}.";
                    ImportMissingRequiredFieldsPpt = "Une erreur est survenue sur la diapositive {0}, les champs suivants sont manquants: {1}.";
                    DuplicatedDatabasesFoundInLibraries = "LorviLin a détecté les bases de données dupliquées suivantes dans vos bibliothèques: {0}" + Environment.NewLine + Environment.NewLine +
                                                          "Veuillez supprimer ou renommer les duplicatas, puis redémarrer PowerPoint." + Environment.NewLine +
                                                          "Pour conserver plusieurs sauvegardes d'une même base, vous pouvez copier le dossier sans le fichier tombstoneDB.json.";
                    DuplicatedDatabasesFoundInLibrariesBullet = Environment.NewLine + "- Base de données '{0}' dans {1}";
                    break;
                default:
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }

    /// <summary>
    /// Texts for the punctuation and typography checker, grouped into warning descriptions, warning
    /// names and UI labels, plus one error string for the correction step.
    /// </summary>
    public class SmartCheckMessages
    {
        public readonly string ErrorInCorrectText;
        public readonly WarningDescriptionMessages WarningDescription;
        public readonly WarningNameMessages WarningName;
        public readonly UIMessages UI;

        /// <summary>
        /// Validates the language in its own switch before building any nested group, so an unknown
        /// code throws here before any nested constructor runs.
        /// </summary>
        public SmartCheckMessages(string language)
        {
            switch (language) {
                case "en":
                    ErrorInCorrectText = "Error: please use the Refresh button.";
                    break;
                case "fr":
                    ErrorInCorrectText = "Erreur : veuillez utiliser le bouton Rafraîchir.";
                    break;
                default:
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }

            // The three groups receive the same language code as the outer object, so all of them
            // use one language; each nested constructor also repeats the check on its own.
            WarningDescription = new WarningDescriptionMessages(language);
            WarningName = new WarningNameMessages(language);
            UI = new UIMessages(language);
        }

        /// <summary>
        /// Explanations shown for each warning. Some members are complete sentences; others are
        /// subject or rule fragments meant to be joined into one sentence.
        /// </summary>
        public class WarningDescriptionMessages
        {
            public readonly string LeftParenthesis;
            public readonly string LeftSquareBracket;
            public readonly string RightParenthesis;
            public readonly string RightSquareBracket;
            /// <summary>
            /// Subject fragments such as QuestionMark end with a space so a rule fragment can
            /// follow directly: QuestionMark + PrecededByNonBreakingSpaceAndFollowedBySpace gives
            /// "A question mark should be preceded by a non-breaking space and followed by a
            /// whitespace."
            /// </summary>
            public readonly string QuestionMark;
            public readonly string ExclamationMark;
            public readonly string SemiColon;
            public readonly string Colon;
            public readonly string OpeningQuotationMark;
            public readonly string ClosingQuotationMark;
            public readonly string Comma;
            public readonly string FullStop;
            public readonly string DoubleSpace;
            /// <summary>
            /// QuotesLanguageFr and QuotesLanguageEn describe the expected marks for French and
            /// English text respectively, while WarningNameMessages has only the single name
            /// QuotesLanguage for both.
            /// </summary>
            public readonly string QuotesLanguageFr;
            public readonly string QuotesLanguageEn;
            public readonly string IsolatedQuote;
            /// <summary>
            /// Ends with ": " so a sample number format can be appended directly after it.
            /// </summary>
            public readonly string NumberFormat;
            public readonly string ForgottenBracket;
            public readonly string HighlightedText;
            /// <summary>
            /// Rule fragments begin with a lowercase verb and end with a full stop, so they only
            /// read correctly after a subject fragment.
            /// </summary>
            public readonly string PrecededByNonBreakingSpaceAndFollowedBySpace;
            public readonly string NotPrecededBySpaceAndFollowedBySpace;
            /// <summary>
            /// The Pl variants serve plural subjects. French needs them because agreement changes
            /// ("précédés", "suivis", e.g. after "Les deux-points "); in English the same wording
            /// fits both forms.
            /// </summary>
            public readonly string PrecededByNonBreakingSpaceAndFollowedBySpacePl;
            public readonly string NotPrecededBySpaceAndFollowedBySpacePl;
            /// <summary>
            /// Tails for OpeningQuotationMark, whose text already ends in "preceded by a whitespace
            /// ": appending this gives "An opening quotation mark should be preceded by a
            /// whitespace but not followed by one."
            /// </summary>
            public readonly string NotFollowedBySpacePl;
            public readonly string FollowedByNonBreakingSpacePl;
            public readonly string Placeholder;

            public WarningDescriptionMessages(string language)
            {
                switch (language) {
                    case "en":
                        DoubleSpace = "Two successive whitespace characters are present.";
                        QuotesLanguageFr = "The quotation marks symbol should be « ».";
                        // An interpolated string whose holes are char literals: each {'“'} inserts
                        // that character, so the result contains the curly quotes and no {0}-style
                        // format items.
                        QuotesLanguageEn = $"The quotation marks symbol should be {'“'} {'”'}.";
                        IsolatedQuote = "This quotation mark has no complementary mark.";
                        NumberFormat = "Numbers are usually formatted as follows: ";
                        LeftParenthesis = "A left parenthesis should be preceded by a whitespace.";
                        LeftSquareBracket = "A left square bracket should be preceded by a whitespace.";
                        RightParenthesis = "A right parenthesis should be followed by a whitespace.";
                        RightSquareBracket = "A right square bracket should be followed by a whitespace.";
                        QuestionMark = "A question mark ";
                        ExclamationMark = "An exclamation mark ";
                        SemiColon = "A semi-colon ";
                        Colon = "A colon ";
                        OpeningQuotationMark = "An opening quotation mark should be preceded by a whitespace ";
                        ClosingQuotationMark = "A closing quotation mark ";
                        Comma = "A comma should not be preceded by a whitespace but followed by one.";
                        FullStop = "A full stop should not be preceded by a whitespace but followed by one.";
                        ForgottenBracket = "Some text between brackets have been found, you may want to correct it.";
                        HighlightedText = "Some highlighted text have been found, you may want to correct it.";
                        // The $ prefix has no holes here, so the value is the literal text.
                        PrecededByNonBreakingSpaceAndFollowedBySpace = $"should be preceded by a non-breaking space and followed by a whitespace.";
                        NotPrecededBySpaceAndFollowedBySpace = $"should not be preceded by a whitespace but followed by one.";
                        // Copies the singular field, which must already be assigned above; a
                        // readonly string field reads as null before its assignment, so moving
                        // these two lines earlier would store null.
                        PrecededByNonBreakingSpaceAndFollowedBySpacePl = PrecededByNonBreakingSpaceAndFollowedBySpace;
                        NotPrecededBySpaceAndFollowedBySpacePl = NotPrecededBySpaceAndFollowedBySpace;
                        NotFollowedBySpacePl = "but not followed by one.";
                        FollowedByNonBreakingSpacePl = "and followed by a non-breaking space.";
                        Placeholder = "The text has empty placeholders.";
                        break;
                    case "fr":
                        DoubleSpace = "Le texte présente deux espaces consécutifs.";
                        QuotesLanguageFr = "Les symboles pour les guillemets français sont « ».";
                        QuotesLanguageEn = $"Les symboles des guillemets anglais sont {'“'} {'”'}.";
                        IsolatedQuote = "Ce guillemet ne possède pas de complémentaire.";
                        NumberFormat = "Les nombres sont généralement écrits selon le format suivant : ";
                        LeftParenthesis = "Une parenthèse ouvrante devrait être précédée d'un espace simple.";
                        LeftSquareBracket = "Un crochet ouvrant devrait être précédé d'un espace simple.";
                        RightParenthesis = "Une parenthèse fermante devrait être suivie d'un espace simple.";
                        RightSquareBracket = "Un crochet fermant devrait être suivi d'un espace simple.";
                        QuestionMark = "Un point d'interrogation ";
                        ExclamationMark = "Un point d'exclamation ";
                        SemiColon = "Un point-virgule ";
                        Colon = "Les deux-points ";
                        OpeningQuotationMark = "Les guillemets ouvrants devraient être précédés d'un espace simple ";
                        ClosingQuotationMark = "Les guillemets fermants ";
                        Comma = "Une virgule ne devrait pas être précédée d'un espace mais en être suivie.";
                        FullStop = "Un point ne devrait pas être précédé d'un espace mais en être suivi.";
                        ForgottenBracket = "Le document présente du texte entre crochets, ce qui peut correspondre à une partie à modifier.";
                        HighlightedText = "Le document présente du texte surligné, ce qui peut correspondre à une partie à modifier.";
                        PrecededByNonBreakingSpaceAndFollowedBySpace = "devrait être précédé d'un espace insécable et suivi d'un espace simple.";
                        NotPrecededBySpaceAndFollowedBySpace = "ne devrait pas être précédé d'un espace, mais en être suivi.";
                        PrecededByNonBreakingSpaceAndFollowedBySpacePl = "devraient être précédés d'un espace insécable et suivis d'un espace simple.";
                        NotPrecededBySpaceAndFollowedBySpacePl = "ne devraient pas être précédés d'un espace, mais en être suivis.";
                        NotFollowedBySpacePl = "mais ne devraient pas en être suivis.";
                        FollowedByNonBreakingSpacePl = "et suivis d'un espace insécable.";
                        Placeholder = "Le texte comporte des emplacements réservés vides.";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }
        }

        /// <summary>
        /// Short warning titles in the current language, one per warning kind.
        /// </summary>
        public class WarningNameMessages
        {
            public readonly string DoubleSpace;
            public readonly string Comma;
            public readonly string FullStop;
            public readonly string QuestionMark;
            public readonly string ExclamationMark;
            public readonly string SemiColon;
            public readonly string Colon;
            public readonly string LeftParenthesis;
            public readonly string LeftSquareBracket;
            public readonly string RightParenthesis;
            public readonly string RightSquareBracket;
            public readonly string OpeningQuotationMark;
            public readonly string ClosingQuotationMark;
            public readonly string QuotesLanguage;
            public readonly string IsolatedQuote;
            public readonly string NumberFormat;
            public readonly string ForgottenBracket;
            public readonly string HighlightedText;
            /// <summary>
            /// InconsistentQuotes has a name here but no matching member in
            /// WarningDescriptionMessages.
            /// </summary>
            public readonly string InconsistentQuotes;
            public readonly string Placeholder;

            public WarningNameMessages(string language)
            {
                switch (language) {
                    case "en":
                        DoubleSpace = "Double space";
                        Comma = "Comma";
                        FullStop = "Full stop";
                        QuestionMark = "Question mark";
                        ExclamationMark = "Exclamation mark";
                        SemiColon = "Semi colon";
                        Colon = "Colon";
                        LeftParenthesis = "Left parenthesis";
                        LeftSquareBracket = "Left square bracket";
                        RightParenthesis = "Right parenthesis";
                        RightSquareBracket = "Right square bracket";
                        OpeningQuotationMark = "Opening quotation mark";
                        ClosingQuotationMark = "Closing quotation mark";
                        QuotesLanguage = "Quotes form";
                        InconsistentQuotes = "Inconsistent quoting";
                        IsolatedQuote = "Isolated quotation mark";
                        NumberFormat = "Number format";
                        ForgottenBracket = "Brackets";
                        HighlightedText = "Highlighted text";
                        Placeholder = "Empty placeholder";
                        break;
                    case "fr":
                        DoubleSpace = "Double espace";
                        Comma = "Virgule";
                        FullStop = "Point";
                        QuestionMark = "Point d'interrogation";
                        ExclamationMark = "Point d'exclamation";
                        SemiColon = "Point virgule";
                        Colon = "Deux-points";
                        LeftParenthesis = "Parenthèse ouvrante";
                        LeftSquareBracket = "Crochet ouvrant";
                        RightParenthesis = "Parenthèse fermante";
                        RightSquareBracket = "Crochet fermant";
                        OpeningQuotationMark = "Guillemets ouvrants";
                        ClosingQuotationMark = "Guillemets fermants";
                        QuotesLanguage = "Format des guillemets";
                        InconsistentQuotes = "Inconsistence du format des guillemets";
                        IsolatedQuote = "Guillemet isolé";
                        NumberFormat = "Format des nombres";
                        ForgottenBracket = "Crochets";
                        HighlightedText = "Texte surligné";
                        Placeholder = "Emplacement réservé";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }
        }

        /// <summary>
        /// Button and category labels for the checker, plus the names of the two supported
        /// languages.
        /// </summary>
        public class UIMessages
        {
            public readonly string Fix;
            public readonly string FixAll;
            public readonly string Analyse;
            public readonly string CategoryOthers;
            public readonly string UseThis;
            /// <summary>
            /// Names for French and English, written in the interface language:
            /// "Français"/"Anglais" when the language is "fr".
            /// </summary>
            public readonly LanguageMessages Language;

            public UIMessages(string language)
            {
                switch (language) {
                    case "en":
                        Fix = "Fix";
                        FixAll = "Fix All";
                        Analyse = "Analyse";
                        CategoryOthers = "Others";
                        UseThis = "Use this";
                        break;
                    case "fr":
                        Fix = "Corriger";
                        FixAll = "Tout corriger";
                        Analyse = "Analyser";
                        CategoryOthers = "Autres";
                        UseThis = "Utiliser partout";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }

                // Built after the switch, so an unknown code has already thrown before this runs.
                Language = new LanguageMessages(language);
            }

            /// <summary>
            /// Only two members, one per supported language, so a third language needs both a new
            /// field and new branches here and in every class in this file.
            /// </summary>
            public class LanguageMessages
            {
                public readonly string French;
                public readonly string English;

                public LanguageMessages(string language)
                {
                    switch (language) {
                        case "en":
                            French = "French";
                            English = "English";
                            break;
                        case "fr":
                            French = "Français";
                            English = "Anglais";
                            break;
                        default:
                            throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                    }
                }
            }
        }
    }

    /// <summary>
    /// Texts for sending selections or files by mail and for contacting support: client detection
    /// errors, attachment checks, and fallbacks when a mail cannot be created from the application.
    /// </summary>
    public class MailMessages
    {
        public readonly string OutlookMissing;
        public readonly string LotusMissing;
        public readonly string WordMailMissing;
        public readonly string WrongClient;
        public readonly string NameNotValid;
        public readonly string PathNotValid;
        public readonly string SelectAtLeastOneSheet;
        public readonly string PdfConvertorErrorSelectionMayBeEmpty;
        public readonly string LinkRemaining;
        /// <summary>
        /// Ends with ": " so error text can be appended directly after it.
        /// </summary>
        public readonly string ErrorPrefix;
        public readonly string Copy;
        public readonly string ChooseSaveFolder;
        public readonly string CouldNotCreateEmail;
        /// <summary>
        /// Subject and body for a support mail. The body uses "\n" line breaks, unlike the
        /// Environment.NewLine joins in TombstoneMessages.
        /// </summary>
        public readonly string MailToSupportSubject;
        public readonly string MailToSupportBody;

        /// <summary>
        /// Shown when a mail cannot be created from the application. NoNewOutlookOpenDirectory is
        /// the label for the action that lets the user pick the file manually instead.
        /// </summary>
        public readonly string NoNewOutlookSupportToEmbedRange;
        public readonly string NoNewOutlookSupportAlternateActions;
        public readonly string NoNewOutlookSupportAlternateActionsToContactSupport;
        public readonly string NoNewOutlookOpenDirectory;

        public MailMessages(string language)
        {
            switch (language)
            {
                case "en":
                    OutlookMissing = "Outlook is not detected on this computer. You cannot use this function.";
                    LotusMissing = "An error occurred at Lotus startup.";
                    WordMailMissing = "Outlook settings prevent the use of this option.";
                    WrongClient = "This action cannot be performed with your default mail client. Please select another option.";
                    NameNotValid = "Please enter a valid name for the attachment.";
                    PathNotValid = "Save path cannot be accessed or is not supported.";
                    SelectAtLeastOneSheet = "Please select at least one sheet to send.";
                    PdfConvertorErrorSelectionMayBeEmpty = "Cannot convert attachment into .pdf. Please make sure the selection is not empty, or choose another file format.";
                    LinkRemaining = "The workbook you are about to send contain links to other workbooks. Edit the file manually if you want to delete them.";
                    ErrorPrefix = "Error putting selection in workbook: ";
                    Copy = "Copy";
                    ChooseSaveFolder = "Choose save folder for the attachment.";
                    CouldNotCreateEmail = "LorviLin could not create an email.";
                    MailToSupportSubject = "LorviLin question";
                    MailToSupportBody = "Hello LorviLin Support,\n\nI'm contacting you because… [please describe your query, request or issue here]\n\nYou'll find my logs attached.\n\nThank you\n";
                    // "\n\n" splits the message into two paragraphs: the unsupported action, then
                    // what cannot be done with the cell range.
                    NoNewOutlookSupportToEmbedRange = $"The new Outlook does not support creating emails from an application.\n\nA range cannot be exported to a file as an image.";
                    NoNewOutlookSupportAlternateActions = $"This feature is not supported in the new Outlook. Please manually pick your file.";
                    // {0} takes the recipient to whom the user should send the picked file.
                    NoNewOutlookSupportAlternateActionsToContactSupport = "This feature is not supported in the new Outlook. Please manually pick your file and send it to {0}.";
                    NoNewOutlookOpenDirectory = "Pick my file";
                    break;
                case "fr":
                    OutlookMissing = "Outlook n'est pas détecté sur cet ordinateur. Vous ne pouvez pas utiliser cette fonction.";
                    LotusMissing = "Une erreur est survenue au démarrage de Lotus.";
                    WordMailMissing = "La configuration d'Outlook ne permet pas d'utiliser cette option.";
                    WrongClient = "Cette action n'est pas réalisable avec votre client mail par défaut. Veuillez sélectionner une autre option.";
                    NameNotValid = "Veuillez entrer un nom valide pour la pièce jointe.";
                    PathNotValid = "Le répertoire de sauvegarde choisi est inaccessible ou non pris en charge.";
                    SelectAtLeastOneSheet = "Veuillez sélectionner au moins un onglet à envoyer.";
                    PdfConvertorErrorSelectionMayBeEmpty = "Impossible de convertir la pièce jointe en .pdf. Veuillez vous assurer que la sélection n'est pas vide, ou choisir un autre format.";
                    LinkRemaining = "Attention, le classeur que vous allez envoyer contient des liens vers d'autre classeurs.";
                    ErrorPrefix = "Erreur lors de la copie de la sélection vers le nouveau classeur : ";
                    Copy = "Copie";
                    ChooseSaveFolder = "Choisissez le dossier de sauvegarde pour la pièce jointe.";
                    CouldNotCreateEmail = "LorviLin n'a pas réussi à créer un email.";
                    MailToSupportSubject = "Question LorviLin";
                    MailToSupportBody = "Bonjour Support LorviLin,\n\nJe vous contacte au sujet de...[précisez ici votre besoin, requête ou bug]\n\nVous trouverez ci-joint mes logs.\n\nMerci\n";
                    NoNewOutlookSupportToEmbedRange = "Le nouvel Outlook ne prend pas en charge la création de courriel depuis une application.\n\nUne sélection de cellules ne peut pas être exportée dans un fichier en tant qu'image.";
                    NoNewOutlookSupportAlternateActions = $"Cette fonctionnalité n'est pas prise en charge dans la nouvelle version d'Outlook. Veuillez sélectionner manuellement votre fichier.";
                    NoNewOutlookSupportAlternateActionsToContactSupport = "Cette fonctionnalité n'est pas prise en charge dans la nouvelle version d'Outlook. Veuillez sélectionner manuellement votre fichier et l'envoyer à {0}.";
                    NoNewOutlookOpenDirectory = "Sélectionner mon fichier";
                    break;
                default:
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }

    /// <summary>
    /// Texts shown on wait screens while a presentation is checked, a print version is created, or
    /// the GIF inserter runs.
    /// </summary>
    public class WaitFormMessages
    {
        public readonly string CheckPrintVersion;
        public readonly string CreatePrintVersion;
        public readonly string GifInserter;

        public WaitFormMessages(string language)
        {
            switch (language) {
                case "en":
                    CheckPrintVersion = "Checking the presentation, please wait.";
                    CreatePrintVersion = "Creating the print version, please wait.";
                    GifInserter = "Scanning your brain. Please do not move.";
                    break;
                case "fr":
                    CheckPrintVersion = "Vérification de la présentation, veuillez patienter.";
                    CreatePrintVersion = "Création de la version d'impression, veuillez patienter.";
                    GifInserter = "Analyse de votre cerveau en cours. Veuillez rester immobile.";
                    break;
                default:
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
