/*
 * Holds the user-interface text for a cell-reference prompt and the Excel link manager pane as
 * static string properties, filled in one language at a time. A caller picks the language through
 * SetTranslations, which matches the code "en" or "fr" and runs one private setter that writes
 * every property; any other code throws before a single property is touched. Until that first call
 * every property is null, so SetTranslations must run before any text is read. The properties are
 * shared by the whole process, have public setters and no locking, so a later call or any direct
 * assignment replaces the values for every reader.
 */
using System;
namespace LorviLin.Common.Language
{
    /// <summary>
    /// Static class with no instance state: every string lives in the nested static classes below,
    /// so the language in effect is one process-wide choice rather than a per-object or per-thread
    /// one.
    /// </summary>
    public static class ExcelCommonMessages
    {
        /// <summary>
        /// Change the translations based on the language
        /// </summary>
        /// <param name="language">The language to use</param>
        /// <exception cref="ArgumentException">If the language is unknown</exception>
        public static void SetTranslations(string language)
        {
            // The switch compares the code with ordinal, case-sensitive string equality, so only
            // the exact values "en" and "fr" are accepted; "EN", "fr-FR" or " en" fall to the
            // default branch. A null language raises no NullReferenceException here, because a
            // string switch treats null as matching no case label and sends it to default.
            switch (language)
            {
                // The case labels are constants, so adding a language needs a new case here plus a
                // setter that assigns every property of the nested classes.
                case "en":
                    // English branch: overwrites every property of the nested classes with English
                    // text, replacing whatever language was set before.
                    SetEnglishTranslations();
                    break;
                case "fr":
                    // French branch: assigns the same set of properties as the English setter, so
                    // switching from one language to the other leaves no property holding text
                    // from the previous language.
                    SetFrenchTranslations();
                    break;
                default:
                    // Thrown before either setter runs, so an unknown code leaves the current
                    // translations exactly as they were; on a first call that means all properties
                    // stay null. The null-coalescing turns a null argument into the word null in
                    // the message: SetTranslations(null) gives 'Unknown value: null', and "de"
                    // gives 'Unknown value: de'. The second argument becomes
                    // ArgumentException.ParamName.
                    throw new ArgumentException("Unknown value: " + (language ?? "null"), "language");
            }
        }
        /// <summary>
        /// Contains all translations for the ExcelCommon project
        /// </summary>
        #region Translations
        #region EnglishTranslations
        private static void SetEnglishTranslations()
        {
            // Assignments run one after another with no lock, so a reader on another thread during
            // a language switch can see some strings already in the new language and others still
            // in the old one. Order inside the method has no other effect, because each line sets
            // an independent property.
            CellReferencePrompt.CellReference = "Cell Reference";
            CellReferencePrompt.Save = "Save";
            CellReferencePrompt.EnterValidCellReference = "Please enter a cell reference.";

            ExcelLinkManager.ExcelLinkManagerPaneTitle = "Excel Link Manager";
            // The embedded \n is a real line break in the resulting string, splitting the message
            // over two lines wherever it is shown as plain text.
            ExcelLinkManager.OpeningPaneUnhidesTextExports = "Opening this pane unhides all text links.\nYou can hide them again after closing this pane.";
            ExcelLinkManager.AllIssuesHaveBeenFixed = "All update issues have been fixed";
            ExcelLinkManager.HideUnhideLinksMustHaveExcelLinkManagerClosed = "Please close the Excel Link Manager and try again.";
            ExcelLinkManager.UntitledSlide = "Untitled Slide";
            ExcelLinkManager.NoLinksDescription = "No Excel links found";
            ExcelLinkManager.NoLinksHelper = "Paste content from Excel or use the Export button in Excel.";
            ExcelLinkManager.WrongViewMessage = "Please return to Normal View to use this feature.";
            ExcelLinkManager.SearchingForLinks = "Searching for Links";

            ExcelLinkManager.View = "View";
            ExcelLinkManager.Slides = "Slides";
            ExcelLinkManager.Sources = "Sources";

            ExcelLinkManager.Filter = "Filter";
            ExcelLinkManager.RefreshList = "Refresh List";
            ExcelLinkManager.BreakSelectedLinks = "Break selected links";
            ExcelLinkManager.Refresh = "Refresh";

            ExcelLinkManager.Slide = "Slide";
            ExcelLinkManager.Update = "Update";

            ExcelLinkManager.IgnoreOutdatedDataIssues = "Ignore outdated data issues";
            // The tooltip is a single sentence with no placeholders, so it can be shown as it is,
            // unlike the progress strings that follow.
            ExcelLinkManager.IgnoreOutdatedDataIssuesTooltip = "Outdated data issues occur when you try to update your links with data older than the data used for the last update.";
            ExcelLinkManager.StartUpdatingLinks = "Updating links...";
            // Composite format string: {0} and {1} are filled by string.Format, so arguments 3 and
            // 10 give 'Updating link 3 of 10'. Because the text holds {1}, formatting it with a
            // single argument throws a FormatException, so any caller must pass both numbers; the
            // French text keeps both placeholders too.
            ExcelLinkManager.UpdatingLinks = "Updating link {0} of {1}";
            ExcelLinkManager.AlmostDone = "Almost done...";
            ExcelLinkManager.StopUpdating = "Stop updating";

            // The singular summaries use only {0}, while the two plural summaries here use
            // {0}/{1}; arguments 4 and 5 give '4/5 links updated'. Formatting a plural text with
            // one argument throws a FormatException.
            ExcelLinkManager.SuccessfulUpdateSummarySingular = "{0} link updated";
            ExcelLinkManager.SuccessfulUpdateSummaryPlural = "{0}/{1} links updated";
            ExcelLinkManager.FailedUpdateSummarySingular = "{0} link with issues";
            ExcelLinkManager.FailedUpdateSummaryPlural = "{0}/{1} links with issues";
            // The Global variants carry a single count in {0}, so 7 gives '7 links with issues';
            // the WithActiveFilters variants add a phrase about filtered links but take the same
            // single argument.
            ExcelLinkManager.GlobalFailedUpdateSummarySingular = "{0} link with an issue";
            ExcelLinkManager.GlobalFailedUpdateSummaryPlural = "{0} links with issues";
            ExcelLinkManager.GlobalFailedUpdateSummarySingularWithActiveFilters = "{0} link with an issue among filtered links";
            ExcelLinkManager.GlobalFailedUpdateSummaryPluralWithActiveFilters = "{0} links with issues among filtered links";
            ExcelLinkManager.SeeTheIssue = "See the issue";
            ExcelLinkManager.SeeIssues = "See issues";
            ExcelLinkManager.BackToAllLinks = "Back to all links";

            ExcelLinkManager.UpdateResults = "Update Results";
            ExcelLinkManager.Fix = "Fix";
            ExcelLinkManager.FixAll = "Fix All";
            ExcelLinkManager.FixIssue = "Issue:";

            ExcelLinkManager.Link = "Link";
            ExcelLinkManager.Links = "Links";
            // PotentialSources and NbPotentialSourcesAmongOpenWorkbooks take a count in {0}, while
            // PotentialSourcesAmongOpenWorkbooks and PotentialSourceAmongOpenWorkbooks hold no
            // placeholder and are complete as they are.
            ExcelLinkManager.PotentialSources = "{0} potential Sources";

            ExcelLinkManager.PotentialSourcesAmongOpenWorkbooks = "Potential sources among open workbooks";
            ExcelLinkManager.NbPotentialSourcesAmongOpenWorkbooks = "{0} potential sources among open workbooks";
            ExcelLinkManager.PotentialSourceAmongOpenWorkbooks = "Potential source among open workbooks";
            ExcelLinkManager.SelectAnExcelSourceToUpdate = "Select an Excel source to update.";
            ExcelLinkManager.SearchingForPotentialSources = "Searching for potential sources";
            ExcelLinkManager.Back = "Back";
            ExcelLinkManager.PermanentlyAssignSource = "Permanently assign source";
            ExcelLinkManager.OutdatedSourceWarning = "This source may be outdated as the last update was made from a more recent version.";

            ExcelLinkManager.ThisLinkHasBeenRemoved = "This link has been removed";
            // Relative-time texts come in pairs: the One* forms contain no placeholder, while the
            // X* forms contain {0} for the amount, so XMinutesAgo with 5 gives '5 minutes ago'.
            // JustNow carries no number at all.
            ExcelLinkManager.JustNow = "just now";
            ExcelLinkManager.OneMinuteAgo = "1 minute ago";
            ExcelLinkManager.XMinutesAgo = "{0} minutes ago";

            ExcelLinkManager.OneHourAgo = "1 hour ago";
            ExcelLinkManager.XHoursAgo = "{0} hours ago";
            ExcelLinkManager.OneDayAgo = "1 day ago";
            ExcelLinkManager.XDaysAgo = "{0} days ago";
            ExcelLinkManager.OneMonthAgo = "1 month ago";
            ExcelLinkManager.XMonthsAgo = "{0} months ago";
            ExcelLinkManager.OneYearAgo = "1 year ago";
            ExcelLinkManager.XYearsAgo = "{0} years ago";

            // These coarser labels contain no placeholders and read as complete phrases, unlike
            // the X*Ago forms above.
            ExcelLinkManager.LessThanOneHourAgo = "Less than an hour ago";
            ExcelLinkManager.MoreThanOneHourAgo = "More than an hour ago";
            ExcelLinkManager.MoreThanOneDayAgo = "More than a day ago";
            ExcelLinkManager.MoreThanOneWeekAgo = "More than a week ago";
            ExcelLinkManager.MoreThanOneMonthAgo = "More than a month ago";
            ExcelLinkManager.MoreThanThreeMonthsAgo = "More than three months ago";

            ExcelLinkManager.AllIssues = "All Issues";

            // Short issue labels, each with a longer Description counterpart assigned below; the
            // grouped-shape label SourceInGroupedShape pairs with the property named
            // SourceChartIsGroupedDescription.
            ExcelLinkManager.MultipleSources = "Multiple Sources";
            ExcelLinkManager.NoSources = "No Sources";
            ExcelLinkManager.OutdatedData = "Outdated Data";
            ExcelLinkManager.SourceIsHidden = "Hidden source";
            ExcelLinkManager.SourceSheetIsProtected = "Protected source";
            ExcelLinkManager.SourceInGroupedShape = "Source in grouped shape";
            ExcelLinkManager.SourceWorkbookIsMarkedAsFinal = "Source workbook is marked as final";

            ExcelLinkManager.MultipleSourcesDescription = "Multiple potential sources in open workbooks.";
            ExcelLinkManager.NoSourcesDescription = "No source found in open workbooks.";
            ExcelLinkManager.OutdatedDataDescription = "Last update was made from a more recent version of the workbook.";
            ExcelLinkManager.SourceIsHiddenDescription = "Excel source sheet is hidden. Please unhide it before updating.";
            ExcelLinkManager.SourceSheetIsProtectedDescription = "Protected Excel source sheet. Please unprotect it before updating.";
            ExcelLinkManager.SourceChartIsGroupedDescription = "The chart is part of a grouped shape. Please ungroup before updating.";
            ExcelLinkManager.SourceWorkbookIsMarkedAsFinalDescription = "The source workbook cannot be edited. Please unmark it as final in Excel before updating.";

            // Two distinct properties hold the clear-filters text, one for the filter popup and
            // one for the pane, here 'Clear All' and 'Clear all filters'; changing one leaves the
            // other as it is.
            ExcelLinkManager.ClearAllFiltersCalledFromFilterPopup = "Clear All";
            ExcelLinkManager.ClearAllFiltersCalledFromPane = "Clear all filters";
            ExcelLinkManager.FiltersNoResultsFound = "No results found";
            ExcelLinkManager.PleaseAdjustYourFilters = "Please adjust your filters";
            ExcelLinkManager.SectionsFilterTitle = "Sections";
            ExcelLinkManager.SlidesFilterTitle = "Slides";
            ExcelLinkManager.LinkType = "Link Type";
            ExcelLinkManager.UpdatedBy = "Last Updated By";
            ExcelLinkManager.LastUpdate = "Last Update";


            // Link-type display names; the French setter assigns the same English words to these
            // four properties, so they read identically in both languages.
            ExcelLinkManager.TableType = "Table";
            ExcelLinkManager.PowerPointTableType = "PowerPoint Table";
            ExcelLinkManager.ChartType = "Chart";
            ExcelLinkManager.TextType = "Text";

            // SwitchBackToUpdateAll is a static class nested inside ExcelLinkManager, so its
            // properties are reached through the two-level path and are set in the same pass as
            // the rest of the pane's text.
            ExcelLinkManager.SwitchBackToUpdateAll.SendFeedbackToLorviLin = "Send feedback to LorviLin";
            ExcelLinkManager.SwitchBackToUpdateAll.WhatMadeYouSwitchBack = "What made you switch back?";
            ExcelLinkManager.SwitchBackToUpdateAll.SomethingIsNotWorking = "Something is not working";
            ExcelLinkManager.SwitchBackToUpdateAll.FeatureIsMissing = "I'm missing something I used regularly";
            ExcelLinkManager.SwitchBackToUpdateAll.ExcelLinkManagerTooSlow = "It is too slow";
            ExcelLinkManager.SwitchBackToUpdateAll.LookAndFeel = "It feels too complicated to use";
            ExcelLinkManager.SwitchBackToUpdateAll.Other = "Other";
            ExcelLinkManager.SwitchBackToUpdateAll.TellUsAboutYourExperience = "Tell us what more about what we should improve";
        }
        #endregion

