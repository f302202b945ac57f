/*
 * Fills the static FinalizeWindow texts on Messages, including the nested AddPdf group, with
 * English or French wording for the finalize dialog. This covers the file name, format and folder
 * labels, a title and description for each finalize action, and the validation and confirmation
 * messages. SetTranslations switches on the language code: "en" and "fr" each assign the same
 * twenty-eight members, and any other code, null included, matches no case and leaves the previous
 * values in place. The method keeps no other state, so calling it twice with the same code gives
 * the same result.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class FinalizeMessages
    {
        public static void SetTranslations(string language)
        {
            // Codes are compared exactly, so "fr-FR" or "FR" fall through with no assignment; the
            // caller must pass the bare lowercase code.
            switch (language)
            {
                case "en":
                    {
                        Messages.FinalizeWindow.WindowTitle = "Finalize presentation";
                        Messages.FinalizeWindow.FileName = "File name";
                        Messages.FinalizeWindow.Format = "Format";
                        Messages.FinalizeWindow.Folder = "Folder";
                        // Unlike the surrounding labels this is a single word rather than a
                        // phrase, and its French counterpart joins its two words with an
                        // underscore instead of a space.
                        Messages.FinalizeWindow.FinalizeSuffix = "finalized";
                        Messages.FinalizeWindow.RefreshTitle = "Refresh";
                        // Each action is described by a Title and Description pair. When an action
                        // is added, both members need text in every language case, or one of them
                        // would keep the previous language's wording.
                        Messages.FinalizeWindow.RefreshDescription = "Update section dividers, reminders, table of contents and cross-references.";
                        Messages.FinalizeWindow.RemoveCrossRefTitle = "Remove cross-reference links";
                        Messages.FinalizeWindow.RemoveCrossRefDescription = "After this action, cross-references can no longer be updated.";
                        Messages.FinalizeWindow.RemoveDividerTitle = "Remove redundant dividers";
                        Messages.FinalizeWindow.RemoveDividerDescription =
                            "When a subsection divider follows a section divider, only keep the subsection divider (table of contents can no longer be updated).";
                        Messages.FinalizeWindow.BreakExcelLinkTitle = "Break Excel links";
                        Messages.FinalizeWindow.BreakExcelLinkDescription =
                            "Remove Excel links for text, table and chart exports. After this action, links can no longer be updated.";
                        Messages.FinalizeWindow.BreakPowerBiLinkTitle = "Break Power BI links";
                        Messages.FinalizeWindow.BreakPowerBiLinkDescription = "Remove Power BI links. After this action, links can no longer be updated.";
                        Messages.FinalizeWindow.RemoveNotesAndCommentsTitle = "Remove notes and comments";
                        Messages.FinalizeWindow.RemoveNotesAndCommentsDescription = "Notes and comments will be deleted.";
                        // The {0} is a composite-format placeholder. If the text is passed to
                        // string.Format, the caller must supply at least one argument, because an
                        // index beyond the supplied arguments throws FormatException. A
                        // translation must keep the placeholder, or the value it stands for
                        // disappears from the message.
                        Messages.FinalizeWindow.ReplacementConfirmation = "{0} already exists. Do you want to replace it?";
                        Messages.FinalizeWindow.FullPathTooLong = "File name is too long.";
                        Messages.FinalizeWindow.FilePathInvalid = "Path does not exist.";
                        Messages.FinalizeWindow.CannotFinalizePresentationsThatAreMarkedFinal =
                            "This action is not permitted on presentations that are marked as final.";
                        Messages.FinalizeWindow.PresentationIsEmpty = "This action is not permitted, your presentation does not contain any slides.";
                        // Also carries {0}, at the start in both languages, so the same
                        // one-argument format call works whichever language was loaded.
                        Messages.FinalizeWindow.DocumentIsOpened = "{0} is opened and cannot be replaced. Please close it and retry.";
                        // The AddPdf members sit in a nested group under FinalizeWindow and are
                        // set alongside the rest, so the PDF part of the dialog switches language
                        // with the whole window.
                        Messages.FinalizeWindow.AddPdf.Title = "Add PDF";
                        Messages.FinalizeWindow.AddPdf.Description = "You can add one or more PDF documents. These are added at the end of your presentation.";
                        Messages.FinalizeWindow.AddPdf.SelectDocument = "Select one or several documents";
                        Messages.FinalizeWindow.AddPdf.InsertedDocuments = "Inserted documents";
                        Messages.FinalizeWindow.AddPdf.ConfigurationFile = "Configuration";
                    }
                    break;
                case "fr":
                    {
                        Messages.FinalizeWindow.WindowTitle = "Finaliser la présentation";
                        Messages.FinalizeWindow.FileName = "Nom du fichier";
                        Messages.FinalizeWindow.Format = "Format";
                        Messages.FinalizeWindow.Folder = "Dossier";
                        // The French branch mirrors the English one member for member and in the
                        // same order. Comparing the two blocks line by line is the quickest check
                        // that a new member was added to both.
                        Messages.FinalizeWindow.FinalizeSuffix = "version_finale";
                        Messages.FinalizeWindow.RefreshTitle = "Rafraîchir";
                        Messages.FinalizeWindow.RefreshDescription = "Mettre à jour les séparateurs de section, les rappels, la table des matières et les renvois.";
                        Messages.FinalizeWindow.RemoveCrossRefTitle = "Supprimer les renvois";
                        Messages.FinalizeWindow.RemoveCrossRefDescription = "Après cette action, aucun renvoi ne pourra être mis à jour.";
                        Messages.FinalizeWindow.RemoveDividerTitle = "Supprimer les séparateurs de section redondants";
                        Messages.FinalizeWindow.RemoveDividerDescription =
                            "Les séparateurs de section précédant un séparateur de sous-section seront supprimés (la table des matières ne pourra plus être mise à jour)";
                        Messages.FinalizeWindow.BreakExcelLinkTitle = "Briser les liens Excel";
                        Messages.FinalizeWindow.BreakExcelLinkDescription =
                            "Les liens vers les textes, tableaux et graphiques Excel seront brisés. Après cette action, les liens ne pourront plus être mis à jour.";
                        Messages.FinalizeWindow.BreakPowerBiLinkTitle = "Supprimer les liens Power BI";
                        Messages.FinalizeWindow.BreakPowerBiLinkDescription = "Les liens Power BI seront supprimés. Après cette action, les liens ne pourront plus être mis à jour.";
                        Messages.FinalizeWindow.RemoveNotesAndCommentsTitle = "Supprimer les notes et les commentaires";
                        Messages.FinalizeWindow.RemoveNotesAndCommentsDescription = "Les notes et les commentaires seront supprimés.";
                        // Keeps the single {0} placeholder of the English text, so one format
                        // argument fills either language's confirmation.
                        Messages.FinalizeWindow.ReplacementConfirmation = "{0} existe déjà. Voulez-vous le remplacer?";
                        Messages.FinalizeWindow.FullPathTooLong = "Le nom du fichier est trop long.";
                        Messages.FinalizeWindow.FilePathInvalid = "Le chemin d'accès n'existe pas.";
                        Messages.FinalizeWindow.CannotFinalizePresentationsThatAreMarkedFinal =
                            "Cette action n'est pas autorisée sur les présentations marquées comme finales.";
                        Messages.FinalizeWindow.PresentationIsEmpty = "Cette action n'est pas autorisée, votre présentation ne contient pas de diapositives.";
                        Messages.FinalizeWindow.DocumentIsOpened = "{0} est ouvert et ne peut pas être remplacé. Veuillez le fermer et recommencer.";
                        Messages.FinalizeWindow.AddPdf.Title = "Ajouter des fichiers PDF";
                        Messages.FinalizeWindow.AddPdf.Description = "Vous pouvez ajouter des documents PDF. Ces derniers s'ajouteront à la fin de votre présentation.";
                        Messages.FinalizeWindow.AddPdf.SelectDocument = "Sélectionner un ou plusieurs documents";
                        Messages.FinalizeWindow.AddPdf.InsertedDocuments = "Documents insérés";
                        Messages.FinalizeWindow.AddPdf.ConfigurationFile = "Configuration";
                    }

                    break;
            }
        }
    }
}
