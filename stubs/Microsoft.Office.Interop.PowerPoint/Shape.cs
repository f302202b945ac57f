// Stands in for PowerPoint's shapes, text and tables (Microsoft.Office.Interop.PowerPoint): Office is a host these
// machines lack. Shapes keep their position, text, formats and tags in memory; nothing is drawn.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    public class Shape
    {
        internal Shapes owner;
        internal Table table;
        internal List<Shape> members;
        internal Shape group;
        TextFrame textFrame;

        internal Shape(Shapes owner, MsoShapeType type) { this.owner = owner; Type = type; }

        internal string DefaultName() => Type switch
        {
            MsoShapeType.msoTextBox => "TextBox",
            MsoShapeType.msoPicture => "Picture",
            MsoShapeType.msoLinkedPicture => "Picture",
            MsoShapeType.msoTable => "Table",
            MsoShapeType.msoGroup => "Group",
            MsoShapeType.msoLine => "Straight Connector",
            MsoShapeType.msoPlaceholder => "Placeholder",
            _ => AutoShapeType.ToString().Replace("msoShape", "")
        };

        public object Parent => group != null ? (object)group : owner?.Parent;
        public Application Application => owner?.Application;
        public MsoShapeType Type { get; internal set; }
        public MsoAutoShapeType AutoShapeType { get; set; } = MsoAutoShapeType.msoShapeRectangle;
        public int Id { get; internal set; }
        public string Name { get; set; }
        public string Title { get; set; } = "";
        public string AlternativeText { get; set; } = "";
        public float Left { get; set; }
        public float Top { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public float Rotation { get; set; }
        public MsoTriState Visible { get; set; } = MsoTriState.msoTrue;
        public MsoTriState LockAspectRatio { get; set; } = MsoTriState.msoFalse;
        public MsoTriState HorizontalFlip { get; private set; } = MsoTriState.msoFalse;
        public MsoTriState VerticalFlip { get; private set; } = MsoTriState.msoFalse;
        public MsoTriState Connector { get; internal set; } = MsoTriState.msoFalse;
        public Tags Tags { get; } = new Tags();
        public FillFormat Fill { get; } = new FillFormat();
        public LineFormat Line { get; } = new LineFormat();
        public ShadowFormat Shadow { get; } = new ShadowFormat();
        public PictureFormat PictureFormat { get; } = new PictureFormat();
        public PlaceholderFormat PlaceholderFormat { get; } = new PlaceholderFormat();
        public LinkFormat LinkFormat { get; } = new LinkFormat();
        public ConnectorFormat ConnectorFormat { get; } = new ConnectorFormat();
        public TextEffectFormat TextEffect { get; } = new TextEffectFormat();
        public Adjustments Adjustments { get; } = new Adjustments();
        public ActionSettings ActionSettings => actionSettings ?? (actionSettings = new ActionSettings(this));
        ActionSettings actionSettings;

        internal IEnumerable<Hyperlink> Hyperlinks()
        {
            var settings = new List<ActionSettings>();
            if (actionSettings != null) settings.Add(actionSettings);
            if (textFrame != null) settings.AddRange(textFrame.textActions.OrderBy(action => action.Key.Item1).Select(action => action.Value));
            return settings.SelectMany(setting => new[] { setting[PpMouseActivation.ppMouseClick], setting[PpMouseActivation.ppMouseOver] })
                           .Select(setting => setting.Hyperlink)
                           .Where(link => link.Address.Length > 0 || link.SubAddress.Length > 0);
        }
        public AnimationSettings AnimationSettings { get; } = new AnimationSettings();
        public SoftEdgeFormat SoftEdge { get; } = new SoftEdgeFormat();
        public MsoTriState HasSmartArt => Type == MsoShapeType.msoSmartArt ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public MsoTriState HasChart => Type == MsoShapeType.msoChart ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public object Chart => throw StandIn.Cannot("hold a chart, which needs Excel");
        public MsoTriState HasTable => table != null ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public Table Table => table ?? throw new COMException("This shape holds no table.");
        public GroupShapes GroupItems => members != null ? new GroupShapes(members) : throw new COMException("This shape is not a group.");
        public Shape ParentGroup => group ?? throw new COMException("This shape is not part of a group.");
        public MsoTriState Child => group != null ? MsoTriState.msoTrue : MsoTriState.msoFalse;

        public MsoTriState HasTextFrame =>
            Type == MsoShapeType.msoAutoShape || Type == MsoShapeType.msoTextBox || Type == MsoShapeType.msoPlaceholder ? MsoTriState.msoTrue : MsoTriState.msoFalse;

        public TextFrame TextFrame => textFrame ?? (textFrame = new TextFrame(this));
        public TextFrame2 TextFrame2 => new TextFrame2(TextFrame);

        public int ZOrderPosition => owner == null ? 0 : owner.PositionOf(this) + 1;

        public void ZOrder(MsoZOrderCmd ZOrderCmd)
        {
            if (owner == null) return;
            var position = owner.PositionOf(this);
            switch (ZOrderCmd)
            {
                case MsoZOrderCmd.msoBringToFront: owner.Insert(owner.Count, this); break;
                case MsoZOrderCmd.msoSendToBack: owner.Insert(0, this); break;
                case MsoZOrderCmd.msoBringForward: owner.Insert(position + 1, this); break;
                case MsoZOrderCmd.msoSendBackward: owner.Insert(Math.Max(0, position - 1), this); break;
            }
        }

        public void Delete()
        {
            if (group != null) group.members.Remove(this);
            else owner?.Forget(this);
        }

        public void Select(MsoTriState Replace = MsoTriState.msoTrue)
        {
            var window = (owner?.Host as ShapeHost)?.Presentation.Windows.LastActive;
            window?.Select(new ShapeRange(new[] { this }), Replace != MsoTriState.msoFalse);
        }

        public ShapeRange Duplicate()
        {
            var copy = CopyInto(owner);
            copy.Left += 10; copy.Top += 10;
            return new ShapeRange(new[] { copy });
        }

        internal Shape CopyInto(Shapes target)
        {
            var copy = new Shape(target, Type)
            {
                AutoShapeType = AutoShapeType, Rotation = Rotation, Visible = Visible, LockAspectRatio = LockAspectRatio,
                Title = Title, AlternativeText = AlternativeText, Connector = Connector
            };
            copy.PlaceholderFormat.Type = PlaceholderFormat.Type;
            if (textFrame != null) copy.TextFrame.TextRange.Text = textFrame.TextRange.Text;
            Tags.CopyTo(copy.Tags);
            if (table != null) copy.table = table.CopyFor(copy);
            target.Place(copy, Left, Top, Width, Height);
            if (!string.IsNullOrEmpty(Name) && target != owner) copy.Name = Name;
            if (members != null)
            {
                copy.members = members.Select(member => { var inner = member.CopyInto(target); target.Forget(inner); inner.group = copy; return inner; }).ToList();
            }
            return copy;
        }

        public void IncrementLeft(float Increment) => Left += Increment;
        public void IncrementTop(float Increment) => Top += Increment;
        public void IncrementRotation(float Increment) => Rotation += Increment;
        public void Flip(MsoFlipCmd FlipCmd) { if (FlipCmd == MsoFlipCmd.msoFlipHorizontal) HorizontalFlip = Toggle(HorizontalFlip); else VerticalFlip = Toggle(VerticalFlip); }
        static MsoTriState Toggle(MsoTriState state) => state == MsoTriState.msoTrue ? MsoTriState.msoFalse : MsoTriState.msoTrue;

        public void ScaleHeight(float Factor, MsoTriState RelativeToOriginalSize, MsoScaleFrom fScale = MsoScaleFrom.msoScaleFromTopLeft) => Scale(Factor, false, fScale);
        public void ScaleWidth(float Factor, MsoTriState RelativeToOriginalSize, MsoScaleFrom fScale = MsoScaleFrom.msoScaleFromTopLeft) => Scale(Factor, true, fScale);

        void Scale(float factor, bool width, MsoScaleFrom from)
        {
            var before = width ? Width : Height;
            var after = before * factor;
            var shift = from == MsoScaleFrom.msoScaleFromMiddle ? (after - before) / 2 : from == MsoScaleFrom.msoScaleFromBottomRight ? after - before : 0;
            if (width) { Width = after; Left -= shift; } else { Height = after; Top -= shift; }
        }

        public void PickUp() { if (Application != null) Application.PickedUp = this; }

        public void Apply()
        {
            var source = Application?.PickedUp ?? throw new COMException("No format was picked up.");
            Fill.ForeColor.RGB = source.Fill.ForeColor.RGB; Fill.Visible = source.Fill.Visible; Fill.Transparency = source.Fill.Transparency;
            Line.ForeColor.RGB = source.Line.ForeColor.RGB; Line.Visible = source.Line.Visible; Line.Weight = source.Line.Weight; Line.DashStyle = source.Line.DashStyle;
        }

        public ShapeRange Ungroup()
        {
            if (members == null) throw new COMException("This shape is not a group.");
            var freed = members.ToList();
            foreach (var member in freed) { member.group = null; owner.Keep(member); }
            owner.Forget(this);
            return new ShapeRange(freed);
        }

        public void Copy() => throw StandIn.Cannot("copy to the clipboard");
        public void Cut() => throw StandIn.Cannot("cut to the clipboard");
        public void Export(string PathName, PpShapeFormat Filter, int ScaleWidth = 0, int ScaleHeight = 0, PpExportMode ExportMode = PpExportMode.ppRelativeToSlide) =>
            throw StandIn.Cannot("render a shape to " + PathName);
        public void ConvertTextToSmartArt(object Layout) => throw StandIn.Cannot("make SmartArt");
        public void SetShapesDefaultProperties() { }
    }

    public enum MsoFlipCmd { msoFlipHorizontal = 0, msoFlipVertical = 1 }

    /// <summary>Several shapes at once: a write reaches every shape, a read the first.</summary>
    public class ShapeRange : StandInCollection<Shape>
    {
        public ShapeRange(IEnumerable<Shape> shapes) { items.AddRange(shapes); }

        Shape First => items.Count > 0 ? items[0] : throw new COMException("ShapeRange: the range is empty.");
        void Each(Action<Shape> action) { foreach (var shape in items) action(shape); }

        public object Parent => First.Parent;
        public Application Application => First.Application;
        public string Name { get => First.Name; set => First.Name = value; }
        public int Id => First.Id;
        public MsoShapeType Type => items.Select(shape => shape.Type).Distinct().Count() == 1 ? First.Type : MsoShapeType.msoShapeTypeMixed;
        public MsoAutoShapeType AutoShapeType { get => First.AutoShapeType; set => Each(shape => shape.AutoShapeType = value); }
        public float Left { get => First.Left; set => Each(shape => shape.Left = value); }
        public float Top { get => First.Top; set => Each(shape => shape.Top = value); }
        public float Width { get => First.Width; set => Each(shape => shape.Width = value); }
        public float Height { get => First.Height; set => Each(shape => shape.Height = value); }
        public float Rotation { get => First.Rotation; set => Each(shape => shape.Rotation = value); }
        public MsoTriState Visible { get => First.Visible; set => Each(shape => shape.Visible = value); }
        public MsoTriState LockAspectRatio { get => First.LockAspectRatio; set => Each(shape => shape.LockAspectRatio = value); }
        public string AlternativeText { get => First.AlternativeText; set => Each(shape => shape.AlternativeText = value); }
        public Tags Tags => First.Tags;
        public FillFormat Fill => First.Fill;
        public LineFormat Line => First.Line;
        public TextFrame TextFrame => First.TextFrame;
        public TextFrame2 TextFrame2 => First.TextFrame2;
        public MsoTriState HasTextFrame => First.HasTextFrame;
        public MsoTriState HasTable => First.HasTable;
        public Table Table => First.Table;
        public PictureFormat PictureFormat => First.PictureFormat;
        public PlaceholderFormat PlaceholderFormat => First.PlaceholderFormat;
        public GroupShapes GroupItems => First.GroupItems;
        public Shape ParentGroup => First.ParentGroup;
        public MsoTriState Child => First.Child;
        public ActionSettings ActionSettings => First.ActionSettings;
        public int ZOrderPosition => First.ZOrderPosition;

        public void Select(MsoTriState Replace = MsoTriState.msoTrue)
        {
            var window = (First.owner?.Host)?.Presentation.Windows.LastActive;
            window?.Select(this, Replace != MsoTriState.msoFalse);
        }

        public void Delete() => Each(shape => shape.Delete());
        public void ZOrder(MsoZOrderCmd ZOrderCmd) => Each(shape => shape.ZOrder(ZOrderCmd));
        public void IncrementLeft(float Increment) => Each(shape => shape.IncrementLeft(Increment));
        public void IncrementTop(float Increment) => Each(shape => shape.IncrementTop(Increment));
        public void ScaleHeight(float Factor, MsoTriState RelativeToOriginalSize, MsoScaleFrom fScale = MsoScaleFrom.msoScaleFromTopLeft) => Each(shape => shape.ScaleHeight(Factor, RelativeToOriginalSize, fScale));
        public void ScaleWidth(float Factor, MsoTriState RelativeToOriginalSize, MsoScaleFrom fScale = MsoScaleFrom.msoScaleFromTopLeft) => Each(shape => shape.ScaleWidth(Factor, RelativeToOriginalSize, fScale));
        public void PickUp() => First.PickUp();
        public void Apply() => Each(shape => shape.Apply());
        public ShapeRange Duplicate() => new ShapeRange(items.SelectMany(shape => shape.Duplicate()));
        public ShapeRange Ungroup() => new ShapeRange(items.SelectMany(shape => shape.Ungroup()));
        public void Copy() => throw StandIn.Cannot("copy to the clipboard");
        public void Cut() => throw StandIn.Cannot("cut to the clipboard");
        public void Export(string PathName, PpShapeFormat Filter, int ScaleWidth = 0, int ScaleHeight = 0, PpExportMode ExportMode = PpExportMode.ppRelativeToSlide) =>
            throw StandIn.Cannot("render shapes to " + PathName);

        public void Align(MsoAlignCmd AlignCmd, MsoTriState RelativeTo)
        {
            float left = items.Min(s => s.Left), top = items.Min(s => s.Top), right = items.Max(s => s.Left + s.Width), bottom = items.Max(s => s.Top + s.Height);
            switch (AlignCmd)
            {
                case MsoAlignCmd.msoAlignLefts: Each(s => s.Left = left); break;
                case MsoAlignCmd.msoAlignRights: Each(s => s.Left = right - s.Width); break;
                case MsoAlignCmd.msoAlignTops: Each(s => s.Top = top); break;
                case MsoAlignCmd.msoAlignBottoms: Each(s => s.Top = bottom - s.Height); break;
                case MsoAlignCmd.msoAlignCenters: Each(s => s.Left = (left + right - s.Width) / 2); break;
                case MsoAlignCmd.msoAlignMiddles: Each(s => s.Top = (top + bottom - s.Height) / 2); break;
            }
        }

        public Shape Group()
        {
            var owner = First.owner;
            var group = new Shape(owner, MsoShapeType.msoGroup) { members = items.ToList() };
            float left = items.Min(s => s.Left), top = items.Min(s => s.Top);
            owner.Place(group, left, top, items.Max(s => s.Left + s.Width) - left, items.Max(s => s.Top + s.Height) - top);
            foreach (var shape in items) { owner.Forget(shape); shape.group = group; }
            return group;
        }
    }

    public enum MsoAlignCmd { msoAlignLefts = 0, msoAlignCenters = 1, msoAlignRights = 2, msoAlignTops = 3, msoAlignMiddles = 4, msoAlignBottoms = 5 }

    public class ColorFormat
    {
        public int RGB { get; set; }
        public float Brightness { get; set; }
        public float TintAndShade { get; set; }
        public MsoThemeColorIndex ObjectThemeColor { get; set; } = MsoThemeColorIndex.msoNotThemeColor;
        public PpColorSchemeIndex SchemeColor { get; set; } = PpColorSchemeIndex.ppNotSchemeColor;
        public MsoColorType Type { get; set; } = MsoColorType.msoColorTypeRGB;
    }

    public class FillFormat
    {
        public ColorFormat ForeColor { get; set; } = new ColorFormat();
        public ColorFormat BackColor { get; set; } = new ColorFormat();
        public MsoTriState Visible { get; set; } = MsoTriState.msoTrue;
        public float Transparency { get; set; }
        public MsoFillType Type { get; set; } = MsoFillType.msoFillSolid;
        public void Solid() { Type = MsoFillType.msoFillSolid; Visible = MsoTriState.msoTrue; }
        public void Background() => Type = MsoFillType.msoFillBackground;
        public MsoPatternType Pattern { get; private set; } = MsoPatternType.msoPatternMixed;
        public MsoTextureType TextureType { get; private set; } = MsoTextureType.msoTextureTypeMixed;
        public MsoPresetTexture PresetTexture { get; private set; } = MsoPresetTexture.msoPresetTextureMixed;
        public MsoGradientColorType GradientColorType { get; private set; } = MsoGradientColorType.msoGradientColorMixed;
        public MsoGradientStyle GradientStyle { get; private set; } = MsoGradientStyle.msoGradientMixed;
        public int GradientVariant { get; private set; }
        public float GradientDegree { get; private set; }
        public MsoPresetGradientType PresetGradientType { get; private set; } = MsoPresetGradientType.msoPresetGradientMixed;
        public void Patterned(MsoPatternType Pattern) { Type = MsoFillType.msoFillPatterned; this.Pattern = Pattern; }
        public void PresetTextured(MsoPresetTexture PresetTexture) { Type = MsoFillType.msoFillTextured; TextureType = MsoTextureType.msoTexturePreset; this.PresetTexture = PresetTexture; }
        public void OneColorGradient(MsoGradientStyle Style, int Variant, float Degree) { Gradient(MsoGradientColorType.msoGradientOneColor, Style, Variant); GradientDegree = Degree; }
        public void TwoColorGradient(MsoGradientStyle Style, int Variant) => Gradient(MsoGradientColorType.msoGradientTwoColors, Style, Variant);
        public void PresetGradient(MsoGradientStyle Style, int Variant, MsoPresetGradientType PresetGradientType) { Gradient(MsoGradientColorType.msoGradientPresetColors, Style, Variant); this.PresetGradientType = PresetGradientType; }
        void Gradient(MsoGradientColorType colors, MsoGradientStyle style, int variant) { Type = MsoFillType.msoFillGradient; GradientColorType = colors; GradientStyle = style; GradientVariant = variant; }
        public void UserPicture(string PictureFile) { Type = MsoFillType.msoFillPicture; TextureName = PictureFile; }
        public string TextureName { get; private set; }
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

    public class ShadowFormat { public MsoTriState Visible { get; set; } = MsoTriState.msoFalse; }

    public class PictureFormat
    {
        public float CropLeft { get; set; }
        public float CropTop { get; set; }
        public float CropRight { get; set; }
        public float CropBottom { get; set; }
        public Microsoft.Office.Core.Crop Crop { get; } = new Microsoft.Office.Core.Crop();
        public float Brightness { get; set; } = 0.5f;
        public float Contrast { get; set; } = 0.5f;
        public int TransparencyColor { get; set; }
        public MsoTriState TransparentBackground { get; set; } = MsoTriState.msoFalse;
    }

    public class PlaceholderFormat
    {
        public PpPlaceholderType Type { get; internal set; } = PpPlaceholderType.ppPlaceholderMixed;
        public MsoShapeType ContainedType { get; set; } = MsoShapeType.msoAutoShape;
        public string Name { get; set; } = "";
    }

    public class LinkFormat
    {
        public string SourceFullName { get; set; } = "";
        public void Update() => throw StandIn.Cannot("update a link");
        public void BreakLink() => SourceFullName = "";
    }

    public class ConnectorFormat
    {
        public MsoTriState BeginConnected { get; private set; } = MsoTriState.msoFalse;
        public MsoTriState EndConnected { get; private set; } = MsoTriState.msoFalse;
        public Shape BeginConnectedShape { get; private set; }
        public Shape EndConnectedShape { get; private set; }
        public MsoConnectorType Type { get; set; } = MsoConnectorType.msoConnectorStraight;
        public void BeginConnect(Shape ConnectedShape, int ConnectionSite) { BeginConnectedShape = ConnectedShape; BeginConnected = MsoTriState.msoTrue; }
        public void EndConnect(Shape ConnectedShape, int ConnectionSite) { EndConnectedShape = ConnectedShape; EndConnected = MsoTriState.msoTrue; }
        public void BeginDisconnect() { BeginConnectedShape = null; BeginConnected = MsoTriState.msoFalse; }
        public void EndDisconnect() { EndConnectedShape = null; EndConnected = MsoTriState.msoFalse; }
    }

    public class AnimationSettings
    {
        public MsoTriState Animate { get; set; } = MsoTriState.msoFalse;
        public MsoTriState AnimateBackground { get; set; } = MsoTriState.msoFalse;
        public MsoTriState AnimateTextInReverse { get; set; } = MsoTriState.msoFalse;
        public PpEntryEffect EntryEffect { get; set; } = PpEntryEffect.ppEffectNone;
        public PpAdvanceMode AdvanceMode { get; set; } = PpAdvanceMode.ppAdvanceOnClick;
        public PpAfterEffect AfterEffect { get; set; } = PpAfterEffect.ppAfterEffectNothing;
        public PpTextLevelEffect TextLevelEffect { get; set; } = PpTextLevelEffect.ppAnimateLevelNone;
        public PpTextUnitEffect TextUnitEffect { get; set; } = PpTextUnitEffect.ppAnimateByParagraph;
        public int AnimationOrder { get; set; }
        public float AdvanceTime { get; set; }
    }

    public class SoftEdgeFormat { public MsoSoftEdgeType Type { get; set; } = MsoSoftEdgeType.msoSoftEdgeTypeNone; public float Radius { get; set; } }

    public class TextEffectFormat
    {
        public MsoTriState FontBold { get; set; } = MsoTriState.msoFalse;
        public MsoTriState FontItalic { get; set; } = MsoTriState.msoFalse;
        public string Text { get; set; } = "";
        public MsoTextEffectAlignment Alignment { get; set; } = MsoTextEffectAlignment.msoTextEffectAlignmentCentered;
        public string FontName { get; set; } = "Calibri";
        public float FontSize { get; set; } = 18;
    }

    public class Adjustments
    {
        readonly Dictionary<int, float> values = new Dictionary<int, float>();
        public int Count => values.Count;
        [IndexerName("Item")]
        public float this[int Index] { get => values.TryGetValue(Index, out var value) ? value : 0; set => values[Index] = value; }
    }

    /// <summary>What a click on, or a move over, a shape or a span of text does.</summary>
    public class ActionSettings
    {
        readonly Dictionary<PpMouseActivation, ActionSetting> settings = new Dictionary<PpMouseActivation, ActionSetting>();
        internal readonly object owner;
        internal ActionSettings(object owner) { this.owner = owner; }
        public int Count => 2;
        [IndexerName("Item")]
        public ActionSetting this[PpMouseActivation Index] => settings.TryGetValue(Index, out var setting) ? setting : settings[Index] = new ActionSetting(this);
    }

    public class ActionSetting
    {
        internal ActionSetting(ActionSettings parent) { Parent = parent.owner; Hyperlink = new Hyperlink(this); }
        public object Parent { get; }
        public PpActionType Action { get; set; } = PpActionType.ppActionNone;
        /// <summary>The macro a click runs; Nothing (a null string from the interop) when there is none.</summary>
        public string Run { get; set; }
        public Hyperlink Hyperlink { get; }
    }

    public class Hyperlink
    {
        internal Hyperlink(object parent) { Parent = parent; }
        public object Parent { get; }
        public Application Application => ((Parent as ActionSetting)?.Parent as Shape)?.Application ?? ((Parent as ActionSetting)?.Parent as TextRange)?.Application;
        public string Address { get; set; } = "";
        public string SubAddress { get; set; } = "";
        public string ScreenTip { get; set; } = "";
        public string TextToDisplay { get; set; } = "";
        public MsoHyperlinkType Type => (Parent as ActionSetting)?.Parent is TextRange ? MsoHyperlinkType.msoHyperlinkRange : MsoHyperlinkType.msoHyperlinkShape;
        public void Delete() { Address = ""; SubAddress = ""; ScreenTip = ""; }
        public void Follow() => throw StandIn.Cannot("follow a hyperlink");
    }

    public class TextFrame
    {
        internal string text = "";
        internal MsoLanguageID language = MsoLanguageID.msoLanguageIDEnglishUS;
        internal readonly Dictionary<(int, int), ActionSettings> textActions = new Dictionary<(int, int), ActionSettings>();
        internal readonly Dictionary<(int, int), Font> textFonts = new Dictionary<(int, int), Font>();
        readonly Shape shape;
        internal TextFrame(Shape shape) { this.shape = shape; }

        public object Parent => Owner;
        internal Shape Owner => shape;
        public TextRange TextRange => new TextRange(this, 1, -1);
        public MsoTriState HasText => text.Length > 0 ? MsoTriState.msoTrue : MsoTriState.msoFalse;
        public PpAutoSize AutoSize { get; set; } = PpAutoSize.ppAutoSizeNone;
        public MsoTriState WordWrap { get; set; } = MsoTriState.msoTrue;
        public MsoTextOrientation Orientation { get; set; } = MsoTextOrientation.msoTextOrientationHorizontal;
        public MsoVerticalAnchor VerticalAnchor { get; set; } = MsoVerticalAnchor.msoAnchorTop;
        public MsoHorizontalAnchor HorizontalAnchor { get; set; } = MsoHorizontalAnchor.msoAnchorNone;
        public float MarginLeft { get; set; } = 7.2f;
        public float MarginRight { get; set; } = 7.2f;
        public float MarginTop { get; set; } = 3.6f;
        public float MarginBottom { get; set; } = 3.6f;
        public Ruler Ruler { get; } = new Ruler();
        public void DeleteText() => text = "";
    }

    public class Ruler { public RulerLevels Levels { get; } = new RulerLevels(); }
    public class RulerLevel { public float FirstMargin { get; set; } public float LeftMargin { get; set; } }
    public class RulerLevels
    {
        readonly RulerLevel[] levels = Enumerable.Range(0, 5).Select(_ => new RulerLevel()).ToArray();
        [IndexerName("Item")] public RulerLevel this[int Index] => levels[Index - 1];
        public int Count => levels.Length;
    }

    /// <summary>The newer text layer over the same text as TextFrame.</summary>
    public class TextFrame2
    {
        readonly TextFrame frame;
        internal TextFrame2(TextFrame frame) { this.frame = frame; }
        public MsoTriState HasText => frame.HasText;
        public TextRange2 TextRange => new TextRange2(() => frame.text, value => frame.text = value);
        public MsoAutoSize AutoSize { get; set; } = MsoAutoSize.msoAutoSizeNone;
        public MsoTriState WordWrap { get => frame.WordWrap; set => frame.WordWrap = value; }
        public MsoVerticalAnchor VerticalAnchor { get => frame.VerticalAnchor; set => frame.VerticalAnchor = value; }
        public float MarginLeft { get => frame.MarginLeft; set => frame.MarginLeft = value; }
        public float MarginRight { get => frame.MarginRight; set => frame.MarginRight = value; }
        public float MarginTop { get => frame.MarginTop; set => frame.MarginTop = value; }
        public float MarginBottom { get => frame.MarginBottom; set => frame.MarginBottom = value; }
        public void DeleteText() => frame.DeleteText();
    }

    /// <summary>A span of a text frame's text (1-based Start, Length); paragraphs end with a carriage return.</summary>
    public class TextRange : IEnumerable<TextRange>
    {
        readonly TextFrame frame;
        readonly int start;
        readonly int length;
        Font font;
        ParagraphFormat paragraphFormat;

        internal TextRange(TextFrame frame, int start, int length) { this.frame = frame; this.start = start; this.length = length; }

        string All => frame.text;
        public int Start => start;
        public int Length => length < 0 ? All.Length - start + 1 : Math.Max(0, Math.Min(length, All.Length - start + 1));
        public object Parent => Owner;
        internal TextFrame Owner => frame;
        public Application Application => frame.Owner.Application;
        public int Count => 1;
        public Font Font => font ?? (font = frame.textFonts.TryGetValue((start, Length), out var spanFont) ? spanFont : frame.textFonts[(start, Length)] = new Font());
        public ParagraphFormat ParagraphFormat => paragraphFormat ?? (paragraphFormat = new ParagraphFormat());
        public ActionSettings ActionSettings => frame.textActions.TryGetValue((start, Length), out var settings) ? settings : frame.textActions[(start, Length)] = new ActionSettings(this);
        public int IndentLevel { get; set; } = 1;
        /// <summary>The proofing language, one for the whole frame here.</summary>
        public MsoLanguageID LanguageID { get => frame.language; set => frame.language = value; }
        public float BoundLeft => frame.Owner.Left + frame.MarginLeft;
        public float BoundTop => frame.Owner.Top + frame.MarginTop;
        public float BoundWidth => frame.Owner.Width - frame.MarginLeft - frame.MarginRight;
        public float BoundHeight => frame.Owner.Height - frame.MarginTop - frame.MarginBottom;

        public string Text
        {
            get => start - 1 >= All.Length ? "" : All.Substring(start - 1, Length);
            set
            {
                var from = Math.Min(start - 1, All.Length);
                frame.text = All.Substring(0, from) + value + All.Substring(Math.Min(All.Length, from + Length));
            }
        }

        public TextRange Characters(int Start = -1, int Length = -1)
        {
            var from = Math.Max(Start, 1);
            return new TextRange(frame, start + from - 1, Length < 0 ? Math.Max(0, this.Length - from + 1) : Length);
        }

        IEnumerable<(int Start, int Length)> Split(char separator, bool keep)
        {
            var text = Text;
            var from = 0;
            for (var i = 0; i < text.Length; i++)
                if (text[i] == separator) { yield return (from, i - from + (keep ? 1 : 0)); from = i + 1; }
            if (from < text.Length || text.Length == 0) yield return (from, text.Length - from);
        }

        TextRange Pick(IEnumerable<(int Start, int Length)> parts, int Start, int Length)
        {
            var list = parts.ToList();
            if (Start < 0) return this;
            var chosen = list.Skip(Start - 1).Take(Length < 0 ? 1 : Length).ToList();
            if (chosen.Count == 0) return new TextRange(frame, start + this.Length, 0);
            return new TextRange(frame, start + chosen[0].Start, chosen.Last().Start + chosen.Last().Length - chosen[0].Start);
        }

        public TextRange Paragraphs(int Start = -1, int Length = -1) => Pick(Split('\r', true), Start, Length);
        public TextRange Lines(int Start = -1, int Length = -1) => Pick(Split('\v', true).SelectMany(_ => Split('\r', true)).Distinct(), Start, Length);
        public TextRange Runs(int Start = -1, int Length = -1) => Start < 0 ? this : Pick(new[] { (0, this.Length) }, Start, Length);
        public TextRange Words(int Start = -1, int Length = -1) => Pick(Split(' ', true), Start, Length);
        public TextRange Sentences(int Start = -1, int Length = -1) => Paragraphs(Start, Length);

        public TextRange InsertAfter(string NewText = "")
        {
            var at = start - 1 + Length;
            frame.text = All.Substring(0, Math.Min(at, All.Length)) + NewText + All.Substring(Math.Min(at, All.Length));
            return new TextRange(frame, at + 1, NewText.Length);
        }

        public TextRange InsertBefore(string NewText = "")
        {
            var at = Math.Min(start - 1, All.Length);
            frame.text = All.Substring(0, at) + NewText + All.Substring(at);
            return new TextRange(frame, at + 1, NewText.Length);
        }

        public TextRange Find(string FindWhat, int After = 0, MsoTriState MatchCase = MsoTriState.msoFalse, MsoTriState WholeWords = MsoTriState.msoFalse)
        {
            var at = Text.IndexOf(FindWhat, Math.Min(After, Length), MatchCase == MsoTriState.msoTrue ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase);
            return at < 0 ? null : new TextRange(frame, start + at, FindWhat.Length);
        }

        public TextRange Replace(string FindWhat, string ReplaceWhat, int After = 0, MsoTriState MatchCase = MsoTriState.msoFalse, MsoTriState WholeWords = MsoTriState.msoFalse)
        {
            var found = Find(FindWhat, After, MatchCase, WholeWords);
            if (found == null) return null;
            found.Text = ReplaceWhat;
            return new TextRange(frame, found.Start, ReplaceWhat.Length);
        }

        public void Delete() => Text = "";
        /// <summary>Puts the cursor on, or selects, this span in the window showing its presentation.</summary>
        public void Select()
        {
            var shape = frame.Owner;
            var window = (shape.Parent as ShapeHost)?.Presentation.Windows.LastActive;
            window?.SelectText(this, new ShapeRange(new[] { shape }));
        }
        public TextRange TrimText() => new TextRange(frame, start + (Text.Length - Text.TrimStart().Length), Text.Trim().Length);
        public void Copy() => throw StandIn.Cannot("copy to the clipboard");
        public void Cut() => throw StandIn.Cannot("cut to the clipboard");
        public TextRange Paste() => throw StandIn.Cannot("paste from the clipboard");
        public TextRange PasteSpecial(PpPasteDataType DataType = PpPasteDataType.ppPasteDefault, MsoTriState DisplayAsIcon = MsoTriState.msoFalse, string IconFileName = "", int IconIndex = 0, string IconLabel = "", MsoTriState Link = MsoTriState.msoFalse) =>
            throw StandIn.Cannot("paste from the clipboard");
        public IEnumerator<TextRange> GetEnumerator() { yield return this; }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Font
    {
        public string Name { get; set; } = "Calibri";
        public string NameAscii { get; set; } = "Calibri";
        public string NameFarEast { get; set; } = "";
        public string NameComplexScript { get; set; } = "";
        public string NameOther { get; set; } = "";
        public float Size { get; set; } = 18;
        public MsoTriState Bold { get; set; } = MsoTriState.msoFalse;
        public MsoTriState Italic { get; set; } = MsoTriState.msoFalse;
        public MsoTriState Underline { get; set; } = MsoTriState.msoFalse;
        public MsoTriState Shadow { get; set; } = MsoTriState.msoFalse;
        public MsoTriState Subscript { get; set; } = MsoTriState.msoFalse;
        public MsoTriState Superscript { get; set; } = MsoTriState.msoFalse;
        public float BaselineOffset { get; set; }
        public ColorFormat Color { get; } = new ColorFormat();
    }

    public class ParagraphFormat
    {
        public PpParagraphAlignment Alignment { get; set; } = PpParagraphAlignment.ppAlignLeft;
        public PpBaselineAlignment BaseLineAlignment { get; set; } = PpBaselineAlignment.ppBaselineAlignBaseline;
        public BulletFormat Bullet { get; } = new BulletFormat();
        public float SpaceBefore { get; set; }
        public float SpaceAfter { get; set; }
        public float SpaceWithin { get; set; } = 1;
        public MsoTriState LineRuleBefore { get; set; } = MsoTriState.msoTrue;
        public MsoTriState LineRuleAfter { get; set; } = MsoTriState.msoTrue;
        public MsoTriState LineRuleWithin { get; set; } = MsoTriState.msoTrue;
        public PpDirection TextDirection { get; set; } = PpDirection.ppDirectionLeftToRight;
    }

    public class BulletFormat
    {
        public MsoTriState Visible { get; set; } = MsoTriState.msoFalse;
        public PpBulletType Type { get; set; } = PpBulletType.ppBulletNone;
        public PpNumberedBulletStyle Style { get; set; } = PpNumberedBulletStyle.ppBulletArabicPeriod;
        public int Character { get; set; } = 8226;
        public int StartValue { get; set; } = 1;
        public float RelativeSize { get; set; } = 1;
        public MsoTriState UseTextColor { get; set; } = MsoTriState.msoTrue;
        public MsoTriState UseTextFont { get; set; } = MsoTriState.msoTrue;
        public Font Font { get; } = new Font();
    }

    public class Table
    {
        readonly Shape shape;
        readonly List<Row> rows = new List<Row>();
        readonly List<Column> columns = new List<Column>();

        internal Table(Shape shape, int rowCount, int columnCount)
        {
            this.shape = shape;
            for (var c = 0; c < columnCount; c++) columns.Add(new Column(this) { Width = shape.Width / columnCount });
            for (var r = 0; r < rowCount; r++) AddRow(r, shape.Height / rowCount);
        }

        void AddRow(int index, float height)
        {
            var row = new Row(this) { Height = height };
            for (var c = 0; c < columns.Count; c++) row.cells.Add(new Cell(this));
            rows.Insert(index, row);
        }

        internal Table CopyFor(Shape copy)
        {
            var table = new Table(copy, rows.Count, columns.Count);
            for (var r = 1; r <= rows.Count; r++)
                for (var c = 1; c <= columns.Count; c++)
                    table.Cell(r, c).Shape.TextFrame.TextRange.Text = Cell(r, c).Shape.TextFrame.TextRange.Text;
            return table;
        }

        public object Parent => Owner;
        internal Shape Owner => shape;
        public Rows Rows => new Rows(this, rows);
        public Columns Columns => new Columns(this, columns);
        public Cell Cell(int Row, int Column) => rows[Row - 1].cells[Column - 1];
        public object Style { get; set; }
        public TableBackground Background { get; } = new TableBackground();
        public MsoTriState FirstRow { get; set; } = MsoTriState.msoTrue;
        public MsoTriState FirstCol { get; set; } = MsoTriState.msoFalse;
        public MsoTriState LastRow { get; set; } = MsoTriState.msoFalse;
        public MsoTriState LastCol { get; set; } = MsoTriState.msoFalse;
        public MsoTriState HorizBanding { get; set; } = MsoTriState.msoTrue;
        public MsoTriState VertBanding { get; set; } = MsoTriState.msoFalse;
        public void ApplyStyle(string StyleID = "", bool SaveFormatting = false) => Style = StyleID;

        internal Row InsertRow(int before)
        {
            AddRow(before < 1 ? rows.Count : before - 1, rows.Count > 0 ? rows[0].Height : 20);
            return rows[before < 1 ? rows.Count - 1 : before - 1];
        }

        internal Column InsertColumn(int before)
        {
            var index = before < 1 ? columns.Count : before - 1;
            var column = new Column(this) { Width = columns.Count > 0 ? columns[0].Width : 50 };
            columns.Insert(index, column);
            foreach (var row in rows) row.cells.Insert(index, new Cell(this));
            return column;
        }

        internal void DeleteRow(Row row) => rows.Remove(row);

        internal void DeleteColumn(Column column)
        {
            var index = columns.IndexOf(column);
            columns.RemoveAt(index);
            foreach (var row in rows) row.cells.RemoveAt(index);
        }

        internal IEnumerable<Cell> CellsOfColumn(Column column) => rows.Select(row => row.cells[columns.IndexOf(column)]);
        internal Shapes CellShapes { get; } = new Shapes(null);
    }

    public class TableBackground { public FillFormat Fill { get; } = new FillFormat(); }

    public class Cell
    {
        readonly Table table;
        internal Cell(Table table)
        {
            this.table = table;
            Shape = new Shape(table.CellShapes, MsoShapeType.msoAutoShape);
        }

        public Shape Shape { get; }
        public bool Selected { get; set; }
        public Borders Borders { get; } = new Borders();
        public object Parent => Owner;
        internal Table Owner => table;
        public void Merge(Cell MergeTo) { }
        public void Split(int NumRows, int NumColumns) { }
        public void Select() => Selected = true;
    }

    public class Borders
    {
        readonly Dictionary<PpBorderType, LineFormat> borders = new Dictionary<PpBorderType, LineFormat>();
        [IndexerName("Item")]
        public LineFormat this[PpBorderType BorderType] => borders.TryGetValue(BorderType, out var line) ? line : borders[BorderType] = new LineFormat { Visible = MsoTriState.msoFalse };
        public int Count => 6;
    }

    public class CellRange : StandInCollection<Cell>
    {
        internal CellRange(IEnumerable<Cell> cells) { items.AddRange(cells); }
        public Borders Borders => items[0].Borders;
    }

    public class Row
    {
        internal readonly List<Cell> cells = new List<Cell>();
        readonly Table table;
        internal Row(Table table) { this.table = table; }
        public float Height { get; set; }
        public CellRange Cells => new CellRange(cells);
        public object Parent => Owner;
        internal Table Owner => table;
        public void Delete() => table.DeleteRow(this);
        public void Select() { foreach (var cell in cells) cell.Selected = true; }
    }

    public class Column
    {
        readonly Table table;
        internal Column(Table table) { this.table = table; }
        public float Width { get; set; }
        public CellRange Cells => new CellRange(table.CellsOfColumn(this));
        public object Parent => Owner;
        internal Table Owner => table;
        public void Delete() => table.DeleteColumn(this);
        public void Select() { foreach (var cell in table.CellsOfColumn(this)) cell.Selected = true; }
    }

    public class Rows : StandInCollection<Row>
    {
        readonly Table table;
        internal Rows(Table table, IEnumerable<Row> rows) { this.table = table; items.AddRange(rows); }
        public Row Add(int BeforeRow = -1) => table.InsertRow(BeforeRow);
    }

    public class Columns : StandInCollection<Column>
    {
        readonly Table table;
        internal Columns(Table table, IEnumerable<Column> columns) { this.table = table; items.AddRange(columns); }
        public Column Add(int BeforeColumn = -1) => table.InsertColumn(BeforeColumn);
    }
}
