// Stands in for the Office core library (office.dll, Microsoft.Office.Core): Office is a host these machines
// lack. A plain in-memory object model holding only what the add-in calls; what a host without a screen
// cannot do throws NotSupportedException.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[assembly: InternalsVisibleTo("Microsoft.Office.Interop.PowerPoint")]
[assembly: InternalsVisibleTo("Microsoft.Office.Interop.Excel")]
[assembly: InternalsVisibleTo("Microsoft.Office.Interop.Word")]
[assembly: InternalsVisibleTo("Microsoft.Office.Tools.Common")]

namespace Microsoft.Office.Core
{
    /// <summary>An Office collection held in memory: 1-based Item by index or name, Count, enumeration.</summary>
    public abstract class StandInCollection<T> : IEnumerable<T> where T : class
    {
        protected readonly List<T> items = new List<T>();

        public object Parent { get; set; }
        public int Count => items.Count;

        [IndexerName("Item")]
        public virtual T this[object index] => Find(index) ?? throw new COMException("The item was not found in the collection.", unchecked((int)0x80020009));

        protected T Find(object index)
        {
            if (index is string name) return items.FirstOrDefault(item => string.Equals(NameOf(item), name, StringComparison.OrdinalIgnoreCase));
            var position = Convert.ToInt32(index);
            return position >= 1 && position <= items.Count ? items[position - 1] : null;
        }

        protected virtual string NameOf(T item) => null;
        internal T Keep(T item) { items.Add(item); return item; }
        internal void Remove(T item) => items.Remove(item);
        internal int IndexOf(T item) => items.IndexOf(item) + 1;
        public IEnumerator<T> GetEnumerator() => items.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    static class StandIn
    {
        public static NotSupportedException Cannot(string what) =>
            new NotSupportedException("The Office stand-in cannot " + what + ": there is no Office on this machine.");
    }

    public enum MsoTriState { msoTrue = -1, msoFalse = 0, msoCTrue = 1, msoTriStateMixed = -2, msoTriStateToggle = -3 }

    public enum MsoShapeType
    {
        msoShapeTypeMixed = -2, msoAutoShape = 1, msoCallout = 2, msoChart = 3, msoComment = 4, msoFreeform = 5, msoGroup = 6,
        msoEmbeddedOLEObject = 7, msoFormControl = 8, msoLine = 9, msoLinkedOLEObject = 10, msoLinkedPicture = 11,
        msoOLEControlObject = 12, msoPicture = 13, msoPlaceholder = 14, msoTextEffect = 15, msoMedia = 16, msoTextBox = 17,
        msoScriptAnchor = 18, msoTable = 19, msoCanvas = 20, msoDiagram = 21, msoInk = 22, msoInkComment = 23, msoSmartArt = 24,
        msoSlicer = 25, msoWebVideo = 26, msoGraphic = 28, msoLinkedGraphic = 29
    }

