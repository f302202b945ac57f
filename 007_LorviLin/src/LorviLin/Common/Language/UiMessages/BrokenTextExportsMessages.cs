/*
 * Sets the broken text exports window strings on Messages for English or French. Two separate
 * single-case switches handle the two languages, and neither has a default. Any other code, null
 * included, returns without changing anything and leaves the text set by an earlier call in place.
 */
namespace LorviLin.Common.Language.UiMessages
{
    public static class BrokenTextExportsMessages
    {
        public static void SetTranslations(string language)
        {
            switch (language)
            {
                case ("en"):
                    Messages.BrokenTextExportsWindow.Title = @"Broken Text Exports";
                    // In this verbatim literal the line breaks belong to the string, so the
                    // tooltip shows one line per source line. The continuation lines start at
                    // column zero, so no indentation enters the text. The newline characters
                    // follow the source file's own line endings.
                    Messages.BrokenTextExportsWindow.TooltipBreakingCases = @"This can happen
(A) If the link's text is typed over
(B) If the white spaces adjoining either side of the link's text are edited
(C) If the link's text is deleted
(D) If the link's text is duplicated
To avoid this, ask your collaborators to unhide text exports (or be willing to
review an unhidden version) to minimise the chance of typing on/
immediately next to a text link.";
                    Messages.BrokenTextExportsWindow.BrokenTextLinksInfo = @"Some of your text exports have been broken. Please review the list and recreate them if needed.";
                    Messages.BrokenTextExportsWindow.InitialText = @"Initial text:";
                    break;
            }
            switch (language)
            {
                // Because this case sits in its own switch, "fr" passes through the first switch
                // untouched and is handled here. It must set the same four keys as the English
                // case, or a language change would leave an English string behind.
                case ("fr"):
                    Messages.BrokenTextExportsWindow.Title = @"Exports Texte Cassés";
                    Messages.BrokenTextExportsWindow.TooltipBreakingCases = @"Ceci peut arriver
(A) Si l'on écrit par dessus le texte du lien
(B) Si les espaces d'un des deux côtés du texte du lien sont édités
(C) Si le texte du lien est supprimé
(D) Si le texte du lien est dupliqué
Afin d'éviter cela, demandez à vos collaborateurs de décacher les exports texte (ou de bien vouloir
relire une version non-cachée) afin de minimiser les chances d'écrire par dessus/
immédiatement à proximité d'un lien texte.";
                    Messages.BrokenTextExportsWindow.BrokenTextLinksInfo = @"Certains de vos liens texte ont été cassés. Veuillez faire une revue de la liste et les recréer si besoin.";
                    Messages.BrokenTextExportsWindow.InitialText = @"Texte initial:";
                    break;
            }
        }
    }
}