        #region FrenchTranslations
        /// <summary>
        /// Mirror of the English setter: it has to assign every property the English one assigns,
        /// since any property left out would keep the previous language's text after a switch, or
        /// stay null if French is chosen first.
        /// </summary>
        private static void SetFrenchTranslations()
        {
            // Accented letters such as é are ordinary characters in a C# string literal; they come
            // through intact only if the source file is saved in an encoding that keeps them, such
            // as UTF-8.
            CellReferencePrompt.CellReference = "Référence de cellule";
            CellReferencePrompt.Save = "Sauvegarder";
            CellReferencePrompt.EnterValidCellReference = "Veuillez saisir une référence de cellule.";

            // Same text as the English pane title, so this value does not change when the language
            // switches.
            ExcelLinkManager.ExcelLinkManagerPaneTitle = "Excel Link Manager";
            ExcelLinkManager.OpeningPaneUnhidesTextExports = "L'ouverture de ce volet affiche les liens texte masqués.\nVous pouvez les masquer à nouveau après avoir fermé ce volet.";
            ExcelLinkManager.AllIssuesHaveBeenFixed = "Tous les problèmes de mise à jour ont été résolus";
            ExcelLinkManager.HideUnhideLinksMustHaveExcelLinkManagerClosed = "Veuillez fermer l'Excel Link Manager et réessayer.";
            ExcelLinkManager.UntitledSlide = "Diapositive sans titre";
            ExcelLinkManager.NoLinksDescription = "Aucun lien Excel trouvé";
            ExcelLinkManager.NoLinksHelper = "Coller du contenu Excel ou utiliser le bouton Exporter depuis Excel.";
            ExcelLinkManager.WrongViewMessage = "Merci de passer au mode normal pour utiliser cette fonctionnalité.";
            ExcelLinkManager.SearchingForLinks = "Recherche des liens";

            ExcelLinkManager.View = "Vue";
            ExcelLinkManager.Slides = "Diapositives";
            ExcelLinkManager.Sources = "Sources";

            ExcelLinkManager.Filter = "Filtres";
            ExcelLinkManager.RefreshList = "Rafraîchir la liste";
            ExcelLinkManager.BreakSelectedLinks = "Briser les liens sélectionnés";
            ExcelLinkManager.Refresh = "Rafraîchir";

            ExcelLinkManager.Slide = "Diapositive";
            ExcelLinkManager.Update = "Mettre à jour";

            ExcelLinkManager.IgnoreOutdatedDataIssues = "Ignorer les problèmes de péremption";
            ExcelLinkManager.IgnoreOutdatedDataIssuesTooltip = "Un problème de péremption se produit lorsque vous tentez de mettre à jour un lien à partir d'une source plus ancienne que celle utilisée pour la dernière mise à jour.";
            ExcelLinkManager.StartUpdatingLinks = "Mise à jour des liens...";
            // Keeps both {0} and {1}, separated by a slash, so arguments 3 and 10 give 'Mise à
            // jour du lien n°3/10'.
            ExcelLinkManager.UpdatingLinks = "Mise à jour du lien n°{0}/{1}";
            ExcelLinkManager.AlmostDone = "Finalisation de la mise à jour...";
            ExcelLinkManager.StopUpdating = "Arrêter la mise à jour";

            ExcelLinkManager.SuccessfulUpdateSummarySingular = "{0} lien mis à jour";
            ExcelLinkManager.SuccessfulUpdateSummaryPlural = "{0}/{1} liens mis à jour";
            ExcelLinkManager.FailedUpdateSummarySingular = "{0} lien avec un problème de mise à jour";
            ExcelLinkManager.FailedUpdateSummaryPlural = "{0}/{1} liens avec des problèmes de mise à jour";
            ExcelLinkManager.GlobalFailedUpdateSummarySingular = "{0} lien avec un problème de mise à jour";
            ExcelLinkManager.GlobalFailedUpdateSummaryPlural = "{0} liens avec des problèmes de mise à jour";
            ExcelLinkManager.GlobalFailedUpdateSummarySingularWithActiveFilters = "{0} lien avec un problème de mise à jour parmi les liens filtrés";
            ExcelLinkManager.GlobalFailedUpdateSummaryPluralWithActiveFilters = "{0} liens avec des problèmes de mise à jour parmi les liens filtrés";
            ExcelLinkManager.SeeTheIssue = "Voir le problème";
            ExcelLinkManager.SeeIssues = "Voir les problèmes";
            ExcelLinkManager.BackToAllLinks = "Retour à tous les liens";

            ExcelLinkManager.UpdateResults = "Résultats de la mise à jour";
            ExcelLinkManager.Fix = "Résoudre";
            ExcelLinkManager.FixAll = "Tout résoudre";
            ExcelLinkManager.FixIssue = "Problème :";

            ExcelLinkManager.Link = "Lien";
            ExcelLinkManager.Links = "Liens";
            ExcelLinkManager.PotentialSources = "{0} sources potentielles";
            ExcelLinkManager.PotentialSourcesAmongOpenWorkbooks = "Sources potentielles parmi les classeurs ouverts";
            ExcelLinkManager.NbPotentialSourcesAmongOpenWorkbooks = "{0} sources potentielles parmi les classeurs ouverts";
            ExcelLinkManager.PotentialSourceAmongOpenWorkbooks = "Source potentielle parmi les classeurs ouverts";
            ExcelLinkManager.SelectAnExcelSourceToUpdate = "Sélectionner une source Excel pour mettre à jour.";
            ExcelLinkManager.SearchingForPotentialSources = "Recherche de sources potentielles";
            ExcelLinkManager.Back = "Retour";
            ExcelLinkManager.PermanentlyAssignSource = "Affecter définitivement la source";
            ExcelLinkManager.OutdatedSourceWarning = "Cette source peut être périmée car la dernière mise à jour a été effectuée à partir d'une version plus récente.";

            ExcelLinkManager.ThisLinkHasBeenRemoved = "Ce lien a été supprimé";
            ExcelLinkManager.JustNow = "à l'instant";
            ExcelLinkManager.OneMinuteAgo = "il y a 1 minute";
            ExcelLinkManager.XMinutesAgo = "il y a {0} minutes";

            ExcelLinkManager.OneHourAgo = "il y a 1 heure";
            ExcelLinkManager.XHoursAgo = "il y a {0} heures";
            ExcelLinkManager.OneDayAgo = "il y a 1 jour";
            ExcelLinkManager.XDaysAgo = "il y a {0} jours";
            ExcelLinkManager.OneMonthAgo = "il y a 1 mois";
            ExcelLinkManager.XMonthsAgo = "il y a {0} mois";
            ExcelLinkManager.OneYearAgo = "il y a 1 an";
            ExcelLinkManager.XYearsAgo = "il y a {0} ans";

            ExcelLinkManager.LessThanOneHourAgo = "Il y a moins d'une heure";
            ExcelLinkManager.MoreThanOneHourAgo = "Il y a plus d'une heure";
            ExcelLinkManager.MoreThanOneDayAgo = "Il y a plus d'un jour";
            ExcelLinkManager.MoreThanOneWeekAgo = "Il y a plus d'une semaine";
            ExcelLinkManager.MoreThanOneMonthAgo = "Il y a plus d'un mois";
            ExcelLinkManager.MoreThanThreeMonthsAgo = "Il y a plus de trois mois";

            ExcelLinkManager.AllIssues = "Tous les problèmes";

            ExcelLinkManager.MultipleSources = "Sources multiples";
            ExcelLinkManager.NoSources = "Pas de source";
            ExcelLinkManager.OutdatedData = "Données périmées";
            ExcelLinkManager.SourceIsHidden = "Source cachée";
            ExcelLinkManager.SourceSheetIsProtected = "Source protégée";
            ExcelLinkManager.SourceInGroupedShape = "Source dans une forme groupée";
            ExcelLinkManager.SourceWorkbookIsMarkedAsFinal = "Classeur source marqué comme « final »";

            ExcelLinkManager.MultipleSourcesDescription = "Plusieurs classeurs ouverts peuvent être utilisés comme source.";
            ExcelLinkManager.NoSourcesDescription = "Aucune source trouvée dans les classeurs ouverts.";
            ExcelLinkManager.OutdatedDataDescription = "La dernière mise à jour a été faite depuis une version plus récente du classeur.";
            ExcelLinkManager.SourceIsHiddenDescription = "Feuille Excel source cachée. Veuillez la rendre visible avant de la mettre à jour.";
            ExcelLinkManager.SourceSheetIsProtectedDescription = "Feuille Excel source protégée. Veuillez ôter la protection avant de la mettre à jour.";
            ExcelLinkManager.SourceChartIsGroupedDescription = "Le graphique fait partie d’une forme groupée. Veuillez dégrouper avant de le mettre à jour.";
            ExcelLinkManager.SourceWorkbookIsMarkedAsFinalDescription = "Le classeur source ne peut pas être modifié. Veuillez le marquer comme non final dans Excel avant de le mettre à jour.";

            ExcelLinkManager.ClearAllFiltersCalledFromFilterPopup = "Réinitialiser";
            ExcelLinkManager.ClearAllFiltersCalledFromPane = "Rénitialiser les filtres";
            ExcelLinkManager.FiltersNoResultsFound = "Aucun résultat";
            ExcelLinkManager.PleaseAdjustYourFilters = "Merci d'ajuster vos filtres";
            ExcelLinkManager.SectionsFilterTitle = "Sections";
            ExcelLinkManager.SlidesFilterTitle = "Diapositives";
            ExcelLinkManager.LinkType = "Type de lien";
            ExcelLinkManager.UpdatedBy = "Mis à jour par";
            ExcelLinkManager.LastUpdate = "Date de dernière mise à jour";

            ExcelLinkManager.TableType = "Table";
            ExcelLinkManager.PowerPointTableType = "PowerPoint Table";
            ExcelLinkManager.ChartType = "Chart";
            ExcelLinkManager.TextType = "Text";

            ExcelLinkManager.SwitchBackToUpdateAll.SendFeedbackToLorviLin = "Donnez-nous votre avis";
            ExcelLinkManager.SwitchBackToUpdateAll.WhatMadeYouSwitchBack = "Qu'est-ce qui vous a poussé à revenir en arrière ?";
            ExcelLinkManager.SwitchBackToUpdateAll.SomethingIsNotWorking = "Quelque chose ne fonctionne pas";
            ExcelLinkManager.SwitchBackToUpdateAll.FeatureIsMissing = "Il manque quelque chose que j'utilisais régulièrement";
            ExcelLinkManager.SwitchBackToUpdateAll.ExcelLinkManagerTooSlow = "L'Excel link manager est trop lent";
            ExcelLinkManager.SwitchBackToUpdateAll.LookAndFeel = "L'utilisation semble trop compliquée";
            ExcelLinkManager.SwitchBackToUpdateAll.Other = "Autre";
            ExcelLinkManager.SwitchBackToUpdateAll.TellUsAboutYourExperience = "Dites-nous ce que nous devrions améliorer.";
        }


