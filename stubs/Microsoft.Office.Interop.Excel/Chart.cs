// Stands in for Excel's shapes and charts (Microsoft.Office.Interop.Excel): Office is a host these machines lack.
// A chart keeps its type, series, axes and formats in memory; nothing is drawn.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
    public class ColorFormat
    {
        public int RGB { get; set; }
        public float Brightness { get; set; }
        public float TintAndShade { get; set; }
        public int ObjectThemeColor { get; set; }
        public int SchemeColor { get; set; }
        public MsoColorType Type { get; set; } = MsoColorType.msoColorTypeRGB;
    }

    public class FillFormat
    {
        public ColorFormat ForeColor { get; } = new ColorFormat();
        public ColorFormat BackColor { get; } = new ColorFormat();
        public MsoTriState Visible { get; set; } = MsoTriState.msoTrue;
        public float Transparency { get; set; }
        public MsoFillType Type { get; set; } = MsoFillType.msoFillSolid;
        public void Solid() { Type = MsoFillType.msoFillSolid; Visible = MsoTriState.msoTrue; }
    }

    public class LineFormat
    {
        public ColorFormat ForeColor { get; } = new ColorFormat();
        public ColorFormat BackColor { get; } = new ColorFormat();
        public MsoTriState Visible { get; set; } = MsoTriState.msoTrue;
        public float Weight { get; set; } = 0.75f;
        public float Transparency { get; set; }
        public MsoLineDashStyle DashStyle { get; set; } = MsoLineDashStyle.msoLineSolid;
        public MsoLineStyle Style { get; set; } = MsoLineStyle.msoLineSingle;
        public MsoArrowheadStyle BeginArrowheadStyle { get; set; } = MsoArrowheadStyle.msoArrowheadNone;
        public MsoArrowheadStyle EndArrowheadStyle { get; set; } = MsoArrowheadStyle.msoArrowheadNone;
    }

    public class TextFrame
    {
        public Characters Characters(object Start = null, object Length = null) => throw StandIn.Cannot("reach the text of a drawing");
        public MsoTriState AutoSize { get; set; }
        public float MarginLeft { get; set; } = 7.2f;
        public float MarginRight { get; set; } = 7.2f;
        public float MarginTop { get; set; } = 3.6f;
        public float MarginBottom { get; set; } = 3.6f;
        public object HorizontalAlignment { get; set; } = (int)XlHAlign.xlHAlignLeft;
        public object VerticalAlignment { get; set; } = (int)XlVAlign.xlVAlignTop;
    }

    /// <summary>The formats of a chart element: fill, line and text.</summary>
    public class ChartFormat
    {
        string text = "";
        public FillFormat Fill { get; } = new FillFormat();
        public LineFormat Line { get; } = new LineFormat();
        public TextFrame2 TextFrame2 => new TextFrame2(() => text, value => text = value);
    }

    public class Shapes : StandInCollection<Shape>
    {
        static int nextId = 1;
        internal Shapes(object parent) { Parent = parent; }

        internal Shape Place(Shape shape, double left, double top, double width, double height)
        {
            shape.ID = nextId++;
            shape.Left = (float)left; shape.Top = (float)top; shape.Width = (float)width; shape.Height = (float)height;
            if (string.IsNullOrEmpty(shape.Name)) shape.Name = (shape.Type == MsoShapeType.msoChart ? "Chart " : "Rectangle ") + shape.ID;
            items.Add(shape);
            return shape;
        }

        public Shape AddShape(MsoAutoShapeType Type, float Left, float Top, float Width, float Height) =>
            Place(new Shape(this, MsoShapeType.msoAutoShape) { AutoShapeType = Type }, Left, Top, Width, Height);

        public Shape AddTextbox(MsoTextOrientation Orientation, float Left, float Top, float Width, float Height) =>
            Place(new Shape(this, MsoShapeType.msoTextBox), Left, Top, Width, Height);

        public Shape AddLine(float BeginX, float BeginY, float EndX, float EndY) =>
            Place(new Shape(this, MsoShapeType.msoLine), Math.Min(BeginX, EndX), Math.Min(BeginY, EndY), Math.Abs(EndX - BeginX), Math.Abs(EndY - BeginY));

        public Shape AddConnector(MsoConnectorType Type, float BeginX, float BeginY, float EndX, float EndY) => AddLine(BeginX, BeginY, EndX, EndY);

        public Shape AddPicture(string Filename, MsoTriState LinkToFile, MsoTriState SaveWithDocument, float Left, float Top, float Width, float Height)
        {
            if (!System.IO.File.Exists(Filename)) throw new COMException("The picture file " + Filename + " was not found.");
            return Place(new Shape(this, MsoShapeType.msoPicture), Left, Top, Width, Height);
        }

        public Shape AddChart2(int Style = -1, object XlChartType = null, object Left = null, object Top = null, object Width = null, object Height = null, object NewLayout = null)
        {
            var shape = Place(new Shape(this, MsoShapeType.msoChart), Left == null ? 0 : Convert.ToDouble(Left), Top == null ? 0 : Convert.ToDouble(Top), Width == null ? 360 : Convert.ToDouble(Width), Height == null ? 216 : Convert.ToDouble(Height));
            shape.chartObject = new ChartObject(shape);
            if (XlChartType != null) shape.chartObject.Chart.ChartType = (XlChartType)Convert.ToInt32(XlChartType);
            var sheet = Parent as Worksheet;
            sheet?.Application.OnNewChart(sheet.Owner, shape.chartObject.Chart);
            return shape;
        }

        public Shape AddChart(object Type = null, object Left = null, object Top = null, object Width = null, object Height = null) => AddChart2(-1, Type, Left, Top, Width, Height);

        public ShapeRange Range(object Index) =>
            new ShapeRange(Index is Array array ? array.Cast<object>().Select(index => this[index]) : new[] { this[Index] });

        public void SelectAll() { }
        internal void Forget(Shape shape) => items.Remove(shape);
        protected override string NameOf(Shape item) => item.Name;
    }

    public class Shape
    {
        internal readonly Shapes owner;
        internal ChartObject chartObject;
        internal List<Shape> members;
        internal Shape group;

        internal Shape(Shapes owner, MsoShapeType type) { this.owner = owner; Type = type; }

        public object Parent => owner.Parent;
        public Application Application => (owner.Parent as Worksheet)?.Application ?? (owner.Parent as Chart)?.Application;
        public MsoShapeType Type { get; }
        public MsoAutoShapeType AutoShapeType { get; set; } = MsoAutoShapeType.msoShapeRectangle;
        public int ID { get; internal set; }
        public string Name { get; set; }
        public string AlternativeText { get; set; } = "";
        public string Title { get; set; } = "";
        public float Left { get; set; }
        public float Top { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public float Rotation { get; set; }
        public MsoTriState Visible { get; set; } = MsoTriState.msoTrue;
        public MsoTriState LockAspectRatio { get; set; } = MsoTriState.msoFalse;
        public XlPlacement Placement { get; set; } = XlPlacement.xlMoveAndSize;
        public FillFormat Fill { get; } = new FillFormat();
        public LineFormat Line { get; } = new LineFormat();
        public TextFrame TextFrame { get; } = new TextFrame();
        public TextFrame2 TextFrame2 { get; } = new TextFrame2();
        public ConnectorFormat ConnectorFormat { get; } = new ConnectorFormat();
        public MsoTriState HasChart => chartObject != null ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public Chart Chart => chartObject?.Chart ?? throw new COMException("This shape holds no chart.");
        public GroupShapes GroupItems => members != null ? new GroupShapes(members) : throw new COMException("This shape is not a group.");
        public Shape ParentGroup => group ?? throw new COMException("This shape is not part of a group.");
        public Range TopLeftCell => Cell(Left, Top);
        public Range BottomRightCell => Cell(Left + Width, Top + Height);

        Range Cell(double x, double y)
        {
            var sheet = (Worksheet)owner.Parent;
            int column = 1, row = 1;
            for (double left = 0; column < Worksheet.ColumnCount; column++) { left += Convert.ToDouble(sheet.Cells.ItemOf(1, column).Width); if (left > x) break; }
            for (double top = 0; row < Worksheet.RowCount; row++) { top += Convert.ToDouble(sheet.Cells.ItemOf(row, 1).Height); if (top > y) break; }
            return sheet.Cells.ItemOf(row, column);
        }

        public void IncrementLeft(float Increment) => Left += Increment;
        public void IncrementTop(float Increment) => Top += Increment;
        public void Delete() { if (group != null) group.members.Remove(this); else owner.Forget(this); }
        public void Select(object Replace = null) { var sheet = owner.Parent as Worksheet; if (sheet != null) sheet.Application.selection = this; }
        public void Copy() => throw StandIn.Cannot("copy to the clipboard");
        public void CopyPicture(object Appearance = null, object Format = null) => throw StandIn.Cannot("render a shape as a picture");
        public void ScaleHeight(float Factor, MsoTriState RelativeToOriginalSize, object Scale = null) => Height *= Factor;
        public void ScaleWidth(float Factor, MsoTriState RelativeToOriginalSize, object Scale = null) => Width *= Factor;
        public void ZOrder(MsoZOrderCmd ZOrderCmd) { }
    }

    public class ConnectorFormat
    {
        public MsoTriState BeginConnected { get; private set; } = MsoTriState.msoFalse;
        public MsoTriState EndConnected { get; private set; } = MsoTriState.msoFalse;
        public Shape BeginConnectedShape { get; private set; }
        public Shape EndConnectedShape { get; private set; }
        public void BeginConnect(Shape ConnectedShape, int ConnectionSite) { BeginConnectedShape = ConnectedShape; BeginConnected = MsoTriState.msoTrue; }
        public void EndConnect(Shape ConnectedShape, int ConnectionSite) { EndConnectedShape = ConnectedShape; EndConnected = MsoTriState.msoTrue; }
    }

    // Several drawing objects selected together on a sheet.
    public class DrawingObjects : StandInCollection<Shape>
    {
        internal DrawingObjects(IEnumerable<Shape> shapes) { items.AddRange(shapes); }
    }

    public class ShapeRange : StandInCollection<Shape>
    {
        internal ShapeRange(IEnumerable<Shape> shapes) { items.AddRange(shapes); }
        Shape First => items[0];
        public string Name { get => First.Name; set => First.Name = value; }
        public string AlternativeText { get => First.AlternativeText; set { foreach (var shape in items) shape.AlternativeText = value; } }
        public float Left { get => First.Left; set { foreach (var shape in items) shape.Left = value; } }
        public float Top { get => First.Top; set { foreach (var shape in items) shape.Top = value; } }
        public Shape ParentGroup => First.ParentGroup;
        public void Delete() { foreach (var shape in items) shape.Delete(); }
        public void Select(object Replace = null) => First.Select(Replace);

        public Shape Group()
        {
            var owner = First.owner;
            var group = new Shape(owner, MsoShapeType.msoGroup) { members = items.ToList() };
            owner.Place(group, items.Min(s => s.Left), items.Min(s => s.Top), items.Max(s => s.Left + s.Width) - items.Min(s => s.Left), items.Max(s => s.Top + s.Height) - items.Min(s => s.Top));
            foreach (var shape in items) { owner.Forget(shape); shape.group = group; }
            return group;
        }
    }

    public class GroupShapes : StandInCollection<Shape>
    {
        internal GroupShapes(IEnumerable<Shape> shapes) { items.AddRange(shapes); }
        protected override string NameOf(Shape item) => item.Name;
    }

    public class ChartObjects : StandInCollection<ChartObject>
    {
        readonly Worksheet sheet;
        internal ChartObjects(Worksheet sheet, IEnumerable<ChartObject> charts) { this.sheet = sheet; Parent = sheet; items.AddRange(charts); }

        public ChartObject Add(double Left, double Top, double Width, double Height) =>
            sheet.Shapes.AddChart2(-1, null, Left, Top, Width, Height).chartObject;

        public void Delete() { foreach (var chart in items) chart.Delete(); }
        protected override string NameOf(ChartObject item) => item.Name;
    }

    public class ChartObject
    {
        internal ChartObject(Shape shape) { ShapeRange = new ShapeRange(new[] { shape }); this.shape = shape; Chart = new Chart(((Worksheet)shape.owner.Parent).Owner, this); }
        readonly Shape shape;

        public Chart Chart { get; }
        public ShapeRange ShapeRange { get; }
        public object Parent => Owner;
        internal Worksheet Owner => (Worksheet)shape.owner.Parent;
        public Application Application => Owner.Application;
        public string Name { get => shape.Name; set => shape.Name = value; }
        public double Left { get => shape.Left; set => shape.Left = (float)value; }
        public double Top { get => shape.Top; set => shape.Top = (float)value; }
        public double Width { get => shape.Width; set => shape.Width = (float)value; }
        public double Height { get => shape.Height; set => shape.Height = (float)value; }
        public object Placement { get => shape.Placement; set => shape.Placement = (XlPlacement)Convert.ToInt32(value); }
        public bool Visible { get => shape.Visible != MsoTriState.msoFalse; set => shape.Visible = value ? MsoTriState.msoTrue : MsoTriState.msoFalse; }
        public Range TopLeftCell => shape.TopLeftCell;
        public Range BottomRightCell => shape.BottomRightCell;
        public int Index => Owner.Shapes.Where(s => s.chartObject != null).ToList().IndexOf(shape) + 1;
        public object Select(object Replace = null) { Owner.Application.selection = this; return true; }
        public object Activate() => Select();
        public object Delete() { shape.Delete(); return true; }
        public object Copy() => throw StandIn.Cannot("copy to the clipboard");
        public object CopyPicture(object Appearance = null, object Format = null) => throw StandIn.Cannot("render a chart as a picture");
    }

    public interface _Chart
    {
        object SeriesCollection(object Index = null);
        object Axes(object Type = null, XlAxisGroup AxisGroup = XlAxisGroup.xlPrimary);
        object ChartGroups(object Index = null);
    }

    public class Chart : _Chart
    {
        readonly Dictionary<(XlAxisType, XlAxisGroup), Axis> axes = new Dictionary<(XlAxisType, XlAxisGroup), Axis>();
        readonly List<Series> series = new List<Series>();
        readonly Workbook workbook;
        readonly ChartObject chartObject;

        internal Chart(Workbook workbook, ChartObject chartObject)
        {
            this.workbook = workbook; this.chartObject = chartObject;
            Shapes = new Shapes(this);
            axes[(XlAxisType.xlCategory, XlAxisGroup.xlPrimary)] = new Axis(this, XlAxisType.xlCategory);
            axes[(XlAxisType.xlValue, XlAxisGroup.xlPrimary)] = new Axis(this, XlAxisType.xlValue);
        }

        public object Parent => (object)chartObject ?? workbook;
        public Application Application => workbook.Application;
        public Shapes Shapes { get; }
        public string Name { get; set; } = "Chart";
        public XlChartType ChartType { get; set; } = XlChartType.xlColumnClustered;
        public int ChartStyle { get; set; } = 201;
        public bool HasTitle { get; set; }
        public bool HasLegend { get; set; } = true;
        public bool HasDataTable { get; set; }
        public bool PlotVisibleOnly { get; set; } = true;
        public XlSheetVisibility Visible { get; set; } = XlSheetVisibility.xlSheetVisible;
        public bool ProtectContents { get; private set; }
        public bool ProtectDrawingObjects { get; private set; }
        public bool ProtectionMode { get; private set; }
        public object DisplayBlanksAs { get; set; } = (int)XlDisplayBlanksAs.xlNotPlotted;
        public ChartTitle ChartTitle { get; } = new ChartTitle();
        public Legend Legend { get; } = new Legend();
        public PlotArea PlotArea { get; } = new PlotArea();
        public ChartArea ChartArea { get; } = new ChartArea();
        public DataTable DataTable { get; } = new DataTable();
        public int Index => chartObject?.Index ?? workbook.Charts.Cast<object>().ToList().IndexOf(this) + 1;

        [IndexerName("HasAxis")]
        public bool this[XlAxisType Index1, XlAxisGroup Index2 = XlAxisGroup.xlPrimary]
        {
            get => axes.ContainsKey((Index1, Index2));
            set { if (value) { if (!axes.ContainsKey((Index1, Index2))) axes[(Index1, Index2)] = new Axis(this, Index1); } else axes.Remove((Index1, Index2)); }
        }

        public object Axes(object Type = null, XlAxisGroup AxisGroup = XlAxisGroup.xlPrimary)
        {
            if (Type == null) return new Axes(axes.Values);
            return axes.TryGetValue(((XlAxisType)Convert.ToInt32(Type), AxisGroup), out var axis) ? axis : throw new COMException("Method 'Axes' of object '_Chart' failed");
        }

        public object SeriesCollection(object Index = null)
        {
            var collection = new SeriesCollection(this, series);
            return Index == null ? collection : (object)collection[Index];
        }

        public object ChartGroups(object Index = null)
        {
            var groups = new ChartGroups(series.Select(s => s.AxisGroup).Distinct().Select(group => new ChartGroup(this, group)));
            return Index == null ? groups : (object)groups[Convert.ToInt32(Index)];
        }

        internal Series NewSeries() { var added = new Series(this) { Name = "Series" + (series.Count + 1) }; series.Add(added); return added; }
        internal void Forget(Series removed) => series.Remove(removed);

        /// <summary>One series per column of the source (or per row with xlRows), named after its first cell when that is text.</summary>
        public void SetSourceData(Range Source, object PlotBy = null)
        {
            series.Clear();
            var values = Source.Value as object[,];
            if (values == null) { var single = NewSeries(); single.Values = new[] { Source.Value }; return; }
            var byRows = PlotBy != null && Convert.ToInt32(PlotBy) == (int)XlRowCol.xlRows;
            int outer = byRows ? values.GetLength(0) : values.GetLength(1), inner = byRows ? values.GetLength(1) : values.GetLength(0);
            for (var i = 1; i <= outer; i++)
            {
                var column = Enumerable.Range(1, inner).Select(j => byRows ? values[i, j] : values[j, i]).ToList();
                var added = NewSeries();
                if (column.Count > 1 && column[0] is string header) { added.Name = header; column.RemoveAt(0); }
                added.Values = column.ToArray();
            }
        }

        public void ApplyDataLabels(object Type = null, object LegendKey = null, object AutoText = null, object HasLeaderLines = null) { foreach (var s in series) s.HasDataLabels = true; }
        public void ClearToMatchStyle() { }
        public object Select(object Replace = null) { Application.selection = this; return true; }
        public object Activate() { workbook.activeSheet = (object)chartObject == null ? this : workbook.activeSheet; return true; }
        public void Delete() { if (chartObject != null) chartObject.Delete(); else Sheets.All(workbook).Remove(this); }
        public void Protect(object Password = null, object DrawingObjects = null, object Contents = null, object Scenarios = null, object UserInterfaceOnly = null) { ProtectContents = true; ProtectDrawingObjects = true; ProtectionMode = UserInterfaceOnly != null && Convert.ToBoolean(UserInterfaceOnly); }
        public void Unprotect(object Password = null) { ProtectContents = ProtectDrawingObjects = ProtectionMode = false; }
        public void Paste(object Type = null) => throw StandIn.Cannot("paste from the clipboard");
        public object Pictures(object Index = null) => throw StandIn.Cannot("hold pictures in a chart");
        public bool Export(string Filename, object FilterName = null, object Interactive = null) => throw StandIn.Cannot("render a chart to " + Filename);
        public object CopyPicture(XlPictureAppearance Appearance = XlPictureAppearance.xlScreen, XlCopyPictureFormat Format = XlCopyPictureFormat.xlPicture, object Size = null) =>
            throw StandIn.Cannot("render a chart as a picture");
        public void Copy(object Before = null, object After = null) => throw StandIn.Cannot("copy a chart sheet");
        public void Move(object Before = null, object After = null) { }
    }

    public class ChartGroup
    {
        internal ChartGroup(Chart chart, XlAxisGroup group) { Owner = chart; AxisGroup = group; }
        internal Chart Owner { get; }
        public object Parent => Owner;
        public XlAxisGroup AxisGroup { get; }
        public int GapWidth { get; set; } = 150;
        public int Overlap { get; set; }
        public bool HasSeriesLines { get; set; }
        public object SeriesCollection(object Index = null) => Owner.SeriesCollection(Index);
    }

    public class ChartGroups : IEnumerable
    {
        readonly List<ChartGroup> groups;
        internal ChartGroups(IEnumerable<ChartGroup> groups) { this.groups = groups.ToList(); }
        public int Count => groups.Count;
        [IndexerName("Item")] public ChartGroup this[object Index] => groups[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => groups.GetEnumerator();
    }

    public class SeriesCollection : IEnumerable
    {
        readonly Chart chart;
        readonly List<Series> series;
        internal SeriesCollection(Chart chart, List<Series> series) { this.chart = chart; this.series = series; }

        public object Parent => Owner;
        internal Chart Owner => chart;
        public int Count => series.Count;

        // Item is a method, as in Excel (a call may stand alone to probe for a series); the
        // indexer stays the collection's default member.
        [IndexerName("_Default")]
        public Series this[object Index] => Item(Index);

        public Series Item(object Index) =>
            (Index is string name ? series.FirstOrDefault(s => s.Name == name) : series.ElementAtOrDefault(Convert.ToInt32(Index) - 1))
            ?? throw new COMException("Invalid Parameter", unchecked((int)0x80070057));

        public Series NewSeries() => chart.NewSeries();

        public Series Add(object Source, XlRowCol Rowcol = XlRowCol.xlColumns, object SeriesLabels = null, object CategoryLabels = null, object Replace = null)
        {
            var added = chart.NewSeries();
            added.Values = Source;
            return added;
        }

        public IEnumerator GetEnumerator() => series.ToList().GetEnumerator();
    }

    public class Series
    {
        readonly Chart chart;
        readonly List<Point> points = new List<Point>();
        object values = new object[0];

        internal Series(Chart chart) { this.chart = chart; ChartType = chart.ChartType; }

        public object Parent => Owner;
        internal Chart Owner => chart;
        public string Name { get; set; }
        public XlChartType ChartType { get; set; }
        public XlAxisGroup AxisGroup { get; set; } = XlAxisGroup.xlPrimary;
        public object XValues { get; set; } = new object[0];
        public string Formula { get; set; } = "";
        public int PlotOrder { get; set; } = 1;
        public bool HasDataLabels { get; set; }
        public bool HasErrorBars { get; set; }
        public bool HasLeaderLines { get; set; }
        public XlMarkerStyle MarkerStyle { get; set; } = XlMarkerStyle.xlMarkerStyleAutomatic;
        public int MarkerSize { get; set; } = 5;
        public int MarkerBackgroundColor { get; set; }
        public XlColorIndex MarkerBackgroundColorIndex { get; set; } = XlColorIndex.xlColorIndexAutomatic;
        public int MarkerForegroundColor { get; set; }
        public XlColorIndex MarkerForegroundColorIndex { get; set; } = XlColorIndex.xlColorIndexAutomatic;
        public ChartFormat Format { get; } = new ChartFormat();
        public Border Border { get; } = new BorderModel();
        public Interior Interior { get; } = new Interior();
        public ChartFillFormat Fill { get; } = new ChartFillFormat();
        public ErrorBars ErrorBars { get; } = new ErrorBars();
        public LeaderLines LeaderLines { get; } = new LeaderLines();
        DataLabels dataLabels;

        public object Values
        {
            get => values;
            set
            {
                values = value is Range range ? range.Value : value;
                var count = values is Array array ? array.Length : 1;
                while (points.Count < count) points.Add(new Point(this));
                if (points.Count > count) points.RemoveRange(count, points.Count - count);
            }
        }

        public object Points(object Index = null) => Index == null ? new Points(points) : (object)points[Convert.ToInt32(Index) - 1];
        public object DataLabels(object Index = null) => Index == null ? dataLabels ?? (dataLabels = new DataLabels(points)) : (object)points[Convert.ToInt32(Index) - 1].DataLabel;
        public object ApplyDataLabels(object Type = null, object LegendKey = null, object AutoText = null, object HasLeaderLines = null) { HasDataLabels = true; return true; }

        public object ErrorBar(XlErrorBarDirection Direction, XlErrorBarInclude Include, XlErrorBarType Type, object Amount = null, object MinusValues = null)
        {
            HasErrorBars = Include != XlErrorBarInclude.xlErrorBarIncludeNone;
            return true;
        }

        public object Delete() { chart.Forget(this); return true; }
        public object Select() { chart.Application.selection = this; return true; }
    }

    public class ChartFillFormat : FillFormat { public void OneColorGradient(int Style, int Variant, float Degree) => Type = MsoFillType.msoFillGradient; }
    public class Trendline { public Border Border { get; } = new BorderModel(); public ChartFormat Format { get; } = new ChartFormat(); public void Delete() { } }
    public class DropLines { public Border Border { get; } = new BorderModel(); public ChartFormat Format { get; } = new ChartFormat(); public void Delete() { } }
    public class ErrorBars { public Border Border { get; } = new BorderModel(); public XlEndStyleCap EndStyle { get; set; } = XlEndStyleCap.xlCap; public ChartFormat Format { get; } = new ChartFormat(); public void Delete() { } }
    public class LeaderLines { public Border Border { get; } = new BorderModel(); public ChartFormat Format { get; } = new ChartFormat(); public void Delete() { } }

    public class Points : IEnumerable
    {
        readonly List<Point> points;
        internal Points(List<Point> points) { this.points = points; }
        public int Count => points.Count;
        [IndexerName("Item")] public Point this[int Index] => points[Index - 1];
        public IEnumerator GetEnumerator() => points.ToList().GetEnumerator();
    }

    public class Point
    {
        internal Point(Series series) { Owner = series; }
        internal Series Owner { get; }
        public object Parent => Owner;
        public bool HasDataLabel { get; set; }
        public DataLabel DataLabel { get; } = new DataLabel();
        public Border Border { get; } = new BorderModel();
        public Interior Interior { get; } = new Interior();
        public ChartFillFormat Fill { get; } = new ChartFillFormat();
        public ChartFormat Format { get; } = new ChartFormat();
        public XlMarkerStyle MarkerStyle { get; set; } = XlMarkerStyle.xlMarkerStyleAutomatic;
        public int MarkerBackgroundColor { get; set; }
        public XlColorIndex MarkerBackgroundColorIndex { get; set; } = XlColorIndex.xlColorIndexAutomatic;
        public int MarkerForegroundColor { get; set; }
        public XlColorIndex MarkerForegroundColorIndex { get; set; } = XlColorIndex.xlColorIndexAutomatic;
        public double Left { get; set; }
        public double Top { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public object _ApplyDataLabels(XlDataLabelsType Type = XlDataLabelsType.xlDataLabelsShowValue, object IMsoLegendKey = null, object AutoText = null, object HasLeaderLines = null) { HasDataLabel = Type != XlDataLabelsType.xlDataLabelsShowNone; return true; }
        public object ApplyDataLabels(XlDataLabelsType Type = XlDataLabelsType.xlDataLabelsShowValue, object LegendKey = null, object AutoText = null, object HasLeaderLines = null) => _ApplyDataLabels(Type, LegendKey, AutoText, HasLeaderLines);
        public object Select() => true;
        public object Delete() => true;
    }

    /// <summary>What the formatted parts of a chart share: a border, an interior, a font and formats.</summary>
    public abstract class ChartElement
    {
        protected ChartElement() { Font = new Font { Parent = this }; }
        public Border Border { get; } = new BorderModel();
        public Interior Interior { get; } = new Interior();
        public ChartFillFormat Fill { get; } = new ChartFillFormat();
        public Font Font { get; }
        public ChartFormat Format { get; } = new ChartFormat();
        public double Left { get; set; }
        public double Top { get; set; }
        public double Width { get; set; } = 360;
        public double Height { get; set; } = 216;
        public object Select() => true;
    }

    public class DataLabel : ChartElement
    {
        public string Text { get; set; } = "";
        public string Caption { get => Text; set => Text = value; }
        public object Position { get; set; } = (int)XlDataLabelPosition.xlLabelPositionBestFit;
        public bool NumberFormatLinked { get; set; } = true;
        public object NumberFormat { get; set; } = "General";
        public bool ShowValue { get; set; } = true;
        public bool ShowSeriesName { get; set; }
        public bool ShowCategoryName { get; set; }
        public object Delete() => true;
    }

    /// <summary>The data labels of a series: their shared format, and each point's label in turn.</summary>
    public class DataLabels : ChartElement, IEnumerable
    {
        readonly List<Point> points = new List<Point>();
        internal DataLabels(List<Point> points) { this.points = points; }
        public DataLabels() { }
        public int Count => points.Count;
        public IEnumerator GetEnumerator() => points.Select(point => point.DataLabel).ToList().GetEnumerator();
        public object Position { get; set; } = (int)XlDataLabelPosition.xlLabelPositionBestFit;
        public bool NumberFormatLinked { get; set; } = true;
        public object NumberFormat { get; set; } = "General";
        public bool ShowValue { get; set; } = true;
        public bool ShowSeriesName { get; set; }
        public bool ShowCategoryName { get; set; }
        public object Delete() => true;
    }

    public class ChartTitle : ChartElement
    {
        public string Text { get; set; } = "";
        public string Formula { get; set; } = "";
        public string Caption { get => Text; set => Text = value; }
        public XlChartElementPosition Position { get; set; } = XlChartElementPosition.xlChartElementPositionAutomatic;
        public object Delete() => true;
    }

    public class AxisTitle : ChartElement
    {
        public string Text { get; set; } = "";
        public string Caption { get => Text; set => Text = value; }
        public object Delete() => true;
    }

    public class Legend : ChartElement
    {
        readonly List<LegendEntry> entries = new List<LegendEntry>();
        public XlLegendPosition Position { get; set; } = XlLegendPosition.xlLegendPositionBottom;
        public bool IncludeInLayout { get; set; } = true;
        public object LegendEntries(object Index = null) => Index == null ? (object)entries : entries.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
        public object Delete() => true;
    }

    public class LegendEntry { public LegendKey LegendKey { get; } = new LegendKey(); public Font Font { get; } = new Font(); public object Delete() => true; }
    public class LegendKey : ChartElement { }
    public class PlotArea : ChartElement { public double InsideLeft { get; set; } public double InsideTop { get; set; } public double InsideWidth { get; set; } = 300; public double InsideHeight { get; set; } = 180; }
    public class ChartArea : ChartElement { public object Clear() => true; public object Copy() => throw StandIn.Cannot("copy to the clipboard"); }
    public class DataTable : ChartElement { public bool ShowLegendKey { get; set; } public object Delete() => true; }
    public class Gridlines : ChartElement { public object Delete() => true; }
    public class TickLabels { public Font Font { get; } = new Font(); public ChartFormat Format { get; } = new ChartFormat(); public object NumberFormat { get; set; } = "General"; public int Offset { get; set; } = 100; public object Orientation { get; set; } }
    public class DisplayUnitLabel : ChartElement { public string Text { get; set; } = ""; }

    public class Axes : IEnumerable
    {
        readonly List<Axis> axes;
        internal Axes(IEnumerable<Axis> axes) { this.axes = axes.ToList(); }
        public int Count => axes.Count;
        [IndexerName("Item")] public Axis this[XlAxisType Type, XlAxisGroup AxisGroup = XlAxisGroup.xlPrimary] => axes.First(axis => axis.Type == Type && axis.AxisGroup == AxisGroup);
        public IEnumerator GetEnumerator() => axes.GetEnumerator();
    }

    public class Axis
    {
        internal Axis(Chart chart, XlAxisType type) { Owner = chart; Type = type; }
        internal Chart Owner { get; }
        public object Parent => Owner;
        public XlAxisType Type { get; }
        public XlAxisGroup AxisGroup { get; set; } = XlAxisGroup.xlPrimary;
        public bool HasTitle { get; set; }
        public AxisTitle AxisTitle { get; } = new AxisTitle();
        public bool HasMajorGridlines { get; set; }
        public bool HasMinorGridlines { get; set; }
        public Gridlines MajorGridlines { get; } = new Gridlines();
        public Gridlines MinorGridlines { get; } = new Gridlines();
        public XlTickMark MajorTickMark { get; set; } = XlTickMark.xlTickMarkOutside;
        public XlTickMark MinorTickMark { get; set; } = XlTickMark.xlTickMarkNone;
        public XlTickLabelPosition TickLabelPosition { get; set; } = XlTickLabelPosition.xlTickLabelPositionNextToAxis;
        public TickLabels TickLabels { get; } = new TickLabels();
        public double MaximumScale { get; set; } = 100;
        public double MinimumScale { get; set; }
        public bool MaximumScaleIsAuto { get; set; } = true;
        public bool MinimumScaleIsAuto { get; set; } = true;
        public double MajorUnit { get; set; } = 10;
        public bool ReversePlotOrder { get; set; }
        public bool AxisBetweenCategories { get; set; } = true;
        public XlAxisCrosses Crosses { get; set; } = XlAxisCrosses.xlAxisCrossesAutomatic;
        public double CrossesAt { get; set; }
        public bool HasDisplayUnitLabel { get; set; }
        public DisplayUnitLabel DisplayUnitLabel { get; } = new DisplayUnitLabel();
        public Border Border { get; } = new BorderModel();
        public ChartFormat Format { get; } = new ChartFormat();
        public double Left { get; set; }
        public double Top { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public object Delete() { Owner[Type, AxisGroup] = false; return true; }
        public object Select() => true;
    }

    public class Picture
    {
        public string Name { get; set; }
        public double Left { get; set; }
        public double Top { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public object Delete() => true;
    }

    public class Pictures : IEnumerable
    {
        readonly Worksheet sheet;
        internal Pictures(Worksheet sheet) { this.sheet = sheet; }
        public int Count => sheet.Shapes.Count(shape => shape.Type == MsoShapeType.msoPicture);
        [IndexerName("Item")] public object this[object Index] => sheet.Shapes.Where(shape => shape.Type == MsoShapeType.msoPicture).ElementAt(Convert.ToInt32(Index) - 1);
        public Picture Insert(string Filename, object Converter = null) => throw StandIn.Cannot("read the picture " + Filename);
        public object Paste(object Link = null) => throw StandIn.Cannot("paste from the clipboard");
        public IEnumerator GetEnumerator() => sheet.Shapes.Where(shape => shape.Type == MsoShapeType.msoPicture).GetEnumerator();
    }
}