    public enum MsoAutoShapeType
    {
        msoShapeMixed = -2, msoShapeRectangle = 1, msoShapeParallelogram = 2, msoShapeTrapezoid = 3, msoShapeDiamond = 4,
        msoShapeRoundedRectangle = 5, msoShapeOctagon = 6, msoShapeIsoscelesTriangle = 7, msoShapeRightTriangle = 8, msoShapeOval = 9,
        msoShapeHexagon = 10, msoShapeCross = 11, msoShapeRegularPentagon = 12, msoShapeCan = 13, msoShapeCube = 14, msoShapeBevel = 15,
        msoShapeFoldedCorner = 16, msoShapeRightArrow = 33, msoShapeLeftArrow = 34, msoShapeUpArrow = 35, msoShapeDownArrow = 36,
        msoShapeFlowchartProcess = 61, msoShapeFlowchartAlternateProcess = 62, msoShapeFlowchartDecision = 63, msoShapeFlowchartData = 64,
        msoShapeFlowchartPredefinedProcess = 65, msoShapeFlowchartInternalStorage = 66, msoShapeFlowchartDocument = 67,
        msoShapeFlowchartMultidocument = 68, msoShapeFlowchartTerminator = 69, msoShapeFlowchartPreparation = 70,
        msoShapeFlowchartManualInput = 71, msoShapeFlowchartManualOperation = 72, msoShapeFlowchartConnector = 73,
        msoShapeFlowchartOffpageConnector = 74, msoShapeFlowchartCard = 75, msoShapeVerticalScroll = 101, msoShapeHorizontalScroll = 102,
        msoShapeRectangularCallout = 105, msoShapeRoundedRectangularCallout = 106, msoShapeOvalCallout = 107, msoShapeCloudCallout = 108,
        msoShapeActionButtonCustom = 125, msoShapeActionButtonHome = 126, msoShapeActionButtonHelp = 127,
        msoShapeActionButtonInformation = 128, msoShapeActionButtonBackorPrevious = 129, msoShapeActionButtonForwardorNext = 130,
        msoShapeActionButtonBeginning = 131, msoShapeActionButtonEnd = 132, msoShapeActionButtonReturn = 133,
        msoShapeActionButtonDocument = 134, msoShapeActionButtonSound = 135, msoShapeActionButtonMovie = 136, msoShapeNotPrimitive = 138,
        msoShape10pointStar = 149, msoShapeRound1Rectangle = 151, msoShapeRound2SameRectangle = 152, msoShapeRound2DiagRectangle = 153,
        msoShapeSnipRoundRectangle = 154, msoShapeSnip1Rectangle = 155, msoShapeSnip2SameRectangle = 156,
        msoShapeSnip2DiagRectangle = 157, msoShapeFrame = 158
    }

    public enum MsoTextOrientation
    {
        msoTextOrientationMixed = -2, msoTextOrientationHorizontal = 1, msoTextOrientationUpward = 2, msoTextOrientationDownward = 3,
        msoTextOrientationVerticalFarEast = 4, msoTextOrientationVertical = 5, msoTextOrientationHorizontalRotatedFarEast = 6
    }

    public enum MsoThemeColorIndex
    {
        msoThemeColorMixed = -2, msoNotThemeColor = 0, msoThemeColorDark1 = 1, msoThemeColorLight1 = 2, msoThemeColorDark2 = 3,
        msoThemeColorLight2 = 4, msoThemeColorAccent1 = 5, msoThemeColorAccent2 = 6, msoThemeColorAccent3 = 7, msoThemeColorAccent4 = 8,
        msoThemeColorAccent5 = 9, msoThemeColorAccent6 = 10, msoThemeColorHyperlink = 11, msoThemeColorFollowedHyperlink = 12,
        msoThemeColorText1 = 13, msoThemeColorBackground1 = 14, msoThemeColorText2 = 15, msoThemeColorBackground2 = 16
    }

    public enum MsoThemeColorSchemeIndex
    {
        msoThemeDark1 = 1, msoThemeLight1 = 2, msoThemeDark2 = 3, msoThemeLight2 = 4, msoThemeAccent1 = 5, msoThemeAccent2 = 6,
        msoThemeAccent3 = 7, msoThemeAccent4 = 8, msoThemeAccent5 = 9, msoThemeAccent6 = 10, msoThemeHyperlink = 11,
        msoThemeFollowedHyperlink = 12
    }

    public enum MsoTextUnderlineType
    {
        msoUnderlineMixed = -2, msoNoUnderline = 0, msoUnderlineWords = 1, msoUnderlineSingleLine = 2, msoUnderlineDoubleLine = 3,
        msoUnderlineHeavyLine = 4, msoUnderlineDottedLine = 5, msoUnderlineDottedHeavyLine = 6, msoUnderlineDashLine = 7,
        msoUnderlineDashHeavyLine = 8, msoUnderlineDashLongLine = 9, msoUnderlineDashLongHeavyLine = 10, msoUnderlineDotDashLine = 11,
        msoUnderlineDotDashHeavyLine = 12, msoUnderlineDotDotDashLine = 13, msoUnderlineDotDotDashHeavyLine = 14,
        msoUnderlineWavyLine = 15, msoUnderlineWavyHeavyLine = 16, msoUnderlineWavyDoubleLine = 17
    }