        #endregion
        #endregion

        /// <summary>
        /// Strings for a prompt that asks for a cell reference. These are auto-properties with
        /// public setters: they start null, are filled by SetTranslations, and can be overwritten
        /// by any code in the process.
        /// </summary>
        public static class CellReferencePrompt
        {
            public static string CellReference { get; set; }

            public static string Save { get; set; }

            public static string EnterValidCellReference { get; set; }
        }
        /// <summary>
        /// Holds every string of the link manager pane, grouped by blank lines into status
        /// messages, update progress, summaries, relative times, issue labels, filters and link
        /// types. Like the other nested classes, its properties are null until SetTranslations
        /// runs, and there is one shared value per property.
        /// </summary>
        public static class ExcelLinkManager
        {
            public static string ExcelLinkManagerPaneTitle { get; set; }
            public static string OpeningPaneUnhidesTextExports { get; set; }
            public static string AllIssuesHaveBeenFixed { get; set; }
            public static string HideUnhideLinksMustHaveExcelLinkManagerClosed { get; set; }
            public static string UntitledSlide { get; set; }

            public static string NoLinksDescription { get; set; }
            public static string NoLinksHelper { get; set; }
            public static string WrongViewMessage { get; set; }
            public static string SearchingForLinks { get; set; }

            public static string View { get; set; }
            public static string Slides { get; set; }
            public static string Sources { get; set; }

