// Stands in for Excel's worksheets and ranges (Microsoft.Office.Interop.Excel): Office is a host these machines lack.
// A worksheet keeps its cells in memory: each cell a value, a formula as written, and its formats.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
    public interface _Worksheet { void Select(object Replace = null); }

    public class Worksheet : _Worksheet
    {
        public const int RowCount = 1048576;
        public const int ColumnCount = 16384;
        internal const double DefaultRowHeight = 15;
        internal const double DefaultColumnWidth = 8.43;
        internal const double PointsPerWidthUnit = 48 / 8.43;

        internal readonly Dictionary<(int Row, int Column), Dictionary<string, object>> cells = new Dictionary<(int, int), Dictionary<string, object>>();
        internal readonly Dictionary<int, double> rowHeights = new Dictionary<int, double>();
        internal readonly Dictionary<int, double> columnWidths = new Dictionary<int, double>();
        internal readonly List<Area> merged = new List<Area>();
        internal readonly HashSet<int> hiddenRows = new HashSet<int>();
        internal readonly HashSet<int> hiddenColumns = new HashSet<int>();
        internal Range activeCell;
        string name;

        internal Worksheet(Workbook workbook, string name)
        {
            Owner = workbook; this.name = name;
            Shapes = new Shapes(this);
            Names = new Names(this);
            activeCell = CellsOf("A1");
        }

        internal Workbook Owner { get; }
        public object Parent => Owner;
        public Application Application => Owner.Application;
        public Shapes Shapes { get; }
        public Names Names { get; }
        public PageSetup PageSetup { get; } = new PageSetup();
        public Comments Comments { get; } = new Comments();
        public Hyperlinks Hyperlinks { get; } = new Hyperlinks();
        public Tab Tab { get; } = new Tab();
        public XlSheetVisibility Visible { get; set; } = XlSheetVisibility.xlSheetVisible;
        public bool ProtectContents { get; private set; }
        public bool ProtectDrawingObjects { get; private set; }
        public bool ProtectScenarios { get; private set; }
        public bool ProtectionMode { get; private set; }
        public bool DisplayPageBreaks { get; set; }
        public bool EnableCalculation { get; set; } = true;
        public double StandardWidth { get; set; } = DefaultColumnWidth;
        public double StandardHeight => DefaultRowHeight;
        public XlSheetType Type => XlSheetType.xlWorksheet;
        public string CodeName => name;
        public int Index => Sheets.All(Owner).IndexOf(this) + 1;

        public string Name
        {
            get => name;
            set
            {
                if (Sheets.All(Owner).Any(sheet => sheet != this && string.Equals(Sheets.SheetName(sheet), value, StringComparison.OrdinalIgnoreCase)))
                    throw new COMException("That name is already taken. Try a different one.");
                name = value;
            }
        }

        public Range Cells => new Range(this, new[] { new Area(1, 1, RowCount, ColumnCount) });
        public Range Rows => new Range(this, new[] { new Area(1, 1, RowCount, ColumnCount) }, RangeMode.Rows);
        public Range Columns => new Range(this, new[] { new Area(1, 1, RowCount, ColumnCount) }, RangeMode.Columns);

        public Range UsedRange
        {
            get
            {
                var used = cells.Where(cell => cell.Value.Count > 0).Select(cell => cell.Key).ToList();
                if (used.Count == 0) return CellsOf("A1");
                return new Range(this, new[] { new Area(used.Min(c => c.Row), used.Min(c => c.Column), used.Max(c => c.Row), used.Max(c => c.Column)) });
            }
        }

        /// <summary>The worksheet's default member: ws("A1"), ws.Range("A1", "B2").</summary>
        [IndexerName("Range")]
        public Range this[object Cell1, object Cell2 = null] => CellsOf(Cell1, Cell2);

        internal Range CellsOf(object Cell1, object Cell2 = null)
        {
            var first = Cell1 is Range range1 ? range1 : new Range(this, Area.ParseAll((string)Cell1, this));
            if (Cell2 == null) return first;
            var second = Cell2 is Range range2 ? range2 : new Range(this, Area.ParseAll((string)Cell2, this));
            var a = first.areas[0]; var b = second.areas[second.areas.Count - 1];
            return new Range(this, new[] { new Area(Math.Min(a.Top, b.Top), Math.Min(a.Left, b.Left), Math.Max(a.Bottom, b.Bottom), Math.Max(a.Right, b.Right)) });
        }

        public object ChartObjects(object Index = null)
        {
            var charts = new ChartObjects(this, Shapes.Where(shape => shape.chartObject != null).Select(shape => shape.chartObject));
            return Index == null ? charts : (object)charts[Index];
        }

        public object Pictures(object Index = null)
        {
            var pictures = new Pictures(this);
            return Index == null ? pictures : (object)pictures[Index];
        }

        public void Activate()
        {
            var previous = Owner.activeSheet;
            Owner.activeSheet = this;
            Application.OnSheetActivate(previous, this);
        }

        public void Select(object Replace = null) => Activate();

        public void Delete()
        {
            if (Sheets.All(Owner).Count == 1) throw new COMException("A workbook must contain at least one visible worksheet.");
            Sheets.All(Owner).Remove(this);
            if (Owner.activeSheet == this) Owner.activeSheet = null;
        }

        public void Copy(object Before = null, object After = null)
        {
            var copy = new Worksheet(Owner, name + " (2)");
            foreach (var cell in cells) copy.cells[cell.Key] = new Dictionary<string, object>(cell.Value);
            foreach (var row in rowHeights) copy.rowHeights[row.Key] = row.Value;
            foreach (var column in columnWidths) copy.columnWidths[column.Key] = column.Value;
            Place(copy, Before, After);
        }

        public void Move(object Before = null, object After = null)
        {
            Sheets.All(Owner).Remove(this);
            Place(this, Before, After);
        }

        void Place(Worksheet sheet, object before, object after)
        {
            var all = Sheets.All(Owner);
            var at = before != null ? all.IndexOf(before) : after != null ? all.IndexOf(after) + 1 : all.Count;
            all.Insert(Math.Max(0, Math.Min(at, all.Count)), sheet);
            Owner.activeSheet = sheet;
        }

        public void Protect(object Password = null, object DrawingObjects = null, object Contents = null, object Scenarios = null, object UserInterfaceOnly = null,
            object AllowFormattingCells = null, object AllowFormattingColumns = null, object AllowFormattingRows = null, object AllowInsertingColumns = null,
            object AllowInsertingRows = null, object AllowInsertingHyperlinks = null, object AllowDeletingColumns = null, object AllowDeletingRows = null,
            object AllowSorting = null, object AllowFiltering = null, object AllowUsingPivotTables = null)
        {
            ProtectContents = Contents == null || Convert.ToBoolean(Contents);
            ProtectDrawingObjects = DrawingObjects == null || Convert.ToBoolean(DrawingObjects);
            ProtectScenarios = Scenarios == null || Convert.ToBoolean(Scenarios);
            ProtectionMode = UserInterfaceOnly != null && Convert.ToBoolean(UserInterfaceOnly);
        }

        public void Unprotect(object Password = null) { ProtectContents = ProtectDrawingObjects = ProtectScenarios = ProtectionMode = false; }
        public object Evaluate(object Name) => throw StandIn.Cannot("evaluate a formula");
        public void Paste(object Destination = null, object Link = null) => throw StandIn.Cannot("paste from the clipboard");
        public void PasteSpecial(object Format = null, object Link = null, object DisplayAsIcon = null, object IconFileName = null, object IconIndex = null, object IconLabel = null, object NoHTMLFormatting = null) =>
            throw StandIn.Cannot("paste from the clipboard");
        public void Calculate() { }
        public void PrintOut(object From = null, object To = null, object Copies = null, object Preview = null, object ActivePrinter = null, object PrintToFile = null, object Collate = null, object PrToFileName = null) =>
            throw StandIn.Cannot("print");

        internal void CheckEditable()
        {
            if (ProtectContents && !ProtectionMode) throw new COMException("The cell or chart you're trying to change is on a protected sheet.");
        }
    }

    public class Tab { public object Color { get; set; } = false; public object ThemeColor { get; set; } }

    public class PageSetup
    {
        public object Parent { get; internal set; }
        public double LeftMargin { get; set; } = 50.4;
        public double RightMargin { get; set; } = 50.4;
        public double TopMargin { get; set; } = 54;
        public double BottomMargin { get; set; } = 54;
        public double HeaderMargin { get; set; } = 21.6;
        public double FooterMargin { get; set; } = 21.6;
        public string LeftHeader { get; set; } = "";
        public string CenterHeader { get; set; } = "";
        public string RightHeader { get; set; } = "";
        public string LeftFooter { get; set; } = "";
        public string CenterFooter { get; set; } = "";
        public string RightFooter { get; set; } = "";
        public Graphic LeftHeaderPicture { get; } = new Graphic();
        public Graphic CenterHeaderPicture { get; } = new Graphic();
        public Graphic RightHeaderPicture { get; } = new Graphic();
        public Graphic LeftFooterPicture { get; } = new Graphic();
        public Graphic CenterFooterPicture { get; } = new Graphic();
        public Graphic RightFooterPicture { get; } = new Graphic();
        public string PrintArea { get; set; } = "";
        public string PrintTitleRows { get; set; } = "";
        public string PrintTitleColumns { get; set; } = "";
        public bool PrintHeadings { get; set; }
        public bool PrintGridlines { get; set; }
        public bool BlackAndWhite { get; set; }
        public object Zoom { get; set; } = 100;
        public object FitToPagesWide { get; set; } = 1;
        public object FitToPagesTall { get; set; } = 1;
        public XlPrintErrors PrintErrors { get; set; } = XlPrintErrors.xlPrintErrorsDisplayed;
        public object Orientation { get; set; } = 1;
        public bool CenterHorizontally { get; set; }
        public bool CenterVertically { get; set; }
        public object PaperSize { get; set; } = 9;
    }

    public class Graphic
    {
        public string Filename { get; set; } = "";
        public float Height { get; set; }
        public float Width { get; set; }
    }

    public class Comment { public string Text(object Text = null, object Start = null, object Overwrite = null) => text = Text?.ToString() ?? text; string text = ""; public void Delete() { } }
    public class Comments : StandInCollection<Comment> { }
    public class Hyperlink { public string Address { get; set; } = ""; public string SubAddress { get; set; } = ""; public string TextToDisplay { get; set; } = ""; public string ScreenTip { get; set; } = ""; public void Delete() { } }
    public class Hyperlinks : StandInCollection<Hyperlink>
    {
        public Hyperlink Add(object Anchor, string Address, object SubAddress = null, object ScreenTip = null, object TextToDisplay = null) =>
            Keep(new Hyperlink { Address = Address, SubAddress = SubAddress?.ToString() ?? "", ScreenTip = ScreenTip?.ToString() ?? "", TextToDisplay = TextToDisplay?.ToString() ?? "" });
    }

    /// <summary>A rectangle of cells, 1-based and inclusive.</summary>
    class Area
    {
        public readonly int Top, Left, Bottom, Right;
        public Area(int top, int left, int bottom, int right) { Top = top; Left = left; Bottom = bottom; Right = right; }

        public int Rows => Bottom - Top + 1;
        public int Columns => Right - Left + 1;
        public long Count => (long)Rows * Columns;

        public Area Intersect(Area other)
        {
            var top = Math.Max(Top, other.Top); var left = Math.Max(Left, other.Left);
            var bottom = Math.Min(Bottom, other.Bottom); var right = Math.Min(Right, other.Right);
            return top <= bottom && left <= right ? new Area(top, left, bottom, right) : null;
        }

        public static string ColumnName(int column)
        {
            var name = "";
            for (; column > 0; column = (column - 1) / 26) name = (char)('A' + (column - 1) % 26) + name;
            return name;
        }

        static int ColumnNumber(string letters) => letters.ToUpperInvariant().Aggregate(0, (n, c) => n * 26 + c - 'A' + 1);

        static readonly Regex Reference = new Regex(@"^\$?([A-Za-z]{1,3})?\$?(\d+)?$");

        static (int Row, int Column) Cell(string text, bool end)
        {
            var match = Reference.Match(text.Trim());
            if (!match.Success || (!match.Groups[1].Success && !match.Groups[2].Success)) throw new COMException("Method 'Range' of object '_Worksheet' failed: " + text);
            var column = match.Groups[1].Success ? ColumnNumber(match.Groups[1].Value) : end ? Worksheet.ColumnCount : 1;
            var row = match.Groups[2].Success ? int.Parse(match.Groups[2].Value) : end ? Worksheet.RowCount : 1;
            return (row, column);
        }

        public static List<Area> ParseAll(string text, Worksheet sheet)
        {
            var name = sheet.Names.FirstOrDefault(n => n.Name == text) ?? sheet.Owner.Names.FirstOrDefault(n => n.Name == text);
            if (name != null) return name.RefersToRange.areas;
            var bang = text.LastIndexOf('!');
            if (bang >= 0) text = text.Substring(bang + 1);
            return text.Split(',').Select(part =>
            {
                var ends = part.Split(':');
                var a = Cell(ends[0], false);
                var b = Cell(ends.Length > 1 ? ends[1] : ends[0], true);
                if (ends.Length == 1) b = Cell(ends[0], Reference.Match(ends[0].Trim()).Groups[1].Success != Reference.Match(ends[0].Trim()).Groups[2].Success);
                return new Area(Math.Min(a.Row, b.Row), Math.Min(a.Column, b.Column), Math.Max(a.Row, b.Row), Math.Max(a.Column, b.Column));
            }).ToList();
        }

        public string Address(bool rowAbsolute, bool columnAbsolute)
        {
            string R(int row) => (rowAbsolute ? "$" : "") + row;
            string C(int column) => (columnAbsolute ? "$" : "") + ColumnName(column);
            if (Left == 1 && Right == Worksheet.ColumnCount) return R(Top) + ":" + R(Bottom);
            if (Top == 1 && Bottom == Worksheet.RowCount) return C(Left) + ":" + C(Right);
            var first = C(Left) + R(Top);
            return Count == 1 ? first : first + ":" + C(Right) + R(Bottom);
        }
    }

    enum RangeMode { Cells, Rows, Columns }
}
