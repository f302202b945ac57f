/*
 * Holds the labels for the popup of a library item: its last-edit details, the tooltip headings,
 * and the insert button captions. The constructor accepts only "en" or "fr" and throws
 * ArgumentException for any other value, with the message built by interpolation. Most properties
 * are get-only. TooltipLastEditorTitle and TooltipLastEditedTitle also have public setters, so a
 * caller can replace them later.
 */
using System;

namespace LorviLin.Common.Language.UiMessages
{
    /// <summary>
    /// Class LibraryItemPopupMessages.
    /// </summary>
    public class LibraryItemPopupMessages
    {
        /// <summary>
        /// Takes three arguments in order: {0} the date, {1} the time and {2} the editor, as the
        /// text "on … at … by" shows.
        /// </summary>
        public string LastEditionDetails { get; }
        public string TooltipLastEditorTitle { get; set; }
        public string TooltipTagsTitle { get; }
        public string TooltipLastEditedTitle { get; set; }
        public string TooltipMessageTitle { get; }

        public string InsertSlide { get; }

        /// <summary>
        /// {0} takes the slide count. For example, 3 gives "Insert Slides (3)". InsertSlide covers
        /// a single slide.
        /// </summary>
        public string InsertSlidesFormat { get; }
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
                    // The French headings put a space before the colon.
                    TooltipLastEditedTitle = "Dernière modification :";
                    TooltipMessageTitle = "Message :";
                    TooltipLastEditorTitle = "Par :";
                    TooltipTagsTitle = "Tags :";
                    InsertDeck = "Insérer la présentation";
                    InsertSlide = "Insérer la diapositive";
                    InsertSlidesFormat = "Insérer les diapositives ({0})";
                    break;
                default:
                    // For null the message reads "Unknown value: null".
                    throw new ArgumentException($"Unknown value: {language ?? "null"}", nameof(language));
            }
        }

    }
}