            public static string Filter { get; set; }
            public static string RefreshList { get; set; }

            public static string BreakSelectedLinks { get; set; }

            public static string Refresh { get; set; }

            public static string Slide { get; set; }
            public static string Update { get; set; }

            public static string IgnoreOutdatedDataIssues { get; set; }
            public static string IgnoreOutdatedDataIssuesTooltip { get; set; }

            public static string StartUpdatingLinks { get; set; }
            /// <summary>
            /// Holds {0} and {1}, the link's position and the total count, so it needs two format
            /// arguments.
            /// </summary>
            public static string UpdatingLinks { get; set; }
            public static string AlmostDone { get; set; }
            public static string StopUpdating { get; set; }

            /// <summary>
            /// SuccessfulUpdateSummaryPlural and FailedUpdateSummaryPlural contain {1} and need two
            /// format arguments; the other six summary properties need one.
            /// </summary>
            public static string SuccessfulUpdateSummarySingular { get; set; }
            public static string SuccessfulUpdateSummaryPlural { get; set; }
            public static string FailedUpdateSummarySingular { get; set; }
            public static string FailedUpdateSummaryPlural { get; set; }
            public static string GlobalFailedUpdateSummarySingular { get; set; }
            public static string GlobalFailedUpdateSummaryPlural { get; set; }
            public static string GlobalFailedUpdateSummarySingularWithActiveFilters { get; set; }
            public static string GlobalFailedUpdateSummaryPluralWithActiveFilters { get; set; }
            public static string SeeTheIssue { get; set; }
            public static string SeeIssues { get; set; }
            public static string BackToAllLinks { get; set; }

