// Stands in for PowerPoint (Microsoft.Office.Interop.PowerPoint): Office is a host these machines lack. A plain
// in-memory object model: the application holds its presentations, windows and selection, presentations their
// slides, layouts and masters, slides their shapes and text. What needs the real PowerPoint (rendering, pictures,
// the clipboard, reading or writing .pptx files, printing, slide shows) throws NotSupportedException.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    static class StandIn
    {
        public static NotSupportedException Cannot(string what) =>
            new NotSupportedException("The PowerPoint stand-in cannot " + what + ": there is no PowerPoint on this machine.");
    }

    public delegate void EApplication_WindowSelectionChangeEventHandler(Selection Sel);
    public delegate void EApplication_WindowActivateEventHandler(Presentation Pres, DocumentWindow Wn);
    public delegate void EApplication_WindowDeactivateEventHandler(Presentation Pres, DocumentWindow Wn);
    public delegate void EApplication_SlideShowBeginEventHandler(SlideShowWindow Wn);
    public delegate void EApplication_PresentationCloseEventHandler(Presentation Pres);
    public delegate void EApplication_PresentationBeforeCloseEventHandler(Presentation Pres, ref bool Cancel);
    public delegate void EApplication_PresentationCloseFinalEventHandler(Presentation Pres);
    public delegate void EApplication_PresentationSaveEventHandler(Presentation Pres);
    public delegate void EApplication_PresentationBeforeSaveEventHandler(Presentation Pres, ref bool Cancel);
    public delegate void EApplication_PresentationOpenEventHandler(Presentation Pres);
    public delegate void EApplication_AfterNewPresentationEventHandler(Presentation Pres);
    public delegate void EApplication_SlideSelectionChangedEventHandler(SlideRange SldRange);

    [ProgId("PowerPoint.Application")]
    public partial class Application
    {
        public Application() { Presentations = new Presentations(this); }

        public Presentations Presentations { get; }
        public DocumentWindows Windows { get; } = new DocumentWindows();
        public SlideShowWindows SlideShowWindows { get; } = new SlideShowWindows();
        public CommandBars CommandBars { get; } = new CommandBars();
        public COMAddIns COMAddIns { get; } = new COMAddIns();
        public LanguageSettings LanguageSettings { get; } = new LanguageSettings();
        public string Name => "Microsoft PowerPoint";
        public string Caption { get; set; } = "PowerPoint";
        public string Version { get; set; } = "16.0";
        public string Build { get; set; } = "0";
        public string Path { get; set; } = "";
        public int HWND { get; set; } = 1;
        public float Left { get; set; }
        public float Top { get; set; }
        public float Width { get; set; } = 1280;
        public float Height { get; set; } = 800;
        public MsoTriState Visible { get; set; } = MsoTriState.msoTrue;
        public PpWindowState WindowState { get; set; } = PpWindowState.ppWindowMaximized;
        public PpAlertLevel DisplayAlerts { get; set; } = PpAlertLevel.ppAlertsAll;
        public int UndoEntries { get; private set; }

        public DocumentWindow ActiveWindow =>
            Windows.LastActive ?? throw new COMException("Application.ActiveWindow: there is no window open.");

        public Presentation ActivePresentation =>
            Windows.LastActive?.Presentation ?? Presentations.LastOrDefault() ?? throw new COMException("Application.ActivePresentation: no presentation is open.");

        public FileDialog FileDialog(MsoFileDialogType Type) => new FileDialog { DialogType = Type };
        public void StartNewUndoEntry() => UndoEntries++;
        public void Quit() { foreach (var presentation in Presentations.ToList()) presentation.Close(); }
        public void Activate() { }
        public object Run(string MacroName, params object[] safeArrayOfParams) => throw StandIn.Cannot("run a macro");

        public event EApplication_WindowSelectionChangeEventHandler WindowSelectionChange;
        public event EApplication_WindowActivateEventHandler WindowActivate;
        public event EApplication_WindowDeactivateEventHandler WindowDeactivate;
        public event EApplication_SlideShowBeginEventHandler SlideShowBegin;
        public event EApplication_PresentationCloseEventHandler PresentationClose;
        public event EApplication_PresentationBeforeCloseEventHandler PresentationBeforeClose;
        /// <summary>Raised once a presentation really closes, after PresentationClose and while it is still in Presentations.</summary>
        public event EApplication_PresentationCloseFinalEventHandler PresentationCloseFinal;
        public event EApplication_PresentationSaveEventHandler PresentationSave;
        /// <summary>Never raised: the stand-in writes no presentation file.</summary>
        public event EApplication_PresentationBeforeSaveEventHandler PresentationBeforeSave;
        public event EApplication_PresentationOpenEventHandler PresentationOpen;
        public event EApplication_AfterNewPresentationEventHandler AfterNewPresentation;
        public event EApplication_SlideSelectionChangedEventHandler SlideSelectionChanged;

        internal void OnNewPresentation(Presentation presentation) => AfterNewPresentation?.Invoke(presentation);
        internal bool OnPresentationBeforeClose(Presentation presentation) { var cancel = false; PresentationBeforeClose?.Invoke(presentation, ref cancel); return cancel; }
        internal void OnPresentationClose(Presentation presentation) { PresentationClose?.Invoke(presentation); PresentationCloseFinal?.Invoke(presentation); }
        internal void OnPresentationSave(Presentation presentation) => PresentationSave?.Invoke(presentation);
        internal void OnPresentationOpen(Presentation presentation) => PresentationOpen?.Invoke(presentation);

        internal void OnWindowActivate(DocumentWindow window, DocumentWindow previous)
        {
            if (previous != null && previous != window) WindowDeactivate?.Invoke(previous.Presentation, previous);
            WindowActivate?.Invoke(window.Presentation, window);
        }

        internal void OnSelectionChange(Selection selection)
        {
            WindowSelectionChange?.Invoke(selection);
            if (selection.Type == PpSelectionType.ppSelectionSlides) SlideSelectionChanged?.Invoke(selection.SlideRange);
        }
    }

    public class Presentations : StandInCollection<Presentation>
    {
        readonly Application application;
        internal Presentations(Application application) { this.application = application; Parent = application; }

        public Application Application => application;

        public Presentation Add(MsoTriState WithWindow = MsoTriState.msoTrue)
        {
            var presentation = Keep(new Presentation(application, "Presentation" + (items.Count + 1)));
            if (WithWindow != MsoTriState.msoFalse) presentation.NewWindow();
            application.OnNewPresentation(presentation);
            return presentation;
        }

        public Presentation Open(string FileName, MsoTriState ReadOnly = MsoTriState.msoFalse, MsoTriState Untitled = MsoTriState.msoFalse, MsoTriState WithWindow = MsoTriState.msoTrue) =>
            throw StandIn.Cannot("read the presentation file " + FileName);

        public Presentation Open2007(string FileName, MsoTriState ReadOnly = MsoTriState.msoFalse, MsoTriState Untitled = MsoTriState.msoFalse, MsoTriState WithWindow = MsoTriState.msoTrue, MsoTriState OpenAndRepair = MsoTriState.msoFalse) =>
            Open(FileName, ReadOnly, Untitled, WithWindow);

        internal void Forget(Presentation presentation) => items.Remove(presentation);
        protected override string NameOf(Presentation item) => item.Name;
    }

    public class Presentation
    {
        static int nextSlideId = 256;

        internal Presentation(Application application, string name)
        {
            Application = application; Name = name;
            Slides = new Slides(this);
            Designs = new Designs(this);
            SectionProperties = new SectionProperties(this);
            var design = Designs.Add("Office Theme");
            foreach (var layoutName in new[] { "Title Slide", "Title and Content", "Section Header", "Title Only", "Blank" })
                design.SlideMaster.CustomLayouts.Add(layoutName);
        }

        internal int NextSlideId() => nextSlideId++;

        public Application Application { get; }
        public object Parent => Owner;
        internal Application Owner => Application;
        public string Name { get; private set; }
        public string Path { get; private set; } = "";
        public string FullName => Path.Length == 0 ? Name : System.IO.Path.Combine(Path, Name);
        public Slides Slides { get; }
        public SlideShowSettings SlideShowSettings { get; } = new SlideShowSettings();
        public Designs Designs { get; }
        public Master SlideMaster => Designs[1].SlideMaster;
        public Master TitleMaster => null;
        public MsoTriState HasTitleMaster => MsoTriState.msoFalse;
        public Tags Tags { get; } = new Tags();
        public PageSetup PageSetup { get; } = new PageSetup();
        public DocumentWindows Windows { get; } = new DocumentWindows();
        public Fonts Fonts { get; } = new Fonts();
        public ExtraColors ExtraColors { get; } = new ExtraColors();
        public SectionProperties SectionProperties { get; }
        public CustomXMLParts CustomXMLParts { get; } = new CustomXMLParts();
        public DocumentProperties BuiltInDocumentProperties { get; } = new DocumentProperties();
        public DocumentProperties CustomDocumentProperties { get; } = new DocumentProperties();
        public Shape DefaultShape { get; } = new Shape(null, MsoShapeType.msoAutoShape) { Name = "Default" };
        public MsoTriState Saved { get; set; } = MsoTriState.msoTrue;
        public MsoTriState ReadOnly { get; set; } = MsoTriState.msoFalse;
        public bool Final { get; set; }
        public bool AutoSaveOn { get; set; }
        public MsoTriState Windowless => Windows.Count == 0 ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public string TemplateName { get; set; } = "";
        public bool Closed { get; private set; }

        public DocumentWindow NewWindow()
        {
            var window = new DocumentWindow(this);
            Windows.Keep(window);
            Application.Windows.Keep(window);
            window.Activate();
            return window;
        }

        public void Close()
        {
            if (Closed) return;
            if (Application.OnPresentationBeforeClose(this)) return;
            Application.OnPresentationClose(this);
            Closed = true;
            foreach (var window in Windows.ToList()) Application.Windows.Forget(window);
            Application.Presentations.Forget(this);
        }

        public void Save() { if (Path.Length == 0) throw StandIn.Cannot("save a presentation that has no file"); SaveAs(FullName); }

        public void SaveAs(string FileName, PpSaveAsFileType FileFormat = PpSaveAsFileType.ppSaveAsDefault, MsoTriState EmbedTrueTypeFonts = MsoTriState.msoTriStateMixed) =>
            throw StandIn.Cannot("write the presentation file " + FileName);

        public void SaveCopyAs(string FileName, PpSaveAsFileType FileFormat = PpSaveAsFileType.ppSaveAsDefault, MsoTriState EmbedTrueTypeFonts = MsoTriState.msoTriStateMixed) =>
            throw StandIn.Cannot("write the presentation file " + FileName);

        public void ExportAsFixedFormat(string Path, PpFixedFormatType FixedFormatType, PpFixedFormatIntent Intent = PpFixedFormatIntent.ppFixedFormatIntentScreen,
            MsoTriState FrameSlides = MsoTriState.msoFalse, PpPrintHandoutOrder HandoutOrder = PpPrintHandoutOrder.ppPrintHandoutVerticalFirst,
            PpPrintOutputType OutputType = PpPrintOutputType.ppPrintOutputSlides, MsoTriState PrintHiddenSlides = MsoTriState.msoFalse,
            object PrintRange = null, PpPrintRangeType RangeType = PpPrintRangeType.ppPrintAll, string SlideShowName = "",
            bool IncludeDocProperties = false, bool KeepIRMSettings = true, bool DocStructureTags = true, bool BitmapMissingFonts = true,
            bool UseISO19005_1 = false, object ExternalExporter = null) =>
            throw StandIn.Cannot("render a presentation to " + Path);

        public void ApplyTemplate(string FileName) => throw StandIn.Cannot("read the template " + FileName);
        public void PrintOut(int From = -1, int To = -1, string PrintToFile = "", int Copies = 0, MsoTriState Collate = MsoTriState.msoTriStateMixed) => throw StandIn.Cannot("print");
    }

    public class PageSetup
    {
        public float SlideWidth { get; set; } = 960;
        public float SlideHeight { get; set; } = 540;
        public int FirstSlideNumber { get; set; } = 1;
    }

    public class Fonts : IEnumerable<Font>
    {
        readonly List<Font> fonts = new List<Font>();
        public int Count => fonts.Count;
        [IndexerName("Item")] public Font this[object index] => fonts[Convert.ToInt32(index) - 1];
        public void Replace(string Original, string Replacement) { foreach (var font in fonts.Where(f => f.Name == Original)) font.Name = Replacement; }
        public IEnumerator<Font> GetEnumerator() => fonts.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ExtraColors : IEnumerable<int>
    {
        readonly List<int> colors = new List<int>();
        public int Count => colors.Count;
        [IndexerName("Item")] public int this[int index] => colors[index - 1];
        public void Add(int Type) { if (!colors.Contains(Type) && colors.Count < 10) colors.Add(Type); }
        public void Clear() => colors.Clear();
        public IEnumerator<int> GetEnumerator() => colors.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class SectionProperties
    {
        class Section { public string Name; public int FirstSlide; public string Id = Guid.NewGuid().ToString("B").ToUpperInvariant(); }
        readonly List<Section> sections = new List<Section>();
        readonly Presentation presentation;
        internal SectionProperties(Presentation presentation) { this.presentation = presentation; }

        public int Count => sections.Count;
        public string Name(int sectionIndex) => sections[sectionIndex - 1].Name;
        public int FirstSlide(int sectionIndex) => sections[sectionIndex - 1].FirstSlide;
        public string SectionID(int sectionIndex) => sections[sectionIndex - 1].Id;

        public int AddBeforeSlide(int SlideIndex, string sectionName)
        {
            var section = new Section { Name = sectionName, FirstSlide = SlideIndex };
            sections.Add(section);
            sections.Sort((a, b) => a.FirstSlide.CompareTo(b.FirstSlide));
            return sections.IndexOf(section) + 1;
        }

        public int AddSection(int sectionIndex, string sectionName = null)
        {
            sections.Insert(sectionIndex - 1, new Section { Name = sectionName, FirstSlide = sectionIndex == 1 ? 1 : sections[sectionIndex - 2].FirstSlide });
            return sectionIndex;
        }

        public int SlidesCount(int sectionIndex) =>
            (sectionIndex < sections.Count ? sections[sectionIndex].FirstSlide : presentation.Slides.Count + 1) - sections[sectionIndex - 1].FirstSlide;

        public void Delete(int sectionIndex, bool deleteSlides) => sections.RemoveAt(sectionIndex - 1);
        public void Rename(int sectionIndex, string sectionName) => sections[sectionIndex - 1].Name = sectionName;
    }

    public class Tags
    {
        readonly List<KeyValuePair<string, string>> tags = new List<KeyValuePair<string, string>>();

        public int Count => tags.Count;

        [IndexerName("Item")]
        public string this[string Name] => tags.FirstOrDefault(tag => tag.Key == Name.ToUpperInvariant()).Value ?? "";

        public void Add(string Name, string Value)
        {
            Delete(Name);
            tags.Add(new KeyValuePair<string, string>(Name.ToUpperInvariant(), Value));
        }

        public void Delete(string Name) => tags.RemoveAll(tag => tag.Key == Name.ToUpperInvariant());
        public string Name(int Index) => tags[Index - 1].Key;
        public string Value(int Index) => tags[Index - 1].Value;

        internal void CopyTo(Tags other) { foreach (var tag in tags) other.Add(tag.Key, tag.Value); }
    }

    public class Designs : StandInCollection<Design>
    {
        readonly Presentation presentation;
        internal Designs(Presentation presentation) { this.presentation = presentation; Parent = presentation; }

        public Design Add(string designName, int Index = -1)
        {
            var design = new Design(presentation, designName);
            if (Index < 1 || Index > items.Count) items.Add(design); else items.Insert(Index - 1, design);
            return design;
        }

        public Design Clone(Design pOriginal, int Index = -1)
        {
            var design = Add(pOriginal.Name + " 1", Index);
            foreach (var layout in pOriginal.SlideMaster.CustomLayouts) design.SlideMaster.CustomLayouts.Add(layout.Name);
            return design;
        }

        public Design Load(string TemplateName, int Index = -1) => throw StandIn.Cannot("read the template " + TemplateName);
        internal void Forget(Design design) => items.Remove(design);
        protected override string NameOf(Design item) => item.Name;
    }

    public class Design
    {
        internal Design(Presentation presentation, string name)
        {
            Owner = presentation; Name = name; SlideMaster = new Master(this);
        }

        internal Presentation Owner { get; }
        public object Parent => Owner;
        public Application Application => Owner.Application;
        public string Name { get; set; }
        public Master SlideMaster { get; }
        public Master TitleMaster => null;
        public MsoTriState HasTitleMaster => MsoTriState.msoFalse;
        public MsoTriState Preserved { get; set; } = MsoTriState.msoFalse;
        public int Index => Owner.Designs.IndexOf(this);
        public void Delete() => Owner.Designs.Forget(this);
    }

    /// <summary>What slides, layouts and masters share: shapes, tags, a size and a background.</summary>
    public abstract class ShapeHost
    {
        protected ShapeHost() { Shapes = new Shapes(this); }

        public Shapes Shapes { get; }
        public Tags Tags { get; } = new Tags();
        public string Name { get; set; }
        public HeadersFooters HeadersFooters { get; } = new HeadersFooters();
        public ShapeRange Background => new ShapeRange(new[] { new Shape(Shapes, MsoShapeType.msoAutoShape) { Name = "Background" } });
        public MsoTriState FollowMasterBackground { get; set; } = MsoTriState.msoTrue;
        public MsoTriState DisplayMasterShapes { get; set; } = MsoTriState.msoTrue;
        public abstract Presentation Presentation { get; }
        public Application Application => Presentation.Application;
        public float Width => Presentation.PageSetup.SlideWidth;
        public float Height => Presentation.PageSetup.SlideHeight;
        public ColorScheme ColorScheme { get; set; } = new ColorScheme();
        public OfficeTheme Theme { get; } = new OfficeTheme();
        /// <summary>The hyperlinks on the shapes and in the text of this slide: those with an address or a sub-address.</summary>
        public Hyperlinks Hyperlinks => new Hyperlinks(Shapes.Cast<Shape>().SelectMany(shape => shape.Hyperlinks()));
    }

    public class Hyperlinks : StandInCollection<Hyperlink>
    {
        internal Hyperlinks(IEnumerable<Hyperlink> hyperlinks) { items.AddRange(hyperlinks); }
    }

    public class Master : ShapeHost
    {
        internal Master(Design design) { Design = design; Name = design.Name; CustomLayouts = new CustomLayouts(this); }

        public Design Design { get; }
        public CustomLayouts CustomLayouts { get; }
        public override Presentation Presentation => Design.Owner;
        public object Parent => Owner;
        internal Design Owner => Design;
        public void Delete() => Design.Delete();
    }

    public class CustomLayouts : StandInCollection<CustomLayout>
    {
        readonly Master master;
        internal CustomLayouts(Master master) { this.master = master; Parent = master; }

        public CustomLayout Add(int Index) => Insert(Index, "Custom Layout");
        internal CustomLayout Add(string name) => Insert(items.Count + 1, name);

        CustomLayout Insert(int index, string name)
        {
            var layout = new CustomLayout(master) { Name = name };
            items.Insert(Math.Max(0, Math.Min(index - 1, items.Count)), layout);
            return layout;
        }

        public ShapeRange Paste(int Index = -1) => throw StandIn.Cannot("paste from the clipboard");
        internal void Forget(CustomLayout layout) => items.Remove(layout);
        internal void Move(CustomLayout layout, int to) { items.Remove(layout); items.Insert(Math.Max(0, Math.Min(to - 1, items.Count)), layout); }
        protected override string NameOf(CustomLayout item) => item.Name;
    }

    public class CustomLayout : ShapeHost
    {
        internal CustomLayout(Master master) { Master = master; }

        public Master Master { get; }
        public object Parent => Owner;
        internal Master Owner => Master;
        public Design Design => Master.Design;
        public override Presentation Presentation => Master.Presentation;
        public int Index => Master.CustomLayouts.IndexOf(this);
        public string MatchingName { get; set; } = "";
        public MsoTriState Preserved { get; set; } = MsoTriState.msoFalse;
        public void Delete() => Master.CustomLayouts.Forget(this);
        public void Select() => Presentation.Windows.LastActive?.SelectLayout(this);
        public void Copy() => throw StandIn.Cannot("copy to the clipboard");

        public CustomLayout Duplicate()
        {
            var copy = Master.CustomLayouts.Add(Index + 1);
            copy.Name = Name;
            Shapes.CopyInto(copy.Shapes);
            return copy;
        }

        public void MoveTo(int ToPos) => Master.CustomLayouts.Move(this, ToPos);
    }

    public class ColorScheme
    {
        readonly Dictionary<PpColorSchemeIndex, RGBColor> colors = new Dictionary<PpColorSchemeIndex, RGBColor>();
        public int Count => 8;
        public RGBColor Colors(PpColorSchemeIndex SchemeColor) => colors.TryGetValue(SchemeColor, out var color) ? color : colors[SchemeColor] = new RGBColor();
    }

    public class RGBColor { public int RGB { get; set; } }

    public class HeaderFooter
    {
        public MsoTriState Visible { get; set; } = MsoTriState.msoFalse;
        public string Text { get; set; } = "";
        public MsoTriState UseFormat { get; set; } = MsoTriState.msoFalse;
    }

    public class HeadersFooters
    {
        public HeaderFooter Footer { get; } = new HeaderFooter();
        public HeaderFooter Header { get; } = new HeaderFooter();
        public HeaderFooter DateAndTime { get; } = new HeaderFooter();
        public HeaderFooter SlideNumber { get; } = new HeaderFooter();
        public MsoTriState DisplayOnTitleSlide { get; set; } = MsoTriState.msoTrue;
        public void Clear() { Footer.Visible = Header.Visible = DateAndTime.Visible = SlideNumber.Visible = MsoTriState.msoFalse; }
    }

    public class Slides : StandInCollection<Slide>
    {
        readonly Presentation presentation;
        internal Slides(Presentation presentation) { this.presentation = presentation; Parent = presentation; }

        public Slide AddSlide(int Index, CustomLayout pCustomLayout)
        {
            var slide = new Slide(presentation, pCustomLayout, presentation.NextSlideId());
            items.Insert(Math.Max(0, Math.Min(Index - 1, items.Count)), slide);
            foreach (var placeholder in pCustomLayout.Shapes.PlaceholderShapes) placeholder.CopyInto(slide.Shapes);
            presentation.Saved = MsoTriState.msoFalse;
            return slide;
        }

        public Slide Add(int Index, PpSlideLayout Layout)
        {
            var layouts = presentation.SlideMaster.CustomLayouts;
            return AddSlide(Index, Layout == PpSlideLayout.ppLayoutBlank ? layouts[layouts.Count] : layouts[Math.Min(Math.Max((int)Layout, 1), layouts.Count)]);
        }

        public Slide FindBySlideID(int SlideID) => items.FirstOrDefault(slide => slide.SlideID == SlideID);

        public SlideRange Range(object Index = null)
        {
            if (Index == null) return new SlideRange(items);
            if (Index is Array array) return new SlideRange(array.Cast<object>().Select(index => this[index]));
            return new SlideRange(new[] { this[Index] });
        }

        public SlideRange Paste(int Index = -1) => throw StandIn.Cannot("paste from the clipboard");
        public int InsertFromFile(string FileName, int Index, int SlideStart = 1, int SlideEnd = -1) => throw StandIn.Cannot("read the presentation file " + FileName);
        internal void Forget(Slide slide) => items.Remove(slide);
        internal void Move(Slide slide, int to) { items.Remove(slide); items.Insert(Math.Max(0, Math.Min(to - 1, items.Count)), slide); }
        protected override string NameOf(Slide item) => item.Name;
    }

    public class Slide : ShapeHost
    {
        internal Slide(Presentation presentation, CustomLayout layout, int id)
        {
            Owner = presentation; CustomLayout = layout; SlideID = id; Name = "Slide" + id;
        }

        internal Presentation Owner { get; }
        public object Parent => Owner;
        public override Presentation Presentation => Owner;
        public CustomLayout CustomLayout { get; set; }
        public Design Design { get => CustomLayout.Design; set => CustomLayout = value.SlideMaster.CustomLayouts[1]; }
        public Master Master => CustomLayout.Master;
        public PpSlideLayout Layout { get; set; } = PpSlideLayout.ppLayoutCustom;
        public int SlideID { get; }
        public int SlideIndex => Owner.Slides.IndexOf(this);
        public int SlideNumber => SlideIndex + Owner.PageSetup.FirstSlideNumber - 1;
        public Comments Comments { get; } = new Comments();
        public MsoTriState HasNotesPage => MsoTriState.msoTrue;
        public SlideRange NotesPage => new SlideRange(new[] { notes ?? (notes = NewNotesPage()) });
        Slide notes;

        /// <summary>A notes page: a placeholder standing for the slide's image, then the body placeholder that keeps the notes' text.</summary>
        Slide NewNotesPage()
        {
            var page = new Slide(Owner, CustomLayout, 0) { Name = "Notes" };
            page.Shapes.AddPlaceholder(PpPlaceholderType.ppPlaceholderPicture, 40, 40, 400, 225);
            page.Shapes.AddPlaceholder(PpPlaceholderType.ppPlaceholderBody, 40, 300, 400, 300);
            return page;
        }
        public MsoTriState Hidden { get => SlideShowTransition.Hidden; set => SlideShowTransition.Hidden = value; }
        public SlideShowTransition SlideShowTransition { get; } = new SlideShowTransition();
        public TimeLine TimeLine { get; } = new TimeLine();
        public int sectionIndex { get; set; } = 1;

        public void Delete() => Owner.Slides.Forget(this);
        public void Select() => Owner.Windows.LastActive?.Select(new SlideRange(new[] { this }));
        public void MoveTo(int toPos) => Owner.Slides.Move(this, toPos);
        public void Copy() => throw StandIn.Cannot("copy to the clipboard");
        public void Cut() => throw StandIn.Cannot("cut to the clipboard");
        public void Export(string FileName, string FilterName, int ScaleWidth = 0, int ScaleHeight = 0) => throw StandIn.Cannot("render a slide to " + FileName);

        public SlideRange Duplicate()
        {
            var copy = Owner.Slides.AddSlide(SlideIndex + 1, CustomLayout);
            foreach (var shape in copy.Shapes.ToList()) shape.Delete();
            Shapes.CopyInto(copy.Shapes);
            Tags.CopyTo(copy.Tags);
            return new SlideRange(new[] { copy });
        }

        public void ApplyTemplate(string FileName) => throw StandIn.Cannot("read the template " + FileName);
    }

    /// <summary>Which slides a slide show runs; running one needs a screen, which the stand-in lacks.</summary>
    public class SlideShowSettings
    {
        public PpSlideShowRangeType RangeType { get; set; } = PpSlideShowRangeType.ppShowAll;
        public int StartingSlide { get; set; } = 1;
        public int EndingSlide { get; set; } = 1;
        public SlideShowWindow Run() => throw StandIn.Cannot("run a slide show");
    }

    public class SlideShowTransition { public MsoTriState Hidden { get; set; } = MsoTriState.msoFalse; public PpEntryEffect EntryEffect { get; set; } = PpEntryEffect.ppEffectNone; public PpAdvanceMode AdvanceMode { get; set; } = PpAdvanceMode.ppAdvanceOnClick; }
    public class TimeLine { public Sequence MainSequence { get; } = new Sequence(); }
    public class Sequence { public int Count => 0; }

    public class Comment { internal Comments Owner; public string Text { get; set; } public string Author { get; set; } public float Left { get; set; } public float Top { get; set; } public void Delete() => Owner.Remove(this); }
    public class Comments : StandInCollection<Comment>
    {
        public Comment Add(float Left, float Top, string Author, string AuthorInitials, string Text) => Keep(new Comment { Left = Left, Top = Top, Author = Author, Text = Text, Owner = this });
    }

    /// <summary>Several slides at once: each call reaches every slide, a read reaches the first.</summary>
    public class SlideRange : StandInCollection<Slide>
    {
        public SlideRange(IEnumerable<Slide> slides) { items.AddRange(slides); }

        Slide First => items.Count > 0 ? items[0] : throw new COMException("SlideRange: the range is empty.");
        public object Parent => Owner;
        internal Presentation Owner => First.Owner;
        public Application Application => First.Application;
        public Shapes Shapes => First.Shapes;
        public Tags Tags => First.Tags;
        public string Name { get => First.Name; set => First.Name = value; }
        public int SlideID => First.SlideID;
        public int SlideIndex => First.SlideIndex;
        public int SlideNumber => First.SlideNumber;
        public CustomLayout CustomLayout { get => First.CustomLayout; set { foreach (var slide in items) slide.CustomLayout = value; } }
        public Design Design { get => First.Design; set { foreach (var slide in items) slide.Design = value; } }
        public Master Master => First.Master;
        public HeadersFooters HeadersFooters => First.HeadersFooters;
        public ShapeRange Background => First.Background;
        public MsoTriState FollowMasterBackground { get => First.FollowMasterBackground; set { foreach (var slide in items) slide.FollowMasterBackground = value; } }
        public SlideShowTransition SlideShowTransition => First.SlideShowTransition;
        public SlideRange NotesPage => First.NotesPage;
        public void Delete() { foreach (var slide in items) slide.Delete(); }
        public void Select() { if (items.Count > 0) First.Owner.Windows.LastActive?.Select(this); }
        public void MoveTo(int toPos) { foreach (var slide in items.AsEnumerable().Reverse()) slide.MoveTo(toPos); }
        public void Copy() => throw StandIn.Cannot("copy to the clipboard");
        public void Cut() => throw StandIn.Cannot("cut to the clipboard");
        public SlideRange Duplicate() => new SlideRange(items.SelectMany(slide => slide.Duplicate()));
        public void ApplyTemplate(string FileName) => throw StandIn.Cannot("read the template " + FileName);
    }

    public class Shapes : StandInCollection<Shape>
    {
        static int nextId = 2;
        internal Shapes(object parent) { Parent = parent; }

        internal ShapeHost Host => Parent as ShapeHost;
        public Application Application => Host?.Application;

        internal Shape Place(Shape shape, float left, float top, float width, float height)
        {
            shape.Id = nextId++;
            shape.Left = left; shape.Top = top; shape.Width = width; shape.Height = height;
            if (string.IsNullOrEmpty(shape.Name)) shape.Name = shape.DefaultName() + " " + shape.Id;
            items.Add(shape);
            return shape;
        }

        public Shape AddShape(MsoAutoShapeType Type, float Left, float Top, float Width, float Height) =>
            Place(new Shape(this, MsoShapeType.msoAutoShape) { AutoShapeType = Type }, Left, Top, Width, Height);

        public Shape AddTextbox(MsoTextOrientation Orientation, float Left, float Top, float Width, float Height)
        {
            var shape = Place(new Shape(this, MsoShapeType.msoTextBox), Left, Top, Width, Height);
            shape.TextFrame.Orientation = Orientation;
            return shape;
        }

        public Shape AddLabel(MsoTextOrientation Orientation, float Left, float Top, float Width, float Height) => AddTextbox(Orientation, Left, Top, Width, Height);

        public Shape AddLine(float BeginX, float BeginY, float EndX, float EndY) =>
            Place(new Shape(this, MsoShapeType.msoLine), Math.Min(BeginX, EndX), Math.Min(BeginY, EndY), Math.Abs(EndX - BeginX), Math.Abs(EndY - BeginY));

        public Shape AddConnector(MsoConnectorType Type, float BeginX, float BeginY, float EndX, float EndY)
        {
            var shape = AddLine(BeginX, BeginY, EndX, EndY);
            shape.Connector = MsoTriState.msoTrue;
            return shape;
        }

        public Shape AddPicture(string FileName, MsoTriState LinkToFile, MsoTriState SaveWithDocument, float Left, float Top, float Width = -1, float Height = -1)
        {
            if (!System.IO.File.Exists(FileName)) throw new COMException("The picture file " + FileName + " was not found.");
            var shape = Place(new Shape(this, LinkToFile == MsoTriState.msoTrue ? MsoShapeType.msoLinkedPicture : MsoShapeType.msoPicture), Left, Top, Width < 0 ? 100 : Width, Height < 0 ? 100 : Height);
            shape.LinkFormat.SourceFullName = FileName;
            return shape;
        }

        public Shape AddPicture2(string FileName, MsoTriState LinkToFile, MsoTriState SaveWithDocument, float Left, float Top, float Width = -1, float Height = -1, int compress = -1) =>
            AddPicture(FileName, LinkToFile, SaveWithDocument, Left, Top, Width, Height);

        public Shape AddTable(int NumRows, int NumColumns, float Left = 0, float Top = 0, float Width = 400, float Height = 200)
        {
            var shape = Place(new Shape(this, MsoShapeType.msoTable), Left, Top, Width, Height);
            shape.table = new Table(shape, NumRows, NumColumns);
            return shape;
        }

        public Shape AddPlaceholder(PpPlaceholderType type, float Left = 0, float Top = 0, float Width = 200, float Height = 50)
        {
            var shape = Place(new Shape(this, MsoShapeType.msoPlaceholder), Left, Top, Width, Height);
            shape.PlaceholderFormat.Type = type;
            return shape;
        }

        public Shape AddChart2(int Style = -1, object Type = null, float Left = -1, float Top = -1, float Width = -1, float Height = -1, bool NewLayout = true) =>
            throw StandIn.Cannot("make a chart, which needs Excel");

        public Shape AddChart(object Type = null, float Left = -1, float Top = -1, float Width = -1, float Height = -1) =>
            throw StandIn.Cannot("make a chart, which needs Excel");

        public Shape AddOLEObject(float Left = 0, float Top = 0, float Width = -1, float Height = -1, string ClassName = "", string FileName = "", MsoTriState DisplayAsIcon = MsoTriState.msoFalse, string IconFileName = "", int IconIndex = 0, string IconLabel = "", MsoTriState Link = MsoTriState.msoFalse) =>
            throw StandIn.Cannot("embed an OLE object");

        public ShapeRange Paste() => throw StandIn.Cannot("paste from the clipboard");
        public ShapeRange PasteSpecial(PpPasteDataType DataType = PpPasteDataType.ppPasteDefault, MsoTriState DisplayAsIcon = MsoTriState.msoFalse, string IconFileName = "", int IconIndex = 0, string IconLabel = "", MsoTriState Link = MsoTriState.msoFalse) =>
            throw StandIn.Cannot("paste from the clipboard");

        public ShapeRange Range(object Index = null)
        {
            if (Index == null) return new ShapeRange(items);
            if (Index is Array array) return new ShapeRange(array.Cast<object>().Select(index => this[index]));
            return new ShapeRange(new[] { this[Index] });
        }

        public ShapeRange SelectAll() { var range = Range(); range.Select(); return range; }

        internal IEnumerable<Shape> PlaceholderShapes => items.Where(shape => shape.Type == MsoShapeType.msoPlaceholder);
        public Placeholders Placeholders => new Placeholders(PlaceholderShapes);
        public MsoTriState HasTitle => PlaceholderShapes.Any(IsTitle) ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public Shape Title => PlaceholderShapes.FirstOrDefault(IsTitle);
        public Shape AddTitle() => Title ?? AddPlaceholder(PpPlaceholderType.ppPlaceholderTitle, 40, 20, 880, 80);

        static bool IsTitle(Shape shape) => shape.PlaceholderFormat.Type == PpPlaceholderType.ppPlaceholderTitle || shape.PlaceholderFormat.Type == PpPlaceholderType.ppPlaceholderCenterTitle;

        internal void CopyInto(Shapes target) { foreach (var shape in items) shape.CopyInto(target); }
        internal void Forget(Shape shape) => items.Remove(shape);
        internal void Insert(int index, Shape shape) { items.Remove(shape); items.Insert(Math.Max(0, Math.Min(index, items.Count)), shape); }
        internal int PositionOf(Shape shape) => items.IndexOf(shape);
        protected override string NameOf(Shape item) => item.Name;
    }

    public class Placeholders : StandInCollection<Shape>
    {
        internal Placeholders(IEnumerable<Shape> shapes) { items.AddRange(shapes); }
    }

    public class GroupShapes : StandInCollection<Shape>
    {
        internal GroupShapes(IEnumerable<Shape> shapes) { items.AddRange(shapes); }
        internal List<Shape> List => items;
        public ShapeRange Range(object Index) => Index is Array array ? new ShapeRange(array.Cast<object>().Select(index => this[index])) : new ShapeRange(new[] { this[Index] });
        protected override string NameOf(Shape item) => item.Name;
    }
}
