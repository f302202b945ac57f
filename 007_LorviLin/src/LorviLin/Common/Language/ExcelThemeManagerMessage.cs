/*
 * Fills the static Excel theme manager strings on Messages with English or French text, chosen by
 * a language code, and rejects any other code. Each call overwrites these shared values in place,
 * so it must run before any screen reads them and again whenever the language changes. Both
 * branches set the same nineteen entries, so switching language never leaves a value from the
 * previous language behind.
 */
using System;

namespace LorviLin.Common.Language
{
    public static class ExcelThemeManagerMessage
    {
        public static void SetTranslations(string language)
        {
            // The match is an exact, case-sensitive comparison. "en" is accepted, while "EN" or
            // "en-US" falls to the default and throws. A null code also reaches the default
            // because no case matches it.
            switch (language)
            {
                case ("en"):
                    // Every assignment here replaces the value left by an earlier call, so the
                    // last successful call decides the text for the whole program.
                    Messages.ExcelThemeManager.ThemeManagerTitle = "Manage Themes Library";
                    Messages.ExcelThemeManager.Name = "Name";
                    Messages.ExcelThemeManager.LastEditionDate = "Last edition date";
                    Messages.ExcelThemeManager.Edit = "Edit";
                    Messages.ExcelThemeManager.Delete = "Delete";
                    Messages.ExcelThemeManager.Duplicate = "Duplicate";
                    Messages.ExcelThemeManager.New = "New";
                    Messages.ExcelThemeManager.WarningWindowTitle = "Warning";
                    // Strings containing {0} are composite-format templates that expect one
                    // argument. When one is passed through string.Format with a single value such
                    // as "Blue", the result reads "...Excel Theme Blue?". Adding a {1} without a
                    // second argument would make string.Format throw.
                    Messages.ExcelThemeManager.WarningWindowMessage = "Do you want to save the modifications on the Excel Theme {0}?";
                    Messages.ExcelThemeManager.ConfirmThemeDeletionWindowTitle = "Delete Theme";
                    // The \n escape puts the question on its own line inside the dialog text.
                    Messages.ExcelThemeManager.ConfirmThemeDeletionDetails = "You are about to delete the theme {0}.\nAre you sure you wish to proceed?";
                    Messages.ExcelThemeManager.ErrorDeletingTheme = "Could not delete theme {0} because its configuration file is still open";
                    Messages.ExcelThemeManager.ErrorSavingNameAlreadyUsed = "Cannot save: Theme {0} already exists. Please choose an available name before saving your theme.";
                    Messages.ExcelThemeManager.RenameWindowTitle = "Rename theme";
                    Messages.ExcelThemeManager.DuplicateTheme = "Duplicate theme";
                    Messages.ExcelThemeManager.EnterNewName = "Please enter a new theme name.";
                    Messages.ExcelThemeManager.DefaultNewThemeName = "New Theme";
                    Messages.ExcelThemeManager.ErrorFileInUse = "{0} is being edited, please close theme edition before trying to rename it.";
                    Messages.ExcelThemeManager.ThemeNameAlreadyExists = "A theme with the same name already exists.";
                    break;
                // The French branch must set exactly the same keys as the English one. A key
                // missing here would keep its English value after a switch from en to fr.
                case ("fr"):
                    Messages.ExcelThemeManager.ThemeManagerTitle = "Gérer la bibliothèque des thèmes";
                    Messages.ExcelThemeManager.Name = "Nom";
                    Messages.ExcelThemeManager.LastEditionDate = "Édité le";
                    Messages.ExcelThemeManager.Edit = "Modifier";
                    Messages.ExcelThemeManager.Delete = "Supprimer";
                    Messages.ExcelThemeManager.Duplicate = "Dupliquer";
                    Messages.ExcelThemeManager.New = "Nouveau";
                    Messages.ExcelThemeManager.WarningWindowTitle = "Attention";
                    Messages.ExcelThemeManager.WarningWindowMessage = "Voulez vous sauvegarder les modifications apportées au thème Excel {0} ?";
                    Messages.ExcelThemeManager.ConfirmThemeDeletionWindowTitle = "Supprimer Thème";
                    Messages.ExcelThemeManager.ConfirmThemeDeletionDetails = "Vous êtes sur le point de supprimer le thème {0}.\nEtes-vous sûr de vouloir poursuivre ?";
                    Messages.ExcelThemeManager.ErrorDeletingTheme = "Impossible de supprimer le thème {0} car son fichier de configuration est toujours ouvert";
                    Messages.ExcelThemeManager.ErrorSavingNameAlreadyUsed = "Sauvegarde impossible: le thème {0} existe déjà. Veuillez choisir un nom disponible avant d'enregistrer votre thème.";
                    Messages.ExcelThemeManager.RenameWindowTitle = "Renommer le thème";
                    Messages.ExcelThemeManager.DuplicateTheme = "Dupliquer le thème";
                    Messages.ExcelThemeManager.EnterNewName = "Veuillez renseigner un nouveau nom pour le thème.";
                    Messages.ExcelThemeManager.DefaultNewThemeName = "Nouveau thème";
                    Messages.ExcelThemeManager.ErrorFileInUse = "{0} est en cours d'utilisation, veuillez quitter l'édition du thème avant de le renommer.";
                    Messages.ExcelThemeManager.ThemeNameAlreadyExists = "Un thème ayant le même nom existe déjà.";
                    break;

                // The throw happens before any assignment, so every previously set string stays as
                // it was. The message substitutes the word null so a missing code is still
                // readable, and the second argument names the offending parameter.
                default: throw new ArgumentException("Unknown value: " + (language ?? "null"), "language");
            }
        }
    }
}