            public static string UpdateResults { get; set; }
            public static string Fix { get; set; }
            public static string FixAll { get; set; }
            public static string FixIssue { get; set; }
            public static string Link { get; set; }
            public static string Links { get; set; }
            public static string PotentialSources { get; set; }
            public static string PotentialSourcesAmongOpenWorkbooks { get; set; }
            public static string NbPotentialSourcesAmongOpenWorkbooks { get; set; }
            public static string PotentialSourceAmongOpenWorkbooks { get; set; }
            public static string SelectAnExcelSourceToUpdate { get; set; }
            public static string SearchingForPotentialSources { get; set; }
            public static string Back { get; set; }
            public static string PermanentlyAssignSource { get; set; }
            public static string OutdatedSourceWarning { get; set; }

            public static string ThisLinkHasBeenRemoved { get; set; }
            /// <summary>
            /// Among the relative-time properties, the One* and LessThan/MoreThan ones hold fixed
            /// text, while the X* ones hold {0}.
            /// </summary>
            public static string JustNow { get; set; }
            public static string OneMinuteAgo { get; set; }
            public static string XMinutesAgo { get; set; }
            public static string OneHourAgo { get; set; }
            public static string XHoursAgo { get; set; }
            public static string OneDayAgo { get; set; }
            public static string XDaysAgo { get; set; }
            public static string OneMonthAgo { get; set; }
            public static string XMonthsAgo { get; set; }
            public static string OneYearAgo { get; set; }
            public static string XYearsAgo { get; set; }
            public static string LessThanOneHourAgo { get; set; }
            public static string MoreThanOneHourAgo { get; set; }
            public static string MoreThanOneDayAgo { get; set; }
            public static string MoreThanOneWeekAgo { get; set; }
            public static string MoreThanOneMonthAgo { get; set; }
            public static string MoreThanThreeMonthsAgo { get; set; }