    public enum MsoLineDashStyle
    {
        msoLineDashStyleMixed = -2, msoLineSolid = 1, msoLineSquareDot = 2, msoLineRoundDot = 3, msoLineDash = 4, msoLineDashDot = 5,
        msoLineDashDotDot = 6, msoLineLongDash = 7, msoLineLongDashDot = 8, msoLineLongDashDotDot = 9
    }

    public enum MsoCTPDockPosition { msoCTPDockPositionLeft = 0, msoCTPDockPositionTop = 1, msoCTPDockPositionRight = 2, msoCTPDockPositionBottom = 3, msoCTPDockPositionFloating = 4 }
    public enum MsoCTPDockPositionRestrict { msoCTPDockPositionRestrictNone = 0, msoCTPDockPositionRestrictNoChange = 1, msoCTPDockPositionRestrictNoHorizontal = 2, msoCTPDockPositionRestrictNoVertical = 3 }
    public enum MsoFileDialogType { msoFileDialogOpen = 1, msoFileDialogSaveAs = 2, msoFileDialogFilePicker = 3, msoFileDialogFolderPicker = 4 }
    public enum MsoVerticalAnchor { msoVerticalAnchorMixed = -2, msoAnchorTop = 1, msoAnchorTopBaseline = 2, msoAnchorMiddle = 3, msoAnchorBottom = 4, msoAnchorBottomBaseLine = 5 }
    public enum MsoHorizontalAnchor { msoHorizontalAnchorMixed = -2, msoAnchorNone = 1, msoAnchorCenter = 2 }
    public enum MsoZOrderCmd { msoBringToFront = 0, msoSendToBack = 1, msoBringForward = 2, msoSendBackward = 3, msoBringInFrontOfText = 4, msoSendBehindText = 5 }
    public enum MsoLanguageID { msoLanguageIDMixed = -2, msoLanguageIDNone = 0, msoLanguageIDNoProofing = 1024, msoLanguageIDGerman = 1031, msoLanguageIDEnglishUS = 1033, msoLanguageIDFrench = 1036, msoLanguageIDItalian = 1040, msoLanguageIDDutch = 1043, msoLanguageIDEnglishUK = 2057, msoLanguageIDSpanish = 3082 }
    public enum MsoScaleFrom { msoScaleFromTopLeft = 0, msoScaleFromMiddle = 1, msoScaleFromBottomRight = 2 }
    public enum MsoFillType { msoFillMixed = -2, msoFillSolid = 1, msoFillPatterned = 2, msoFillGradient = 3, msoFillTextured = 4, msoFillBackground = 5, msoFillPicture = 6 }
    public enum MsoColorType { msoColorTypeMixed = -2, msoColorTypeRGB = 1, msoColorTypeScheme = 2, msoColorTypeCMYK = 3, msoColorTypeCMS = 4, msoColorTypeInk = 5 }
    public enum MsoTextEffectAlignment { msoTextEffectAlignmentMixed = -2, msoTextEffectAlignmentLeft = 1, msoTextEffectAlignmentCentered = 2, msoTextEffectAlignmentRight = 3 }
    public enum MsoLineStyle { msoLineStyleMixed = -2, msoLineSingle = 1, msoLineThinThin = 2, msoLineThinThick = 3, msoLineThickThin = 4, msoLineThickBetweenThin = 5 }
    public enum MsoFontLanguageIndex { msoThemeLatin = 1, msoThemeComplexScript = 2, msoThemeEastAsian = 3 }
    public enum MsoAutoSize { msoAutoSizeMixed = -2, msoAutoSizeNone = 0, msoAutoSizeShapeToFitText = 1, msoAutoSizeTextToFitShape = 2 }
    public enum RibbonControlSize { RibbonControlSizeRegular = 0, RibbonControlSizeLarge = 1 }
    public enum MsoDocProperties { msoPropertyTypeNumber = 1, msoPropertyTypeBoolean = 2, msoPropertyTypeDate = 3, msoPropertyTypeString = 4, msoPropertyTypeFloat = 5 }
    public enum MsoAppLanguageID { msoLanguageIDInstall = 1, msoLanguageIDUI = 2, msoLanguageIDHelp = 3, msoLanguageIDExeMode = 4, msoLanguageIDUIPrevious = 5 }
    public enum MsoArrowheadStyle { msoArrowheadStyleMixed = -2, msoArrowheadNone = 1, msoArrowheadTriangle = 2, msoArrowheadOpen = 3, msoArrowheadStealth = 4, msoArrowheadDiamond = 5, msoArrowheadOval = 6 }
    public enum MsoConnectorType { msoConnectorTypeMixed = -2, msoConnectorStraight = 1, msoConnectorElbow = 2, msoConnectorCurve = 3 }
    public enum MsoSoftEdgeType { msoSoftEdgeTypeMixed = -2, msoSoftEdgeTypeNone = 0, msoSoftEdgeType1 = 1, msoSoftEdgeType2 = 2, msoSoftEdgeType3 = 3, msoSoftEdgeType4 = 4, msoSoftEdgeType5 = 5, msoSoftEdgeType6 = 6 }
    public enum MsoControlType { msoControlCustom = 0, msoControlButton = 1, msoControlEdit = 2, msoControlDropdown = 3, msoControlComboBox = 4, msoControlPopup = 10 }
    public enum MsoHyperlinkType { msoHyperlinkRange = 0, msoHyperlinkShape = 1, msoHyperlinkInlineShape = 2 }

