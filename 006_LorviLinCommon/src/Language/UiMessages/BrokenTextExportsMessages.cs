/*
 * Fills the shared Messages.BrokenTextExportsWindow object with the window title, a tooltip, an
 * information line and a label. The writes go to shared state rather than to a new object, so each
 * call overwrites what the previous call set. A language other than "en" or "fr", null included,
 * matches no case and leaves the earlier values in place without an error.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public static class BrokenTextExportsMessages
    {
        /// <summary>
        /// There is no default branch, so an unsupported code is ignored silently instead of
        /// throwing.
        /// </summary>
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case "en":
                    Messages.BrokenTextExportsWindow.Title = "Broken Text Exports";
                    // The tooltip is joined from separate lines with \r\n breaks: a lead-in, the
                    // four cases (A) to (D) that break a text export, and advice on avoiding them.
                    Messages.BrokenTextExportsWindow.TooltipBreakingCases =
                        "This can happen\r\n" +
                        "(A) If the link's text is typed over\r\n" +
                        "(B) If the white spaces adjoining either side of the link's text are edited\r\n" +
                        "(C) If the link's text is deleted\r\n" +
                        "(D) If the link's text is duplicated\r\n" +
                        "To avoid this, ask your collaborators to unhide text exports (or be willing to\r\n" +
                        "review an unhidden version) to minimise the chance of typing on/\r\n" +
                        "immediately next to a text link.";
                    // The information line tells the user to review the list and recreate the
                    // broken exports.
                    Messages.BrokenTextExportsWindow.BrokenTextLinksInfo =
                        "Some of your text exports have been broken. Please review the list and recreate them if needed.";
                    // This label introduces the text an export held before it was broken.
                    Messages.BrokenTextExportsWindow.InitialText = "Initial text:";
                    break;
                case "fr":
                    Messages.BrokenTextExportsWindow.Title = "Exports Texte Cassés";
                    // The French tooltip keeps the same \r\n line layout and case lettering as the
                    // English one.
                    Messages.BrokenTextExportsWindow.TooltipBreakingCases =
                        "Ceci peut arriver\r\n" +
                        "(A) Si l'on écrit par dessus le texte du lien\r\n" +
                        "(B) Si les espaces d'un des deux côtés du texte du lien sont édités\r\n" +
                        "(C) Si le texte du lien est supprimé\r\n" +
                        "(D) Si le texte du lien est dupliqué\r\n" +
                        "Afin d'éviter cela, demandez à vos collaborateurs de décacher les exports texte (ou de bien vouloir\r\n" +
                        "relire une version non-cachée) afin de minimiser les chances d'écrire par dessus/\r\n" +
                        "immédiatement à proximité d'un lien texte.";
                    Messages.BrokenTextExportsWindow.BrokenTextLinksInfo =
                        "Certains de vos liens texte ont été cassés. Veuillez faire une revue de la liste et les recréer si besoin.";
                    Messages.BrokenTextExportsWindow.InitialText = "Texte initial:";
                    break;
            }
        }
    }
}
