// Stands in for Excel's Range (Microsoft.Office.Interop.Excel): Office is a host these machines lack. A range is one
// or more rectangles of a worksheet's cells; a read gives the first cell (or an array), a write reaches every cell.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>Holds Range.Range, which C# cannot declare on a class called Range.</summary>
    public abstract class RangeBase
    {
        public Range Range(object Cell1, object Cell2 = null) => ((Range)this).get_Range(Cell1, Cell2);
    }

    public class Range : RangeBase, IEnumerable
    {
        internal readonly Worksheet sheet;
        internal readonly List<Area> areas;
        readonly RangeMode mode;
        const long Huge = 1_000_000;

        internal Range(Worksheet sheet, IEnumerable<Area> areas, RangeMode mode = RangeMode.Cells)
        {
            this.sheet = sheet; this.areas = areas.ToList(); this.mode = mode;
        }

        Area First => areas[0];
        public Worksheet Worksheet => sheet;
        public object Parent => Owner;
        internal Worksheet Owner => sheet;
        public Application Application => sheet.Application;
        public int Row => First.Top;
        public int Column => First.Left;

        public int Count => (int)Math.Min(int.MaxValue, CountLarge);
        public long CountLarge => mode == RangeMode.Rows ? areas.Sum(a => (long)a.Rows) : mode == RangeMode.Columns ? areas.Sum(a => (long)a.Columns) : areas.Sum(a => a.Count);

        public Range Cells => new Range(sheet, areas);
        public Range Rows => new Range(sheet, areas, RangeMode.Rows);
        public Range Columns => new Range(sheet, areas, RangeMode.Columns);
        public Range EntireRow => new Range(sheet, areas.Select(a => new Area(a.Top, 1, a.Bottom, Worksheet.ColumnCount)), RangeMode.Rows);
        public Range EntireColumn => new Range(sheet, areas.Select(a => new Area(1, a.Left, Worksheet.RowCount, a.Right)), RangeMode.Columns);
        public Areas Areas => new Areas(areas.Select(a => new Range(sheet, new[] { a })));
        public Range MergeArea => new Range(sheet, new[] { sheet.merged.FirstOrDefault(m => m.Intersect(new Area(Row, Column, Row, Column)) != null) ?? new Area(Row, Column, Row, Column) });
        public Range CurrentRegion => sheet.UsedRange;

        /// <summary>The n-th cell (row by row), the n-th row or column, or the cell at (row, column) from the range's top left.</summary>
        [IndexerName("Item")]
        public object this[object RowIndex, object ColumnIndex = null]
        {
            get => ItemOf(RowIndex, ColumnIndex);
            set => ItemOf(RowIndex, ColumnIndex).Value = value is Range range ? range.Value : value;
        }

        internal Range ItemOf(object RowIndex, object ColumnIndex = null)
        {
            {
                if (ColumnIndex != null)
                {
                    var column = ColumnIndex is string letters ? Area.ParseAll(letters + "1", sheet)[0].Left - 1 : Convert.ToInt32(ColumnIndex) - 1;
                    return Single(First.Top + Convert.ToInt32(RowIndex) - 1, First.Left + column);
                }
                var index = Convert.ToInt64(RowIndex) - 1;
                if (mode == RangeMode.Rows) return new Range(sheet, new[] { new Area(First.Top + (int)index, First.Left, First.Top + (int)index, First.Right) }, RangeMode.Rows);
                if (mode == RangeMode.Columns) return new Range(sheet, new[] { new Area(First.Top, First.Left + (int)index, First.Bottom, First.Left + (int)index) }, RangeMode.Columns);
                return Single(First.Top + (int)(index / First.Columns), First.Left + (int)(index % First.Columns));
            }
        }

        Range Single(int row, int column) => new Range(sheet, new[] { new Area(row, column, row, column) });

        public Range get_Range(object Cell1, object Cell2 = null)
        {
            var relative = sheet.CellsOf(Cell1, Cell2);
            return Offset(relative.Row - 1 + First.Top - 1 - (First.Top - 1), relative.Column - 1).Resize(relative.areas[0].Rows, relative.areas[0].Columns);
        }

        public Range Offset(object RowOffset = null, object ColumnOffset = null)
        {
            int dr = RowOffset == null ? 0 : Convert.ToInt32(RowOffset), dc = ColumnOffset == null ? 0 : Convert.ToInt32(ColumnOffset);
            var moved = areas.Select(a => new Area(a.Top + dr, a.Left + dc, a.Bottom + dr, a.Right + dc)).ToList();
            if (moved.Any(a => a.Top < 1 || a.Left < 1 || a.Bottom > Worksheet.RowCount || a.Right > Worksheet.ColumnCount))
                throw new COMException("Application-defined or object-defined error", unchecked((int)0x800A03EC));
            return new Range(sheet, moved, mode);
        }

        public Range Resize(object RowSize = null, object ColumnSize = null)
        {
            var rows = RowSize == null ? First.Rows : Convert.ToInt32(RowSize);
            var columns = ColumnSize == null ? First.Columns : Convert.ToInt32(ColumnSize);
            if (rows < 1 || columns < 1) throw new COMException("Application-defined or object-defined error", unchecked((int)0x800A03EC));
            return new Range(sheet, new[] { new Area(First.Top, First.Left, First.Top + rows - 1, First.Left + columns - 1) }, mode);
        }

        public Range End(XlDirection Direction)
        {
            int row = Row, column = Column;
            int dr = Direction == XlDirection.xlDown ? 1 : Direction == XlDirection.xlUp ? -1 : 0;
            int dc = Direction == XlDirection.xlToRight ? 1 : Direction == XlDirection.xlToLeft ? -1 : 0;
            bool Filled(int r, int c) => sheet.cells.TryGetValue((r, c), out var cell) && cell.TryGetValue("Value", out var value) && value != null && !(value is string s && s.Length == 0);
            bool Inside(int r, int c) => r >= 1 && c >= 1 && r <= Worksheet.RowCount && c <= Worksheet.ColumnCount;
            var filledKeys = sheet.cells.Keys.Where(k => Filled(k.Row, k.Column)).ToList();
            if (Inside(row + dr, column + dc) && Filled(row, column) && Filled(row + dr, column + dc))
            {
                while (Inside(row + dr, column + dc) && Filled(row + dr, column + dc)) { row += dr; column += dc; }
                return Single(row, column);
            }
            var ahead = filledKeys.Where(k => dr != 0 ? k.Column == column && (k.Row - row) * dr > 0 : k.Row == row && (k.Column - column) * dc > 0)
                .OrderBy(k => dr != 0 ? Math.Abs(k.Row - row) : Math.Abs(k.Column - column)).ToList();
            if (ahead.Count > 0) return Single(ahead[0].Row, ahead[0].Column);
            return Single(dr > 0 ? Worksheet.RowCount : dr < 0 ? 1 : row, dc > 0 ? Worksheet.ColumnCount : dc < 0 ? 1 : column);
        }

        internal IEnumerable<(int Row, int Column)> Positions()
        {
            if (CountLarge > Huge || areas.Sum(a => a.Count) > Huge)
            {
                foreach (var key in sheet.cells.Keys.ToList().OrderBy(k => k.Row).ThenBy(k => k.Column))
                    if (areas.Any(a => a.Intersect(new Area(key.Row, key.Column, key.Row, key.Column)) != null)) yield return key;
                yield break;
            }
            foreach (var area in areas)
                for (var r = area.Top; r <= area.Bottom; r++)
                    for (var c = area.Left; c <= area.Right; c++) yield return (r, c);
        }

        Dictionary<string, object> Cell(int row, int column, bool create)
        {
            if (sheet.cells.TryGetValue((row, column), out var cell)) return cell;
            if (!create) return null;
            return sheet.cells[(row, column)] = new Dictionary<string, object>();
        }

        internal object Get(string key, object fallback = null)
        {
            var cell = Cell(Row, Column, false);
            return cell != null && cell.TryGetValue(key, out var value) ? value : fallback;
        }

        internal void Set(string key, object value)
        {
            foreach (var (row, column) in Positions().ToList())
            {
                var cell = Cell(row, column, true);
                if (value == null) cell.Remove(key); else cell[key] = value;
            }
        }

        /// <summary>One cell's value, or a 1-based two-dimensional array of the values of a block.</summary>
        public object Value
        {
            get
            {
                if (First.Count == 1) return Get("Value");
                var values = Array.CreateInstance(typeof(object), new[] { First.Rows, First.Columns }, new[] { 1, 1 });
                for (var r = 0; r < First.Rows && First.Count <= Huge; r++)
                    for (var c = 0; c < First.Columns; c++)
                        values.SetValue(Single(First.Top + r, First.Left + c).Get("Value"), r + 1, c + 1);
                return values;
            }
            set
            {
                sheet.CheckEditable();
                if (value is Array array && array.Rank == 2)
                {
                    int r0 = array.GetLowerBound(0), c0 = array.GetLowerBound(1);
                    for (var r = 0; r < First.Rows && r < array.GetLength(0); r++)
                        for (var c = 0; c < First.Columns && c < array.GetLength(1); c++)
                            Single(First.Top + r, First.Left + c).Value = array.GetValue(r0 + r, c0 + c);
                }
                else
                {
                    Set("Formula", null);
                    Set("Value", value is string text && text.Length == 0 ? null : value);
                }
                Application.OnSheetChange(sheet, this);
            }
        }

        public object Value2 { get => Value; set => Value = value; }
        public object get_Value(object RangeValueDataType = null) => Value;
        public void set_Value(object RangeValueDataType, object value) => Value = value;

        /// <summary>A formula as written (there is no calculation engine); a cell without one gives its value.</summary>
        public object Formula
        {
            get => First.Count == 1 ? Get("Formula") ?? Convert.ToString(Get("Value"), CultureInfo.InvariantCulture) ?? "" : (object)FormulaArray();
            set
            {
                sheet.CheckEditable();
                var text = value?.ToString() ?? "";
                if (text.StartsWith("=")) { Set("Value", null); Set("Formula", text); }
                else Value = double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out var number) ? number : (object)text;
                Application.OnSheetChange(sheet, this);
            }
        }

        object[,] FormulaArray()
        {
            var result = (object[,])Array.CreateInstance(typeof(object), new[] { First.Rows, First.Columns }, new[] { 1, 1 });
            for (var r = 1; r <= First.Rows; r++)
                for (var c = 1; c <= First.Columns; c++) result[r, c] = Single(First.Top + r - 1, First.Left + c - 1).Formula;
            return result;
        }

        public object FormulaLocal { get => Formula; set => Formula = value; }
        public object FormulaR1C1 { get => Formula; set => Formula = value; }
        public object HasFormula => Positions().All(p => Single(p.Row, p.Column).Get("Formula") != null);

        public object Text => First.Count == 1 ? Convert.ToString(Get("Value"), CultureInfo.CurrentCulture) ?? "" : null;

        public object NumberFormat { get => Get("NumberFormat", "General"); set => Set("NumberFormat", value); }
        public object NumberFormatLocal { get => NumberFormat; set => NumberFormat = value; }
        public object HorizontalAlignment { get => Get("HorizontalAlignment", (int)XlHAlign.xlHAlignGeneral); set => Set("HorizontalAlignment", value); }
        public object VerticalAlignment { get => Get("VerticalAlignment", (int)XlVAlign.xlVAlignBottom); set => Set("VerticalAlignment", value); }
        public object IndentLevel { get => Get("IndentLevel", 0); set => Set("IndentLevel", value); }
        public object WrapText { get => Get("WrapText", false); set => Set("WrapText", value); }
        public object Orientation { get => Get("Orientation", (int)Constants.xlAutomatic); set => Set("Orientation", value); }
        public object Locked { get => Get("Locked", true); set => Set("Locked", value); }
        public object FormulaHidden { get => Get("FormulaHidden", false); set => Set("FormulaHidden", value); }
        public object Style { get => Get("Style", "Normal"); set => Set("Style", value); }
        public Font Font => new Font(this, "Font.");
        public Interior Interior => new Interior(this);
        public Borders Borders => new Borders(this);
        public Characters Characters(object Start = null, object Length = null) => new Characters(this, Start == null ? 1 : Convert.ToInt32(Start), Length == null ? -1 : Convert.ToInt32(Length));
        public Comment Comment => Get("Comment") as Comment;
        public Hyperlinks Hyperlinks => sheet.Hyperlinks;

        public Name Name
        {
            get => sheet.Owner.Names.FirstOrDefault(name => name.RefersTo?.ToString() == "=" + sheet.Name + "!" + get_Address());
            set => sheet.Owner.Names.Add(value?.ToString() ?? (object)value, this);
        }

        /// <summary>Whether the rows (an entire-row range) or the columns (an entire-column range) are hidden.</summary>
        public object Hidden
        {
            get => mode == RangeMode.Columns || (First.Top == 1 && First.Bottom == Worksheet.RowCount)
                ? Enumerable.Range(First.Left, First.Columns).All(sheet.hiddenColumns.Contains)
                : Enumerable.Range(First.Top, Math.Min(First.Rows, 100000)).All(sheet.hiddenRows.Contains);
            set
            {
                var columns = mode == RangeMode.Columns || (First.Top == 1 && First.Bottom == Worksheet.RowCount);
                var set = columns ? sheet.hiddenColumns : sheet.hiddenRows;
                var indexes = columns ? Enumerable.Range(First.Left, First.Columns) : Enumerable.Range(First.Top, Math.Min(First.Rows, 100000));
                foreach (var index in indexes) if (Convert.ToBoolean(value)) set.Add(index); else set.Remove(index);
            }
        }

        public Range Next => Single(Row, Math.Min(Column + 1, Worksheet.ColumnCount));
        public Range Previous => Single(Row, Math.Max(Column - 1, 1));
        public void ClearComments() => Set("Comment", null);

        public object MergeCells
        {
            get => sheet.merged.Any(m => areas.Any(a => m.Intersect(a) != null));
            set { if (Convert.ToBoolean(value)) Merge(); else UnMerge(); }
        }

        public void Merge(object Across = null) { UnMerge(); sheet.merged.Add(First); }
        public void UnMerge() => sheet.merged.RemoveAll(m => areas.Any(a => m.Intersect(a) != null));

        public object ColumnWidth
        {
            get => sheet.columnWidths.TryGetValue(Column, out var width) ? width : sheet.StandardWidth;
            set { for (var c = First.Left; c <= First.Right; c++) sheet.columnWidths[c] = Convert.ToDouble(value); }
        }

        public object RowHeight
        {
            get => sheet.rowHeights.TryGetValue(Row, out var height) ? height : Worksheet.DefaultRowHeight;
            set { for (var r = First.Top; r <= Math.Min(First.Bottom, First.Top + 100000); r++) sheet.rowHeights[r] = Convert.ToDouble(value); }
        }

        double ColumnPoints(int column) => (sheet.columnWidths.TryGetValue(column, out var width) ? width : sheet.StandardWidth) * Worksheet.PointsPerWidthUnit;
        double RowPoints(int row) => sheet.rowHeights.TryGetValue(row, out var height) ? height : Worksheet.DefaultRowHeight;
        double SumColumns(int from, int to) => (to - from + 1) * sheet.StandardWidth * Worksheet.PointsPerWidthUnit + sheet.columnWidths.Where(w => w.Key >= from && w.Key <= to).Sum(w => (w.Value - sheet.StandardWidth) * Worksheet.PointsPerWidthUnit);
        double SumRows(int from, int to) => (to - from + 1) * Worksheet.DefaultRowHeight + sheet.rowHeights.Where(h => h.Key >= from && h.Key <= to).Sum(h => h.Value - Worksheet.DefaultRowHeight);

        public object Left => SumColumns(1, Column - 1);
        public object Top => SumRows(1, Row - 1);
        public object Width => SumColumns(First.Left, First.Right);
        public object Height => SumRows(First.Top, First.Bottom);

        public string get_Address(object RowAbsolute = null, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1, object External = null, object RelativeTo = null)
        {
            var text = string.Join(",", areas.Select(a => a.Address(RowAbsolute == null || Convert.ToBoolean(RowAbsolute), ColumnAbsolute == null || Convert.ToBoolean(ColumnAbsolute))));
            return External != null && Convert.ToBoolean(External) ? "[" + sheet.Owner.Name + "]" + sheet.Name + "!" + text : text;
        }

        public string Address(object RowAbsolute = null, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1, object External = null, object RelativeTo = null) =>
            get_Address(RowAbsolute, ColumnAbsolute, ReferenceStyle, External, RelativeTo);

        public string AddressLocal(object RowAbsolute = null, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1, object External = null, object RelativeTo = null) =>
            get_Address(RowAbsolute, ColumnAbsolute, ReferenceStyle, External, RelativeTo);

        public object Select()
        {
            sheet.Activate();
            Application.selection = this;
            sheet.activeCell = Single(Row, Column);
            Application.OnSelectionChange(sheet, this);
            return true;
        }

        public object Activate() => Select();

        public object Clear() { ClearContents(); ClearFormats(); return true; }

        public object ClearContents()
        {
            sheet.CheckEditable();
            foreach (var (row, column) in Positions().ToList()) { var cell = Cell(row, column, false); cell?.Remove("Value"); cell?.Remove("Formula"); }
            return true;
        }

        public object ClearFormats()
        {
            foreach (var (row, column) in Positions().ToList())
            {
                var cell = Cell(row, column, false);
                if (cell == null) continue;
                foreach (var key in cell.Keys.Where(k => k != "Value" && k != "Formula").ToList()) cell.Remove(key);
            }
            return true;
        }

        public object Delete(object Shift = null)
        {
            sheet.CheckEditable();
            var area = First;
            var up = Shift == null ? area.Columns >= area.Rows || mode == RangeMode.Rows : Convert.ToInt32(Shift) == (int)XlDeleteShiftDirection.xlShiftUp;
            var moved = new Dictionary<(int, int), Dictionary<string, object>>();
            foreach (var cell in sheet.cells)
            {
                var (r, c) = cell.Key;
                var inside = r >= area.Top && r <= area.Bottom && c >= area.Left && c <= area.Right;
                if (inside) continue;
                if (up && c >= area.Left && c <= area.Right && r > area.Bottom) moved[(r - area.Rows, c)] = cell.Value;
                else if (!up && r >= area.Top && r <= area.Bottom && c > area.Right) moved[(r, c - area.Columns)] = cell.Value;
                else moved[(r, c)] = cell.Value;
            }
            sheet.cells.Clear();
            foreach (var cell in moved) sheet.cells[cell.Key] = cell.Value;
            return true;
        }

        public object Insert(object Shift = null, object CopyOrigin = null)
        {
            sheet.CheckEditable();
            var area = First;
            var down = Shift == null ? mode != RangeMode.Columns : Convert.ToInt32(Shift) == (int)XlInsertShiftDirection.xlShiftDown;
            var moved = new Dictionary<(int, int), Dictionary<string, object>>();
            foreach (var cell in sheet.cells)
            {
                var (r, c) = cell.Key;
                if (down && c >= area.Left && c <= area.Right && r >= area.Top) moved[(r + area.Rows, c)] = cell.Value;
                else if (!down && r >= area.Top && r <= area.Bottom && c >= area.Left) moved[(r, c + area.Columns)] = cell.Value;
                else moved[(r, c)] = cell.Value;
            }
            sheet.cells.Clear();
            foreach (var cell in moved) sheet.cells[cell.Key] = cell.Value;
            return true;
        }

        /// <summary>With a destination the cells (values, formulas and formats) are copied in memory; without one they would go to the clipboard.</summary>
        public object Copy(object Destination = null)
        {
            if (!(Destination is Range target)) throw StandIn.Cannot("copy to the clipboard");
            var area = First;
            foreach (var (row, column) in Positions().ToList())
            {
                var source = Cell(row, column, false);
                var key = (target.Row + row - area.Top, target.Column + column - area.Left);
                if (source == null) target.sheet.cells.Remove(key); else target.sheet.cells[key] = new Dictionary<string, object>(source);
            }
            return true;
        }

        /// <summary>Copies the top row of the range into its other rows (formulas as written: the stand-in shifts no reference).</summary>
        public object FillDown()
        {
            var area = First;
            var top = new Range(sheet, new[] { new Area(area.Top, area.Left, area.Top, area.Right) });
            for (var row = area.Top + 1; row <= area.Bottom; row++) top.Copy(Single(row, area.Left));
            return true;
        }

        /// <summary>Copies the left column of the range into its other columns, as FillDown does rows.</summary>
        public object FillRight()
        {
            var area = First;
            var left = new Range(sheet, new[] { new Area(area.Top, area.Left, area.Bottom, area.Left) });
            for (var column = area.Left + 1; column <= area.Right; column++) left.Copy(Single(area.Top, column));
            return true;
        }

        /// <summary>Rows or columns grouped in the outline: the stand-in keeps each cell's outline level.</summary>
        public object Group(object Start = null, object End = null, object By = null, object Periods = null)
        {
            foreach (var (row, column) in Positions().ToList()) { var cell = Single(row, column); cell.Set("OutlineLevel", Convert.ToInt32(cell.Get("OutlineLevel", 1)) + 1); }
            return true;
        }

        public object Cut(object Destination = null)
        {
            Copy(Destination ?? throw StandIn.Cannot("cut to the clipboard"));
            Clear();
            return true;
        }

        public object PasteSpecial(XlPasteType Paste = XlPasteType.xlPasteAll, XlPasteSpecialOperation Operation = XlPasteSpecialOperation.xlPasteSpecialOperationNone, object SkipBlanks = null, object Transpose = null) =>
            throw StandIn.Cannot("paste from the clipboard");
        public object CopyPicture(XlPictureAppearance Appearance = XlPictureAppearance.xlScreen, XlCopyPictureFormat Format = XlCopyPictureFormat.xlPicture) =>
            throw StandIn.Cannot("render cells as a picture");
        public object Calculate() => true;
        public object AutoFit() => true;
        public object Show() => true;

        public Range SpecialCells(XlCellType Type, object Value = null)
        {
            IEnumerable<(int Row, int Column)> found;
            switch (Type)
            {
                case XlCellType.xlCellTypeConstants: found = Positions().Where(p => Single(p.Row, p.Column).Get("Value") != null && Single(p.Row, p.Column).Get("Formula") == null && MatchesValue(Single(p.Row, p.Column).Get("Value"), Value)); break;
                case XlCellType.xlCellTypeFormulas: found = Positions().Where(p => Single(p.Row, p.Column).Get("Formula") != null); break;
                case XlCellType.xlCellTypeBlanks: found = Positions().Where(p => Single(p.Row, p.Column).Get("Value") == null && Single(p.Row, p.Column).Get("Formula") == null); break;
                case XlCellType.xlCellTypeLastCell: var used = sheet.UsedRange.areas[0]; found = new[] { (used.Bottom, used.Right) }; break;
                default: found = Positions(); break;
            }
            var list = found.ToList();
            if (list.Count == 0) throw new COMException("No cells were found.", unchecked((int)0x800A03EC));
            return new Range(sheet, list.Select(p => new Area(p.Row, p.Column, p.Row, p.Column)));
        }

        static bool MatchesValue(object value, object wanted)
        {
            if (wanted == null) return true;
            var kinds = (XlSpecialCellsValue)Convert.ToInt32(wanted);
            return (kinds.HasFlag(XlSpecialCellsValue.xlTextValues) && value is string) ||
                   (kinds.HasFlag(XlSpecialCellsValue.xlNumbers) && (value is double || value is int || value is decimal || value is float || value is long)) ||
                   (kinds.HasFlag(XlSpecialCellsValue.xlLogical) && value is bool);
        }

        public Range Find(object What, object After = null, object LookIn = null, object LookAt = null, object SearchOrder = null,
            XlSearchDirection SearchDirection = XlSearchDirection.xlNext, object MatchCase = null, object MatchByte = null, object SearchFormat = null)
        {
            var text = Convert.ToString(What, CultureInfo.InvariantCulture);
            var whole = LookAt != null && Convert.ToInt32(LookAt) == (int)XlLookAt.xlWhole;
            var comparison = MatchCase != null && Convert.ToBoolean(MatchCase) ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            foreach (var (row, column) in Positions())
            {
                var cell = Single(row, column);
                var content = Convert.ToString(cell.Get("Formula") ?? cell.Get("Value"), CultureInfo.InvariantCulture);
                if (content == null) continue;
                if (whole ? string.Equals(content, text, comparison) : content.IndexOf(text, comparison) >= 0) return cell;
            }
            return null;
        }

        public IEnumerator GetEnumerator()
        {
            if (mode == RangeMode.Rows) return areas.SelectMany(a => Enumerable.Range(a.Top, a.Rows).Select(r => new Range(sheet, new[] { new Area(r, a.Left, r, a.Right) }, RangeMode.Rows))).GetEnumerator();
            if (mode == RangeMode.Columns) return areas.SelectMany(a => Enumerable.Range(a.Left, a.Columns).Select(c => new Range(sheet, new[] { new Area(a.Top, c, a.Bottom, c) }, RangeMode.Columns))).GetEnumerator();
            return Positions().Select(p => Single(p.Row, p.Column)).GetEnumerator();
        }
    }

    public class Areas : IEnumerable
    {
        readonly List<Range> ranges;
        internal Areas(IEnumerable<Range> ranges) { this.ranges = ranges.ToList(); }
        public int Count => ranges.Count;
        [IndexerName("Item")] public Range this[int Index] => ranges[Index - 1];
        public IEnumerator GetEnumerator() => ranges.GetEnumerator();
    }

    /// <summary>A font seen through a range (every cell) or kept on its own (a chart element).</summary>
    public class Font
    {
        readonly Range range;
        readonly string prefix;
        readonly Dictionary<string, object> own = new Dictionary<string, object>();

        internal Font(Range range, string prefix) { this.range = range; this.prefix = prefix; Parent = range; }
        public Font() { }

        public object Parent { get; internal set; }

        object Get(string key, object fallback) => range != null ? range.Get(prefix + key, fallback) : own.TryGetValue(key, out var value) ? value : fallback;
        void Set(string key, object value) { if (range != null) range.Set(prefix + key, value); else own[key] = value; }

        public object Name { get => Get("Name", "Calibri"); set => Set("Name", value); }
        public object Size { get => Get("Size", 11.0); set => Set("Size", value); }
        public object Bold { get => Get("Bold", false); set => Set("Bold", value); }
        public object Italic { get => Get("Italic", false); set => Set("Italic", value); }
        public object Underline { get => Get("Underline", (int)XlUnderlineStyle.xlUnderlineStyleNone); set => Set("Underline", value); }
        public object Strikethrough { get => Get("Strikethrough", false); set => Set("Strikethrough", value); }
        public object Superscript { get => Get("Superscript", false); set => Set("Superscript", value); }
        public object Subscript { get => Get("Subscript", false); set => Set("Subscript", value); }
        public object Color { get => Get("Color", 0.0); set => Set("Color", Convert.ToDouble(value)); }
        public object ColorIndex { get => Get("ColorIndex", (int)XlColorIndex.xlColorIndexAutomatic); set => Set("ColorIndex", value); }
        public object ThemeColor { get => Get("ThemeColor", null); set => Set("ThemeColor", value); }
        public object ThemeFont { get => Get("ThemeFont", (int)XlThemeFont.xlThemeFontNone); set => Set("ThemeFont", value); }
        public object TintAndShade { get => Get("TintAndShade", 0.0); set => Set("TintAndShade", value); }
        public object FontStyle { get => Get("FontStyle", "Regular"); set => Set("FontStyle", value); }
        public object Background { get => Get("Background", (int)XlBackground.xlBackgroundAutomatic); set => Set("Background", value); }
    }

    public class Interior
    {
        readonly Range range;
        readonly Dictionary<string, object> own = new Dictionary<string, object>();
        internal Interior(Range range) { this.range = range; }
        public Interior() { }

        object Get(string key, object fallback) => range != null ? range.Get("Interior." + key, fallback) : own.TryGetValue(key, out var value) ? value : fallback;
        void Set(string key, object value) { if (range != null) range.Set("Interior." + key, value); else own[key] = value; }

        public object Color { get => Get("Color", 16777215.0); set { Set("Color", Convert.ToDouble(value)); Set("Pattern", (int)XlPattern.xlPatternSolid); } }
        public object ColorIndex { get => Get("ColorIndex", (int)XlColorIndex.xlColorIndexNone); set { Set("ColorIndex", value); if (Convert.ToInt32(value) == (int)XlColorIndex.xlColorIndexNone) Set("Pattern", (int)XlPattern.xlPatternNone); } }
        public object Pattern { get => Get("Pattern", (int)XlPattern.xlPatternNone); set => Set("Pattern", value); }
        public object PatternColor { get => Get("PatternColor", 0.0); set => Set("PatternColor", value); }
        public object PatternColorIndex { get => Get("PatternColorIndex", (int)XlColorIndex.xlColorIndexAutomatic); set => Set("PatternColorIndex", value); }
        public object ThemeColor { get => Get("ThemeColor", null); set => Set("ThemeColor", value); }
        public object TintAndShade { get => Get("TintAndShade", 0.0); set => Set("TintAndShade", value); }
    }

    /// <summary>One border line (an edge of a range, or the outline of a chart part); an interface, as in Excel.</summary>
    public interface Border
    {
        object Color { get; set; }
        object ColorIndex { get; set; }
        object LineStyle { get; set; }
        object Weight { get; set; }
        object ThemeColor { get; set; }
        object TintAndShade { get; set; }
    }

    /// <summary>The stand-in's border: a range's edge keeps its values in the range's cells, another border keeps its own.</summary>
    public class BorderModel : Border
    {
        readonly Range range;
        readonly string prefix;
        readonly Dictionary<string, object> own = new Dictionary<string, object>();
        internal BorderModel(Range range, string prefix) { this.range = range; this.prefix = prefix; }
        public BorderModel() { }

        object Get(string key, object fallback) => range != null ? range.Get(prefix + key, fallback) : own.TryGetValue(key, out var value) ? value : fallback;
        void Set(string key, object value) { if (range != null) range.Set(prefix + key, value); else own[key] = value; }

        public object Color { get => Get("Color", 0.0); set => Set("Color", Convert.ToDouble(value)); }
        public object ColorIndex { get => Get("ColorIndex", (int)XlColorIndex.xlColorIndexAutomatic); set => Set("ColorIndex", value); }
        public object LineStyle { get => Get("LineStyle", (int)XlLineStyle.xlLineStyleNone); set => Set("LineStyle", value); }
        public object Weight { get => Get("Weight", (int)XlBorderWeight.xlThin); set => Set("Weight", value); }
        public object ThemeColor { get => Get("ThemeColor", null); set => Set("ThemeColor", value); }
        public object TintAndShade { get => Get("TintAndShade", 0.0); set => Set("TintAndShade", value); }
    }

    /// <summary>The borders of a range; a write to the collection reaches the four edges.</summary>
    public class Borders : IEnumerable
    {
        readonly Range range;
        internal Borders(Range range) { this.range = range; }
        static readonly XlBordersIndex[] Edges = { XlBordersIndex.xlEdgeLeft, XlBordersIndex.xlEdgeTop, XlBordersIndex.xlEdgeBottom, XlBordersIndex.xlEdgeRight };

        [IndexerName("Item")]
        public Border this[XlBordersIndex Index] => Edge(Index);
        Border Edge(XlBordersIndex index) => new BorderModel(range, "Border" + (int)index + ".");
        public int Count => 6;
        public object Color { get => Edge(XlBordersIndex.xlEdgeTop).Color; set { foreach (var edge in Edges) Edge(edge).Color = value; } }
        public object ColorIndex { get => Edge(XlBordersIndex.xlEdgeTop).ColorIndex; set { foreach (var edge in Edges) Edge(edge).ColorIndex = value; } }
        public object LineStyle { get => Edge(XlBordersIndex.xlEdgeTop).LineStyle; set { foreach (var edge in Edges) Edge(edge).LineStyle = value; } }
        public object Weight { get => Edge(XlBordersIndex.xlEdgeTop).Weight; set { foreach (var edge in Edges) Edge(edge).Weight = value; } }
        public IEnumerator GetEnumerator() => Edges.Select(Edge).GetEnumerator();
    }

    /// <summary>Part of a cell's text.</summary>
    public class Characters
    {
        readonly Range range;
        readonly int start;
        readonly int length;
        internal Characters(Range range, int start, int length) { this.range = range; this.start = start; this.length = length; }

        string All => Convert.ToString(range.Value, CultureInfo.InvariantCulture) ?? "";
        public int Count => Text.Length;
        public Font Font => new Font(range, "Characters" + start + "," + length + ".Font.");

        public string Text
        {
            get { var all = All; var from = Math.Min(start - 1, all.Length); return all.Substring(from, length < 0 ? all.Length - from : Math.Min(length, all.Length - from)); }
            set { var all = All; var from = Math.Min(start - 1, all.Length); var count = length < 0 ? all.Length - from : Math.Min(length, all.Length - from); range.Value = all.Substring(0, from) + value + all.Substring(from + count); }
        }

        public string Caption { get => Text; set => Text = value; }
        public void Insert(string String) => Text = String;
        public void Delete() => Text = "";
    }
}