    // The ribbon: Office hands these to the add-in.
    public interface IRibbonExtensibility { string GetCustomUI(string RibbonID); }

    public interface IRibbonControl { string Id { get; } object Context { get; } string Tag { get; } }

    public interface IRibbonUI
    {
        void Invalidate();
        void InvalidateControl(string ControlID);
        void InvalidateControlMso(string ControlID);
        void ActivateTab(string ControlID);
    }

    public interface IAccessible
    {
        object accParent { get; }
        int accChildCount { get; }
        object accChild(object varChild);
        string accName(object varChild = null);
        string accValue(object varChild = null);
        object accRole(object varChild = null);
        object accState(object varChild = null);
        string accDefaultAction(object varChild = null);
        void accDoDefaultAction(object varChild = null);
        void accLocation(out int pxLeft, out int pyTop, out int pcxWidth, out int pcyHeight, object varChild = null);
    }

    /// <summary>The built-in commands (idMso) a plain host holds: each remembers whether it is pressed and enabled.</summary>
    public class CommandBars : StandInCollection<CommandBar>
    {
        readonly HashSet<string> pressed = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        readonly HashSet<string> disabled = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        public List<string> Executed { get; } = new List<string>();

        public void ExecuteMso(string idMso)
        {
            if (idMso.StartsWith("Paste") || idMso == "Copy" || idMso == "Cut") throw StandIn.Cannot("reach the clipboard (" + idMso + ")");
            Executed.Add(idMso);
            if (!pressed.Remove(idMso)) pressed.Add(idMso);
        }

        public bool GetPressedMso(string idMso) => pressed.Contains(idMso);
        public bool GetEnabledMso(string idMso) => !disabled.Contains(idMso);
        public bool GetVisibleMso(string idMso) => true;
        public CommandBarControl FindControl(object Type = null, object Id = null, object Tag = null, object Visible = null, object Recursive = null) =>
            this.SelectMany(bar => bar.Controls).FirstOrDefault(control => Id == null || control.Id == Convert.ToInt32(Id));
        public void ReleaseFocus() { }
        protected override string NameOf(CommandBar item) => item.Name;
    }

    public class CommandBar
    {
        public string Name { get; set; }
        public bool Visible { get; set; }
        public List<CommandBarControl> Controls { get; } = new List<CommandBarControl>();
    }

    public class CommandBarControl
    {
        public int Id { get; set; }
        public string Caption { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public void Execute() { }
    }

    public class CommandBarButton : CommandBarControl { }

    public class COMAddIn
    {
        public string ProgId { get; set; }
        public string Description { get; set; }
        public bool Connect { get; set; }
        public object Object { get; set; }
    }

