using System.Globalization;
using System.Linq;
using LorviLin.Common.Enums;
using LorviLin.Common.Extensions;

namespace LorviLin.Common.CharacterManipulation
{
    /// <summary>
    /// Reference to different characters, to increase code readability
    /// When handling string, if LorviLin uses a char as delimiter, it should use one of the char defined here.
    /// </summary>
    public class ConstCharacters
    {
        // Whitespace: area of the page that acts as a separator between one character and the next,
        // and between one line of text and the next above or below it.
        // The whitespace is the space which is kept blank, be it horizontal or vertical.
        // Non-whitespace character are the character that have a graphical representation and
        // that have a non-zero width/height

        // Unicode Character 'START OF TEXT' (U+0002)
        // No visual representation
        // whitespace character
        public const char StartOfText = '\x0002';

        // Unicode Character 'END OF TEXT' (U+0003)
        // No visual representation
        // whitespace character
        // This char is sent by excel text export functions
        public const char EndOfText = '\x0003';

        // Horizontal tab (Unicode Character 'CHARACTER TABULATION' (U+0009))
        // This is a whitespace character that defines a horizontal tab stop
        // whitespace character - 0x09
        public const char HorizontalTabulation = '\t'; // '\x0009'

        // Vertical tabulation 0x0B
        // Unicode Character 'LINE TABULATION' (U+000B)
        // This is a whitespace character that acts as a horizontal spacer
        // whitespace character
        public const char VerticalTabulation = '\x000B';

        // Unicode Character 'FORM FEED' (U+000C)
        // This is a whitespace character that acts as a vertical spacer, jumping a number of lines.
        // whitespace character - 0x0c
        public const char PageBreak = '\x000C';

        // Line breaks
        // https://en.wikipedia.org/wiki/Newline#Display
        // Used by LorviLin
        // - 0x0A line feed; new line (LF) (Unix) for \n
        public const char NewLine = '\x000A';

        // - 0x0D carriage return; new line (CR) (Mac(old));
        // - 0x0D carriage return + 0x0A line feed; new line (CR + LF) (Windows, Internet Protocols)
        // '\x0D' = Unicode Character 'CARRIAGE RETURN' (U+000D)
        public const char CarriageReturn = '\x000D';

        // '\x0A' = Unicode Character 'LINE FEED (LF)' (U+000A) = newline (NL) ('\n')
        // whitespace character - 0x0a
        public const char LineFeed = '\x000A';

        // Standard space - 0x0020
        // This is the standard space character
        public const char StandardSpace = '\x0020';

        /// <summary>
        /// Vertical tab counts as a line end here. LineFeed and NewLine share one value, so either
        /// name matches the same character.
        /// </summary>
        public static readonly char[] EndOfLineChars = { CarriageReturn, LineFeed, VerticalTabulation };

        /// <summary>
        /// Seven distinct control characters. Standard and non-breaking spaces are left out;
        /// WhitespaceChars adds them back.
        /// </summary>
        public static readonly char[] WhitespaceExceptSpaceAndNonBreakingSpace =
        {
            EndOfText, HorizontalTabulation, VerticalTabulation, PageBreak, CarriageReturn, StartOfText, LineFeed
        };

        // Unicode Character 'NO-BREAK SPACE'
        // white/space character
        public const char NonBreakingSpace = '\x00a0';

        // The WdFind find wildcard for a non breaking space
        // See https://docs.microsoft.com/en-us/office/vba/api/Word.Find.MatchWildcards
        // and https://support.microsoft.com/en-au/office/find-and-replace-text-and-formatting-in-a-document-a7d66316-be59-4dc4-8e87-0c465b387474
        public const string NonBreakingSpaceWildCard = "^s";

        /// <summary>
        /// Read from the runtime's culture data rather than written out, so it follows whatever the
        /// installed framework and OS report for fr-FR and may differ between machines.
        /// </summary>
        public static readonly string FrenchGroupSeparator = new CultureInfo("fr-FR").NumberFormat.NumberGroupSeparator;

        /// <summary>
        /// Only these two count as spaces; other Unicode space characters are not included.
        /// </summary>
        public static readonly char[] Spaces = { StandardSpace, NonBreakingSpace };

        /// <summary>
        /// Union removes duplicates, giving nine characters. Must stay below Spaces: static fields
        /// initialise in textual order, and a Union with a still-null array would throw on type
        /// load.
        /// </summary>
        public static readonly char[] WhitespaceChars =
            WhitespaceExceptSpaceAndNonBreakingSpace.Union(Spaces).ToArray();
        // Unicode Character 'QUESTION MARK'(U+003F)
        // punctuation character
        public const char QuestionMark = '\u003f';