            public static string AllIssues { get; set; }

            /// <summary>
            /// Issue labels and descriptions are declared in a slightly different order from their
            /// assignments in the setters; order has no effect, because each is an independent
            /// static property.
            /// </summary>
            public static string MultipleSources { get; set; }
            public static string NoSources { get; set; }
            public static string OutdatedData { get; set; }
            public static string SourceIsHidden { get; set; }
            public static string SourceSheetIsProtected { get; set; }
            public static string SourceWorkbookIsMarkedAsFinal { get; set; }
            public static string SourceInGroupedShape { get; set; }

            public static string MultipleSourcesDescription { get; set; }
            public static string NoSourcesDescription { get; set; }
            public static string OutdatedDataDescription { get; set; }
            public static string SourceIsHiddenDescription { get; set; }
            public static string SourceSheetIsProtectedDescription { get; set; }
            public static string SourceWorkbookIsMarkedAsFinalDescription { get; set; }
            public static string SourceChartIsGroupedDescription { get; set; }

            public static string ClearAllFiltersCalledFromFilterPopup { get; set; }
            public static string ClearAllFiltersCalledFromPane { get; set; }
            public static string FiltersNoResultsFound { get; set; }
            public static string PleaseAdjustYourFilters { get; set; }
            public static string SectionsFilterTitle { get; set; }
            public static string SlidesFilterTitle { get; set; }
            public static string LinkType { get; set; }
            public static string UpdatedBy { get; set; }
            public static string LastUpdate { get; set; }

            /// <summary>
            /// Display names for link kinds; both languages assign the same English text.
            /// </summary>
            public static string TableType { get; set; }
            public static string PowerPointTableType { get; set; }
            public static string ChartType { get; set; }
            public static string TextType { get; set; }
            /// <summary>
            /// Messages in the modal that appears when a user switches back from Update single to Update all
            /// </summary>
            public static class SwitchBackToUpdateAll
            {
                /// <summary>
                /// Strings of the feedback form, one level deeper and reached as
                /// ExcelLinkManager.SwitchBackToUpdateAll.Name; the same two setters assign them,
                /// and they are null before the first call.
                /// </summary>
                public static string SendFeedbackToLorviLin { get; set; }
                public static string WhatMadeYouSwitchBack { get; set; }
                public static string SomethingIsNotWorking { get; set; }
                public static string FeatureIsMissing { get; set; }
                public static string ExcelLinkManagerTooSlow { get; set; }
                public static string LookAndFeel { get; set; }
                public static string Other { get; set; }
                public static string TellUsAboutYourExperience { get; set; }
            }

        }
    }
}