    public class COMAddIns : StandInCollection<COMAddIn>
    {
        protected override string NameOf(COMAddIn item) => item.ProgId;
        public void Update() { }
    }

    public class LanguageSettings
    {
        public Dictionary<MsoAppLanguageID, int> Ids { get; } = new Dictionary<MsoAppLanguageID, int>();
        public int LanguageID(MsoAppLanguageID Id) => Ids.TryGetValue(Id, out var id) ? id : 1033;
        [IndexerName("Item")] public int this[MsoAppLanguageID Id] => LanguageID(Id);
    }

    public class ColorFormat
    {
        public int RGB { get; set; }
        public float Brightness { get; set; }
        public float TintAndShade { get; set; }
        public MsoThemeColorIndex ObjectThemeColor { get; set; }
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
        public void Solid() => Type = MsoFillType.msoFillSolid;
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
        public MsoArrowheadStyle EndArrowheadStyle { get; set; } = MsoArrowheadStyle.msoArrowheadNone;
        public MsoArrowheadStyle BeginArrowheadStyle { get; set; } = MsoArrowheadStyle.msoArrowheadNone;
    }

    public class Font2
    {
        public string Name { get; set; } = "Calibri";
        public float Size { get; set; } = 18;
        public MsoTriState Bold { get; set; } = MsoTriState.msoFalse;
        public MsoTriState Italic { get; set; } = MsoTriState.msoFalse;
        public MsoTextUnderlineType UnderlineStyle { get; set; } = MsoTextUnderlineType.msoNoUnderline;
        public ColorFormat UnderlineColor { get; } = new ColorFormat();
        public FillFormat Fill { get; } = new FillFormat();
        public float Spacing { get; set; }
        public ColorFormat Highlight { get; } = new ColorFormat();
    }

    public class ParagraphFormat2
    {
        public float FirstLineIndent { get; set; }
        public float LeftIndent { get; set; }
        public int IndentLevel { get; set; } = 1;
    }

    /// <summary>Text as the newer drawing layer sees it: a span of a shared string.</summary>
    public class TextRange2 : IEnumerable<TextRange2>
    {
        readonly Func<string> read;
        readonly Action<string> write;

        public TextRange2(Func<string> read, Action<string> write) : this(read, write, 1, -1) { }

        TextRange2(Func<string> read, Action<string> write, int start, int length)
        {
            this.read = read; this.write = write; Start = start; fixedLength = length;
        }

        readonly int fixedLength;
        public int Start { get; }
        public int Length => fixedLength < 0 ? read().Length : fixedLength;
        public int Count => 1;
        public Font2 Font { get; } = new Font2();
        public ParagraphFormat2 ParagraphFormat { get; } = new ParagraphFormat2();

        public string Text
        {
            get { var all = read(); return fixedLength < 0 ? all : all.Substring(Math.Min(Start - 1, all.Length), Math.Min(Length, Math.Max(0, all.Length - Start + 1))); }
            set
            {
                var all = read();
                if (fixedLength < 0) { write(value); return; }
                write(all.Substring(0, Start - 1) + value + all.Substring(Math.Min(all.Length, Start - 1 + Length)));
            }
        }

        public TextRange2 Characters(int Start = -1, int Length = -1) =>
            new TextRange2(read, write, this.Start + Math.Max(Start, 1) - 1, Length < 0 ? this.Length - Math.Max(Start, 1) + 1 : Length);

