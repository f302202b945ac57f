/*
 * Holds English or French texts for trial and license expiry notices, invalid keys, activation
 * failures and registry write errors, chosen by a switch on the language code. All thirteen
 * properties are get-only, so they are set only in the constructor, and an unknown code, null
 * included, throws ArgumentException.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class LicensingMessages
    {
        public string TrialExpiresToday { get; }
        /// <summary>
        /// Despite the Xx in its name, this uses a {0} format item: string.Format(TrialExpiresInXx,
        /// "3 days") gives "Your trial ends in: 3 days"; LicenseExpiresInXx works the same way.
        /// </summary>
        public string TrialExpiresInXx
        {
            get;
        }
        /// <summary>
        /// Shown as a second line with the trial notice; the license counterpart points to an
        /// administrator instead.
        /// </summary>
        public string TrialRenewalSubtitle
        {
            get;
        }
        public string LicenseExpiresToday
        {
            get;
        }
        public string LicenseExpiresInXx
        {
            get;
        }
        public string LicenseRenewalSubtitle
        {
            get;
        }
        public string LicenseExpired
        {
            get;
        }
        /// <summary>
        /// The single format item sits inside parentheses, so the argument appears as "Invalid
        /// License (value)."; InvalidLicense below is the variant with no argument.
        /// </summary>
        public string WrongKey
        {
            get;
        }

        public string TitleDeactivated
        {
            get;
        }
        public string ContactLorviLinServerFailed
        {
            get;
        }
        public string PleaseClickHereToUseManualActivation
        {
            get;
        }
        /// <summary>
        /// The text names the HKEY_LOCAL_MACHINE hive and suggests running the program as an
        /// administrator.
        /// </summary>
        public string CannotWriteToLocalMachineRegistry
        {
            get;
        }
        public string InvalidLicense { get; }

        public LicensingMessages(string language)
        {

            switch (language)
            {
                case "en":
                    TrialExpiresToday = "Your trial ends today";
                    TrialExpiresInXx = "Your trial ends in: {0}";
                    TrialRenewalSubtitle = "Please contact sales@vendor.example to extend your license";
                    LicenseExpiresToday = "Your license expires today";
                    LicenseExpiresInXx = "Your license expires in: {0}";
                    LicenseRenewalSubtitle = "Your license has not been renewed yet. Please contact your license administrator.";
                    LicenseExpired = "Your license has expired.";
                    WrongKey = "Invalid License ({0}).";
                    TitleDeactivated = "LorviLin has been deactivated";
                    ContactLorviLinServerFailed = "Failed to contact LorviLin Server.";
                    PleaseClickHereToUseManualActivation = "Please click here to use manual activation.";
                    CannotWriteToLocalMachineRegistry = "Unable to write in registry HKEY_LOCAL_MACHINE. Try running this program as an administrator.";
                    InvalidLicense = "Invalid license.";
                    break;
                case "fr":
                    TrialExpiresToday = "Votre test se termine aujourd'hui";
                    TrialExpiresInXx = "Votre test se termine dans : {0}";
                    TrialRenewalSubtitle = "Veuillez contacter sales@vendor.example pour prolonger votre licence";
                    LicenseExpiresToday = "Votre licence expire aujourd'hui";
                    LicenseExpiresInXx = "Votre licence expire dans : {0}";
                    LicenseRenewalSubtitle = "Votre licence n'a pas encore été renouvelée. Veuillez contacter votre administrateur de licence.";
                    LicenseExpired = "Votre licence a expiré.";
                    WrongKey = "Clef Produit Incorrecte ({0}).";
                    TitleDeactivated = "Add-in désactivée";
                    ContactLorviLinServerFailed = "Impossible de joindre le serveur LorviLin.";
                    PleaseClickHereToUseManualActivation = "Veuillez cliquer ici pour utiliser l'activation manuelle.";
                    CannotWriteToLocalMachineRegistry = "Impossible d'écrire dans le registre HKEY_LOCAL_MACHINE. Essayez d'exécuter l'application en tant qu'administrateur.";
                    InvalidLicense = "Licence invalide.";
                    break;
                default:
                    // Unknown codes throw, with a null code shown as "null".
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));

            }
        }
    }
}
