/*
 * Supplies the English or French texts for publishing, downloading, installing and deleting shared
 * Templates & Styles, including confirmation dialogs, progress titles and failure messages. The
 * constructor picks the language with an exact "en" or "fr" match and fills the readonly fields in
 * that branch. Only after the switch does it build the nested InstallWaitMessages with the same
 * code, so an unknown language throws before the nested object exists. InstallWaitMessages groups
 * the texts of the install progress window: the backup and copy steps, and the restore steps its
 * titles describe for a failed or canceled install.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class CustomizationExchangeMessages
    {
        public readonly string DestinationFolderDoesNotExist;
        public readonly string InstallationPendingTitle;
        public readonly string InstallationPending;
        public readonly string DoNotInstall;
        public readonly string InstallationFailed;
        public readonly string InstallationCanceled;
        public readonly string CannotPublish;
        public readonly string CloseOtherOfficeApps;
        public readonly string OverwriteLocalChangesTitle;
        public readonly string LocalChangesWillBeLost;
        public readonly string InstallAnyway;

        public readonly string DownloadWaitWindowCancelMessage;
        public readonly string DownloadFailure;
        public readonly string DeleteFailure;
        public readonly string DeletingTitle;
        public readonly string DownloadingTitle;
        public readonly string PublishMyChanges;
        public readonly string EnterDescription;
        public readonly string DescriptionCannotBeEmpty;
        public readonly string PublicationWasCanceled;
        public readonly string PublicationFailed;
        public readonly string PublicationFailedNoException;
        public readonly string PublicationFailedPathTooLong;
        public readonly string ConfirmDeletionTitle;
        public readonly string ConfirmDeletion;
        public readonly string Compressing;
        public readonly string Publishing;
        public readonly string PleaseAddDescription;
        public readonly string Installed;
        public readonly string BitsServiceIsNotRunning;

        public readonly string NewTemplatesAndStylesAvailableTitle;
        public readonly string CloseAppsToFinalizeInstallation;
        public readonly string OverwriteLatestVersionTitle;
        public readonly string ChangesBasedOnOutdatedVersion;
        public readonly string PublishAnyway;
        public readonly string UpdateChannelIsNone;
        public readonly string Publish;

        public readonly string TemplatesAndStylesFile;
        public readonly string UncompressingConfigurationFile;
        public readonly string PublishSuccessful;

        public readonly string ClosePowerpointTemplates;

        /// <summary>
        /// Built last in the constructor from the same language code; being readonly, it is set
        /// once and stays for the object's lifetime.
        /// </summary>
        public readonly InstallWaitMessages InstallWait;

        public CustomizationExchangeMessages(string language)
        {
            switch (language)
            {
                case "en":
                    // {0} receives the path that could not be reached. The \n\n puts the hint
                    // about the Browse button in its own paragraph.
                    DestinationFolderDoesNotExist = "Path '{0}' could not be accessed.\n\nPlease change it using the Browse button.";
                    InstallationPendingTitle = "Installation pending";
                    // Takes three arguments, in the order the labels show: {0} description, {1}
                    // author and {2} publication date. The French branch labels {1}
                    // "Administrateur".
                    InstallationPending = "The following changes are ready to be installed:\n\n" +
                                        "Description: {0}\n" +
                                        "Author: {1}\n" +
                                        "Published on: {2}\n\n" +
                                        "Your changes to Templates & Styles will be lost.";
                    DoNotInstall = "Do not install";
                    // Per its text, the user is told to restart the computer first and to
                    // reinstall only if the failure persists.
                    InstallationFailed = "Installation of the latest Templates and Styles failed. Please restart your computer. If the issue persists, you will have to reinstall LorviLin.";
                    InstallationCanceled = "Installation of the latest Templates and Styles has been canceled.";
                    CannotPublish = "Cannot publish";
                    // Per its text, the action requires exactly one running Office application;
                    // the French version separates the two sentences with a blank line.
                    CloseOtherOfficeApps = "This action can only be carried out if a single Office application is started.\n" +
                        "Please close all other instances of Excel, Word and PowerPoint.";
                    OverwriteLocalChangesTitle = "Overwrite your changes";
                    LocalChangesWillBeLost = "Your local changes will be lost.";
                    InstallAnyway = "Install anyway";
                    DownloadWaitWindowCancelMessage = "Download taking too long?";
                    DownloadFailure = "Download of Templates and Styles failed.";
                    DeleteFailure = "The deletion failed.";
                    // {0} receives the name of the Templates and Styles item being deleted, placed
                    // between escaped double quotes.
                    DeletingTitle = "Deleting Templates and Styles \"{0}\"";
                    EnterDescription = "Please summarize your changes.";
                    PleaseAddDescription = "Please add a description for your Templates and Styles";
                    // Ends with a space and has no placeholder, so any text appended is joined
                    // directly. Trimming the space would glue the next word to "file".
                    DownloadingTitle = "Downloading file ";
                    PublishMyChanges = "Publish my changes";
                    DescriptionCannotBeEmpty = "Description cannot be empty.";
                    PublicationWasCanceled = "Publication was canceled";
                    // Ends with ": " and has no placeholder, so the exception text is expected to
                    // be appended after it rather than formatted in.
                    PublicationFailed = "Publication failed with the following exception: ";
                    // {0} receives the location the user must be able to write to.
                    PublicationFailedNoException = "Publication failed for an unknown reason.\n\nPlease verify that you have write access permission on '{0}'.";
                    PublicationFailedPathTooLong = "The description you entered is too long.\nPlease enter a shorter one.";
                    ConfirmDeletionTitle = "Delete Templates & Styles";
                    // {0} receives the name of the item to delete, shown in double quotes.
                    ConfirmDeletion = "You are about to permanently delete \"{0}\".";
                    Compressing = "Compressing files";
                    Publishing = "Publishing";
                    Installed = "Installed";
                    // Names the Windows Background Intelligent Transfer Service by its short name
                    // BITS in both branches.
                    BitsServiceIsNotRunning = "The Windows service named BITS needs to be running to perform this action.";

                    NewTemplatesAndStylesAvailableTitle = "New Templates and Styles available";
                    CloseAppsToFinalizeInstallation = "Please close Excel, Word and PowerPoint to finalize installation.";
                    OverwriteLatestVersionTitle = "Overwrite latest version";
                    // The \n puts the warning about data loss on its own line beneath the
                    // statement about the outdated version.
                    ChangesBasedOnOutdatedVersion = "Your changes are based on an outdated version.\n" +
                        "You are risking data loss.";
                    PublishAnyway = "Publish anyway";
                    // The channel name None stays in English in both branches.
                    UpdateChannelIsNone = "Update channel set to None. Please select another one.";
                    Publish = "Publish";
                    TemplatesAndStylesFile = "Templates & Styles file";
                    UncompressingConfigurationFile = "Uncompressing configuration file";
                    PublishSuccessful = "Publish successful";
                    ClosePowerpointTemplates = "Please close all PowerPoint templates before publishing.";

                    break;
                case "fr":
                    DestinationFolderDoesNotExist = "Le chemin '{0}' est inaccessible.\n\n" +
                                                    "Vous pouvez le modifier à l'aide du bouton Parcourir.";
                    InstallationPendingTitle = "Mise à jour";
                    // Same three placeholders in the same order as the English text, so one
                    // argument list serves both languages.
                    InstallationPending = "Les modifications suivantes sont prêtes à être installées.\n\n" +
                                               "Description : {0}\n" +
                                               "Administrateur : {1}\n" +
                                               "Date de publication : {2}\n\n" +
                                               "Vos propres modifications sur les templates et styles seront perdues.";
                    DoNotInstall = "Ne pas installer";
                    InstallationFailed = "L'installation des nouveaux templates et styles a échoué. Veuillez redémarrer votre ordinateur et réessayer. Si le problème persiste, vous devrez réinstaller LorviLin.";
                    InstallationCanceled = "L'installation des nouveaux templates et styles a été annulée.";
                    CannotPublish = "Publication impossible";
                    CloseOtherOfficeApps = "Cette action est impossible si plusieurs applications Office sont lancées.\n\n" +
                        "Veuillez fermer toutes les autres instances d'Excel, Word et PowerPoint puis recommencer.";
                    OverwriteLocalChangesTitle = "Écraser vos modifications locales";
                    LocalChangesWillBeLost = "Vos modifications locales seront perdues.";
                    InstallAnyway = "Installer quand même";
                    DownloadWaitWindowCancelMessage = "Le téléchargement est trop long ?";
                    DownloadFailure = "Le téléchargement des templates et styles a échoué.";
                    DeleteFailure = "La suppression du fichier de templates et styles a échoué.";
                    DeletingTitle = "Suppression du fichier de templates et styles \"{0}\"";
                    PleaseAddDescription = "Veuillez entrer une description de vos templates et styles";
                    DownloadingTitle = "Téléchargement du fichier ";
                    PublishMyChanges = "Publier mes modifications";
                    EnterDescription = "Veuillez résumer vos changements.";
                    DescriptionCannotBeEmpty = "La description ne peut pas être vide.";
                    PublicationWasCanceled = "La publication de vos modifications a été annulée";
                    PublicationFailed = "La publication de vos modifications a échoué avec l'exception suivante : ";
                    PublicationFailedNoException = "La publication de vos templates et styles a échoué pour une raison indéterminée.\n\n" +
                                                   "Veuillez vérifier que vous avez les droits en écriture sur '{0}'.";
                    PublicationFailedPathTooLong = "La description de vos modifications est trop longue.\nVeuillez la raccourcir.";
                    ConfirmDeletionTitle = "Supprimer des templates et styles";
                    ConfirmDeletion = "Vous êtes sur le point de supprimer définitivement \"{0}\".";
                    Compressing = "Compression des fichiers";
                    Publishing = "Publication";
                    Installed = "Installé";
                    BitsServiceIsNotRunning = "Le service Windows 'BITS' doit être démarré pour pouvoir effectuer cette action.";

                    NewTemplatesAndStylesAvailableTitle = "Nouveaux templates et styles disponibles";
                    CloseAppsToFinalizeInstallation = "Veuillez fermer Excel, Word et PowerPoint pour finaliser l'installation.";
                    OverwriteLatestVersionTitle = "Écraser la dernière version";
                    ChangesBasedOnOutdatedVersion = "Vos modifications sont basées sur une ancienne version des templates et styles.\n" +
                        "Vous risquez de perdre des données.";
                    PublishAnyway = "Publier quand même";
                    UpdateChannelIsNone = "Le canal sélectionné est None. Veuillez en choisir un autre.";
                    Publish = "Publier";
                    TemplatesAndStylesFile = "Fichier de Templates & Styles";
                    UncompressingConfigurationFile = "Décompression du fichier de configuration";
                    PublishSuccessful = "Publication réussie";

                    ClosePowerpointTemplates = "Veuillez fermer tous les templates PowerPoint avant de publier.";

                    break;
                default:
                    // Throws before InstallWait is assigned, so a failed construction never
                    // reaches the nested constructor.
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }

            // Runs only after the switch has accepted the language, so the nested constructor's
            // own default throw cannot be hit from here; it can still be hit when
            // InstallWaitMessages is constructed directly.
            InstallWait = new InstallWaitMessages(language);
        }

        /// <summary>
        /// Nested public class for the install progress window, selected by the same exact "en" or
        /// "fr" match as its outer class.
        /// </summary>
        public class InstallWaitMessages
        {
            public readonly string Title;
            public readonly string BackUpExisting;
            public readonly string CopyNewFiles;
            public readonly string RestoreTitle;
            public readonly string RestoreCopyfiles;

            public InstallWaitMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        Title = "The latest corporate content is being installed";
                        BackUpExisting = "Backup existing content";
                        CopyNewFiles = "Copy new files";
                        // RestoreTitle and RestoreCopyfiles are the rollback counterparts of Title
                        // and CopyNewFiles for an install that failed or was canceled.
                        RestoreTitle = "Install failed or canceled, restoring initial content";
                        RestoreCopyfiles = "Restore old files";
                        break;
                    case "fr":
                        Title = "Installation de nouveaux contenus";
                        BackUpExisting = "Sauvegarde des contenus existants";
                        CopyNewFiles = "Copie des fichiers";
                        RestoreTitle = "Échec de l'installation, récupération des contenus initiaux";
                        RestoreCopyfiles = "Copie des anciens fichiers";
                        break;
                    default:
                        throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
                }
            }
        }
    }
}