        public TextRange2 Runs(int Start = -1, int Length = -1) => Start < 0 ? this : Characters(1, this.Length);
        public TextRange2 Paragraphs(int Start = -1, int Length = -1) => Runs(Start, Length);
        public IEnumerator<TextRange2> GetEnumerator() { yield return this; }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class TextFrame2
    {
        string text = "";
        readonly Func<string> read;
        readonly Action<string> write;

        public TextFrame2() { read = () => text; write = value => text = value; }
        public TextFrame2(Func<string> read, Action<string> write) { this.read = read; this.write = write; }

        public MsoTriState HasText => read().Length > 0 ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public TextRange2 TextRange => new TextRange2(read, write);
        public MsoAutoSize AutoSize { get; set; } = MsoAutoSize.msoAutoSizeNone;
        public MsoTriState WordWrap { get; set; } = MsoTriState.msoTrue;
        public MsoTextOrientation Orientation { get; set; } = MsoTextOrientation.msoTextOrientationHorizontal;
        public MsoVerticalAnchor VerticalAnchor { get; set; } = MsoVerticalAnchor.msoAnchorTop;
        public MsoHorizontalAnchor HorizontalAnchor { get; set; } = MsoHorizontalAnchor.msoAnchorNone;
        public float MarginLeft { get; set; } = 7.2f;
        public float MarginRight { get; set; } = 7.2f;
        public float MarginTop { get; set; } = 3.6f;
        public float MarginBottom { get; set; } = 3.6f;
        public void DeleteText() => write("");
    }

    public class CustomXMLPart
    {
        internal CustomXMLParts Owner;
        public string XML { get; set; }
        public string NamespaceURI { get; set; }
        public string Id { get; } = Guid.NewGuid().ToString("B").ToUpperInvariant();
        public void Delete() => Owner?.Remove(this);
    }

    public class CustomXMLParts : StandInCollection<CustomXMLPart>
    {
        public CustomXMLPart Add(string XML = "", object SchemaCollection = null)
        {
            var ns = System.Text.RegularExpressions.Regex.Match(XML ?? "", "xmlns=\"([^\"]*)\"").Groups[1].Value;
            return Keep(new CustomXMLPart { XML = XML, NamespaceURI = ns, Owner = this });
        }

        public List<CustomXMLPart> SelectByNamespace(string NamespaceURI) => items.Where(part => part.NamespaceURI == NamespaceURI).ToList();
        public CustomXMLPart SelectByID(string Id) => items.FirstOrDefault(part => part.Id == Id);
    }

    public class FileDialogSelectedItems : StandInCollection<string> { }

    /// <summary>A file type offered by a file dialog: its description and its extensions.</summary>
    public class FileDialogFilter
    {
        public string Description { get; set; }
        public string Extensions { get; set; }
    }

    public class FileDialogFilters : StandInCollection<FileDialogFilter>
    {
        public FileDialogFilter Add(string Description, string Extensions, object Position = null)
        {
            return Keep(new FileDialogFilter { Description = Description, Extensions = Extensions });
        }
        public void Clear() => items.Clear();
    }

    /// <summary>A file dialog asks a person: a host without a screen cannot show one.</summary>
    public class FileDialog
    {
        public MsoFileDialogType DialogType { get; set; }
        public string Title { get; set; }
        public string InitialFileName { get; set; }
        public bool AllowMultiSelect { get; set; }
        public string ButtonName { get; set; }
        public FileDialogSelectedItems SelectedItems { get; } = new FileDialogSelectedItems();
        public FileDialogFilters Filters { get; } = new FileDialogFilters();
        public int Show() => throw StandIn.Cannot("show a file dialog");
        public void Execute() { }
    }

    public class ThemeColor
    {
        public int RGB { get; set; }
        public MsoThemeColorSchemeIndex ThemeColorSchemeIndex { get; set; }
    }

    public class ThemeColorScheme : IEnumerable<ThemeColor>
    {
        readonly ThemeColor[] colors = Enumerable.Range(1, 12).Select(i => new ThemeColor { ThemeColorSchemeIndex = (MsoThemeColorSchemeIndex)i }).ToArray();
        public int Count => colors.Length;
        public ThemeColor Colors(MsoThemeColorSchemeIndex Index) => colors[(int)Index - 1];
        public int GetCustomColor(string Name) => 0;

        public void Save(string FileName) =>
            System.IO.File.WriteAllLines(FileName, colors.Select(color => color.RGB.ToString()));

        public void Load(string FileName)
        {
            var lines = System.IO.File.ReadAllLines(FileName);
            for (var i = 0; i < colors.Length && i < lines.Length; i++) colors[i].RGB = int.Parse(lines[i]);
        }

