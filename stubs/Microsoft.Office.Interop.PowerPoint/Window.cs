// Stands in for PowerPoint's windows and selection (Microsoft.Office.Interop.PowerPoint): Office is a host these
// machines lack. A window is a record of what it shows and what is selected in it; nothing is on a screen.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    public partial class Application
    {
        internal Shape PickedUp;
    }

    public class DocumentWindows : StandInCollection<DocumentWindow>
    {
        internal DocumentWindow LastActive => items.LastOrDefault(window => window.active) ?? items.LastOrDefault();
        public void Arrange(int arrangeStyle = 1) { }
        internal void Forget(DocumentWindow window) => items.Remove(window);
    }

    public class DocumentWindow
    {
        internal bool active;
        static int nextHwnd = 100;

        internal DocumentWindow(Presentation presentation)
        {
            Presentation = presentation;
            Selection = new Selection(this);
            View = new View(this);
            Panes = new Panes(this);
        }

        public Presentation Presentation { get; }
        public Application Application => Presentation.Application;
        public object Parent => Owner;
        internal Application Owner => Application;
        public Selection Selection { get; private set; }
        public View View { get; }
        public Panes Panes { get; }
        public Pane ActivePane => Panes[2];
        public PpViewType ViewType { get; set; } = PpViewType.ppViewNormal;
        public string Caption => Presentation.Name;
        public int HWND { get; } = nextHwnd++;
        public float Left { get; set; }
        public float Top { get; set; }
        public float Width { get; set; } = 1280;
        public float Height { get; set; } = 800;
        public PpWindowState WindowState { get; set; } = PpWindowState.ppWindowMaximized;
        public MsoTriState Active => active ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public float SplitHorizontal { get; set; } = 15;
        public float SplitVertical { get; set; } = 80;

        public void Activate()
        {
            var previous = Application.Windows.LastActive;
            foreach (var window in Application.Windows) window.active = false;
            foreach (var window in Presentation.Windows) window.active = false;
            active = true;
            Application.OnWindowActivate(this, previous);
        }

        public void Close()
        {
            Application.Windows.Forget(this);
            Presentation.Windows.Forget(this);
        }

        internal void Select(SlideRange slides)
        {
            Selection = new Selection(this) { Type = PpSelectionType.ppSelectionSlides, slides = slides };
            if (slides.Count > 0) View.Slide = slides[1];
            Application.OnSelectionChange(Selection);
        }

        internal void Select(ShapeRange shapes, bool replace)
        {
            var all = replace || Selection.shapes == null ? shapes : new ShapeRange(Selection.shapes.Concat(shapes).Distinct());
            Selection = new Selection(this) { Type = PpSelectionType.ppSelectionShapes, shapes = all };
            if (shapes.Count > 0 && shapes[1].Parent is Slide slide) View.Slide = slide;
            Application.OnSelectionChange(Selection);
        }

        internal void SelectText(TextRange text, ShapeRange shapes)
        {
            Selection = new Selection(this) { Type = PpSelectionType.ppSelectionText, shapes = shapes, text = text };
            Application.OnSelectionChange(Selection);
        }

        internal void SelectLayout(CustomLayout layout)
        {
            View.Slide = layout;
            Selection = new Selection(this) { Type = PpSelectionType.ppSelectionSlides };
            Application.OnSelectionChange(Selection);
        }

        internal void Unselect()
        {
            Selection = new Selection(this);
            Application.OnSelectionChange(Selection);
        }

        public int PointsToScreenPixelsX(float Points) => (int)Math.Round(Left + Points * 96 / 72);
        public int PointsToScreenPixelsY(float Points) => (int)Math.Round(Top + Points * 96 / 72);
        public void SmallScroll(int Down = 0, int Up = 0, int ToRight = 0, int ToLeft = 0) { }
        public void ScrollIntoView(float Left, float Top, float Width, float Height, MsoTriState Start = MsoTriState.msoTrue) { }
        public object RangeFromPoint(int X, int Y) => null;
    }

    /// <summary>What a window shows: the slide (or layout) on view, and how big.</summary>
    public class View
    {
        readonly DocumentWindow window;
        object slide;
        internal View(DocumentWindow window) { this.window = window; }

        public object Slide
        {
            get => slide ?? (window.Presentation.Slides.Count > 0 ? window.Presentation.Slides[1] : null);
            set => slide = value;
        }

        public PpViewType Type => window.ViewType;
        public int Zoom { get; set; } = 100;
        public MsoTriState ZoomToFit { get; set; } = MsoTriState.msoTrue;
        public MsoTriState DisplaySlideMiniature { get; set; } = MsoTriState.msoFalse;

        public void GotoSlide(int Index)
        {
            slide = window.Presentation.Slides[Index];
            window.Select(new SlideRange(new[] { (Slide)slide }));
        }

        public void Paste() => throw StandIn.Cannot("paste from the clipboard");
        public void PasteSpecial(PpPasteDataType DataType = PpPasteDataType.ppPasteDefault, MsoTriState DisplayAsIcon = MsoTriState.msoFalse, string IconFileName = "", int IconIndex = 0, string IconLabel = "", MsoTriState Link = MsoTriState.msoFalse) =>
            throw StandIn.Cannot("paste from the clipboard");
        public void PrintOptions() => throw StandIn.Cannot("print");
    }

    public class Panes : StandInCollection<Pane>
    {
        internal Panes(DocumentWindow window)
        {
            Parent = window;
            Keep(new Pane(window, PpViewType.ppViewThumbnails));
            Keep(new Pane(window, PpViewType.ppViewSlide));
            Keep(new Pane(window, PpViewType.ppViewNotesPage));
        }
    }

    public class Pane
    {
        readonly DocumentWindow window;
        internal Pane(DocumentWindow window, PpViewType viewType) { this.window = window; ViewType = viewType; }
        public PpViewType ViewType { get; }
        public object Parent => Owner;
        internal DocumentWindow Owner => window;
        public MsoTriState Active => window.ActivePane == this ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public void Activate() { }
    }

    public class Selection
    {
        readonly DocumentWindow window;
        internal SlideRange slides;
        internal ShapeRange shapes;
        internal TextRange text;

        internal Selection(DocumentWindow window) { this.window = window; }

        public object Parent => Owner;
        internal DocumentWindow Owner => window;
        public Application Application => window.Application;
        public PpSelectionType Type { get; internal set; } = PpSelectionType.ppSelectionNone;

        public SlideRange SlideRange =>
            slides ?? (window.View.Slide is Slide slide ? new SlideRange(new[] { slide }) : throw new COMException("Nothing appropriate is currently selected."));

        public ShapeRange ShapeRange => shapes ?? throw new COMException("Nothing appropriate is currently selected.");
        /// <summary>The selected text; with one shape selected, all of its text.</summary>
        public TextRange TextRange => text ?? (shapes != null && shapes.Count == 1 ? shapes[1].TextFrame.TextRange : throw new COMException("Nothing appropriate is currently selected."));
        public TextRange2 TextRange2 => new TextRange2(() => TextRange.Text, value => TextRange.Text = value);
        public MsoTriState HasChildShapeRange => shapes != null && shapes.Any(shape => shape.Child == MsoTriState.msoTrue) ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public ShapeRange ChildShapeRange => HasChildShapeRange == MsoTriState.msoTrue ? new ShapeRange(shapes.Where(shape => shape.Child == MsoTriState.msoTrue)) : throw new COMException("No child shape is selected.");
        public void Unselect() => window.Unselect();
        public void Copy() => throw StandIn.Cannot("copy to the clipboard");
        public void Cut() => throw StandIn.Cannot("cut to the clipboard");
        public void Delete()
        {
            if (Type == PpSelectionType.ppSelectionText) text.Text = "";
            else if (Type == PpSelectionType.ppSelectionShapes) shapes.Delete();
            else if (Type == PpSelectionType.ppSelectionSlides) SlideRange.Delete();
            window.Unselect();
        }
    }

    public class SlideShowWindows : StandInCollection<SlideShowWindow> { }

    public class SlideShowWindow
    {
        public Presentation Presentation { get; internal set; }
        public SlideShowView View => throw StandIn.Cannot("run a slide show");
        public int HWND => 0;
    }

    public class SlideShowView { }
}
