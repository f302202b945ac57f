// Stands in for Word's ranges, selection and what lies in a document (Microsoft.Office.Interop.Word): Office is a host
// these machines lack. A range is a span [Start, End) of a story's text.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>A run of text: the document body, or the text of a cell, a text box or a field code.</summary>
    class Story
    {
        public Story(Document document, WdStoryType type) { Document = document; Type = type; }
        public Document Document { get; }
        public WdStoryType Type { get; }
        public string Text = "";
        /// <summary>The ranges on this story, which an edit moves as Word does.</summary>
        internal readonly List<WeakReference<Range>> Ranges = new List<WeakReference<Range>>();
    }

    public class Range : IEnumerable
    {
        internal readonly Story story;
        int start, end;
        Font font;
        ParagraphFormat paragraphFormat;

        internal Range(Story story, int start, int end)
        {
            this.story = story;
            this.start = Math.Max(0, Math.Min(start, story.Text.Length));
            this.end = Math.Max(this.start, Math.Min(end, story.Text.Length));
            story.Ranges.Add(new WeakReference<Range>(this));
        }

        /// <summary>Set when Find moved this range onto a hit: the next search starts after it.</summary>
        internal bool IsFindHit;

        internal void Shift(Story edited, int after, int delta)
        {
            if (edited != story) return;
            if (start >= after) start = Math.Max(0, start + delta);
            if (end >= after) end = Math.Max(start, end + delta);
        }

        public Document Document => story.Document;
        public Application Application => story.Document.Application;
        public object Parent => story.Document;
        public WdStoryType StoryType => story.Type;
        public int Start { get => start; set { start = Math.Max(0, Math.Min(value, story.Text.Length)); if (end < start) end = start; } }
        public int End { get => end; set { end = Math.Max(0, Math.Min(value, story.Text.Length)); if (start > end) start = end; } }
        public Font Font { get => font ?? (font = new Font()); set => font = value; }
        public ParagraphFormat ParagraphFormat { get => paragraphFormat ?? (paragraphFormat = new ParagraphFormat()); set => paragraphFormat = value; }
        public Find Find => new Find(this);
        public Range Duplicate => new Range(story, start, end);
        public Range NextStoryRange => null;
        public ContentControl ParentContentControl => null;
        public int HighlightColorIndex { get; set; }
        public object Style { get; set; } = "Normal";
        public PageSetup PageSetup => story.Document.PageSetup;
        public Revisions Revisions { get; } = new Revisions();
        public Borders Borders { get; } = new Borders();

        public string Text
        {
            get => story.Text.Substring(start, end - start);
            set
            {
                var text = value ?? "";
                story.Document.Edit(story, start, end, text, this);
                end = start + text.Length;
            }
        }

        public void SetRange(int Start, int End) { start = Math.Max(0, Math.Min(Start, story.Text.Length)); end = Math.Max(start, Math.Min(End, story.Text.Length)); }

        public void Collapse(object Direction = null)
        {
            if (Direction != null && Convert.ToInt32(Direction) == (int)WdCollapseDirection.wdCollapseEnd) start = end; else end = start;
        }

        public int MoveStart(object Unit = null, object Count = null) { var before = start; Start = start + (Count == null ? 1 : Convert.ToInt32(Count)); return start - before; }
        public int MoveEnd(object Unit = null, object Count = null) { var before = end; End = end + (Count == null ? 1 : Convert.ToInt32(Count)); return end - before; }
        public int Move(object Unit = null, object Count = null) { Collapse(Count != null && Convert.ToInt32(Count) > 0 ? WdCollapseDirection.wdCollapseEnd : WdCollapseDirection.wdCollapseStart); return MoveEnd(Unit, Count) + MoveStart(Unit, Count); }

        public void InsertAfter(string Text)
        {
            story.Document.Edit(story, end, end, Text, this);
            end += Text.Length;
        }

        public void InsertBefore(string Text)
        {
            story.Document.Edit(story, start, start, Text, this);
            end += Text.Length;
        }

        public Range Next(object Unit = null, object Count = null)
        {
            var from = end;
            return from >= story.Text.Length ? null : new Range(story, from, from + 1);
        }

        public int MoveEndUntil(object Cset, object Count = null)
        {
            var stops = Cset?.ToString() ?? "";
            var before = end;
            var count = Count == null ? (int)WdConstants.wdForward : Convert.ToInt32(Count);
            if (count < 0)
            {
                while (end > 0 && before - end < -count && stops.IndexOf(story.Text[end - 1]) < 0) end--;
                if (start > end) start = end;
            }
            else
            {
                while (end < story.Text.Length && end - before < count && stops.IndexOf(story.Text[end]) < 0) end++;
            }
            return end - before;
        }

        public void InsertParagraphAfter() => InsertAfter("\r");
        public void InsertParagraphBefore() => InsertBefore("\r");
        public void InsertParagraph() => Text = "\r";
        public object Delete(object Unit = null, object Count = null) { var length = end - start; Text = ""; return length; }
        public bool InRange(Range Range) => Range.story == story && start >= Range.start && end <= Range.end;
        public bool InStory(Range Range) => Range.story == story;
        public bool IsEqual(Range Range) => Range.story == story && Range.start == start && Range.end == end;

        public void Select()
        {
            var window = story.Document.Windows.LastActive;
            if (window == null) return;
            window.Selection = new Selection(window, Duplicate);
            Application.OnSelectionChange(window.Selection);
        }

        public object Information(WdInformation Type)
        {
            if (Type == WdInformation.wdWithInTable) return story.Document.tables.Any(table => table.Contains(this));
            throw StandIn.Cannot("lay out pages and lines");
        }

        IEnumerable<(int Start, int End)> Pieces(Func<char, bool> splitAfter)
        {
            var from = start;
            for (var i = start; i < end; i++)
                if (splitAfter(story.Text[i])) { yield return (from, i + 1); from = i + 1; }
            if (from < end) yield return (from, end);
        }

        public Paragraphs Paragraphs => new Paragraphs(ExtendToParagraphs().Select(p => new Paragraph(new Range(story, p.Start, p.End))));
        public Words Words => new Words(Pieces(c => c == ' ' || c == '\r').Select(p => new Range(story, p.Start, p.End)));
        public Characters Characters => new Characters(Enumerable.Range(start, end - start).Select(i => new Range(story, i, i + 1)));
        public Sentences Sentences => new Sentences(Pieces(c => c == '.' || c == '\r').Select(p => new Range(story, p.Start, p.End)));

        IEnumerable<(int Start, int End)> ExtendToParagraphs()
        {
            var text = story.Text;
            var from = start == 0 ? 0 : text.LastIndexOf('\r', Math.Max(0, start - 1)) + 1;
            if (start > 0 && text[start - 1] == '\r') from = start;
            for (var i = from; i < text.Length; i++)
            {
                if (text[i] != '\r') continue;
                yield return (from, i + 1);
                from = i + 1;
                if (from >= Math.Max(end, start + 1)) yield break;
            }
            if (from < text.Length) yield return (from, text.Length);
        }

        public Fields Fields => new Fields(story.Document.fields.Where(each => each.Result.story == story && each.Result.Start >= start && each.Result.End <= end));
        public Bookmarks Bookmarks => new Bookmarks(story.Document, story.Document.Bookmarks.Where(bookmark => bookmark.Range.InRange(this)));
        public Tables Tables => new Tables(story.Document, story.Document.tables.Where(table => table.Anchor.story == story && table.Anchor.start >= start && table.Anchor.start <= end));
        public InlineShapes InlineShapes => new InlineShapes(story.Document, story.Document.inlineShapes.Where(shape => shape.Anchor.story == story && shape.Anchor.start >= start && shape.Anchor.start <= end), this);
        public ShapeRange ShapeRange => new ShapeRange(story.Document.Shapes.Where(shape => shape.Anchor.InRange(this)));
        public Cells Cells => new Cells(story.Document.tables.SelectMany(table => table.AllCells.Where(cell => cell.Range.story == story)));

        public void Copy() => throw StandIn.Cannot("copy to the clipboard");
        public void Cut() => throw StandIn.Cannot("cut to the clipboard");
        public void Paste() => throw StandIn.Cannot("paste from the clipboard");
        public void PasteSpecial(object IconIndex = null, object Link = null, object Placement = null, object DisplayAsIcon = null, object DataType = null, object IconFileName = null, object IconLabel = null) =>
            throw StandIn.Cannot("paste from the clipboard");
        public void CopyAsPicture() => throw StandIn.Cannot("render a range as a picture");
        public IEnumerator GetEnumerator() => Characters.GetEnumerator();
    }

    public class ContentControl { public Range Range { get; internal set; } public string Title { get; set; } public string Tag { get; set; } }

    public class Border
    {
        public WdColor Color { get; set; } = WdColor.wdColorAutomatic;
        public int LineStyle { get; set; }
        public int LineWidth { get; set; } = 4;
        public bool Visible { get; set; }
    }

    public class Borders : IEnumerable
    {
        readonly Dictionary<WdBorderType, Border> borders = new Dictionary<WdBorderType, Border>();
        [IndexerName("Item")]
        public Border this[WdBorderType Index] => borders.TryGetValue(Index, out var border) ? border : borders[Index] = new Border();
        public int Count => 4;
        public bool Enable { get; set; }
        public int OutsideLineStyle { get; set; }
        public IEnumerator GetEnumerator() => new[] { WdBorderType.wdBorderTop, WdBorderType.wdBorderLeft, WdBorderType.wdBorderBottom, WdBorderType.wdBorderRight }.Select(type => this[type]).GetEnumerator();
    }

    public class Font
    {
        public string Name { get; set; } = "Calibri";
        public float Size { get; set; } = 11;
        public int Bold { get; set; }
        public int Italic { get; set; }
        public int Underline { get; set; }
        public WdColor Color { get; set; } = WdColor.wdColorAutomatic;
        public WdColor UnderlineColor { get; set; } = WdColor.wdColorAutomatic;
        public Borders Borders { get; } = new Borders();
        public int ColorIndex { get; set; }
        public int Hidden { get; set; }
        public int StrikeThrough { get; set; }
        public int Superscript { get; set; }
        public int Subscript { get; set; }
        public int AllCaps { get; set; }
        public int SmallCaps { get; set; }
        public int Shading { get; set; }
        public Font Duplicate => (Font)MemberwiseClone();
    }

    public class ParagraphFormat
    {
        public WdParagraphAlignment Alignment { get; set; } = WdParagraphAlignment.wdAlignParagraphLeft;
        public float LeftIndent { get; set; }
        public float RightIndent { get; set; }
        public float FirstLineIndent { get; set; }
        public float SpaceBefore { get; set; }
        public float SpaceAfter { get; set; }
        public float LineSpacing { get; set; } = 12;
        public int KeepWithNext { get; set; }
        public object Style { get; set; } = "Normal";
    }

    public class Paragraph
    {
        internal Paragraph(Range range) { Range = range; }
        public Range Range { get; }
        public object Style { get => Range.Style; set => Range.Style = value; }
        public WdParagraphAlignment Alignment { get => Range.ParagraphFormat.Alignment; set => Range.ParagraphFormat.Alignment = value; }
        public float LeftIndent { get => Range.ParagraphFormat.LeftIndent; set => Range.ParagraphFormat.LeftIndent = value; }
        public float RightIndent { get => Range.ParagraphFormat.RightIndent; set => Range.ParagraphFormat.RightIndent = value; }
        public Paragraph Next(object Count = null) => Range.Document.Range(Range.End, Range.Document.Content.End).Paragraphs.FirstOrDefault();
        public Paragraph Previous(object Count = null) => Range.Start == 0 ? null : Range.Document.Range(0, Range.Start).Paragraphs.LastOrDefault();
    }

    public class Paragraphs : StandInCollection<Paragraph>
    {
        internal Paragraphs(IEnumerable<Paragraph> paragraphs) { items.AddRange(paragraphs); }
        public Paragraph First => items.FirstOrDefault();
        public Paragraph Last => items.LastOrDefault();
        public Paragraph Add(object Range = null) { var at = Range as Range ?? items.Last().Range; at.InsertParagraphAfter(); return new Paragraph(at.Document.Range(at.End, at.End)); }
    }

    public class Words : StandInCollection<Range> { internal Words(IEnumerable<Range> ranges) { items.AddRange(ranges); } public Range First => items.FirstOrDefault(); public Range Last => items.LastOrDefault(); }
    public class Characters : StandInCollection<Range> { internal Characters(IEnumerable<Range> ranges) { items.AddRange(ranges); } public Range First => items.FirstOrDefault(); public Range Last => items.LastOrDefault(); }
    public class Sentences : StandInCollection<Range> { internal Sentences(IEnumerable<Range> ranges) { items.AddRange(ranges); } public Range First => items.FirstOrDefault(); public Range Last => items.LastOrDefault(); }

    /// <summary>Search (and replace) inside a range; a hit moves the range onto the text found, as Word does.</summary>
    public class Find
    {
        readonly Range range;
        internal Find(Range range) { this.range = range; }

        public string Text { get; set; } = "";
        public Replacement Replacement { get; } = new Replacement();
        public bool Forward { get; set; } = true;
        public WdFindWrap Wrap { get; set; } = WdFindWrap.wdFindStop;
        public bool Format { get; set; }
        public bool MatchCase { get; set; }
        public bool MatchWholeWord { get; set; }
        public bool MatchWildcards { get; set; }
        public bool MatchSoundsLike { get; set; }
        public bool MatchAllWordForms { get; set; }
        public bool MatchFuzzy { get; set; }
        public int Highlight { get; set; } = (int)WdConstants.wdUndefined;
        public Font Font { get; } = new Font();
        public bool Found { get; private set; }
        public void ClearFormatting() { Format = false; }
        public void ClearAllFuzzyOptions() { MatchSoundsLike = false; MatchAllWordForms = false; }
        public bool ClearHitHighlight() => true;

        public bool Execute(object FindText = null, object MatchCase = null, object MatchWholeWord = null, object MatchWildcards = null, object MatchSoundsLike = null,
            object MatchAllWordForms = null, object Forward = null, object Wrap = null, object Format = null, object ReplaceWith = null, object Replace = null,
            object MatchKashida = null, object MatchDiacritics = null, object MatchAlefHamza = null, object MatchControl = null)
        {
            var what = (string)FindText ?? Text;
            var with = (string)ReplaceWith ?? Replacement.Text;
            if (MatchCase != null) this.MatchCase = Convert.ToBoolean(MatchCase);
            if (MatchWholeWord != null) this.MatchWholeWord = Convert.ToBoolean(MatchWholeWord);
            if (MatchWildcards != null) this.MatchWildcards = Convert.ToBoolean(MatchWildcards);
            var pattern = this.MatchWildcards ? new System.Text.RegularExpressions.Regex(WildcardsToRegex(what))
                : what.Contains("^$") || what.Contains("^#") ? new System.Text.RegularExpressions.Regex(SpecialCharactersToRegex(what)) : null;
            var replace = Replace == null ? WdReplace.wdReplaceNone : (WdReplace)Convert.ToInt32(Replace);
            var comparison = this.MatchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            var scope = range.IsFindHit ? new Range(range.story, range.End, range.story.Text.Length) : range.Duplicate;
            var from = 0;
            Found = false;
            while (what.Length > 0)
            {
                var match = pattern?.Match(scope.Text, Math.Min(from, scope.Text.Length));
                var at = match == null ? scope.Text.IndexOf(what, from, comparison) : match.Success ? match.Index : -1;
                var length = match == null ? what.Length : match.Length;
                if (at >= 0 && this.MatchWholeWord && !IsWholeWord(scope.Text, at, length)) { from = at + 1; continue; }
                if (at < 0 || (match != null && length == 0)) break;
                Found = true;
                var hit = new Range(range.story, scope.Start + at, scope.Start + at + length);
                if (match != null) with = match.Result(System.Text.RegularExpressions.Regex.Replace((string)ReplaceWith ?? Replacement.Text, @"\\(\d)", "$$$1"));
                if (replace == WdReplace.wdReplaceNone) { range.SetRange(hit.Start, hit.End); range.IsFindHit = true; return true; }
                var hitEnd = hit.Start + with.Length;
                hit.Text = with;
                if (replace == WdReplace.wdReplaceOne) { range.SetRange(hit.Start, hitEnd); return true; }
                scope = new Range(range.story, scope.Start, Math.Max(scope.End, hitEnd));
                from = hitEnd - scope.Start;
            }
            return Found;
        }

        /// <summary>
        /// Word's wildcards as a .NET pattern: ? any character, * any run, @ one or more of the
        /// previous, {n,m} or {n;m} counts, [!x] not x, &lt; and &gt; word start and end, ^s a non-breaking
        /// space, \x the character x; parentheses group as in a regular expression.
        /// </summary>
        static string WildcardsToRegex(string wildcards)
        {
            var pattern = new System.Text.StringBuilder();
            for (var i = 0; i < wildcards.Length; i++)
            {
                var c = wildcards[i];
                switch (c)
                {
                    case '?': pattern.Append('.'); break;
                    case '*': pattern.Append(".*?"); break;
                    case '@': pattern.Append('+'); break;
                    case '<': pattern.Append(@"\b(?=\w)"); break;
                    case '>': pattern.Append(@"\b(?<=\w)"); break;
                    case '(': case ')': pattern.Append(c); break;
                    case '{':
                        var last = wildcards.IndexOf('}', i + 1);
                        pattern.Append('{').Append(wildcards.Substring(i + 1, last - i - 1).Replace(';', ',')).Append('}');
                        i = last;
                        break;
                    case '[':
                        var close = wildcards.IndexOf(']', i + 1);
                        var set = wildcards.Substring(i + 1, close - i - 1).Replace("^s", "\u00A0").Replace(@"\", @"\\");
                        pattern.Append('[').Append(set.StartsWith("!") ? "^" + set.Substring(1) : set).Append(']');
                        i = close;
                        break;
                    case '^' when i + 1 < wildcards.Length && wildcards[i + 1] == 's': pattern.Append("\u00A0"); i++; break;
                    case '\\' when i + 1 < wildcards.Length: pattern.Append(System.Text.RegularExpressions.Regex.Escape(wildcards[++i].ToString())); break;
                    default: pattern.Append(System.Text.RegularExpressions.Regex.Escape(c.ToString())); break;
                }
            }
            return pattern.ToString();
        }

        /// <summary>Word's codes out of wildcards: ^$ any letter, ^# any digit; the rest as it is.</summary>
        static string SpecialCharactersToRegex(string text) =>
            System.Text.RegularExpressions.Regex.Escape(text).Replace(@"\^\$", @"\p{L}").Replace(@"\^\#", @"\d");

        static bool IsWholeWord(string text, int at, int length) =>
            (at == 0 || !char.IsLetterOrDigit(text[at - 1])) && (at + length >= text.Length || !char.IsLetterOrDigit(text[at + length]));
    }

    public class Replacement { public string Text { get; set; } = ""; public Font Font { get; } = new Font(); public void ClearFormatting() { } }

    public class Selection
    {
        readonly Window window;
        internal Selection(Window window, Range range) { this.window = window; Range = range; }

        public Range Range { get; }
        public Document Document => window.Document;
        public Application Application => window.Application;
        public int Start { get => Range.Start; set => Range.Start = value; }
        public int End { get => Range.End; set => Range.End = value; }
        public string Text { get => Range.Text; set => Range.Text = value; }
        public Font Font => Range.Font;
        public ParagraphFormat ParagraphFormat => Range.ParagraphFormat;
        public Find Find => Range.Find;
        public Fields Fields => Range.Fields;
        public Tables Tables => Range.Tables;
        public Cells Cells => Range.Cells;
        public InlineShapes InlineShapes => Range.InlineShapes;
        public ShapeRange ShapeRange => Range.ShapeRange;
        public Paragraphs Paragraphs => Range.Paragraphs;
        public Bookmarks Bookmarks => Range.Bookmarks;
        public WdStoryType StoryType => Range.StoryType;

        public WdSelectionType Type =>
            ShapeRange.Count > 0 ? WdSelectionType.wdSelectionShape :
            InlineShapes.Count > 0 && Range.End - Range.Start <= 1 ? WdSelectionType.wdSelectionInlineShape :
            Range.Start == Range.End ? WdSelectionType.wdSelectionIP : WdSelectionType.wdSelectionNormal;

        public object Information(WdInformation Type) => Range.Information(Type);
        public void Collapse(object Direction = null) => Range.Collapse(Direction);
        public int Move(object Unit = null, object Count = null) => Range.Move(Unit, Count);
        public int MoveLeft(object Unit = null, object Count = null, object Extend = null) { var count = Count == null ? 1 : Convert.ToInt32(Count); return Extend != null && Convert.ToInt32(Extend) == 1 ? -Range.MoveStart(Unit, -count) : -Range.Move(Unit, -count); }
        public int MoveRight(object Unit = null, object Count = null, object Extend = null) { var count = Count == null ? 1 : Convert.ToInt32(Count); return Extend != null && Convert.ToInt32(Extend) == 1 ? Range.MoveEnd(Unit, count) : Range.Move(Unit, count); }
        public void SetRange(int Start, int End) => Range.SetRange(Start, End);
        public void TypeText(string Text) { Range.Text = Text; Range.Collapse(WdCollapseDirection.wdCollapseEnd); }
        public void InsertAfter(string Text) => Range.InsertAfter(Text);
        public void InsertBefore(string Text) => Range.InsertBefore(Text);
        public object Delete(object Unit = null, object Count = null) => Range.Delete(Unit, Count);
        public int MoveStart(object Unit = null, object Count = null) => Range.MoveStart(Unit, Count);
        public int MoveEnd(object Unit = null, object Count = null) => Range.MoveEnd(Unit, Count);
        public void Select() => Range.Select();
        public void Copy() => throw StandIn.Cannot("copy to the clipboard");
        public void Cut() => throw StandIn.Cannot("cut to the clipboard");
        public void Paste() => throw StandIn.Cannot("paste from the clipboard");
        public void PasteSpecial(object IconIndex = null, object Link = null, object Placement = null, object DisplayAsIcon = null, object DataType = null, object IconFileName = null, object IconLabel = null) =>
            throw StandIn.Cannot("paste from the clipboard");
    }

    public class Bookmark
    {
        readonly Document document;
        internal Bookmark(Document document, string name, Range range) { this.document = document; Name = name; Range = range; }
        public string Name { get; }
        public Range Range { get; }
        public int Start { get => Range.Start; set => Range.Start = value; }
        public int End { get => Range.End; set => Range.End = value; }
        public bool Empty => Range.Start == Range.End;
        internal void Shift(Story story, int after, int delta) => Range.Shift(story, after, delta);
        public void Delete() => document.Bookmarks.Forget(this);
        public void Select() => Range.Select();
    }

    public class Bookmarks : StandInCollection<Bookmark>
    {
        readonly Document document;
        internal Bookmarks(Document document) { this.document = document; Parent = document; }
        internal Bookmarks(Document document, IEnumerable<Bookmark> bookmarks) : this(document) { items.AddRange(bookmarks); }

        public Bookmark Add(string Name, object Range = null)
        {
            var at = (Range as Range)?.Duplicate ?? document.Range(0, 0);
            var existing = Find(Name);
            if (existing != null) document.Bookmarks.items.Remove(existing);
            return document.Bookmarks.Keep(new Bookmark(document, Name, at));
        }

        public bool Exists(string Name) => document.Bookmarks.Find(Name) != null;
        public bool ShowHidden { get; set; }
        internal void Forget(Bookmark bookmark) => items.Remove(bookmark);
        protected override string NameOf(Bookmark item) => item.Name;
    }

    /// <summary>A field: its code is kept as written and its result is text in the document; there is no field engine.</summary>
    public class Field
    {
        readonly Document document;
        internal Field(Document document, WdFieldType type, Range result, string code)
        {
            this.document = document; Type = type; Result = result;
            Code = new Range(new Story(document, result.StoryType) { Text = code }, 0, code.Length);
        }

        public Application Application => document.Application;
        public WdFieldType Type { get; }
        public Range Code { get; }
        public Range Result { get; }
        public bool Locked { get; set; }
        public bool ShowCodes { get; set; }
        public object Data { get; set; }

        public bool Update()
        {
            if (Locked) return false;
            if (Type != WdFieldType.wdFieldDocVariable) throw StandIn.Cannot("update a field of this kind");
            var name = Code.Text.Trim().Split(new[] { ' ' }, 2).ElementAtOrDefault(1)?.Trim().Trim('"') ?? "";
            var variable = document.Variables.FirstOrDefault(v => v.Name == name);
            Result.Text = variable?.Value ?? "Error! No document variable supplied.";
            return true;
        }

        public void Unlink() => document.fields.Remove(this);
        public void Delete() { Result.Text = ""; document.fields.Remove(this); }
        public void Select() => Result.Select();
    }

    public class Fields : StandInCollection<Field>
    {
        internal Fields(IEnumerable<Field> fields) { items.AddRange(fields); }

        public Field Add(Range Range, object Type = null, object Text = null, object PreserveFormatting = null)
        {
            var kind = Type == null ? WdFieldType.wdFieldEmpty : (WdFieldType)Convert.ToInt32(Type);
            var code = kind == WdFieldType.wdFieldDocVariable ? "DOCVARIABLE " + Text : Text?.ToString() ?? "";
            var result = Range.Duplicate;
            result.Text = "";
            var field = new Field(Range.Document, kind, result, " " + code.Trim() + " ");
            Range.Document.fields.Add(field);
            items.Add(field);
            if (kind == WdFieldType.wdFieldDocVariable) field.Update();
            return field;
        }

        public int Update() { foreach (var field in items) field.Update(); return 0; }
        public void Unlink() { foreach (var field in items.ToList()) field.Unlink(); }
        public bool Locked { set { foreach (var each in items) each.Locked = value; } }
    }
}
