/*
 * Holds the English or French text shown while libraries are cleaned up, checked, downloaded and
 * installed, plus the captions of three modal windows: an out-of-date list warning, a cancel
 * confirmation and a download confirmation. The constructor is the only place these readonly
 * fields get values. It switches on the language code, fills every field for "en" or "fr", and
 * throws for any other code. A constructed instance therefore never has an unset field, and
 * switching language means building a new instance.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class JstoMessages
    {
        // Left panel
        public readonly string UpdateWindowTitle;
        public readonly string CleaningUpBinaries;
        public readonly string CheckingRequirements;
        public readonly string DownloadingBinaries;
        public readonly string ExtractingBinaries;
        public readonly string NetworkError;
        public readonly string AutoUpdateDisabled;

        // Modal windows

        // Warn out of date list window
        public readonly string WarnOutOfDateListTitle;
        public readonly string WarnOutOfDateListMessage;
        public readonly string WarnOutOfDateListRefresh;
        public readonly string WarnOutOfDateListDismiss;

        // Warn cancel confirmation window
        public readonly string CancelConfirmTitle;
        public readonly string CancelConfirmWindowMessage;
        public readonly string CancelConfirmContinueUpdate;
        public readonly string CancelConfirmStopUpdate;

        // Download confirmation window
        public readonly string DownloadConfirmTitle;
        public readonly string DownloadConfirmMessage;

        /// <summary>
        /// The code is matched exactly and case-sensitively, so only "en" and "fr" succeed, and
        /// "EN" or "fr-FR" throws. Both branches assign all seventeen fields. A field added to the
        /// class must be set in each branch, or it stays null for that language.
        /// </summary>
        public JstoMessages(string language)
        {
            switch (language)
            {
                case "en":
                    UpdateWindowTitle = "LorviLin is getting ready to interact with Power BI";
                    CleaningUpBinaries = "Cleaning up outdated libraries";
                    CheckingRequirements = "Checking requirements";
                    DownloadingBinaries = "Downloading latest libraries";
                    ExtractingBinaries = "Installing files";
                    NetworkError = "LorviLin server could not be reached. Please try again later.";
                    AutoUpdateDisabled =
                        "Your corporate settings prevent LorviLin from updating. You cannot use this feature.";

                    // Warn out of date list window
                    WarnOutOfDateListTitle = "Out of date list";
                    WarnOutOfDateListMessage =
                        "At least one visual has been moved or deleted. Please refresh the list of visuals before updating.";
                    WarnOutOfDateListRefresh = "Refresh";
                    WarnOutOfDateListDismiss = "Cancel";

                    // Cancel confirmation window
                    CancelConfirmTitle = "Cancel update";
                    CancelConfirmWindowMessage =
                        "An update of visuals is in progress. Some visuals might not be updated. Are you sure that you want to cancel it ?";
                    CancelConfirmContinueUpdate = "Keep updating";
                    CancelConfirmStopUpdate = "Cancel update";

                    // Download confirmation window
                    DownloadConfirmTitle = "Power BI to PowerPoint";
                    DownloadConfirmMessage =
                        "This feature requires additional components. They will be installed automatically.";
                    break;
                case "fr":
                    UpdateWindowTitle = "LorviLin prépare les éléments nécessaires pour interagir avec Power BI";
                    CleaningUpBinaries = "Nettoyage des librairies";
                    CheckingRequirements = "Vérification des prérequis";
                    DownloadingBinaries = "Téléchargement des librairies mises à jour";
                    ExtractingBinaries = "Installation des fichiers";
                    NetworkError = "Impossible de contacter le serveur d'LorviLin. Merci de réessayer plus tard.";
                    AutoUpdateDisabled =
                        "Vos paramètres d'entreprise empêchent LorviLin de se mettre à jour, cette fonctionnalité n'est pas disponible.";

                    // Warn out of date list window
                    WarnOutOfDateListTitle = "Liste obsolète";
                    WarnOutOfDateListMessage =
                        "Certains visuels semblent avoir été supprimés ou déplacés. Merci de rafraîchir la liste avant de mettre à jour les visuels.";
                    WarnOutOfDateListRefresh = "Rafraîchir";
                    WarnOutOfDateListDismiss = "Annuler";

                    // Cancel confirmation window
                    CancelConfirmTitle = "Interrompre la mise à jour";
                    CancelConfirmWindowMessage =
                        "Certains visuels n'ont pas encore été mis à jour. Souhaitez-vous annuler la mise à jour des visuels restants ?";
                    CancelConfirmContinueUpdate = "Continuer la mise à jour";
                    CancelConfirmStopUpdate = "Interrompre";

                    // Download confirmation window
                    DownloadConfirmTitle = "Lien Power BI - PowerPoint";
                    DownloadConfirmMessage =
                        "Cette fonctionnalité requiert des composants additionnels. Ils vont être automatiquement installés.";
                    break;
                default:
                    // Null also lands here, because no string case matches null; the message then
                    // shows the word null, and nameof reports the parameter name.
                    throw new ArgumentException(@"Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
