/*
 * Fills the static SettingsWindow texts on Messages with English or French wording: the window
 * title, the team-settings warning, the tab captions, and the labels, tooltips and warnings of the
 * About, Charts, Library, Print, Customization and Miscellaneous groups. The website and blog link
 * values are not literals here; each branch takes them from the matching English or French
 * constant in Common.Config.EndPoints. SetTranslations switches on the language code, and "en" and
 * "fr" assign the same members in the same order, so switching language replaces every value. Any
 * other code, null included, matches no case and leaves the earlier text untouched.
 */
namespace LorviLin.Common.Language.EngineMessages
{
    public static class SettingsWindowMessages
    {
        public static void SetTranslations(string language)
        {
            // Matching is ordinal and case-sensitive, so only the exact strings "en" and "fr"
            // select a branch; "English" or "en-GB" do nothing.
            switch (language)
            {
                case "en":
                    {
                        Messages.SettingsWindow.WindowTitle = "Settings";
                        // The team-settings warning is split into message and title members. Both
                        // need text in every case, or the two halves of the same warning could end
                        // up in different languages.
                        Messages.SettingsWindow.UseTeamSettingsWarningMessage = "Your personal settings will be lost. Do you wish to continue?";
                        Messages.SettingsWindow.UseTeamSettingsWarningTitle = "Use team settings";
                        // Tab captions are plain labels with no placeholders or line breaks. The
                        // Miscellaneous tab is shown as "Other" in English, so its member name and
                        // its displayed text differ.
                        Messages.SettingsWindow.Tabs.About = "About";
                        Messages.SettingsWindow.Tabs.Charts = "Charts";
                        Messages.SettingsWindow.Tabs.Library = "Library";
                        Messages.SettingsWindow.Tabs.Export = "Export";
                        Messages.SettingsWindow.Tabs.Shortcuts = "Shortcuts";
                        Messages.SettingsWindow.Tabs.Print = "Print";
                        Messages.SettingsWindow.Tabs.TemplatesAndStyles = "Templates & Styles";
                        Messages.SettingsWindow.Tabs.Miscellaneous = "Other";
                        Messages.SettingsWindow.Tabs.Preview = "Preview";
                        // SlideConverter and AiPane carry the same text in both languages, yet the
                        // French branch still assigns them. Leaving them out would keep whatever
                        // an earlier call had set.
                        Messages.SettingsWindow.Tabs.SlideConverter = "Slide Converter";
                        Messages.SettingsWindow.Tabs.AiPane = "AI Pane";

                        // The English About labels end with a colon, while the French ones put a
                        // space before the colon, as French punctuation does.
                        Messages.SettingsWindow.About.Version = "Version:";
                        Messages.SettingsWindow.About.InterfaceLanguage = "Interface language:";
                        Messages.SettingsWindow.About.LicensedTo = "Licensed to:";
                        Messages.SettingsWindow.About.Options = "Options:";
                        Messages.SettingsWindow.About.Until = "Until:";
                        Messages.SettingsWindow.About.LorviLinTabPosition = "LorviLin tab position:";
                        Messages.SettingsWindow.About.LorviLinTabPositionFirst = "First";
                        Messages.SettingsWindow.About.LorviLinTabPositionLast = "Last";
                        // Each tab-position choice has both a label member and a tooltip member,
                        // four members in all. A further position option would need both kinds in
                        // every language.
                        Messages.SettingsWindow.About.LorviLinTabPositionFirstTooltip = "LorviLin will appear in first position in the ribbon";
                        Messages.SettingsWindow.About.LorviLinTabPositionLastTooltip = "LorviLin will appear in last position in the ribbon";
                        Messages.SettingsWindow.About.CheckForUpdates = "Check for updates";
                        // The text is built by concatenation with Environment.NewLine between
                        // sentences, so its line breaks follow the platform; on Windows that is a
                        // carriage return plus line feed. It also holds {0}: if formatted with
                        // string.Format, one argument is needed, and shown unformatted it displays
                        // the literal braces.
                        Messages.SettingsWindow.About.CheckForUpdatesDetails = "LorviLin checks for new updates every time you restart {0}. " +
                                                                     global::System.Environment.NewLine +
                                                                     "If a new update is present, it will be installed when you next close all Office applications. " +
                                                                     global::System.Environment.NewLine +
                                                                     "Use this button to speed up the process, close all Office applications and force the installation now.";
                        Messages.SettingsWindow.About.UpdateLicense = "Update license now";
                        // Follows the same pattern as the update details, with a {0} placeholder
                        // and two Environment.NewLine breaks. The first sentence ends with a space
                        // before its break and the second ends directly at its full stop, so only
                        // the first line carries a trailing space.
                        Messages.SettingsWindow.About.UpdateLicenseDetails = "LorviLin checks your license every time you restart {0}. " +
                                                                 global::System.Environment.NewLine +
                                                                 "Click this button to check immediately." +
                                                                 global::System.Environment.NewLine +
                                                                 "Use this in particular if you have just been assigned an additional option.";

                        // The chart options come as label and tooltip pairs; StackPillars and
                        // StackVariations each need both members in every case.
                        Messages.SettingsWindow.Charts.StackPillars = "Stack waterfall pillars";
                        Messages.SettingsWindow.Charts.StackPillarsTooltip = "Stack pillars in newly created waterfalls.";
                        Messages.SettingsWindow.Charts.StackVariations = "Stack variations";
                        Messages.SettingsWindow.Charts.StackVariationsTooltip = "Stack variations in newly created waterfalls.";

                        // Two sentences are joined with Environment.NewLine, so the warning shows
                        // on two lines; the second line tells the user that removing a library
                        // does not delete its folder.
                        Messages.SettingsWindow.Library.DeleteLibraryWarningMessage = "You are about to remove this library from your personal settings. Do you wish to continue?" +
                                                              global::System.Environment.NewLine +
                                                              "Note that this will not delete the actual folder, so you will always be able to re-add it later on.";
                        Messages.SettingsWindow.Library.DeleteLibraryWarningTitle = "Delete library";

                        // The Print labels are single phrases without placeholders. The divider
                        // label here is a SettingsWindow member, separate from the finalize
                        // dialog's own divider texts in the FinalizeWindow group.
                        Messages.SettingsWindow.Print.FacingPages = "Facing Pages";
                        Messages.SettingsWindow.Print.TwoSidePrinting = "Two side printing";
                        Messages.SettingsWindow.Print.FacingPagesDefaultLayout = "Facing Pages default layout";
                        Messages.SettingsWindow.Print.UseALayoutForAutogeneratedFacingPages = "Use a layout for autogenerated Facing Pages";
                        Messages.SettingsWindow.Print.TableOfContent = "Table of Contents";
                        Messages.SettingsWindow.Print.RemoveRedundantDividers = "Remove redundant dividers";

                        Messages.SettingsWindow.Customization.PublishedContentLocation = "Published content location";
                        Messages.SettingsWindow.Customization.Install = "Install";
                        Messages.SettingsWindow.Customization.Delete = "Delete";
                        Messages.SettingsWindow.Customization.AutoSmartFormatOn = "Auto SmartFormat Charts";
                        Messages.SettingsWindow.Customization.AutoSmartFormatTooltip =
                            "Every time a chart is created, SmartFormat will automatically be applied to it.";
                        Messages.SettingsWindow.Customization.LocalChanges = "My changes";
                        Messages.SettingsWindow.Customization.Publish = "Publish";
                        Messages.SettingsWindow.Customization.InstallAndPublishFromFile = "Install & publish from file";
                        Messages.SettingsWindow.Customization.PublishCurrentTooltipTitle = "Publish current Templates & Styles";
                        // Unlike the other multi-line texts in this class, this body uses "\n"
                        // literals instead of Environment.NewLine, so it breaks with a bare line
                        // feed on every platform. The "\n\n" pair leaves an empty line before the
                        // closing note, and the {0} on the first line is a composite-format
                        // placeholder needing one argument if formatted.
                        Messages.SettingsWindow.Customization.PublishCurrentTooltipBody =
                            "Create a .LorviLin file in {0}\n" +
                            "When other LorviLin users next restart Excel/Word/PowerPoint, changes will automatically be installed.\n\n" +
                            "Note that this will only affect users with this Published Content Location.";
                        Messages.SettingsWindow.Customization.NoChanges = "No changes detected";

                        // These labels name the template and style categories and the history
                        // columns (Changes, Author, Date, Status). Date is the same word in both
                        // languages but is still assigned in each case.
                        Messages.SettingsWindow.Customization.PowerPointTemplates = "PowerPoint Templates";
                        Messages.SettingsWindow.Customization.PowerPointDefaultTemplate = "Default template";
                        Messages.SettingsWindow.Customization.PowerPointTemplatesOrder = "Template order";
                        Messages.SettingsWindow.Customization.PowerPointTableStyles = "PowerPoint Table Styles";
                        Messages.SettingsWindow.Customization.ExcelThemes = "Excel Themes";
                        Messages.SettingsWindow.Customization.WordTemplates = "Word Templates";
                        Messages.SettingsWindow.Customization.History = "History";
                        Messages.SettingsWindow.Customization.Changes = "Changes";
                        Messages.SettingsWindow.Customization.Author = "Author";
                        Messages.SettingsWindow.Customization.Date = "Date";
                        Messages.SettingsWindow.Customization.Status = "Status";

                        // Miscellaneous mixes labels, link texts and link targets.
                        // ForMoreInformation ends with a comma and ClickHere starts in lower case,
                        // so the two read as one sentence when placed one after the other.
                        Messages.SettingsWindow.Miscellaneous.SendStatisticsToServer = "Send usage statistics to LorviLin server";
                        Messages.SettingsWindow.Miscellaneous.ForMoreInformation = "For more information on the data collected,";
                        Messages.SettingsWindow.Miscellaneous.ClickHere = "click here";
                        Messages.SettingsWindow.Miscellaneous.WebsiteLinkLabel = "LorviLin Website:";
                        // The link target is read from an English-address constant in
                        // Common.Config.EndPoints rather than written here, so changing the
                        // address means editing that class. The French branch reads the French
                        // constants instead.
                        Messages.SettingsWindow.Miscellaneous.WebsiteLink = Common.Config.EndPoints.LorviLinWebsiteEnglishAddress;
                        Messages.SettingsWindow.Miscellaneous.BlogLinkLabel = "LorviLin Blog:";
                        Messages.SettingsWindow.Miscellaneous.BlogLink = Common.Config.EndPoints.LorviLinBlogEnglishAddress;
                        Messages.SettingsWindow.Miscellaneous.ThirdPartyNoticesLabel = "Third Party Notices:";
                        Messages.SettingsWindow.Miscellaneous.ThirdPartyNoticesLink = "Open the file";
                        Messages.SettingsWindow.Miscellaneous.Translator = "Translator";
                        // The translator settings name the DeepL service in both languages; only
                        // the label for the authentication key is set here, not the key itself.
                        Messages.SettingsWindow.Miscellaneous.TranslatorAuthenticationKey = "DeepL Authentication Key:";
                        Messages.SettingsWindow.Miscellaneous.TranslationDirection = "Translation direction:";
                    }

                    break;
                // Every member assigned in the English case is assigned again here in the same
                // order. A member added above but not here would keep its English text after
                // switching to French.
                case "fr":
                    {
                        Messages.SettingsWindow.WindowTitle = "Paramètres";
                        Messages.SettingsWindow.UseTeamSettingsWarningMessage = "Vos paramètres personnels seront perdus. Voulez-vous continuer ?";
                        Messages.SettingsWindow.UseTeamSettingsWarningTitle = "Utiliser les paramètres d'équipe";
                        Messages.SettingsWindow.Tabs.About = "À propos";
                        Messages.SettingsWindow.Tabs.Charts = "Graphiques";
                        Messages.SettingsWindow.Tabs.Library = "Bibliothèque";
                        Messages.SettingsWindow.Tabs.Export = "Export";
                        Messages.SettingsWindow.Tabs.Shortcuts = "Raccourcis";
                        Messages.SettingsWindow.Tabs.Print = "Impression";
                        Messages.SettingsWindow.Tabs.TemplatesAndStyles = "Templates & styles";
                        Messages.SettingsWindow.Tabs.Miscellaneous = "Divers";
                        Messages.SettingsWindow.Tabs.Preview = "Avant-première";
                        Messages.SettingsWindow.Tabs.SlideConverter = "Slide Converter";
                        Messages.SettingsWindow.Tabs.AiPane = "AI Pane";

                        Messages.SettingsWindow.About.Version = "Version :";
                        Messages.SettingsWindow.About.InterfaceLanguage = "Langue d'interface :";
                        Messages.SettingsWindow.About.LicensedTo = "Utilisateur :";
                        Messages.SettingsWindow.About.Options = "Options :";
                        Messages.SettingsWindow.About.Until = "Validité :";
                        Messages.SettingsWindow.About.LorviLinTabPosition = "Position de l'onglet LorviLin :";
                        Messages.SettingsWindow.About.LorviLinTabPositionFirst = "Premier";
                        Messages.SettingsWindow.About.LorviLinTabPositionLast = "Dernier";
                        Messages.SettingsWindow.About.LorviLinTabPositionFirstTooltip = "LorviLin apparaîtra en première position dans le ruban";
                        Messages.SettingsWindow.About.LorviLinTabPositionLastTooltip = "LorviLin apparaîtra en dernière position dans le ruban";
                        Messages.SettingsWindow.About.CheckForUpdates = "Rechercher des mises à jour";
                        // Built the same way as the English details text, with {0} kept and
                        // Environment.NewLine between sentences, so one format call serves both
                        // languages.
                        Messages.SettingsWindow.About.CheckForUpdatesDetails = "LorviLin recherche des mises à jour à chaque fois que vous redémarrez {0}. " +
                                                                     global::System.Environment.NewLine +
                                                                     "Si une nouvelle mise à jour est trouvée, elle sera installée la prochaine fois que vous fermerez toutes les applications Office. " +
                                                                     global::System.Environment.NewLine +
                                                                     "Cliquez sur ce bouton pour accélérer le processus, fermer toutes les applications Office et forcer l'installation immédiatement.";
                        Messages.SettingsWindow.About.UpdateLicense = "Mettre à jour la license";
                        Messages.SettingsWindow.About.UpdateLicenseDetails = "LorviLin vérifie votre licence à chaque fois que vous redémarrez {0}. " +
                                                                 global::System.Environment.NewLine +
                                                                 "Cliquez sur ce bouton pour vérifier immédiatement." +
                                                                 global::System.Environment.NewLine +
                                                                 "Utilisez-le en particulier si vous venez de recevoir une option supplémentaire.";

                        // The French chart labels and tooltips speak of stacked bridges and are
                        // longer than the English ones, but they assign the same four members.
                        Messages.SettingsWindow.Charts.StackPillars = "Décomposer les piliers dans les bridges empilés";
                        Messages.SettingsWindow.Charts.StackPillarsTooltip = "Décompose les piliers lors de la création de nouveaux bridges empilés.";
                        Messages.SettingsWindow.Charts.StackVariations = "Décomposer les variations dans les bridges empilés";
                        Messages.SettingsWindow.Charts.StackVariationsTooltip = "Décompose les variations lors de la création de nouveaux bridges empilés.";

                        Messages.SettingsWindow.Library.DeleteLibraryWarningMessage = "Vous êtes sur le point de supprimer cette bibliothèque. Voulez-vous continuer ?" +
                                                                    global::System.Environment.NewLine +
                                                                    "Ceci ne supprimera pas le dossier, vous pourrez donc toujours le rajouter plus tard.";
                        Messages.SettingsWindow.Library.DeleteLibraryWarningTitle = "Supprimer la bibliothèque";

                        Messages.SettingsWindow.Print.FacingPages = "Pages recto-verso";
                        Messages.SettingsWindow.Print.TwoSidePrinting = "Impression recto-verso";
                        Messages.SettingsWindow.Print.FacingPagesDefaultLayout = "Disposition par défaut des pages recto-verso";
                        Messages.SettingsWindow.Print.UseALayoutForAutogeneratedFacingPages =
                            "Utiliser une disposition pour les pages recto-verso autogénérées";
                        Messages.SettingsWindow.Print.TableOfContent = "Table des matières";
                        Messages.SettingsWindow.Print.RemoveRedundantDividers = "Supprimer les séparateurs redondants";

                        Messages.SettingsWindow.Customization.PublishedContentLocation = "Emplacement du contenu publié";
                        Messages.SettingsWindow.Customization.Install = "Installer";
                        Messages.SettingsWindow.Customization.Delete = "Supprimer";
                        Messages.SettingsWindow.Customization.AutoSmartFormatOn = "SmartFormat automatique des graphiques";
                        Messages.SettingsWindow.Customization.AutoSmartFormatTooltip =
                            "Lorsqu'un graphique est créé, il est mis en forme automatiquement";
                        Messages.SettingsWindow.Customization.LocalChanges = "Mes modifications";
                        Messages.SettingsWindow.Customization.Publish = "Publier";
                        Messages.SettingsWindow.Customization.InstallAndPublishFromFile = "Installer & publier depuis un fichier";
                        Messages.SettingsWindow.Customization.PublishCurrentTooltipTitle = "Publier les templates et styles actuels";
                        // Uses "\n" breaks and the {0} placeholder exactly as the English body
                        // does, so the text splits into the same lines and takes the same single
                        // format argument.
                        Messages.SettingsWindow.Customization.PublishCurrentTooltipBody =
                            "Créer un fichier .LorviLin dans {0}\n" +
                            "La prochaine fois que les utilisateurs LorviLin redémarrent Excel/Word/PowerPoint, les modifications seront automatiquement installées.\n\n" +
                            "A noter, ceci n'affectera que les utilisateurs sur cet emplacement de contenu partagé.";
                        Messages.SettingsWindow.Customization.NoChanges = "Aucune modification détectée";

                        Messages.SettingsWindow.Customization.PowerPointTemplates = "Templates PowerPoint";
                        Messages.SettingsWindow.Customization.PowerPointDefaultTemplate = "Template par défaut";
                        Messages.SettingsWindow.Customization.PowerPointTemplatesOrder = "Ordre des templates";
                        Messages.SettingsWindow.Customization.PowerPointTableStyles = "Styles de tableaux PowerPoint";
                        Messages.SettingsWindow.Customization.ExcelThemes = "Thèmes Excel";
                        Messages.SettingsWindow.Customization.WordTemplates = "Templates Word";
                        Messages.SettingsWindow.Customization.History = "Historique";
                        Messages.SettingsWindow.Customization.Changes = "Modifications";
                        Messages.SettingsWindow.Customization.Author = "Auteur";
                        Messages.SettingsWindow.Customization.Date = "Date";
                        Messages.SettingsWindow.Customization.Status = "Statut";

                        Messages.SettingsWindow.Miscellaneous.SendStatisticsToServer = "Envoyer les statistiques d'utilisation au serveur LorviLin";
                        Messages.SettingsWindow.Miscellaneous.ForMoreInformation = "Pour plus d'informations sur les données collectées,";
                        Messages.SettingsWindow.Miscellaneous.ClickHere = "cliquer ici";
                        // These French labels end with a space after the colon, which the English
                        // ones do not, so text appended directly after them gets a gap only in
                        // French.
                        Messages.SettingsWindow.Miscellaneous.WebsiteLinkLabel = "Site internet d'LorviLin : ";
                        // The French site and blog addresses come from their own EndPoints
                        // constants, so the links follow the interface language chosen here.
                        Messages.SettingsWindow.Miscellaneous.WebsiteLink = Common.Config.EndPoints.LorviLinWebsiteFrenchAddress;
                        Messages.SettingsWindow.Miscellaneous.BlogLinkLabel = "Blog d'LorviLin : ";
                        Messages.SettingsWindow.Miscellaneous.BlogLink = Common.Config.EndPoints.LorviLinBlogFrenchAddress;
                        Messages.SettingsWindow.Miscellaneous.ThirdPartyNoticesLabel = "Mentions tierces :";
                        Messages.SettingsWindow.Miscellaneous.ThirdPartyNoticesLink = "Ouvrir le fichier";
                        Messages.SettingsWindow.Miscellaneous.Translator = "Traducteur";
                        Messages.SettingsWindow.Miscellaneous.TranslatorAuthenticationKey = "Clé d'authentification DeepL :";
                        Messages.SettingsWindow.Miscellaneous.TranslationDirection = "Sens de traduction :";
                    }

                    break;
            }
        }
    }
}