        public IEnumerator<ThemeColor> GetEnumerator() => ((IEnumerable<ThemeColor>)colors).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ThemeFont { public string Name { get; set; } = "Calibri"; }

    public class ThemeFonts
    {
        readonly Dictionary<MsoFontLanguageIndex, ThemeFont> fonts = new Dictionary<MsoFontLanguageIndex, ThemeFont>();
        [IndexerName("Item")]
        public ThemeFont this[MsoFontLanguageIndex Index] => fonts.TryGetValue(Index, out var font) ? font : fonts[Index] = new ThemeFont();
        public int Count => 3;
    }

    public class ThemeFontScheme
    {
        public ThemeFonts MajorFont { get; } = new ThemeFonts();
        public ThemeFonts MinorFont { get; } = new ThemeFonts();

        public void Save(string FileName) =>
            System.IO.File.WriteAllLines(FileName, new[] { MajorFont[MsoFontLanguageIndex.msoThemeLatin].Name, MinorFont[MsoFontLanguageIndex.msoThemeLatin].Name });

        public void Load(string FileName)
        {
            var lines = System.IO.File.ReadAllLines(FileName);
            MajorFont[MsoFontLanguageIndex.msoThemeLatin].Name = lines[0];
            MinorFont[MsoFontLanguageIndex.msoThemeLatin].Name = lines[1];
        }
    }

    public class Crop
    {
        public float ShapeLeft { get; set; }
        public float ShapeTop { get; set; }
        public float ShapeWidth { get; set; }
        public float ShapeHeight { get; set; }
        public float PictureOffsetX { get; set; }
        public float PictureOffsetY { get; set; }
        public float PictureWidth { get; set; }
        public float PictureHeight { get; set; }
    }

    public enum MsoTextureType { msoTextureTypeMixed = -2, msoTexturePreset = 1, msoTextureUserDefined = 2 }
    public enum MsoPatternType { msoPatternMixed = -2, msoPattern5Percent = 1, msoPattern10Percent = 2, msoPattern20Percent = 3, msoPattern25Percent = 4, msoPattern30Percent = 5, msoPattern40Percent = 6, msoPattern50Percent = 7 }
    public enum MsoGradientColorType { msoGradientColorMixed = -2, msoGradientOneColor = 1, msoGradientTwoColors = 2, msoGradientPresetColors = 3, msoGradientMultiColor = 4 }
    public enum MsoGradientStyle { msoGradientMixed = -2, msoGradientHorizontal = 1, msoGradientVertical = 2, msoGradientDiagonalUp = 3, msoGradientDiagonalDown = 4, msoGradientFromCorner = 5, msoGradientFromTitle = 6, msoGradientFromCenter = 7 }
    public enum MsoPresetGradientType { msoPresetGradientMixed = -2, msoGradientEarlySunset = 1, msoGradientLateSunset = 2, msoGradientNightfall = 3, msoGradientDaybreak = 4, msoGradientHorizon = 5 }
    public enum MsoPresetTexture { msoPresetTextureMixed = -2, msoTexturePapyrus = 1, msoTextureCanvas = 2, msoTextureDenim = 3 }

    public class OfficeTheme
    {
        public ThemeColorScheme ThemeColorScheme { get; } = new ThemeColorScheme();
        public ThemeFontScheme ThemeFontScheme { get; } = new ThemeFontScheme();
    }

    public class DocumentProperty
    {
        public string Name { get; set; }
        public object Value { get; set; }
        public MsoDocProperties Type { get; set; }
        internal DocumentProperties Owner;
        public void Delete() => Owner?.Remove(this);
    }

    public class DocumentProperties : StandInCollection<DocumentProperty>
    {
        public DocumentProperty Add(string Name, bool LinkToContent, object Type = null, object Value = null, object LinkSource = null) =>
            Keep(new DocumentProperty { Name = Name, Value = Value, Type = Type == null ? MsoDocProperties.msoPropertyTypeString : (MsoDocProperties)Convert.ToInt32(Type), Owner = this });

        protected override string NameOf(DocumentProperty item) => item.Name;
    }
}
