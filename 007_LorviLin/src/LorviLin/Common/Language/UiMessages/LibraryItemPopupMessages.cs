/*
 * Holds English or French labels and format strings for a library item's popup and tooltips, set
 * once by a switch on the language code; any other code, null included, throws ArgumentException.
 * Six of the eight properties are get-only and fixed after construction, while the two tooltip
 * title properties with setters can still be overwritten by callers.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    public class LibraryItemPopupMessages
    {
        /// <summary>
        /// Takes three arguments in order: the first goes after "on", the second after "at" and the
        /// third after "by"; the French text keeps the same order.
        /// </summary>
        public string LastEditionDetails { get; }
        /// <summary>
        /// Has a public setter, so unlike the get-only properties its value can be replaced after
        /// construction.
        /// </summary>
        public string TooltipLastEditorTitle { get; set; }
        public string TooltipTagsTitle { get; }
        /// <summary>
        /// Also has a public setter, so it too can be changed after the constructor has run.
        /// </summary>
        public string TooltipLastEditedTitle { get; set; }
        public string TooltipMessageTitle { get; }
        public string InsertSlide { get; }
        /// <summary>
        /// Has one format item for a number, e.g. string.Format(InsertSlidesFormat, 4) gives
        /// "Insert Slides (4)", while InsertSlide holds the singular wording with no number.
        /// </summary>
        public string InsertSlidesFormat { get;}
        public string InsertDeck { get; }

        public LibraryItemPopupMessages(string language)
        {
            switch (language)
            {
                case "en":
                    LastEditionDetails = "Last edited on {0} at {1} by {2}";
                    TooltipLastEditedTitle = "Last edited:";
                    TooltipMessageTitle = "Message:";
                    TooltipLastEditorTitle = "By:";
                    TooltipTagsTitle = "Tags:";
                    InsertDeck = "Insert Deck";
                    InsertSlide = "Insert Slide";
                    InsertSlidesFormat = "Insert Slides ({0})";
                    break;
                case "fr":
                    LastEditionDetails = "Dernière modification le {0} à {1} par {2}";
                    TooltipLastEditedTitle = "Dernière modification :";
                    TooltipMessageTitle = "Message :";
                    TooltipLastEditorTitle = "Par :";
                    TooltipTagsTitle = "Tags :";
                    InsertDeck = "Insérer la présentation";
                    InsertSlide = "Insérer la diapositive";
                    InsertSlidesFormat = "Insérer les diapositives ({0})";
                    break;
                default:
                    // Any code other than "en" or "fr" ends here, with null shown as "null".
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), nameof(language));
            }
        }
    }
}
