/*
 * Supplies the user-facing texts of the update feature in English or French, chosen once by the
 * language code given to the constructor and kept in readonly public fields. Several texts are
 * composite format strings, so the number and order of arguments a caller must pass are fixed by
 * their {n} placeholders. A static helper maps an Office application type to the phrase naming the
 * current document. It reads that phrase from the shared Messages.Instance, not from any
 * AutoUpdateMessages object it is called on.
 */
using System;
using LorviLin.Common.Enums;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Readonly fields can be set only in a constructor or initializer. That is why each text is
    /// assigned inside the constructor's language switch and stays fixed for the object's lifetime.
    /// </summary>
    public class AutoUpdateMessages
    {
        public readonly string UpdateSuccessful;
        public readonly string SomethingWentWrong;
        public readonly string Deactivated;
        public readonly string VersionIsLimited;
        public readonly string UnableToRetrieveUpdates;
        public readonly string CurrentVersionIsUpToDate;
        public readonly string ForceUpdate;
        public readonly string ForceUpdateDetails;
        public readonly string CloseAppsAndContinue;
        public readonly string CurrentPowerPoint;
        public readonly string CurrentExcel;
        public readonly string CurrentWord;
        public readonly string Downloading;
        public readonly string Installing;
        public readonly string ClosingApplicationsPleaseRestart;
        public readonly string FailedToDownloadAndInstall;
        public readonly string FailedToSwitchBinaries;
        public readonly string FailedToKillOfficeApplications;
        public readonly string MultipleUserInstall;
        public readonly string UpdateChannelNotSet;


        public AutoUpdateMessages(string language)
        {
            // A C# switch on a string compares exactly and case-sensitively, so only "en" and "fr"
            // match. "EN", "en-US" or null reach the default and throw, and the ?? puts the word
            // null into the message.
            switch (language)
            {
                case "en":
                    // The \r\n\r\n leaves a blank line between the success sentence and the note
                    // about restarting Office applications.
                    UpdateSuccessful = "LorviLin successfully updated!\r\n\r\nThe update will take effect when you next restart all Office applications.";
                    SomethingWentWrong = "Something went wrong. Please try again.";
                    // Takes one argument: {0} receives the client code.
                    Deactivated = "AutoUpdate is disabled at user or account level (client code: {0})";
                    // Takes two arguments in this order: {0} is the client code and {1} the
                    // version bound. For example, formatting with "ABC" and "3.2" ends the text
                    // with "(client code ABC) to versions below 3.2."
                    VersionIsLimited = "AutoUpdate is limited at user or account level (client code {0}) to versions below {1}.";
                    UnableToRetrieveUpdates = "Unable to retrieve updates. Please check the logs for more details.";
                    CurrentVersionIsUpToDate = "You are already using the latest version of LorviLin.";
                    ForceUpdate = "Force Update";
                    CloseAppsAndContinue = "Close applications and continue";
                    ForceUpdateDetails = "⚠\uFE0F Currently open documents will be LOST if they have not been saved:";
                    CurrentPowerPoint = "current PowerPoint presentation";
                    CurrentExcel = "current Excel workbook";
                    CurrentWord = "current Word document";
                    Downloading = "Downloading...";
                    Installing = "Installing...";
                    ClosingApplicationsPleaseRestart = "Closing applications.";
                    // {0} receives the version that could not be downloaded and installed.
                    FailedToDownloadAndInstall = "Failed to download and install version {0}";
                    FailedToSwitchBinaries = "Failed to switch binaries";
                    FailedToKillOfficeApplications = "Failed to kill Office applications";
                    MultipleUserInstall = "Sorry, it is not possible to force an update on a multiple-users install.";
                    UpdateChannelNotSet = "Update is not possible due to \"Update Channel\" setting at account level";
                    break;

                case "fr":
                    UpdateSuccessful = "Mise à jour réussie!\r\n\r\nLa mise à jour prendra effet lorsque vous aurez redémarré Excel, Word et PowerPoint.";
                    SomethingWentWrong = "Quelque chose s'est mal passé. Veuillez réessayer";
                    Deactivated = "Les mises à jour automatiques sont désactivées au niveau de l'utilisateur ou du compte (code client : {0})";
                    VersionIsLimited = "Les mises à jour automatiques sont limitées au niveau de l'utilisateur ou du compte (code client : {0}) aux versions inférieures à {1}.";
                    UnableToRetrieveUpdates = "Impossible de récupérer les mises à jour. Veuillez consulter les logs pour plus de détails.";
                    CurrentVersionIsUpToDate = "Vous utilisez déjà la dernière version d'LorviLin.";
                    ForceUpdate = "Forcer la mise à jour";
                    CloseAppsAndContinue = "Fermer les applications et continuer";
                    ForceUpdateDetails = "⚠\uFE0F Vos documents ouverts seront PERDUS s'ils n'ont pas été sauvegardés au préalable :";
                    CurrentPowerPoint = "la présentation PowerPoint active";
                    CurrentExcel = "le classeur Excel actif";
                    CurrentWord = "le document Word actif";
                    Downloading = "Téléchargement en cours";
                    Installing = "Installation en cours";
                    ClosingApplicationsPleaseRestart = "Fermeture des applications.";
                    FailedToDownloadAndInstall = "Erreur lors du téléchargement et de l'installation de la version {0}";
                    FailedToSwitchBinaries = "Erreur lors du remplacement des binaires";
                    FailedToKillOfficeApplications = "Erreur lors de la fermeture des applications Office";
                    MultipleUserInstall = "Désolé, il n'est pas possible de forcer la mise à jour sur une installation multi-utilisateurs.";
                    UpdateChannelNotSet = "La mise à jour est impossible à cause du réglage \"Update Channel\" au niveau du compte";
                    break;

                default:
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }

        /// <summary>
        /// Static, so it needs no instance, and its result is in the language of
        /// Messages.Instance.AutoUpdate. For example, OfficeAppType.Word with an English instance
        /// returns "current Word document".
        /// </summary>
        public static string GetCurrentOfficeAppDesignation(OfficeAppType? currentAppType)
        {
            // A null type throws before the switch, with a message saying the current application
            // type could not be retrieved.
            if (currentAppType == null)
            {
                throw new ArgumentException("Failed to retrieve current application type");
            }
            if (currentAppType != null)
            {
                switch (currentAppType)
                {
                    case OfficeAppType.Excel:
                        return Messages.Instance.AutoUpdate.CurrentExcel;
                    case OfficeAppType.PowerPoint:
                        return Messages.Instance.AutoUpdate.CurrentPowerPoint;
                    case OfficeAppType.Word:
                        return Messages.Instance.AutoUpdate.CurrentWord;
                }
            }
            // Reached by any enum value other than Excel, PowerPoint or Word, because the switch
            // has no default and each of those three cases returns.
            throw new ArgumentException("Unknown application type");
        }
    }
}
