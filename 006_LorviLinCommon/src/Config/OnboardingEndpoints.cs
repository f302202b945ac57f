namespace LorviLin.Common.Config
{
    /// <summary>
    /// The tutorial videos that the onboarding messages open: pages of the tutorials site.
    /// </summary>
    public class OnboardingEndpoints
    {
        public static OnboardingEndpoints Instance { get; } = new OnboardingEndpoints();

        public string SmartFormatTutorialVideo => Video("smart-format");
        public string ExcelToPowerPointOrWordLinkBasicsTutorialVideo => Video("excel-links");
        public string LibraryTutorialVideo => Video("library");
        public string SlideCheckTutorialVideo => Video("slide-check");
        public string WordTutorialVideo => Video("word");

        private static string Video(string name) => EndPoints.LorviLinTutorialsAddress + "/" + name;
    }
}