        // Unicode Character 'EXCLAMATION MARK'(U+0021)
        // punctuation character
        public const char ExclamationMark = '\x0021';

        // Unicode Character 'COMMA'(U+002C)
        // punctuation character
        public const char Comma = '\x002c';

        // Unicode Character 'FULL STOP'(U+002E)
        // punctuation character
        public const char FullStop = '\u002e';

        // Unicode Character 'SEMICOLON' (U+003B)
        // punctuation character
        public const char SemiColon = '\u003b';

        // Unicode Character 'COLON' (U+003A)
        // punctuation character
        public const char Colon = '\u003a';

        // Unicode Character 'NON-BREAKING HYPHEN' (U+2011)
        // punctuation character
        public const char NonBreakingHyhphen = '\u2011';

        /// <summary>
        /// Five characters: CR, LF, vertical tab, space and NBSP. Relies on EndOfLineChars and
        /// Spaces being declared above it.
        /// </summary>
        public static readonly char[] SpacesOrEndOfLineChars = EndOfLineChars.Union(Spaces).ToArray();


        // Unicode Character 'LEFT-POINTING DOUBLE ANGLE QUOTATION MARK' (U+00AB)
        // Double quotes, open
        public const char OpeningQuotationMarkFr = '\x00AB';

        // Unicode Character 'RIGHT-POINTING DOUBLE ANGLE QUOTATION MARK' (U+00BB)
        // Double quotes, close
        public const char ClosingQuotationMarkFr = '\x00bb';

        // Unicode Character 'LEFT DOUBLE QUOTATION MARK' (U+201C)
        public const char OpeningCurlyDoubleQuote = '\u201c';

        // Unicode Character 'RIGHT DOUBLE QUOTATION MARK' (U+201D)
        public const char ClosingCurlyDoubleQuote = '\u201d';

        // Unicode Character 'LEFT SINGLE QUOTATION MARK' (U+2018)
        public const char OpeningCurlyQuote = '\u2018';

        // Unicode Character 'RIGHT SINGLE QUOTATION MARK' (U+2019)
        public const char ClosingCurlyQuote = '\u2019';

        // Unicode Character 'LEFT PARENTHESIS' (U+0028)
        public const char LeftParenthesis = '\x0028';

        // Unicode Character 'RIGHT PARENTHESIS' (U+0029)
        public const char RightParenthesis = '\x0029';

        // Unicode Character 'LEFT SQUARE BRACKET' (U+005B)
        public const char LeftSquareBracket = '\x005b';

        // Unicode Character 'RIGHT SQUARE BRACKET' (U+005D)
        public const char RightSquareBracket = '\x005d';


        // Pipe / bar / vertical bar / vertical line
        // Unicode Character 'VERTICAL LINE' (U+007C)
        public const char Pipe = '\x7c';

        // Separators
        // Unicode Character 'SOLIDUS' (U+002F)
        public const char Slash = '/';

        /// <summary>
        /// char.IsLetterOrDigit is Unicode-aware, so accented and non-Latin letters pass; tabs and
        /// punctuation fail.
        /// </summary>
        public static bool IsAlphanumericalOrSpaceOrEndOfLine(char character)
        {
            return char.IsLetterOrDigit(character) || SpacesOrEndOfLineChars.Contains(character);
        }

        /// <summary>
        /// Double quotes only, curly and guillemet; the straight ASCII quote is not recognised.
        /// </summary>
        public static bool IsAnOpeningQuotationMark(char character)
        {
            return character == ConstCharacters.OpeningCurlyDoubleQuote
                || character == ConstCharacters.OpeningQuotationMarkFr;
        }

        public static bool IsAClosingQuotationMark(char character)
        {
            return character == ConstCharacters.ClosingCurlyDoubleQuote
                || character == ConstCharacters.ClosingQuotationMarkFr;
        }

        public static bool IsAQuotationMark(char character)
        {
            return IsAClosingQuotationMark(character) || IsAnOpeningQuotationMark(character);
        }

        /// <summary>
        /// Adds the left single curly quote to the double-quote forms; the straight ASCII single
        /// quote is still not recognised.
        /// </summary>
        public static bool IsAnExtendedOpeningQuotationMark(char character)
        {
            return IsAnOpeningQuotationMark(character) || character == ConstCharacters.OpeningCurlyQuote;
        }

        /// <summary>
        /// U+2019 is also the typographic apostrophe, so an apostrophe inside a word yields true
        /// here.
        /// </summary>
        public static bool IsAnExtendedClosingQuotationMark(char character)
        {
            return IsAClosingQuotationMark(character) || character == ConstCharacters.ClosingCurlyQuote;
        }
    }
}
