/*
 * Holds the bilingual text for the window that lists a document's Excel imports so they can be
 * updated together. This covers the selection counter, filter options, toolbar tooltips, per-item
 * detail labels and a prompt pointing to the Excel Link Manager. SetTranslations assigns
 * twenty-two Messages.UpdateAllWindow members for "en" or "fr". Several entries are fragments with
 * built-in spacing, meant to be joined with a value rather than shown alone.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class UpdateAllMessages
    {
        public static void SetTranslations(string language)
        {
            // The code must equal "en" or "fr" exactly. Otherwise no member is assigned and
            // earlier text stays.
            switch(language)
            {
                case "en":
                    Messages.UpdateAllWindow.WindowTitle = "Excel Imports";
                    // {0} is the number of selected items and {1} the total, so 4 of 10 gives
                    // "Selection: 4/10".
                    Messages.UpdateAllWindow.SelectedItems = "Selection: {0}/{1}";
                    Messages.UpdateAllWindow.IgnoreOutdatedWarnings = "Ignore outdated data warnings";
                    Messages.UpdateAllWindow.IncludeAllOpenFiles = "Include all open documents";
                    Messages.UpdateAllWindow.Update = "Update";
                    // BreakAllLinks, OpenSourceFile and DisplaySourceInformation each pack a short
                    // caption and a longer description into one string separated by \r\n. The
                    // first line names the action and the rest explains it.
                    Messages.UpdateAllWindow.BreakAllLinks = "Break All Links\r\nPermanently breaks the link between all imported data in the active documents and their Excel sources.";
                    Messages.UpdateAllWindow.HiddenLinksWarning = "Opening this window unhides all your text exports. You may want to hide them after you update.";
                    Messages.UpdateAllWindow.OpenSourceFile = "Open Source\r\nOpen last file used for Update.";
                    Messages.UpdateAllWindow.DisplaySourceInformation = "Display Source Information.\r\nFor each of the selected items, display the location of the source in Excel.";
                    // SectionTypePpt and SectionTypeWrd name the unit an item sits on: a slide in
                    // a presentation, a page in a Word document.
                    Messages.UpdateAllWindow.SectionTypePpt = "Slide";
                    Messages.UpdateAllWindow.SectionTypeWrd = "Page";
                    // SectionNumber carries its own surrounding spaces, so joining "Slide" + "
                    // number " + "3" gives "Slide number 3". The French " n°" gives "Diapositive
                    // n°3".
                    Messages.UpdateAllWindow.SectionNumber = " number ";
                    // The detail labels end in ": " or a trailing space so a value can be appended
                    // directly. For example, "Sheet name: " + "Data" reads "Sheet name: Data", and
                    // "Last updated on " needs only the date after it.
                    Messages.UpdateAllWindow.ObjectName = "Object name: ";
                    Messages.UpdateAllWindow.LastUpdatedOn = "Last updated on ";
                    Messages.UpdateAllWindow.LastUpdatedBy = "Last updated by ";
                    Messages.UpdateAllWindow.LastLocatedAt = "Last located at ";
                    Messages.UpdateAllWindow.SheetName = "Sheet name: ";
                    Messages.UpdateAllWindow.UpdateStatus = "Update status: ";
                    // The four Link Manager entries make up one call to action: a link text, a
                    // shorter pane label, a description and a tooltip. The pane label keeps the
                    // English name in French as well.
                    Messages.UpdateAllWindow.TryTheExcelLinkManager = "Try the Excel Link Manager";
                    Messages.UpdateAllWindow.TryTheExcelLinkManagerTogglePane = "Excel Link Manager";
                    Messages.UpdateAllWindow.TryTheExcelLinkManagerDescription = "Discover a more efficient and user-friendly version of Update All. You can return to Update All at any time.";
                    Messages.UpdateAllWindow.TryTheExcelLinkManagerToolTip = "The Excel Link Manager is a new version of Update All with a more user-friendly design and new features such as the ability to group links by slide and source, and much more.";
                    break;

                case "fr":
                    Messages.UpdateAllWindow.WindowTitle = "Imports Excel";
                    Messages.UpdateAllWindow.SelectedItems = "Sélection: {0}/{1}";
                    Messages.UpdateAllWindow.IgnoreOutdatedWarnings = "Ignorer les avertissements de péremption";
                    Messages.UpdateAllWindow.IncludeAllOpenFiles = "Inclure tous les documents ouverts";
                    Messages.UpdateAllWindow.Update = "Mettre à jour";
                    Messages.UpdateAllWindow.BreakAllLinks = "Briser tous les liens\r\nBrise définitivement les liens entre les imports Excel et leurs sources.";
                    Messages.UpdateAllWindow.HiddenLinksWarning = "L'ouverture de cette fenêtre décache les exports texte. Si besoin, veuillez les recacher une fois la mise à jour terminée.";
                    Messages.UpdateAllWindow.OpenSourceFile = "Ouvrir la source\r\nOuvrir les derniers fichiers utilisés pour la mise à jour.";
                    Messages.UpdateAllWindow.DisplaySourceInformation = "Afficher l'emplacement de la source.\r\nRécupérer et afficher, pour chacun des éléments sélectionnés, une source potentielle parmi les documents ouverts.";
                    Messages.UpdateAllWindow.SectionTypePpt = "Diapositive";
                    Messages.UpdateAllWindow.SectionTypeWrd = "Page";
                    Messages.UpdateAllWindow.SectionNumber = " n°";
                    Messages.UpdateAllWindow.ObjectName = "Nom de l'objet: ";
                    Messages.UpdateAllWindow.LastUpdatedOn = "Dernière mise à jour le ";
                    Messages.UpdateAllWindow.LastUpdatedBy = "Dernière mise à jour par ";
                    Messages.UpdateAllWindow.LastLocatedAt = "Dernière localisation à ";
                    Messages.UpdateAllWindow.SheetName = "Feuille: ";
                    Messages.UpdateAllWindow.UpdateStatus = "Statut de la mise à jour: ";
                    Messages.UpdateAllWindow.TryTheExcelLinkManager = "Essayer l'Excel Link Manager";
                    Messages.UpdateAllWindow.TryTheExcelLinkManagerTogglePane = "Excel Link Manager";
                    Messages.UpdateAllWindow.TryTheExcelLinkManagerDescription = "Découvrez une version plus efficace et conviviale que la mise à jour groupée. Vous pouvez revenir à la mise à jour groupée à tout moment.";
                    Messages.UpdateAllWindow.TryTheExcelLinkManagerToolTip = "L'Excel Link Manager est une nouvelle version de la mise à jour groupée, plus conviviale et dotée de nouvelles fonctionnalités telles que la possibilité de regrouper les liens par diapositive et par source, et bien d'autres encore.";
                    break;
            }
        }
    }
}
