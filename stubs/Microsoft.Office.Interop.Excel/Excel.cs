// Stands in for Excel (Microsoft.Office.Interop.Excel): Office is a host these machines lack. A plain in-memory
// object model: the application holds its workbooks, windows and selection, workbooks their sheets and names,
// worksheets their cells, shapes and charts. There is no calculation engine: a formula is kept as written. What
// needs the real Excel (rendering, pictures, the clipboard, reading or writing .xlsx files, printing) throws
// NotSupportedException.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
    static class StandIn
    {
        public static NotSupportedException Cannot(string what) =>
            new NotSupportedException("The Excel stand-in cannot " + what + ": there is no Excel on this machine.");
    }

    public delegate void AppEvents_SheetSelectionChangeEventHandler(object Sh, Range Target);
    public delegate void AppEvents_SheetActivateEventHandler(object Sh);
    public delegate void AppEvents_SheetDeactivateEventHandler(object Sh);
    public delegate void AppEvents_SheetChangeEventHandler(object Sh, Range Target);
    public delegate void AppEvents_WorkbookActivateEventHandler(Workbook Wb);
    public delegate void AppEvents_WorkbookDeactivateEventHandler(Workbook Wb);
    public delegate void AppEvents_WorkbookOpenEventHandler(Workbook Wb);
    public delegate void AppEvents_NewWorkbookEventHandler(Workbook Wb);
    public delegate void AppEvents_WorkbookBeforeCloseEventHandler(Workbook Wb, ref bool Cancel);
    public delegate void AppEvents_WorkbookBeforeSaveEventHandler(Workbook Wb, bool SaveAsUI, ref bool Cancel);
    public delegate void AppEvents_WorkbookBeforePrintEventHandler(Workbook Wb, ref bool Cancel);
    public delegate void AppEvents_WorkbookAfterSaveEventHandler(Workbook Wb, bool Success);
    public delegate void AppEvents_WorkbookNewSheetEventHandler(Workbook Wb, object Sh);
    public delegate void AppEvents_WorkbookNewChartEventHandler(Workbook Wb, Chart Ch);
    public delegate void AppEvents_WindowActivateEventHandler(Workbook Wb, Window Wn);
    public delegate void AppEvents_WindowDeactivateEventHandler(Workbook Wb, Window Wn);

    /// <summary>The application's events, as code that reaches them through this interface sees them.</summary>
    public interface AppEvents_Event
    {
        event AppEvents_SheetSelectionChangeEventHandler SheetSelectionChange;
        event AppEvents_SheetActivateEventHandler SheetActivate;
        event AppEvents_SheetDeactivateEventHandler SheetDeactivate;
        event AppEvents_SheetChangeEventHandler SheetChange;
        event AppEvents_WorkbookActivateEventHandler WorkbookActivate;
        event AppEvents_WorkbookDeactivateEventHandler WorkbookDeactivate;
        event AppEvents_WorkbookOpenEventHandler WorkbookOpen;
        event AppEvents_NewWorkbookEventHandler NewWorkbook;
        event AppEvents_WorkbookBeforeCloseEventHandler WorkbookBeforeClose;
        event AppEvents_WorkbookBeforeSaveEventHandler WorkbookBeforeSave;
        event AppEvents_WorkbookNewSheetEventHandler WorkbookNewSheet;
        event AppEvents_WorkbookNewChartEventHandler WorkbookNewChart;
        event AppEvents_WindowActivateEventHandler WindowActivate;
        event AppEvents_WindowDeactivateEventHandler WindowDeactivate;
    }

    public interface _Application { void Quit(); }

    [ProgId("Excel.Application")]
    public class Application : _Application, AppEvents_Event
    {
        public Application() { Workbooks = new Workbooks(this); }

        public Workbooks Workbooks { get; }
        public Windows Windows { get; } = new Windows();
        public CommandBars CommandBars { get; } = new CommandBars();
        public COMAddIns COMAddIns { get; } = new COMAddIns();
        public LanguageSettings LanguageSettings { get; } = new LanguageSettings();
        public ErrorCheckingOptions ErrorCheckingOptions { get; } = new ErrorCheckingOptions();
        public Watches Watches { get; } = new Watches();
        public string Name => "Microsoft Excel";
        public string Caption { get; set; } = "Excel";
        public string StandardFont { get; set; } = "Calibri";
        public double StandardFontSize { get; set; } = 11;
        public object WorksheetFunction => throw StandIn.Cannot("calculate worksheet functions");
        public string Version { get; set; } = "16.0";
        public string Build { get; set; } = "0";
        public int Hwnd { get; set; } = 1;
        public double Left { get; set; }
        public double Top { get; set; }
        public double Width { get; set; } = 1280;
        public double Height { get; set; } = 800;
        public XlWindowState WindowState { get; set; } = XlWindowState.xlMaximized;
        public bool Visible { get; set; } = true;
        public bool ScreenUpdating { get; set; } = true;
        public bool EnableEvents { get; set; } = true;
        public bool DisplayAlerts { get; set; } = true;
        public bool Interactive { get; set; } = true;
        public bool CutCopyMode { get; set; }
        public object Cursor { get; set; }
        public object StatusBar { get; set; } = false;
        public XlCalculation Calculation { get; set; } = XlCalculation.xlCalculationAutomatic;
        public XlReferenceStyle ReferenceStyle { get; set; } = XlReferenceStyle.xlA1;
        public string DecimalSeparator { get; set; } = ".";
        public string ThousandsSeparator { get; set; } = ",";
        public bool UseSystemSeparators { get; set; } = true;
        public object ActiveProtectedViewWindow => null;
        public object Parent => Owner;
        internal Application Owner => this;
        internal object selection;

        public Window ActiveWindow => Windows.LastActive;
        public Workbook ActiveWorkbook => ActiveWindow?.Workbook;
        public object ActiveSheet => ActiveWorkbook?.ActiveSheet;
        public Chart ActiveChart => ActiveWorkbook?.ActiveChart;
        public Range ActiveCell => (ActiveSheet as Worksheet)?.activeCell;
        public object Selection => selection ?? ActiveCell;
        public Range Cells => (ActiveSheet as Worksheet)?.Cells;
        public Range Rows => (ActiveSheet as Worksheet)?.Rows;
        public Range Columns => (ActiveSheet as Worksheet)?.Columns;
        public Sheets Sheets => ActiveWorkbook?.Sheets;
        public Sheets Worksheets => ActiveWorkbook?.Worksheets;
        public Range Range(object Cell1, object Cell2 = null) => ((Worksheet)ActiveSheet).CellsOf(Cell1, Cell2);

        public FileDialog FileDialog(MsoFileDialogType fileDialogType) => new FileDialog { DialogType = fileDialogType };
        public object InputBox(string Prompt, object Title = null, object Default = null, object Left = null, object Top = null, object HelpFile = null, object HelpContextID = null, object Type = null) =>
            throw StandIn.Cannot("ask a person for input");
        public object GetOpenFilename(object FileFilter = null, object FilterIndex = null, object Title = null, object ButtonText = null, object MultiSelect = null) =>
            throw StandIn.Cannot("show a file dialog");
        public object GetSaveAsFilename(object InitialFilename = null, object FileFilter = null, object FilterIndex = null, object Title = null, object ButtonText = null) =>
            throw StandIn.Cannot("show a file dialog");
        public object Run(object Macro, params object[] Args) => throw StandIn.Cannot("run a macro");
        public object Evaluate(object Name) => throw StandIn.Cannot("evaluate a formula");
        public object International(object Index) => throw StandIn.Cannot("read the regional settings");
        public XlCommentDisplayMode DisplayCommentIndicator { get; set; } = XlCommentDisplayMode.xlCommentIndicatorOnly;
        /// <summary>The entry Excel's undo list shows last, and the procedure that undoes it (OnUndo).</summary>
        internal (string Text, string Procedure) undoEntry;
        public void OnUndo(string Text, string Procedure) => undoEntry = (Text, Procedure);
        public void Calculate() { }
        public void CalculateFull() { }
        public void Quit() { foreach (var workbook in Workbooks.ToList()) workbook.Close(false); }
        public void Undo() => throw StandIn.Cannot("undo");
        public void OnTime(object EarliestTime, string Procedure, object LatestTime = null, object Schedule = null) => throw StandIn.Cannot("schedule a macro");
        public void Goto(object Reference = null, object Scroll = null) { if (Reference is Range range) range.Select(); }

        public Range Union(Range Arg1, Range Arg2, params object[] more) =>
            new Range(Arg1.sheet, Arg1.areas.Concat(Arg2.areas).Concat(more.OfType<Range>().SelectMany(range => range.areas)));

        public Range Intersect(Range Arg1, Range Arg2, params object[] more)
        {
            var result = Arg1.areas.SelectMany(a => Arg2.areas.Select(b => a.Intersect(b))).Where(area => area != null).ToList();
            foreach (var other in more.OfType<Range>())
                result = result.SelectMany(a => other.areas.Select(b => a.Intersect(b))).Where(area => area != null).ToList();
            return result.Count == 0 || Arg1.sheet != Arg2.sheet ? null : new Range(Arg1.sheet, result);
        }

        public event AppEvents_SheetSelectionChangeEventHandler SheetSelectionChange;
        public event AppEvents_SheetActivateEventHandler SheetActivate;
        public event AppEvents_SheetDeactivateEventHandler SheetDeactivate;
        public event AppEvents_SheetChangeEventHandler SheetChange;
        public event AppEvents_WorkbookActivateEventHandler WorkbookActivate;
        public event AppEvents_WorkbookDeactivateEventHandler WorkbookDeactivate;
        public event AppEvents_WorkbookOpenEventHandler WorkbookOpen;
        public event AppEvents_NewWorkbookEventHandler NewWorkbook;
        public event AppEvents_WorkbookBeforeCloseEventHandler WorkbookBeforeClose;
        public event AppEvents_WorkbookBeforeSaveEventHandler WorkbookBeforeSave;
        public event AppEvents_WorkbookBeforePrintEventHandler WorkbookBeforePrint;
        public event AppEvents_WorkbookAfterSaveEventHandler WorkbookAfterSave;
        public event AppEvents_WorkbookNewSheetEventHandler WorkbookNewSheet;
        public event AppEvents_WorkbookNewChartEventHandler WorkbookNewChart;
        public event AppEvents_WindowActivateEventHandler WindowActivate;
        public event AppEvents_WindowDeactivateEventHandler WindowDeactivate;

        internal bool Raising => EnableEvents;
        internal void OnNewWorkbook(Workbook workbook) { if (Raising) NewWorkbook?.Invoke(workbook); }
        internal void OnWorkbookOpen(Workbook workbook) { if (Raising) WorkbookOpen?.Invoke(workbook); }
        internal void OnSheetChange(object sheet, Range target) { if (Raising) SheetChange?.Invoke(sheet, target); }
        internal void OnSelectionChange(object sheet, Range target) { if (Raising) SheetSelectionChange?.Invoke(sheet, target); }
        internal void OnNewSheet(Workbook workbook, object sheet) { if (Raising) WorkbookNewSheet?.Invoke(workbook, sheet); }
        internal void OnNewChart(Workbook workbook, Chart chart) { if (Raising) WorkbookNewChart?.Invoke(workbook, chart); }

        internal bool OnBeforeClose(Workbook workbook)
        {
            var cancel = false;
            if (Raising) WorkbookBeforeClose?.Invoke(workbook, ref cancel);
            return !cancel;
        }

        internal void OnSheetActivate(object previous, object sheet)
        {
            if (!Raising) return;
            if (previous != null && previous != sheet) SheetDeactivate?.Invoke(previous);
            SheetActivate?.Invoke(sheet);
        }

        internal void OnWindowActivate(Window previous, Window window)
        {
            if (!Raising) return;
            if (previous != null && previous != window)
            {
                WindowDeactivate?.Invoke(previous.Workbook, previous);
                if (previous.Workbook != window.Workbook) WorkbookDeactivate?.Invoke(previous.Workbook);
            }
            if (previous?.Workbook != window.Workbook) WorkbookActivate?.Invoke(window.Workbook);
            WindowActivate?.Invoke(window.Workbook, window);
        }
    }

    public class ErrorCheckingOptions { public bool BackgroundChecking { get; set; } = true; public bool NumberAsText { get; set; } = true; }
    public class Watches { public int Count => 0; public void Delete() { } }

    public class Workbooks : StandInCollection<Workbook>
    {
        readonly Application application;
        internal Workbooks(Application application) { this.application = application; Parent = application; }

        public Application Application => application;

        public Workbook Add(object Template = null)
        {
            var workbook = Keep(new Workbook(application, "Book" + (++created)));
            var chartOnly = Template != null && Convert.ToInt32(Template) == (int)XlWBATemplate.xlWBATChart;
            if (chartOnly) workbook.Sheets.Add(Type: XlSheetType.xlChart);
            else workbook.Sheets.Add();
            workbook.NewWindow();
            application.OnNewWorkbook(workbook);
            return workbook;
        }

        int created;

        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null, object Password = null,
            object WriteResPassword = null, object IgnoreReadOnlyRecommended = null, object Origin = null, object Delimiter = null,
            object Editable = null, object Notify = null, object Converter = null, object AddToMru = null, object Local = null, object CorruptLoad = null) =>
            throw StandIn.Cannot("read the workbook file " + Filename);

        public void Close() { foreach (var workbook in items.ToList()) workbook.Close(false); }
        internal void Forget(Workbook workbook) => items.Remove(workbook);
        protected override string NameOf(Workbook item) => item.Name;
    }

    public interface _Workbook
    {
        void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null);
        void Save();
    }

    public partial class Workbook : _Workbook
    {
        internal Workbook(Application application, string name)
        {
            Application = application; Name = name;
            Sheets = new Sheets(this, SheetKinds.All);
            Names = new Names(this);
            Windows = new Windows();
        }

        internal object activeSheet;
        readonly Dictionary<int, int> colors = new Dictionary<int, int>();

        public Application Application { get; }
        public object Parent => Owner;
        internal Application Owner => Application;
        public string Name { get; private set; }
        public string Path { get; private set; } = "";
        public string FullName => Path.Length == 0 ? Name : System.IO.Path.Combine(Path, Name);
        public Sheets Sheets { get; }
        public Sheets Worksheets => new Sheets(this, SheetKinds.Worksheets);
        public Sheets Charts => new Sheets(this, SheetKinds.Charts);
        public Names Names { get; }
        public Windows Windows { get; }
        public OfficeTheme Theme { get; } = new OfficeTheme();
        public Styles Styles { get; } = new Styles();
        public CustomXMLParts CustomXMLParts { get; } = new CustomXMLParts();
        public DocumentProperties CustomDocumentProperties { get; } = new DocumentProperties();
        public DocumentProperties BuiltinDocumentProperties { get; } = new DocumentProperties();
        public bool Saved { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool Final { get; set; }
        public bool MultiUserEditing { get; set; }
        public bool ProtectStructure { get; private set; }
        public bool ProtectWindows { get; private set; }
        public bool AutoSaveOn { get; set; }
        public bool HasPassword { get; set; }
        public XlFileFormat FileFormat { get; set; } = XlFileFormat.xlOpenXMLWorkbook;
        public XlDisplayDrawingObjects DisplayDrawingObjects { get; set; } = XlDisplayDrawingObjects.xlDisplayShapes;
        public bool Closed { get; private set; }

        public object ActiveSheet => activeSheet ?? (Sheets.Count > 0 ? Sheets[1] : null);
        public Chart ActiveChart => ActiveSheet as Chart;

        [IndexerName("Colors")]
        // Without an index, the whole 56-entry palette is read or written as an array.
        public object this[object Index = null]
        {
            get => Index == null ? (object)Enumerable.Range(1, 56).Select(i => this[i]).ToArray() : colors.TryGetValue(Convert.ToInt32(Index), out var color) ? color : 0xFFFFFF;
            set { if (Index == null) { var palette = (Array)value; for (int i = 0; i < palette.Length; i++) this[i + 1] = palette.GetValue(i); } else colors[Convert.ToInt32(Index)] = Convert.ToInt32(value); }
        }

        public Window NewWindow()
        {
            var window = new Window(this);
            Windows.Keep(window);
            Application.Windows.Keep(window);
            window.Activate();
            return window;
        }

        public void Activate() => (Windows.LastActive ?? NewWindow()).Activate();

        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            if (Closed || !Application.OnBeforeClose(this)) return;
            if (SaveChanges != null && Convert.ToBoolean(SaveChanges)) Save();
            Closed = true;
            foreach (var window in Windows.ToList()) Application.Windows.Forget(window);
            Application.Workbooks.Forget(this);
        }

        public void Save() { if (Path.Length == 0) throw StandIn.Cannot("save a workbook that has no file"); SaveAs(FullName); }

        public void SaveAs(object Filename = null, object FileFormat = null, object Password = null, object WriteResPassword = null,
            object ReadOnlyRecommended = null, object CreateBackup = null, object AccessMode = null, object ConflictResolution = null,
            object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null, object Local = null) =>
            throw StandIn.Cannot("write the workbook file " + Filename);

        public void SaveCopyAs(object Filename = null) => throw StandIn.Cannot("write the workbook file " + Filename);
        public void Protect(object Password = null, object Structure = null, object Windows = null) { ProtectStructure = Structure == null || Convert.ToBoolean(Structure); ProtectWindows = Windows != null && Convert.ToBoolean(Windows); }
        public void Unprotect(object Password = null) { ProtectStructure = false; ProtectWindows = false; }
        public object LinkSources(object Type = null) => null;
        public void BreakLink(string Name, XlLinkType Type) { }
        public void ChangeLink(string Name, string NewName, XlLinkType Type = XlLinkType.xlLinkTypeExcelLinks) { }
        public void UpdateLink(object Name = null, object Type = null) => throw StandIn.Cannot("update a link");
        public void ExportAsFixedFormat(object Type, object Filename = null, object Quality = null, object IncludeDocProperties = null, object IgnorePrintAreas = null, object From = null, object To = null, object OpenAfterPublish = null, object FixedFormatExtClassPtr = null) =>
            throw StandIn.Cannot("render a workbook");
        public void PrintOut(object From = null, object To = null, object Copies = null, object Preview = null, object ActivePrinter = null, object PrintToFile = null, object Collate = null, object PrToFileName = null) =>
            throw StandIn.Cannot("print");
    }

    public class Styles : IEnumerable<Style>
    {
        readonly List<Style> styles = new List<Style> { new Style { Name = "Normal" } };
        public int Count => styles.Count;
        [IndexerName("Item")] public Style this[object Index] => Index is string name ? styles.FirstOrDefault(s => s.Name == name) : styles[Convert.ToInt32(Index) - 1];
        public Style Add(string Name, object BasedOn = null) { var style = new Style { Name = Name }; styles.Add(style); return style; }
        public IEnumerator<Style> GetEnumerator() => styles.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Style
    {
        public string Name { get; set; }
        public string NameLocal => Name;
        public bool BuiltIn => Name == "Normal";
        public object NumberFormat { get; set; } = "General";
        public Font Font { get; } = new Font();
        public Interior Interior { get; } = new Interior();
        public void Delete() { }
    }

    enum SheetKinds { All, Worksheets, Charts }

    /// <summary>A workbook's sheets; Worksheets and Charts are views of the same list.</summary>
    public class Sheets : IEnumerable
    {
        readonly Workbook workbook;
        readonly SheetKinds kinds;
        internal Sheets(Workbook workbook, SheetKinds kinds) { this.workbook = workbook; this.kinds = kinds; }

        internal static List<object> All(Workbook workbook) => workbook.sheets;
        IEnumerable<object> Visible => workbook.sheets.Where(sheet => kinds == SheetKinds.All || (kinds == SheetKinds.Worksheets ? sheet is Worksheet : sheet is Chart));

        public object Parent => Owner;
        internal Workbook Owner => workbook;
        public Application Application => workbook.Application;
        public int Count => Visible.Count();

        [IndexerName("Item")]
        public object this[object Index] =>
            (Index is string name ? Visible.FirstOrDefault(sheet => string.Equals(SheetName(sheet), name, StringComparison.OrdinalIgnoreCase)) : Visible.ElementAtOrDefault(Convert.ToInt32(Index) - 1))
            ?? throw new COMException("Subscript out of range", unchecked((int)0x8002000B));

        internal static string SheetName(object sheet) => sheet is Worksheet worksheet ? worksheet.Name : ((Chart)sheet).Name;

        public object Add(object Before = null, object After = null, object Count = null, object Type = null)
        {
            object created = null;
            var kind = Type == null ? (kinds == SheetKinds.Charts ? XlSheetType.xlChart : XlSheetType.xlWorksheet) : (XlSheetType)Convert.ToInt32(Type);
            for (var i = 0; i < (Count == null ? 1 : Convert.ToInt32(Count)); i++)
            {
                created = kind == XlSheetType.xlChart
                    ? new Chart(workbook, null) { Name = "Chart" + (++workbook.chartsCreated) }
                    : (object)new Worksheet(workbook, "Sheet" + (++workbook.sheetsCreated));
                var position = Before != null ? workbook.sheets.IndexOf(Before) : After != null ? workbook.sheets.IndexOf(After) + 1 : workbook.sheets.Count == 0 ? 0 : Math.Max(0, workbook.sheets.IndexOf(workbook.ActiveSheet));
                workbook.sheets.Insert(Math.Max(0, Math.Min(position, workbook.sheets.Count)), created);
                workbook.activeSheet = created;
                if (created is Chart chart) workbook.Application.OnNewChart(workbook, chart);
                else workbook.Application.OnNewSheet(workbook, created);
            }
            return created;
        }

        public void Select(object Replace = null) { if (Count > 0) workbook.activeSheet = this[1]; }
        public void Copy(object Before = null, object After = null) { foreach (var sheet in Visible.ToList()) if (sheet is Worksheet worksheet) worksheet.Copy(Before, After); else ((Chart)sheet).Copy(Before, After); }
        public void Move(object Before = null, object After = null) { foreach (var sheet in Visible.ToList()) if (sheet is Worksheet worksheet) worksheet.Move(Before, After); else ((Chart)sheet).Move(Before, After); }
        public void Delete() { foreach (var sheet in Visible.ToList()) if (sheet is Worksheet worksheet) worksheet.Delete(); else ((Chart)sheet).Delete(); }
        public IEnumerator GetEnumerator() => Visible.ToList().GetEnumerator();
    }

    public partial class Workbook
    {
        internal readonly List<object> sheets = new List<object>();
        internal int sheetsCreated;
        internal int chartsCreated;
    }

    public class Windows : StandInCollection<Window>
    {
        internal Window LastActive => items.LastOrDefault(window => window.active) ?? items.LastOrDefault();
        internal void Forget(Window window) => items.Remove(window);
        public void Arrange(object ArrangeStyle = null, object ActiveWorkbook = null, object SyncHorizontal = null, object SyncVertical = null) { }
    }

    public class Window
    {
        static int nextHwnd = 1000;
        internal bool active;

        internal Window(Workbook workbook) { Workbook = workbook; }

        public Workbook Workbook { get; }
        public object Parent => Owner;
        internal Workbook Owner => Workbook;
        public Application Application => Workbook.Application;
        public string Caption { get; set; }
        public int Hwnd { get; } = nextHwnd++;
        public int WindowNumber => Workbook.Windows.IndexOf(this);
        public double Left { get; set; }
        public double Top { get; set; }
        public double Width { get; set; } = 1280;
        public double Height { get; set; } = 800;
        public double UsableWidth => Width;
        public double UsableHeight => Height;
        public XlWindowState WindowState { get; set; } = XlWindowState.xlMaximized;
        public XlWindowView View { get; set; } = XlWindowView.xlNormalView;
        public object Zoom { get; set; } = 100;
        public bool DisplayGridlines { get; set; } = true;
        public bool DisplayHeadings { get; set; } = true;
        public bool Visible { get; set; } = true;
        public int ScrollRow { get; set; } = 1;
        public int ScrollColumn { get; set; } = 1;
        public bool FreezePanes { get; set; }
        public object ActiveSheet => Workbook.ActiveSheet;
        public Range ActiveCell => (ActiveSheet as Worksheet)?.activeCell;
        public Pane ActivePane { get; } = new Pane();
        public object Selection => Application.Selection;
        public Sheets SelectedSheets => new Sheets(Workbook, SheetKinds.All);
        public Range VisibleRange => (ActiveSheet as Worksheet)?.CellsOf("A1:T40");

        public void Activate()
        {
            var previous = Application.Windows.LastActive;
            foreach (var window in Application.Windows) window.active = false;
            active = true;
            Application.OnWindowActivate(previous, this);
        }

        public bool Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            Application.Windows.Forget(this);
            Workbook.Windows.Forget(this);
            if (Workbook.Windows.Count == 0) Workbook.Close(SaveChanges);
            return true;
        }

        public int PointsToScreenPixelsX(int Points) => (int)Math.Round(Left + Points * 96 / 72.0);
        public int PointsToScreenPixelsY(int Points) => (int)Math.Round(Top + Points * 96 / 72.0);
        public object RangeFromPoint(int x, int y) => null;
        public void ScrollIntoView(int Left, int Top, int Width, int Height, object Start = null) { }
        public void SmallScroll(object Down = null, object Up = null, object ToRight = null, object ToLeft = null) { }
    }

    public class Pane
    {
        public int ScrollRow { get; set; } = 1;
        public int ScrollColumn { get; set; } = 1;
        public Range VisibleRange => null;
        public int PointsToScreenPixelsX(int Points) => (int)Math.Round(Points * 96 / 72.0);
        public int PointsToScreenPixelsY(int Points) => (int)Math.Round(Points * 96 / 72.0);
        public void Activate() { }
    }

    public class Names : StandInCollection<Name>
    {
        internal Names(object parent) { Parent = parent; }

        public Name Add(object Name = null, object RefersTo = null, object Visible = null, object MacroType = null, object ShortcutKey = null,
            object Category = null, object NameLocal = null, object RefersToLocal = null, object CategoryLocal = null, object RefersToR1C1 = null, object RefersToR1C1Local = null)
        {
            var text = (string)(Name ?? NameLocal);
            var refersTo = RefersTo ?? RefersToLocal;
            var existing = Find(text);
            if (existing != null) items.Remove(existing);
            return Keep(new Name(this)
            {
                Name = text,
                RefersTo = refersTo is Range range ? "=" + range.Worksheet.Name + "!" + range.get_Address() : refersTo?.ToString(),
                Visible = Visible == null || Convert.ToBoolean(Visible)
            });
        }

        // Item(Index, IndexLocal, RefersTo): the first argument given (not Missing) finds the name.
        [IndexerName("Item")]
        public Name this[object Index, object IndexLocal, object RefersTo = null]
        {
            get
            {
                bool given(object argument) => argument != null && !(argument is System.Reflection.Missing);
                if (given(Index)) return this[Index];
                if (given(IndexLocal)) return this[IndexLocal];
                return items.FirstOrDefault(name => Equals(name.RefersTo, RefersTo)) ?? throw new COMException("The item was not found in the collection.", unchecked((int)0x80020009));
            }
        }

        internal void Forget(Name name) => items.Remove(name);
        protected override string NameOf(Name item) => item.Name;
    }

    /// <summary>Holds Name.Name, which C# cannot declare on a class called Name.</summary>
    public abstract class NamedItem { public string Name { get; set; } }

    public class Name : NamedItem
    {
        readonly Names owner;
        internal Name(Names owner) { this.owner = owner; }

        public object Parent => owner.Parent;
        public string NameLocal { get => Name; set => Name = value; }
        public object RefersTo { get; set; }
        public object RefersToLocal { get => RefersTo; set => RefersTo = value; }
        public object RefersToR1C1 { get => RefersTo; set => RefersTo = value; }
        public bool Visible { get; set; } = true;
        public string Value { get => RefersTo?.ToString(); set => RefersTo = value; }
        public string Comment { get; set; } = "";

        public Range RefersToRange
        {
            get
            {
                var text = RefersTo?.ToString().TrimStart('=') ?? "";
                var bang = text.LastIndexOf('!');
                if (bang < 0) throw new COMException("The name does not refer to a range.");
                var book = owner.Parent as Workbook ?? (owner.Parent as Worksheet)?.Owner;
                var sheet = (Worksheet)book.Worksheets[text.Substring(0, bang).Trim('\'')];
                return sheet.CellsOf(text.Substring(bang + 1));
            }
        }

        public void Delete() => owner.Forget(this);
    }
}
