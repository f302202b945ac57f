/// <summary>
/// Holds shared string constants naming features and code behaviors, grouped into add-in module,
/// various-feature and code-behavior regions. Each value is exactly its identifier's text. Because
/// they are const, the values are copied into every assembly that references them at compile time,
/// so changing a string requires rebuilding those assemblies. Two constants with the same text
/// could not be told apart at run time; no two here share one.
/// </summary>
public static class Trait
{
    #region Add-in modules/features

    /// <summary>
    /// Keep each value's text identical to its identifier, as every entry in this class does, so a
    /// name read back as a string maps straight to its constant.
    /// </summary>
    public const string Autocolor = "Autocolor";
    public const string Charts = "Charts";
    public const string Clean = "Clean";
    public const string ExcelFileNameValidator = "ExcelFileNameValidator";
    public const string Formulas = "Formulas";
    public const string IfError = "IfError";
    public const string Operation = "Operation";
    public const string SmartFormat = "SmartFormat";
    public const string SmartTrack = "SmartTrack";
    public const string SpecialPaste = "SpecialPaste";
    public const string ExplorerPane = "ExplorerPane";
    public const string StyleLibrary = "StyleLibrary";
    public const string NumberToWords = "NumberToWords";
    public const string SmartCheck = "SmartCheck";
    public const string Print = "Print";
    public const string SlideCheck = "SlideCheck";
    public const string SlideConverter = "SlideConverter";
    public const string ShapeStyles = "ShapeStyles";
    public const string TableStyles = "TableStyles";
    public const string CrossReferencing = "CrossReferencing";
    public const string TemplateWizard = "TemplateWizard";
    public const string Finalization = "Finalization";
    public const string ReadOnly = "ReadOnly";
    public const string ShapeGeometry = "ShapeGeometry";
    public const string SlideOptions = "SlideOptions";
    public const string SmartPainter = "SmartPainter";
    public const string DynamicLibraries = "DynamicLibraries";
    public const string Footnotes = "Footnotes";
    public const string AI = "AI";

    #endregion

    #region Various features

    public const string Attributes = "Attributes";
    public const string AutoUpdate = "AutoUpdate";
    public const string ContentRepository = "ContentRepository";
    public const string CrossAppMarshaling = "CrossAppMarshaling";
    public const string Customization = "Customization";
    public const string EventSystem = "EventSystem";
    public const string ExcelExport = "ExcelExport";
    public const string IntegratorTools = "IntegratorTools";
    public const string JSTO = "JSTO";
    /// <summary>
    /// JSTO and JstoV2 are separate values, as are PowerBi and PowerBiV2, so anything tagged with
    /// one is not matched by a comparison against the other.
    /// </summary>
    public const string JstoV2 = "JstoV2";
    public const string PowerBi = "PowerBi";
    public const string PowerBiV2 = "PowerBiV2";
    public const string Library = "Library";
    public const string Licensing = "Licensing";
    public const string Onboarding = "Onboarding";
    public const string Recolor = "Recolor";
    public const string Ribbon = "Ribbon";
    public const string ConversionTools = "ConversionTools";
    public const string Settings = "Settings";
    public const string Scripting = "Scripting";
    public const string SharePoint = "SharePoint";
    public const string ShortCuts = "ShortCuts";
    public const string Solution = "Solution";
    public const string SQLiteWrapper = "SQLiteWrapper";
    public const string TableOfContents = "TableOfContents";
    public const string Tombstone = "Tombstone";
    public const string Tracking = "Tracking";
    public const string UserSettings = "UserSettings";
    public const string Miscellaneous = "Miscellaneous";

    #endregion

    #region Code behavior

    /// <summary>
    /// IgnoreInCI, Nightly, PerformanceMonitoring and LaunchInPullRequests are the only entries in
    /// the code-behavior group.
    /// </summary>
    public const string IgnoreInCI = "IgnoreInCI";
    public const string Nightly = "Nightly";
    public const string PerformanceMonitoring = "PerformanceMonitoring";
    public const string LaunchInPullRequests = "LaunchInPullRequests";

    #endregion

    /// <summary>
    /// Window lies outside every region, so it belongs to none of the three groups above.
    /// </summary>
    public const string Window = "Window";
}
