/*
 * Holds the texts for installing and updating the components used to work with Power BI, in
 * English or French. It covers progress steps, network and policy errors, and three confirmation
 * dialogs: out-of-date list, cancel update and download. Every text is a readonly field, fixed by
 * the constructor's single switch on the language code. An unknown or null code throws, so an
 * instance never exists with its texts unset.
 */
using System;
namespace LorviLin.Common.Language.UiMessages
{
    public class JstoMessages
    {
        /// <summary>
        /// These fields are readonly, so only this constructor can set them. Readers must build a
        /// new instance to change language.
        /// </summary>
        public readonly string UpdateWindowTitle;
        public readonly string CleaningUpBinaries;
        public readonly string CheckingRequirements;
        /// <summary>
        /// The progress steps read in this order: cleaning up, checking requirements, downloading,
        /// installing. The texts themselves do not enforce that order.
        /// </summary>
        public readonly string DownloadingBinaries;
        public readonly string ExtractingBinaries;
        public readonly string NetworkError;
        public readonly string AutoUpdateDisabled;
        /// <summary>
        /// These four go together as one prompt: a title, a message, a "Refresh" action and a
        /// "Cancel" dismissal. The message asks for a refresh before the visuals are updated.
        /// </summary>
        public readonly string WarnOutOfDateListTitle;
        public readonly string WarnOutOfDateListMessage;
        public readonly string WarnOutOfDateListRefresh;
        public readonly string WarnOutOfDateListDismiss;
        /// <summary>
        /// These form the confirmation shown while an update runs. Continue keeps updating and Stop
        /// cancels it. In English, the title and stop button share the text "Cancel update".
        /// </summary>
        public readonly string CancelConfirmTitle;
        public readonly string CancelConfirmWindowMessage;
        public readonly string CancelConfirmContinueUpdate;
        public readonly string CancelConfirmStopUpdate;
        /// <summary>
        /// The download prompt's title differs by language: "Power BI to PowerPoint" in English,
        /// "Lien Power BI - PowerPoint" in French.
        /// </summary>
        public readonly string DownloadConfirmTitle;
        public readonly string DownloadConfirmMessage;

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
                    // This text is for corporate settings that block updating. It says the feature
                    // cannot be used, rather than asking the user to retry.
                    AutoUpdateDisabled = "Your corporate settings prevent LorviLin from updating. You cannot use this feature.";
                    WarnOutOfDateListTitle = "Out of date list";
                    WarnOutOfDateListMessage = "At least one visual has been moved or deleted. Please refresh the list of visuals before updating.";
                    WarnOutOfDateListRefresh = "Refresh";
                    WarnOutOfDateListDismiss = "Cancel";
                    CancelConfirmTitle = "Cancel update";
                    CancelConfirmWindowMessage = "An update of visuals is in progress. Some visuals might not be updated. Are you sure that you want to cancel it ?";
                    CancelConfirmContinueUpdate = "Keep updating";
                    CancelConfirmStopUpdate = "Cancel update";
                    DownloadConfirmTitle = "Power BI to PowerPoint";
                    DownloadConfirmMessage = "This feature requires additional components. They will be installed automatically.";
                    break;
                case "fr":
                    UpdateWindowTitle = "LorviLin prépare les éléments nécessaires pour interagir avec Power BI";
                    CleaningUpBinaries = "Nettoyage des librairies";
                    CheckingRequirements = "Vérification des prérequis";
                    DownloadingBinaries = "Téléchargement des librairies mises à jour";
                    ExtractingBinaries = "Installation des fichiers";
                    NetworkError = "Impossible de contacter le serveur d'LorviLin. Merci de réessayer plus tard.";
                    AutoUpdateDisabled = "Vos paramètres d'entreprise empêchent LorviLin de se mettre à jour, cette fonctionnalité n'est pas disponible.";
                    WarnOutOfDateListTitle = "Liste obsolète";
                    WarnOutOfDateListMessage = "Certains visuels semblent avoir été supprimés ou déplacés. Merci de rafraîchir la liste avant de mettre à jour les visuels.";
                    WarnOutOfDateListRefresh = "Rafraîchir";
                    WarnOutOfDateListDismiss = "Annuler";
                    CancelConfirmTitle = "Interrompre la mise à jour";
                    CancelConfirmWindowMessage = "Certains visuels n'ont pas encore été mis à jour. Souhaitez-vous annuler la mise à jour des visuels restants ?";
                    CancelConfirmContinueUpdate = "Continuer la mise à jour";
                    CancelConfirmStopUpdate = "Interrompre";
                    DownloadConfirmTitle = "Lien Power BI - PowerPoint";
                    DownloadConfirmMessage = "Cette fonctionnalité requiert des composants additionnels. Ils vont être automatiquement installés.";
                    break;
                default:
                    // Unlike most sibling classes, this message puts a colon after "Unknown
                    // value".
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
