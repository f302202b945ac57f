/*
 * Holds the user-facing text for the customization screens, covering branch switching, saving and
 * discarding changes, and setup generation, in one of two languages. The constructor picks the
 * language once and fills every get-only property, so an instance never changes afterwards and
 * callers read the strings directly. Several strings are composite-format templates with {0} or
 * {1} slots, which callers fill through string.Format-style calls. An unsupported language code is
 * rejected during construction, so no object with null strings is ever returned.
 */
using System;
using System.Linq;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Each property is a get-only auto-property, so it can be assigned only inside the
    /// constructor. A property that the chosen language branch leaves unassigned would read as null
    /// for that language.
    /// </summary>
    public class CustomizationMessages
    {
        /// <summary>
        /// Both languages embed a hard-coded \r\n\r\n here. The text therefore always shows as a
        /// first line, a blank line and a second paragraph, whatever Environment.NewLine is on the
        /// running platform.
        /// </summary>
        public string SwitchSuccessful { get; }
        public string WrongConfigurationPathTitle { get; }
        public string CommonBranchSuffix { get; }
        public string SwitchAccountTitle { get; }
        public string CreateBranchSuffix { get; }
        /// <summary>
        /// GitErrorTitle, GitNotInstalled and GenericErrorTitle end with a colon in both languages,
        /// so error detail placed after them reads as its continuation.
        /// </summary>
        public string GitErrorTitle { get; }
        public string GenericErrorTitle { get; }
        public string EmptyBranchName { get; }
        /// <summary>
        /// A composite-format template with one slot. Formatting it with the branch name "abc"
        /// yields "Branch name abc does not follow naming conventions" in English.
        /// </summary>
        public string BadBranchNameFormat { get; }
        public string GitNotInstalled { get; }
        public string NoAvailableCustomization { get; }
        public string NoAvailableCloudCustomization { get; }
        public string ChangesWillBeDeleted { get; }
        public string SelectCustomization { get; }
        public string SelectAccount { get; }
        public string ClientRequireLink { get; }
        public string PushBeforeSwitching { get; }
        public string SaveChangesTitle { get; }
        public string SaveChangesButtonLabel { get; }
        public string CommitMessageLabel { get; }
        public string ChangeOverviewLabel { get; }
        public string NoChangesToSave { get; }
        public string DiscardChanges { get; }
        public string DiscardChangesTitle { get; }
        public string DiscardChangesButtonLabel { get; }
        public string NoChangesToDiscard { get; }
        public string ConfirmDiscardChanges { get; }
        public string CopyBranchNameTooltip { get; }
        public string NotAGitRepository { get; }
        public string ReadBranchNameError { get; }
        /// <summary>
        /// Takes two format arguments in the same order in both languages: client ID in {0}, then
        /// account ID in {1}. Calling string.Format with only one argument throws FormatException.
        /// </summary>
        public string BranchConflictWarningMessage { get; }
        public string SwitchIsPossible { get; }
        public string SwitchSuccesfulButFailToUpdateClientCode { get; }
        public string SwitchSuccesfulButFailToUpdateAccountSettings { get; }
        /// <summary>
        /// RestartNeededShort and RestartNeeded are a short and a long form of the same restart
        /// prompt.
        /// </summary>
        public string RestartNeededShort { get; }
        public string RestartNeeded { get; }
        public string GenerateSetupLabel { get; }
        public string SelectVersionLabel { get; }
        public string CertificateTooltip { get; }
        public string UseNewCertificate { get; }
        public string GenerateSetupTitle { get; }
        public string GenerateSetupFailedTitle { get; }
        /// <summary>
        /// The English forms of CustomizationLabel and SelectVersionLabel end with ": ", including
        /// a trailing space. The French forms end with " :" and have no trailing space, so text
        /// appended directly after them runs on in French.
        /// </summary>
        public string CustomizationLabel { get; }
        public string GenerateSetupPending { get; }
        public string GenerateSetupErrorPendingChanges { get; }
        /// <summary>
        /// Its {0} slot receives the path the user is asked to switch to, as the English text
        /// shows.
        /// </summary>
        public string WrongConfigurationPathDescription { get; }
        public string ErrorLoadingVersions { get; }
        public string ErrorGettingSetupGenerationQueueSize { get; }
        public string ErrorSendingGenerationRequest { get; }
        public string ErrorNoActionSelected { get; }
        /// <summary>
        /// ChangeConfigLocationSuccess and ChangeConfigLocationFailure each take one argument, the
        /// location, in slot {0}, in both languages.
        /// </summary>
        public string ChangeConfigLocationSuccess { get; }
        public string ChangeConfigLocationFailure { get; }
        /// <summary>
        /// Two slots: {0} is the count being generated and {1} the count waiting. For example,
        /// formatting with 1 and 3 gives "You have 1 setup being generated and 3 setup(s) waiting."
        /// </summary>
        public string SetupQueueStatus { get; }
        public string KeepExistingConfigTooltip { get; }
        public string UpdateService { get; }
        public string MonitoringService { get; }
        public string KeepExistingConfig { get; }
        public string Advanced { get; }

        /// <summary>
        /// Chooses a branch by the language code and assigns the properties there. The default
        /// branch throws before returning, so a constructed instance always holds the text of one
        /// supported language.
        /// </summary>
        public CustomizationMessages(string language)
        {
            // A C# string switch compares with ordinal, case-sensitive equality, so "EN", "en-US"
            // or " en" do not match and fall to the default branch.
            switch (language)
            {
                // English branch. Every value here is a literal, so the order of the assignments
                // inside this branch does not affect the result.
                case "en":
                    SwitchSuccessful = "Successfully switched to selected customization\r\n\r\nThe changes will take effect when you next restart all Office applications.";
                    WrongConfigurationPathTitle = "Wrong configuration path";
                    CommonBranchSuffix = "(Common to all accounts)";
                    SwitchAccountTitle = "Switch/Create customization";
                    CreateBranchSuffix = "(Create)";
                    GitErrorTitle = "A git error occurred (use SourceTree to fix it):";
                    EmptyBranchName = "Branch name is null or whitespace";
                    BadBranchNameFormat = "Branch name {0} does not follow naming conventions";
                    GitNotInstalled = "Could not find git process in PATH:";
                    NoAvailableCustomization = "This account does not have any customization yet, please select an initial customization";
                    NoAvailableCloudCustomization = "This account does not have any customization yet.";
                    ChangesWillBeDeleted = "Listed changes will be deleted.";
                    SelectCustomization = "Select a customization";
                    SelectAccount = "Select an account";
                    ClientRequireLink = "If your account is not listed here, please make sure that the link to the server was created in Salesforce";
                    PushBeforeSwitching = "Save my customization changes before switching";
                    SaveChangesTitle = "Save my changes";
                    SaveChangesButtonLabel = "Save my changes";
                    CommitMessageLabel = "Please enter a description of your changes:";
                    ChangeOverviewLabel = "The following files have been changed:";
                    NoChangesToSave = "You don't have any changes to save.";
                    DiscardChanges = "Discard my changes";
                    ConfirmDiscardChanges = "This action cannot be undone. Discard your changes anyway?";
                    DiscardChangesTitle = "Discard my changes";
                    DiscardChangesButtonLabel = "Discard my changes";
                    NoChangesToDiscard = "You don't have any changes to discard.";
                    NotAGitRepository = "No git repository configured in customization location";
                    CopyBranchNameTooltip = "Copy the full branch name to the clipboard";
                    ReadBranchNameError = "Could not read customization branch name";
                    BranchConflictWarningMessage = "Warning: More than one branch have {0} as Client ID and {1} as Account ID!";
                    SwitchIsPossible = "No file has been changed, you can safely switch to another branch";
                    SwitchSuccesfulButFailToUpdateClientCode = "Customization successfully changed but failed to update client code in ApplicationSettings.bin";
                    SwitchSuccesfulButFailToUpdateAccountSettings = "Customization successfully changed but failed to update the Account settings";
                    RestartNeededShort = "Please restart";
                    RestartNeeded = "Please restart all Office applications";
                    GenerateSetupTitle = "Generate a setup";
                    GenerateSetupFailedTitle = "Failed to generate a setup";
                    GenerateSetupLabel = "Start";
                    CustomizationLabel = "Using current customization: ";
                    SelectVersionLabel = "LorviLin version: ";
                    CertificateTooltip = "Select only if you don't install the update service!";
                    UseNewCertificate = "Use new certificate";
                    GenerateSetupPending = "The publication has started. You will receive an email when it's finished.";
                    GenerateSetupErrorPendingChanges = "You have pending changes, please commit them before generating a setup";
                    // A single-slot template. Calling string.Format on it with no arguments throws
                    // FormatException, and showing it unformatted displays the literal {0}.
                    WrongConfigurationPathDescription = "Please change your configuration path to {0}";
                    GenericErrorTitle = "An error occured:";
                    ErrorLoadingVersions = "LorviLin versions couldn't be retrieved from server. Please check your network and retry.";
                    ErrorGettingSetupGenerationQueueSize = "Unable to retrieve your pending setup generations";
                    ErrorSendingGenerationRequest = "Amonbofis seems to be afk. Please check your network and retry.";
                    ErrorNoActionSelected = "Please select an action.";
                    ChangeConfigLocationSuccess = "The configuration will now be retrieved from {0}. The update will take effect when you next restart Office.";
                    ChangeConfigLocationFailure = "Couldn't set the configuration location to {0}. Please check that you have a Config folder at the location.";
                    SetupQueueStatus = "You have {0} setup being generated and {1} setup(s) waiting.";
                    KeepExistingConfigTooltip = "If a Config folder already exists, it won't be overridden by the new setup. As a result, you can send this setup to a client without pulling its latest configuration. Anything else will be updated.";
                    UpdateService = "Update service";
                    MonitoringService = "Monitoring service";
                    KeepExistingConfig = "Keep existing config";
                    Advanced = "Advanced";
                    break;
                // French branch, assigning the same properties with French text. A property added
                // to the class must also be set here, or it stays null only when the language is
                // "fr".
                case "fr":
                    SwitchSuccessful = "Changement de paramétrage réussi !\r\n\r\nLe changement prendra effet lorsque vous aurez redémarré Excel, Word et PowerPoint.";
                    WrongConfigurationPathTitle = "Dossier de configuration invalide";
                    CommonBranchSuffix = "(Commun à tous les comptes)";
                    SwitchAccountTitle = "Changer ou créer un paramétrage";
                    CreateBranchSuffix = "(Création)";
                    GitErrorTitle = "Une erreur Git est survenue (utiliser SourceTree pour la résoudre) :";
                    EmptyBranchName = "Le nom de la branche est vide";
                    BadBranchNameFormat = "Le nom de la branche {0} ne respecte pas les conventions de nommage";
                    GitNotInstalled = "Impossible de trouver le processus git dans le PATH :";
                    NoAvailableCustomization = "Ce compte ne dispose d'aucun paramétrage, veuillez en sélectionner une";
                    NoAvailableCloudCustomization = "Ce compte ne dispose d'aucun paramétrage.";
                    ChangesWillBeDeleted = "Les changements listés seront supprimés.";
                    SelectCustomization = "Sélectionnez un paramétrage";
                    SelectAccount = "Sélectionnez un compte";
                    ClientRequireLink = "Si votre compte n'est pas listé ici, veuillez vous assurer que le lien vers le serveur a été créé dans Salesforce";
                    PushBeforeSwitching = "Enregistrer mes modifications sur ce paramétrage avant de changer";
                    SaveChangesTitle = "Enregistrer mes modifications";
                    SaveChangesButtonLabel = "Enregistrer mes modifications";
                    CommitMessageLabel = "Entrez une description des modifications réalisées :";
                    ChangeOverviewLabel = "Les fichiers suivants ont été modifiés :";
                    NoChangesToSave = "Aucune modification n'a été effectuée depuis la dernière sauvegarde.";
                    DiscardChanges = "Supprimer mes modifications";
                    ConfirmDiscardChanges = "Cette action est définitive. Êtes-vous sûr de vouloir effacer vos modifications ?";
                    DiscardChangesTitle = "Supprimer mes modifications";
                    DiscardChangesButtonLabel = "Supprimer mes modifications";
                    // Copies the French NoChangesToSave value assigned a few lines above, so both
                    // messages are identical in French. This line must stay after that assignment;
                    // if moved earlier, it would copy null.
                    NoChangesToDiscard = NoChangesToSave;
                    CopyBranchNameTooltip = "Copier le nom complet de la branche dans le presse-papiers";
                    NotAGitRepository = "Aucun dépôt git configuré dans le dossier de paramétrage";
                    ReadBranchNameError = "Impossible d'obtenir le nom de la branche de paramétrage";
                    BranchConflictWarningMessage = "Attention : plus d'une branche ont {0} comme ID Client et {1} comme ID compte!";
                    SwitchIsPossible = "Vous n'avez aucun fichier modifié, vous pouvez changer de branche sans soucis";
                    SwitchSuccesfulButFailToUpdateClientCode = "Changement de paramétrage réussi mais impossible de mettre à jour le code client dans ApplicationSettings.bin";
                    SwitchSuccesfulButFailToUpdateAccountSettings = "Changement de paramétrage réussi mais impossible de mettre à jour les Account settings";
                    RestartNeededShort = "Veuillez redémarrer";
                    RestartNeeded = "Veuillez redémarrer Excel, Word et PowerPoint";
                    GenerateSetupTitle = "Générer un setup";
                    GenerateSetupFailedTitle = "Génération de setup impossible";
                    GenerateSetupLabel = "Lancer";
                    CustomizationLabel = "Avec le paramétrage actuel :";
                    SelectVersionLabel = "Version d'LorviLin :";
                    CertificateTooltip = "Cochez la case seulement si vous n'installez pas le service d'update !";
                    UseNewCertificate = "Utiliser le nouveau certificat";
                    GenerateSetupPending = "La publication a commencé. Un email vous sera envoyé lorsqu'elle sera terminée.";
                    GenerateSetupErrorPendingChanges = "Vous avez des changements en cours, veuillez les sauvegarder avant de générer le setup.";
                    WrongConfigurationPathDescription = "Veuillez choisir {0} en dossier de paramétrage.";
                    GenericErrorTitle = "Une erreur est survenue :";
                    ErrorLoadingVersions = "Les versions d'LorviLin n'ont pas pu être récupérées du serveur.";
                    ErrorGettingSetupGenerationQueueSize = "Impossible de récupérer vos générations de setup en cours.";
                    ErrorSendingGenerationRequest = "Pas de connexion : pas d'internet. Pas d'internet : pas de setup. Pas de setup : ...pas de setup.";
                    ErrorNoActionSelected = "Merci de sélectionner une action.";
                    ChangeConfigLocationSuccess = "Le paramétrage sera maintenant récupéré depuis {0}. Le changement prendra effet après le redémarrage de l'application.";
                    ChangeConfigLocationFailure = "Le chemin du paramétrage n'a pas pu être changé à {0}. Veuillez vérifier que vous avez bien un dossier Config à cet endroit.";
                    SetupQueueStatus = "Vous avez {0} setup en cours de génération et {1} setup(s) en attente.";
                    KeepExistingConfigTooltip = "Si un dossier Config existe déjà, il ne sera pas écrasé par le nouveau setup. Vous pouvez donc envoyer ce setup à un client sans avoir sa dernière configuration. Tout le reste sera mis à jour.";
                    UpdateService = "Service d'update";
                    MonitoringService = "Service de monitoring";
                    KeepExistingConfig = "Conserver la configuration existante";
                    Advanced = "Avancé";
                    break;
                // Any other value, including null, lands here. The message shows the value, or the
                // word null when it is null, and ParamName is set to language. For example, "de"
                // gives "Unknown value: de".
                default:
                    throw new ArgumentException($"Unknown value: {language ?? "null"}", nameof(language));
            }
        }
    }
}
