// Stands in for Word (Microsoft.Office.Interop.Word): Office is a host these machines lack. A plain in-memory object
// model: the application holds its documents, windows and selection; a document holds its text (paragraphs end with
// a carriage return), bookmarks, fields, tables and shapes. There is no page layout: what needs pages, rendering, the
// clipboard or printing throws NotSupportedException. A document's file keeps its text and custom XML parts (DocumentFile).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
    static class StandIn
    {
        public static NotSupportedException Cannot(string what) =>
            new NotSupportedException("The Word stand-in cannot " + what + ": there is no Word on this machine.");
    }

    public delegate void ApplicationEvents4_DocumentChangeEventHandler();
    public delegate void ApplicationEvents4_DocumentOpenEventHandler(Document Doc);
    public delegate void ApplicationEvents4_NewDocumentEventHandler(Document Doc);
    public delegate void ApplicationEvents4_DocumentBeforeCloseEventHandler(Document Doc, ref bool Cancel);
    public delegate void ApplicationEvents4_DocumentBeforeSaveEventHandler(Document Doc, ref bool SaveAsUI, ref bool Cancel);
    public delegate void ApplicationEvents4_WindowActivateEventHandler(Document Doc, Window Wn);
    public delegate void ApplicationEvents4_WindowDeactivateEventHandler(Document Doc, Window Wn);
    public delegate void ApplicationEvents4_WindowSelectionChangeEventHandler(Selection Sel);

    public interface _Application { void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null); }

    [ProgId("Word.Application")]
    public partial class Application : _Application
    {
        public Application() { Documents = new Documents(this); }

        public Documents Documents { get; }
        public Windows Windows { get; } = new Windows();
        public CommandBars CommandBars { get; } = new CommandBars();
        public COMAddIns COMAddIns { get; } = new COMAddIns();
        public LanguageSettings LanguageSettings { get; } = new LanguageSettings();
        public Options Options { get; } = new Options();
        public UndoRecord UndoRecord { get; } = new UndoRecord();
        public string Name => "Microsoft Word";
        public string Caption { get; set; } = "Word";
        public string Version { get; set; } = "16.0";
        public string Build { get; set; } = "0";
        public string UserName { get; set; } = Environment.UserName;
        public string UserInitials { get; set; } = "";
        public int Left { get; set; }
        public int Top { get; set; }
        public int Width { get; set; } = 1280;
        public int Height { get; set; } = 800;
        public WdWindowState WindowState { get; set; } = WdWindowState.wdWindowStateMaximize;
        public bool Visible { get; set; } = true;
        public bool ScreenUpdating { get; set; } = true;
        public bool ShowWindowsInTaskbar { get; set; } = true;
        public object DisplayAlerts { get; set; } = -1;
        public object ActiveProtectedViewWindow => null;
        public object Parent => Owner;
        internal Application Owner => this;

        public Window ActiveWindow => Windows.LastActive ?? throw new COMException("This command is not available because no document is open.");
        public Document ActiveDocument => Windows.LastActive?.Document ?? throw new COMException("This command is not available because no document is open.");
        public Selection Selection => ActiveWindow.Selection;

        public FileDialog FileDialog(MsoFileDialogType FileDialogType) => new FileDialog { DialogType = FileDialogType };
        public Window NewWindow() => ActiveDocument.NewWindow();
        public object International(WdInternationalIndex Index) => Index == WdInternationalIndex.wdListSeparator ? "," : Index == WdInternationalIndex.wdDecimalSeparator ? "." : Index == WdInternationalIndex.wdThousandsSeparator ? "," : (object)"";
        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) { foreach (var document in Documents.ToList()) document.Close(SaveChanges); }
        public void Activate() { }
        public object Run(string MacroName, params object[] args) => throw StandIn.Cannot("run a macro");
        public void ScreenRefresh() { }

        public event ApplicationEvents4_DocumentChangeEventHandler DocumentChange;
        public event ApplicationEvents4_DocumentOpenEventHandler DocumentOpen;
        public event ApplicationEvents4_NewDocumentEventHandler NewDocument;
        public event ApplicationEvents4_DocumentBeforeCloseEventHandler DocumentBeforeClose;
        public event ApplicationEvents4_DocumentBeforeSaveEventHandler DocumentBeforeSave;
        public event ApplicationEvents4_WindowActivateEventHandler WindowActivate;
        public event ApplicationEvents4_WindowDeactivateEventHandler WindowDeactivate;
        public event ApplicationEvents4_WindowSelectionChangeEventHandler WindowSelectionChange;

        internal void OnDocumentOpen(Document document) { DocumentOpen?.Invoke(document); DocumentChange?.Invoke(); }
        internal void OnNewDocument(Document document) { NewDocument?.Invoke(document); DocumentChange?.Invoke(); }
        internal void OnSelectionChange(Selection selection) => WindowSelectionChange?.Invoke(selection);

        internal bool OnBeforeClose(Document document)
        {
            var cancel = false;
            DocumentBeforeClose?.Invoke(document, ref cancel);
            return !cancel;
        }

        internal void OnWindowActivate(Window previous, Window window)
        {
            if (previous != null && previous != window) WindowDeactivate?.Invoke(previous.Document, previous);
            WindowActivate?.Invoke(window.Document, window);
            if (previous?.Document != window.Document) DocumentChange?.Invoke();
        }

        internal void OnDocumentClosed() => DocumentChange?.Invoke();
    }

    public class Options
    {
        public bool CheckSpellingAsYouType { get; set; } = true;
        public bool CheckGrammarAsYouType { get; set; } = true;
        public WdFieldShading DisplayFieldShading { get; set; } = WdFieldShading.wdFieldShadingWhenSelected;
        public bool ReplaceSelection { get; set; } = true;
        public bool SmartCutPaste { get; set; } = true;
        public bool PasteAdjustWordSpacing { get; set; } = true;
        public int DefaultHighlightColorIndex { get; set; } = 7;
        public WdWrapTypeMerged PictureWrapType { get; set; } = WdWrapTypeMerged.wdWrapMergeInline;
    }

    public class UndoRecord
    {
        public bool IsRecordingCustomRecord { get; private set; }
        public string CustomRecordName { get; private set; } = "";
        public void StartCustomRecord(string Name = "") { IsRecordingCustomRecord = true; CustomRecordName = Name; }
        public void EndCustomRecord() { IsRecordingCustomRecord = false; CustomRecordName = ""; }
    }

    public class Documents : StandInCollection<Document>
    {
        readonly Application application;
        int created;
        internal Documents(Application application) { this.application = application; Parent = application; }

        public Application Application => application;

        public Document Add(object Template = null, object NewTemplate = null, object DocumentType = null, object Visible = null)
        {
            var document = Keep(new Document(application, "Document" + (++created)));
            if (Template != null && Template != System.Reflection.Missing.Value && Template.ToString().Length > 0) DocumentFile.Read(document, Template.ToString());
            if (Visible == null || Convert.ToBoolean(Visible)) document.NewWindow();
            application.OnNewDocument(document);
            return document;
        }

        public Document Open(object FileName, object ConfirmConversions = null, object ReadOnly = null, object AddToRecentFiles = null, object PasswordDocument = null,
            object PasswordTemplate = null, object Revert = null, object WritePasswordDocument = null, object WritePasswordTemplate = null, object Format = null,
            object Encoding = null, object Visible = null, object OpenAndRepair = null, object DocumentDirection = null, object NoEncodingDialog = null, object XMLTransform = null)
        {
            var path = System.IO.Path.GetFullPath(FileName.ToString());
            var document = new Document(application, System.IO.Path.GetFileName(path));
            DocumentFile.Read(document, path);
            document.Locate(path);
            document.ReadOnly = ReadOnly != null && Convert.ToBoolean(ReadOnly);
            Keep(document);
            if (Visible == null || Convert.ToBoolean(Visible)) document.NewWindow();
            application.OnDocumentOpen(document);
            return document;
        }

        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) { foreach (var document in items.ToList()) document.Close(SaveChanges); }
        internal void Forget(Document document) => items.Remove(document);
        protected override string NameOf(Document item) => item.Name;
    }

    public interface _Document
    {
        void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null);
        void SaveAs(object FileName = null, object FileFormat = null, object LockComments = null, object Password = null, object AddToRecentFiles = null, object WritePassword = null, object ReadOnlyRecommended = null, object EmbedTrueTypeFonts = null, object SaveNativePictureFormat = null, object SaveFormsData = null, object SaveAsAOCELetter = null, object Encoding = null, object InsertLineBreaks = null, object AllowSubstitutions = null, object LineEnding = null, object AddBiDiMarks = null);
        void SaveAs2(object FileName = null, object FileFormat = null, object LockComments = null, object Password = null, object AddToRecentFiles = null, object WritePassword = null, object ReadOnlyRecommended = null, object EmbedTrueTypeFonts = null, object SaveNativePictureFormat = null, object SaveFormsData = null, object SaveAsAOCELetter = null, object Encoding = null, object InsertLineBreaks = null, object AllowSubstitutions = null, object LineEnding = null, object AddBiDiMarks = null, object CompatibilityMode = null);
        void Save();
    }

    public class Document : _Document
    {
        internal readonly Story main;
        internal readonly List<Table> tables = new List<Table>();
        internal readonly List<InlineShape> inlineShapes = new List<InlineShape>();
        internal readonly List<Field> fields = new List<Field>();

        internal Document(Application application, string name)
        {
            Application = application; Name = name;
            main = new Story(this, WdStoryType.wdMainTextStory) { Text = "\r" };
            Bookmarks = new Bookmarks(this);
            Shapes = new Shapes(this);
        }

        public Application Application { get; }
        public object Parent => Owner;
        internal Application Owner => Application;
        public string Name { get; private set; }
        public string Path { get; private set; } = "";
        public string FullName => Path.Length == 0 ? Name : System.IO.Path.Combine(Path, Name);
        public bool Saved { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool Final { get; set; }
        public bool AutoSaveOn { get; set; }
        public string DocID { get; } = Guid.NewGuid().ToString();
        public WdProtectionType ProtectionType { get; private set; } = WdProtectionType.wdNoProtection;
        public WdDocumentType Type => WdDocumentType.wdTypeDocument;
        public Windows Windows { get; } = new Windows();
        public Window ActiveWindow => Windows.LastActive ?? throw new COMException("This document has no window.");
        public Bookmarks Bookmarks { get; }
        public Shapes Shapes { get; }
        public Styles Styles { get; } = new Styles();
        public Variables Variables { get; } = new Variables();
        public CustomXMLParts CustomXMLParts { get; } = new CustomXMLParts();
        public DocumentProperties BuiltInDocumentProperties { get; } = new DocumentProperties();
        public DocumentProperties CustomDocumentProperties { get; } = new DocumentProperties();
        public CoAuthoring CoAuthoring { get; } = new CoAuthoring();
        public PageSetup PageSetup { get; } = new PageSetup();
        public bool Closed { get; private set; }

        public Range Content => new Range(main, 0, main.Text.Length);
        public Range Range(object Start = null, object End = null) =>
            new Range(main, Start == null ? 0 : Convert.ToInt32(Start), End == null ? main.Text.Length : Convert.ToInt32(End));

        public Paragraphs Paragraphs => Content.Paragraphs;
        public Fields Fields => new Fields(fields.Where(each => each.Result.story == main));
        public Tables Tables => new Tables(this, tables);
        public InlineShapes InlineShapes => new InlineShapes(this, inlineShapes);
        public StoryRanges StoryRanges => new StoryRanges(new[] { Content });
        public Revisions Revisions { get; } = new Revisions();

        public Window NewWindow()
        {
            var window = new Window(this);
            Windows.Keep(window);
            Application.Windows.Keep(window);
            window.Activate();
            return window;
        }

        public void Activate() => (Windows.LastActive ?? NewWindow()).Activate();

        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            if (Closed || !Application.OnBeforeClose(this)) return;
            if (SaveChanges != null && Convert.ToInt32(SaveChanges) == (int)WdSaveOptions.wdSaveChanges) Save();
            Closed = true;
            foreach (var window in Windows.ToList()) Application.Windows.Forget(window);
            Application.Documents.Forget(this);
            Application.OnDocumentClosed();
        }

        public void Save() { if (Path.Length == 0) throw StandIn.Cannot("save a document that has no file"); SaveAs(FullName); }

        /// <summary>Writes the document's file (a name alone goes beside the document, else in the current folder) and names the document after it.</summary>
        public void SaveAs(object FileName = null, object FileFormat = null, object LockComments = null, object Password = null, object AddToRecentFiles = null, object WritePassword = null, object ReadOnlyRecommended = null, object EmbedTrueTypeFonts = null, object SaveNativePictureFormat = null, object SaveFormsData = null, object SaveAsAOCELetter = null, object Encoding = null, object InsertLineBreaks = null, object AllowSubstitutions = null, object LineEnding = null, object AddBiDiMarks = null)
        {
            var path = System.IO.Path.GetFullPath(System.IO.Path.Combine(Path, (FileName ?? FullName).ToString()));
            DocumentFile.Write(this, path);
            Locate(path);
            Saved = true;
        }

        internal void Locate(string path) { Path = System.IO.Path.GetDirectoryName(path); Name = System.IO.Path.GetFileName(path); }

        public void SaveAs2(object FileName = null, object FileFormat = null, object LockComments = null, object Password = null, object AddToRecentFiles = null, object WritePassword = null, object ReadOnlyRecommended = null, object EmbedTrueTypeFonts = null, object SaveNativePictureFormat = null, object SaveFormsData = null, object SaveAsAOCELetter = null, object Encoding = null, object InsertLineBreaks = null, object AllowSubstitutions = null, object LineEnding = null, object AddBiDiMarks = null, object CompatibilityMode = null) =>
            SaveAs(FileName);

        public void ExportAsFixedFormat(string OutputFileName, object ExportFormat, bool OpenAfterExport = false, object OptimizeFor = null, object Range = null, int From = 1, int To = 1, object Item = null, bool IncludeDocProps = false, bool KeepIRM = true, object CreateBookmarks = null, bool DocStructureTags = true, bool BitmapMissingFonts = true, bool UseISO19005_1 = false, object FixedFormatExtClassPtr = null) =>
            throw StandIn.Cannot("render a document to " + OutputFileName);

        public int ComputeStatistics(WdStatistic Statistic, object IncludeFootnotesAndEndnotes = null)
        {
            var text = main.Text;
            switch (Statistic)
            {
                case WdStatistic.wdStatisticWords: return Regex.Matches(text, @"\S+").Count;
                case WdStatistic.wdStatisticCharacters: return text.Count(c => !char.IsWhiteSpace(c));
                case WdStatistic.wdStatisticCharactersWithSpaces: return text.Count(c => c != '\r');
                case WdStatistic.wdStatisticParagraphs: return text.Split('\r').Count(p => p.Trim().Length > 0);
                default: throw StandIn.Cannot("lay out pages and lines");
            }
        }

        public void Protect(WdProtectionType Type, object NoReset = null, object Password = null, object UseIRM = null, object EnforceStyleLock = null) => ProtectionType = Type;
        public void Unprotect(object Password = null) => ProtectionType = WdProtectionType.wdNoProtection;
        public void Undo(object Times = null) => throw StandIn.Cannot("undo");
        public void UndoClear() { }
        public void PrintOut(object Background = null) => throw StandIn.Cannot("print");

        /// <summary>Replaces [start, end) of a story, moving every other range of the story (bookmarks, fields, tables, shapes included) that lies after it.</summary>
        internal void Edit(Story story, int start, int end, string text, Range editor = null)
        {
            story.Text = story.Text.Substring(0, start) + text + story.Text.Substring(end);
            var delta = text.Length - (end - start);
            if (delta == 0) return;
            story.Ranges.RemoveAll(reference => !reference.TryGetTarget(out _));
            foreach (var reference in story.Ranges.ToList())
                if (reference.TryGetTarget(out var range) && range != editor) range.Shift(story, end, delta);
            Saved = false;
        }
    }

    public class Rectangle { public int Left { get; set; } public int Top { get; set; } public int Width { get; set; } public int Height { get; set; } }
    // A lock held on a range of a co-authored document, and who holds it.
    public class CoAuthLock { public CoAuthor Owner { get; set; } public Range Range { get; set; } }
    public class CoAuthor { public string Name { get; set; } public bool IsMe { get; set; } }
    public class CoAuthoring { public List<string> Authors { get; } = new List<string>(); public ArrayList Locks { get; } = new ArrayList(); public bool PendingUpdates => false; public bool CanShare => false; public bool CanMerge => false; }
    public class Revision { public Range Range { get; internal set; } public WdRevisionType Type { get; internal set; } public void Accept() { } public void Reject() { } }
    public class Revisions : StandInCollection<Revision> { public void AcceptAll() { } public void RejectAll() { } }

    public class PageSetup
    {
        public float PageWidth { get; set; } = 612;
        public float PageHeight { get; set; } = 792;
        public float LeftMargin { get; set; } = 72;
        public float RightMargin { get; set; } = 72;
        public float TopMargin { get; set; } = 72;
        public float BottomMargin { get; set; } = 72;
        public TextColumns TextColumns { get; } = new TextColumns();
    }

    public class TextColumn { public float Width { get; set; } = 468; public float SpaceAfter { get; set; } }
    public class TextColumns : IEnumerable
    {
        readonly List<TextColumn> columns = new List<TextColumn> { new TextColumn() };
        public int Count => columns.Count;
        [IndexerName("Item")] public TextColumn this[int Index] => columns[Index - 1];
        public IEnumerator GetEnumerator() => columns.GetEnumerator();
    }

    public class Style { public string NameLocal { get; set; } public Font Font { get; set; } = new Font(); public Borders Borders { get; } = new Borders(); public bool InUse => true; public void Delete() { } }
    public class Styles : StandInCollection<Style>
    {
        public Styles() { Keep(new Style { NameLocal = "Normal" }); }
        public Style Add(string Name, object Type = null) => Keep(new Style { NameLocal = Name });
        protected override string NameOf(Style item) => item.NameLocal;
    }

    public class Variable { internal Variables Owner; public string Name { get; set; } public string Value { get; set; } public int Index => Owner.IndexOf(this); public void Delete() => Owner.Remove(this); }
    public class Variables : StandInCollection<Variable>
    {
        public Variable Add(string Name, object Value = null) => Keep(new Variable { Name = Name, Value = Value?.ToString() ?? "", Owner = this });
        protected override string NameOf(Variable item) => item.Name;
    }

    public class StoryRanges : IEnumerable
    {
        readonly List<Range> ranges;
        internal StoryRanges(IEnumerable<Range> ranges) { this.ranges = ranges.ToList(); }
        public int Count => ranges.Count;
        [IndexerName("Item")] public Range this[WdStoryType Index] => ranges.FirstOrDefault(range => range.StoryType == Index) ?? throw new COMException("The requested member of the collection does not exist.");
        public IEnumerator GetEnumerator() => ranges.GetEnumerator();
    }

    public class Windows : StandInCollection<Window>
    {
        internal Window LastActive => items.LastOrDefault(window => window.active) ?? items.LastOrDefault();
        internal void Forget(Window window) => items.Remove(window);
    }

    public class Window
    {
        static int nextHwnd = 2000;
        internal bool active;

        internal Window(Document document) { Document = document; Selection = new Selection(this, new Range(document.main, 0, 0)); }

        public Document Document { get; }
        public Application Application => Document.Application;
        public object Parent => Owner;
        internal Application Owner => Application;
        public Selection Selection { get; internal set; }
        public View View { get; } = new View();
        string caption;
        public string Caption { get => caption ?? Document.Name; set => caption = value; }
        public int Hwnd { get; } = nextHwnd++;
        public int Left { get; set; }
        public int Top { get; set; }
        public int Width { get; set; } = 1280;
        public int Height { get; set; } = 800;
        public WdWindowState WindowState { get; set; } = WdWindowState.wdWindowStateMaximize;
        public bool Visible { get; set; } = true;
        public bool Active => active;

        public void Activate()
        {
            var previous = Application.Windows.LastActive;
            foreach (var window in Application.Windows) window.active = false;
            active = true;
            Application.OnWindowActivate(previous, this);
        }

        public void Close(object SaveChanges = null, object RouteDocument = null)
        {
            Application.Windows.Forget(this);
            Document.Windows.Forget(this);
            if (Document.Windows.Count == 0) Document.Close(SaveChanges);
        }

        public void ScrollIntoView(object obj, object Start = null) { }
        public void GetPoint(out int ScreenPixelsLeft, out int ScreenPixelsTop, out int ScreenPixelsWidth, out int ScreenPixelsHeight, object obj) => throw StandIn.Cannot("lay out a document");
        public void SmallScroll(object Down = null, object Up = null, object ToRight = null, object ToLeft = null) { }
    }

    public class View
    {
        public WdViewType Type { get; set; } = WdViewType.wdPrintView;
        public WdSeekView SeekView { get; set; } = WdSeekView.wdSeekMainDocument;
        public WdSpecialPane SplitSpecial { get; set; } = WdSpecialPane.wdPaneNone;
        public bool ShowFieldCodes { get; set; }
        public WdFieldShading FieldShading { get; set; } = WdFieldShading.wdFieldShadingWhenSelected;
        public bool ShowAll { get; set; }
        public Zoom Zoom { get; } = new Zoom();
    }

    public class Zoom { public int Percentage { get; set; } = 100; }
}
