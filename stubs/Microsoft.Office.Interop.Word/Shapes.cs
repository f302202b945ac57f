// Stands in for Word's tables and shapes (Microsoft.Office.Interop.Word): Office is a host these machines lack. A table
// is anchored at a range of the document and holds a text per cell; shapes hold their size and anchor.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
    public class Table
    {
        readonly Document document;
        internal readonly List<Row> rows = new List<Row>();

        internal Table(Document document, Range anchor, int rowCount, int columnCount)
        {
            this.document = document; Anchor = anchor;
            for (var r = 1; r <= rowCount; r++)
            {
                var row = new Row(this);
                for (var c = 1; c <= columnCount; c++) row.cells.Add(new Cell(this, row, c, new Range(new Story(document, anchor.StoryType) { Text = "\r" }, 0, 0)));
                rows.Add(row);
            }
        }

        internal Range Anchor { get; }
        internal IEnumerable<Cell> AllCells => rows.SelectMany(row => row.cells);
        internal bool Contains(Range range) => AllCells.Any(cell => cell.Range.story == range.story) || (range.story == Anchor.story && range.Start >= Anchor.Start && range.Start <= Anchor.End && Anchor.End > Anchor.Start);

        public Range Range => Anchor;
        public Rows Rows => new Rows(rows);
        public int NestingLevel => 1;
        public object Style { get; set; }
        public string Title { get; set; } = "";
        public string Descr { get; set; } = "";
        public Cell Cell(int Row, int Column) => rows[Row - 1].cells[Column - 1];
        public void Delete() => document.tables.Remove(this);
        public void Select() => Anchor.Select();
        public Borders Borders { get; } = new Borders();
    }

    public class Tables : StandInCollection<Table>
    {
        readonly Document document;
        internal Tables(Document document, IEnumerable<Table> tables) { this.document = document; items.AddRange(tables); }

        public Table Add(Range Range, int NumRows, int NumColumns, object DefaultTableBehavior = null, object AutoFitBehavior = null)
        {
            var anchor = Range.Duplicate;
            anchor.Text = "";
            var table = new Table(document, anchor, NumRows, NumColumns);
            document.tables.Add(table);
            items.Add(table);
            return table;
        }

        public int NestingLevel => 1;
    }

    public class Row
    {
        readonly Table table;
        internal readonly List<Cell> cells = new List<Cell>();
        internal Row(Table table) { this.table = table; }
        public Cells Cells => new Cells(cells);
        public int Index => table.rows.IndexOf(this) + 1;
        public float Height { get; set; } = 14;
        public WdRowHeightRule HeightRule { get; set; } = WdRowHeightRule.wdRowHeightAtLeast;
        public Range Range => table.Range;
        public void Delete() => table.rows.Remove(this);
    }

    public class Rows : StandInCollection<Row>
    {
        internal Rows(IEnumerable<Row> rows) { items.AddRange(rows); }
        public float Height { get => items[0].Height; set { foreach (var row in items) row.Height = value; } }
        public WdRowHeightRule HeightRule { get => items[0].HeightRule; set { foreach (var row in items) row.HeightRule = value; } }
        public Row First => items.FirstOrDefault();
        public Row Last => items.LastOrDefault();
    }

    public class Cell
    {
        readonly Table table;
        readonly Row row;
        internal Cell(Table table, Row row, int column, Range range) { this.table = table; this.row = row; ColumnIndex = column; Range = range; }
        public Range Range { get; }
        public int RowIndex => row.Index;
        public int ColumnIndex { get; }
        public Borders Borders { get; } = new Borders();
        public float TopPadding { get; set; }
        public float BottomPadding { get; set; }
        public float LeftPadding { get; set; } = 5.4f;
        public float RightPadding { get; set; } = 5.4f;
        public float Width { get; set; } = 72;
        public float Height { get; set; } = 14;
        public WdRowHeightRule HeightRule { get; set; } = WdRowHeightRule.wdRowHeightAtLeast;
        public object Parent => Owner;
        internal Table Owner => table;
        public void Select() => Range.Select();
    }

    public class Cells : StandInCollection<Cell>
    {
        internal Cells(IEnumerable<Cell> cells) { items.AddRange(cells); }
        public float Height { get => items[0].Height; set { foreach (var cell in items) cell.Height = value; } }
    }

    public class PictureFormat
    {
        public float CropLeft { get; set; }
        public float CropTop { get; set; }
        public float CropRight { get; set; }
        public float CropBottom { get; set; }
        public float Brightness { get; set; } = 0.5f;
        public float Contrast { get; set; } = 0.5f;
        public Crop Crop { get; } = new Crop();
    }

    public class WrapFormat
    {
        public WdWrapType Type { get; set; } = WdWrapType.wdWrapSquare;
        public WdWrapSideType Side { get; set; } = WdWrapSideType.wdWrapBoth;
        public float DistanceTop { get; set; }
        public float DistanceBottom { get; set; }
        public float DistanceLeft { get; set; } = 9;
        public float DistanceRight { get; set; } = 9;
        public int AllowOverlap { get; set; } = -1;
    }

    public class TextFrame
    {
        internal TextFrame(Document document) { TextRange = new Range(new Story(document, WdStoryType.wdTextFrameStory) { Text = "\r" }, 0, 0); }
        public Range TextRange { get; }
        public Range ContainingRange => new Range(TextRange.story, 0, TextRange.story.Text.Length);
        public int HasText => TextRange.story.Text.Trim('\r').Length > 0 ? -1 : 0;
        public float MarginLeft { get; set; } = 7.2f;
        public float MarginRight { get; set; } = 7.2f;
        public float MarginTop { get; set; } = 3.6f;
        public float MarginBottom { get; set; } = 3.6f;
    }

    public class InlineShape
    {
        readonly Document document;
        internal InlineShape(Document document, Range anchor, WdInlineShapeType type) { this.document = document; Anchor = anchor; Type = type; }

        internal Range Anchor { get; }
        public Application Application => document.Application;
        public object Parent => Owner;
        internal Document Owner => document;
        public Range Range => Anchor;
        public WdInlineShapeType Type { get; }
        public float Width { get; set; } = 100;
        public float Height { get; set; } = 100;
        public float ScaleWidth { get; set; } = 100;
        public float ScaleHeight { get; set; } = 100;
        public MsoTriState LockAspectRatio { get; set; } = MsoTriState.msoTrue;
        public string AlternativeText { get; set; } = "";
        public string Title { get; set; } = "";
        public int AnchorID { get; } = ++ids;
        public int EditID { get; } = ids;
        static int ids;
        public PictureFormat PictureFormat { get; } = new PictureFormat();
        public Borders Borders { get; } = new Borders();
        public void Delete() => document.inlineShapes.Remove(this);
        public void Select() => Anchor.Select();

        public Shape ConvertToShape()
        {
            Delete();
            var shape = document.Shapes.Place(new Shape(document, MsoShapeType.msoPicture, Anchor), 0, 0, Width, Height);
            shape.AlternativeText = AlternativeText; shape.Title = Title;
            return shape;
        }
    }

    public class InlineShapes : StandInCollection<InlineShape>
    {
        readonly Document document;
        readonly Range scope;
        internal InlineShapes(Document document, IEnumerable<InlineShape> shapes, Range scope = null) { this.document = document; this.scope = scope; items.AddRange(shapes); }

        public InlineShape AddPicture(string FileName, object LinkToFile = null, object SaveWithDocument = null, object Range = null)
        {
            if (!System.IO.File.Exists(FileName)) throw new COMException("The picture file " + FileName + " was not found.");
            var at = (Range as Range ?? scope ?? document.Range(0, 0)).Duplicate;
            at.Collapse(WdCollapseDirection.wdCollapseStart);
            var shape = new InlineShape(document, at, LinkToFile != null && Convert.ToBoolean(LinkToFile) ? WdInlineShapeType.wdInlineShapeLinkedPicture : WdInlineShapeType.wdInlineShapePicture);
            document.inlineShapes.Add(shape);
            items.Add(shape);
            return shape;
        }
    }

    public class Shape
    {
        readonly Document document;
        static int ids;

        internal Shape(Document document, MsoShapeType type, Range anchor) { this.document = document; Type = type; Anchor = anchor; ID = ++ids; AnchorID = ID; }

        public Application Application => document.Application;
        public object Parent => Owner;
        internal Document Owner => document;
        public MsoShapeType Type { get; }
        public Range Anchor { get; }
        public int ID { get; }
        public int AnchorID { get; }
        public string Name { get; set; }
        public string Title { get; set; } = "";
        public string AlternativeText { get; set; } = "";
        public float Left { get; set; }
        public float Top { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public float LeftRelative { get; set; } = (float)WdShapePositionRelative.wdShapePositionRelativeNone;
        public float TopRelative { get; set; } = (float)WdShapePositionRelative.wdShapePositionRelativeNone;
        public WdRelativeHorizontalPosition RelativeHorizontalPosition { get; set; } = WdRelativeHorizontalPosition.wdRelativeHorizontalPositionColumn;
        public WdRelativeVerticalPosition RelativeVerticalPosition { get; set; } = WdRelativeVerticalPosition.wdRelativeVerticalPositionParagraph;
        public MsoTriState Visible { get; set; } = MsoTriState.msoTrue;
        public MsoTriState LockAspectRatio { get; set; } = MsoTriState.msoFalse;
        public int LockAnchor { get; set; }
        public WrapFormat WrapFormat { get; } = new WrapFormat();
        public PictureFormat PictureFormat { get; } = new PictureFormat();
        public TextFrame TextFrame => textFrame ?? (textFrame = new TextFrame(document));
        TextFrame textFrame;
        internal List<Shape> members;
        public GroupShapes GroupItems => members != null ? new GroupShapes(members) : throw new COMException("This shape is not a group.");
        public int ZOrderPosition => document.Shapes.IndexOf(this);
        public void ZOrder(MsoZOrderCmd ZOrderCmd) { }
        public void Delete() => document.Shapes.Forget(this);
        public void Select(object Replace = null) => Anchor.Select();
        public void ScaleHeight(float Factor, MsoTriState RelativeToOriginalSize, object Scale = null) => Height *= Factor;
        public void ScaleWidth(float Factor, MsoTriState RelativeToOriginalSize, object Scale = null) => Width *= Factor;
        public void PickUp() => document.Application.pickedUp = this;
        public void Apply() { var source = document.Application.pickedUp ?? throw new COMException("No format was picked up."); WrapFormat.Type = source.WrapFormat.Type; }

        public Shape Duplicate()
        {
            var copy = document.Shapes.Place(new Shape(document, Type, Anchor.Duplicate), Left + 10, Top + 10, Width, Height);
            copy.Title = Title; copy.AlternativeText = AlternativeText;
            return copy;
        }

        public InlineShape ConvertToInlineShape()
        {
            Delete();
            var inline = new InlineShape(document, Anchor.Duplicate, WdInlineShapeType.wdInlineShapePicture) { Width = Width, Height = Height, AlternativeText = AlternativeText, Title = Title };
            document.inlineShapes.Add(inline);
            return inline;
        }
    }

    public partial class Application { internal Shape pickedUp; }

    public class Shapes : StandInCollection<Shape>
    {
        readonly Document document;
        internal Shapes(Document document) { this.document = document; Parent = document; }

        internal Shape Place(Shape shape, float left, float top, float width, float height)
        {
            shape.Left = left; shape.Top = top; shape.Width = width; shape.Height = height;
            if (string.IsNullOrEmpty(shape.Name)) shape.Name = (shape.Type == MsoShapeType.msoTextBox ? "Text Box " : shape.Type == MsoShapeType.msoPicture ? "Picture " : "Rectangle ") + shape.ID;
            items.Add(shape);
            return shape;
        }

        Range AnchorOf(object anchor) => (anchor as Range)?.Duplicate ?? document.Range(0, 0);

        public Shape AddShape(int Type, float Left, float Top, float Width, float Height, object Anchor = null) =>
            Place(new Shape(document, MsoShapeType.msoAutoShape, AnchorOf(Anchor)), Left, Top, Width, Height);

        public Shape AddTextbox(MsoTextOrientation Orientation, float Left, float Top, float Width, float Height, object Anchor = null) =>
            Place(new Shape(document, MsoShapeType.msoTextBox, AnchorOf(Anchor)), Left, Top, Width, Height);

        public Shape AddPicture(string FileName, object LinkToFile = null, object SaveWithDocument = null, object Left = null, object Top = null, object Width = null, object Height = null, object Anchor = null)
        {
            if (!System.IO.File.Exists(FileName)) throw new COMException("The picture file " + FileName + " was not found.");
            return Place(new Shape(document, MsoShapeType.msoPicture, AnchorOf(Anchor)), Convert.ToSingle(Left ?? 0), Convert.ToSingle(Top ?? 0), Convert.ToSingle(Width ?? 100), Convert.ToSingle(Height ?? 100));
        }

        public ShapeRange Range(object Index) => new ShapeRange(Index is Array array ? array.Cast<object>().Select(index => this[index]) : new[] { this[Index] });
        internal void Forget(Shape shape) => items.Remove(shape);
        protected override string NameOf(Shape item) => item.Name;
    }

    public class ShapeRange : StandInCollection<Shape>
    {
        internal ShapeRange(IEnumerable<Shape> shapes) { items.AddRange(shapes); }
        public void Select(object Replace = null) { if (items.Count > 0) items[0].Select(Replace); }
        public void Delete() { foreach (var shape in items.ToList()) shape.Delete(); }
        public string Name => items[0].Name;
    }

    public class GroupShapes : StandInCollection<Shape>
    {
        internal GroupShapes(IEnumerable<Shape> shapes) { items.AddRange(shapes); }
    }
}
