/*
 * Holds the add-in's user-facing text and serves it through one shared Messages object built for
 * the current UI culture. The first use of the class runs its static constructor, which passes the
 * culture name to SetTranslations on a series of other message classes. Instance then builds a
 * Messages whose constructor sets a few strings directly and wraps each message group in its own
 * Lazy, so a group is created when its accessor is first read and reused after that. The nested
 * static classes declare settable static strings that nothing here assigns. Pluralize and
 * AppendPreviewSuffix are small formatting helpers.
 */
using System;
using System.Globalization;
using System.Windows.Threading;
using LorviLin.Common.Language.EngineMessages;
using LorviLin.Common.Language.UiMessages;

namespace LorviLin.Common.Language
{
    /// <summary>
    /// A regular class, not partial, with a private constructor, so instances come only from the
    /// Lazy factories held in _lazyInstance. Instance members belong to whichever object Instance
    /// currently returns. Static members, which include every nested static class, are shared by
    /// the whole process whatever culture that object was built for. OnboardingMessages and its
    /// children are public classes with public constructors, so they can also be built outside this
    /// class.
    /// </summary>
    public class Messages
    {
        #region Messages

        #region Onboarding Messages
        /// <summary>
        /// Onboarding text for one language, filled once by its constructor and reached from the
        /// outer class through the Onboarding accessor. Within Messages it is created only by the
        /// _lazyOnboarding factory. Besides its own strings it owns nine child groups. Most of them
        /// repeat the same per-language switch, while AdminOnboardingMessages only forwards the
        /// language to its own child, so one construction yields the whole onboarding tree for that
        /// language.
        /// </summary>
        public class OnboardingMessages
        {
            /// <summary>
            /// Compares the language string exactly and case-sensitively against "en" and "fr". Any
            /// other value, such as "EN", "en-US", "fr-FR" or null, matches no case, and with no
            /// default branch every string property below stays null. A switch on a null string
            /// does not throw. The value comes from the caller, for example the language the outer
            /// Messages constructor received.
            /// </summary>
            public OnboardingMessages(string language)
            {
                switch (language)
                {
                    case "en":
                        {
                            // The product name is the same text in both languages, yet it is set
                            // inside each case rather than once before the switch, so an unmatched
                            // language leaves it null as well.
                            LorviLin = "LorviLin";
                            PowerPointLibraryTitle = "Search for corporate content";
                            PowerPointLibrarySubtitle = "Browse through corporate slides, branded layouts, diagrams, disclaimers, and much more.";
                            SlideCheckTitle = "Audit and correct your presentation";
                            SlideCheckSubtitle = "Detect and fix branding issues, typos, alignment, and much more.";
                            UpdateTitle = "Link from Excel";
                            UpdateSubtitle = "Link tables, charts or even plain text from an Excel source.";
                            RenewLicense = "Renew License";
                            // Holds a {0} placeholder, so it must go through string.Format before
                            // it is shown. The caller supplies the remaining-time text; formatting
                            // with "3 days" gives "Your license expires in 3 days. Please enter
                            // ...". The Today and HasExpired variants below have no placeholder
                            // and can be shown as they are.
                            YourLicenseExpiresInXx = "Your license expires in {0}. Please enter your email or license code to renew it";
                            YourLicenseExpiresToday = "Your license expires today. Please enter your email or license code to renew it";
                            YourLicenseHasExpired = "Your license has expired. Please enter your email or license code to renew it";
                            SmartFormatTitle = "Apply your visual identity";
                            SmartFormatSubtitle = "Instantly apply your brand guidelines to tables and charts with a single click.";
                            PowerPointExportTitle = "Link your data to PowerPoint";
                            PowerPointExportSubtitle = "Link tables, charts or even text to a PowerPoint presentation.";
                            ExcelLibraryTitle = "Easily find content";
                            ExcelLibrarySubtitle = "Browse through corporate workbooks, branded layouts, diagrams...";
                            TemplatesTitle = "Easily find your templates";
                            TemplatesSubtitle = "Get your contracts, disclaimers and key documents in one click.";
                            SmartCheckTitle = "Audit document quality";
                            SmartCheckSubtitle = "Detect and fix formatting errors, typos, double spaces and much more.";
                            // A two-slot format. string.Format(XOfY, 2, 5) yields "2 of 5" here
                            // and "2 sur 5" with the French text. The indices fix the order, so
                            // the current position must be passed before the total.
                            XOfY = "{0} of {1}";
                            GotIt = "Got it";
                            LearnMore = "Learn more";
                            BoostYourEfficiencyInOffice = "Boost your efficiency in Microsoft Office";
                            // An interpolated string whose only hole inserts the hyphen held in
                            // the char literal between "time" and "consuming". The result is an
                            // ordinary string, fixed when the constructor runs. Because the string
                            // is interpolated, any literal brace added to this text must be
                            // doubled, unlike the French text below, which is a plain literal.
                            StreamlineDocumentCreation = $"Streamline document creation by automating time{'‑'}consuming, repetitive and frustrating tasks. With LorviLin, you can easily create brand-compliant, accurate documents in less time, so you can focus on what matters most.";
                            Next = "Next";
                            break;
                        }

                    // Assigns the same 27 string properties as the "en" branch, one for one, so
                    // neither language leaves a property null. A property added to the class needs
                    // an assignment in both branches, or it stays null in the language that lacks
                    // one.
                    case "fr":
                        {
                            LorviLin = "LorviLin";
                            PowerPointLibraryTitle = "Bibliothèque de contenus";
                            PowerPointLibrarySubtitle = "Les présentations clés, les diapositives et les formes à votre charte graphique directement dans PowerPoint.";
                            SlideCheckTitle = "Assurez vous d'une présentation irréprochable";
                            SlideCheckSubtitle = "LorviLin détecte et corrige les problèmes de mise en forme, les coquilles, les alignements et plus encore.";
                            UpdateTitle = "Intégrez des données Excel";
                            UpdateSubtitle = "LorviLin vous garantit des tableaux, graphiques et chiffres à jour.";
                            RenewLicense = "Renouveler la licence";
                            YourLicenseExpiresInXx = "Votre licence expire dans {0}. Veuillez entrer votre email ou code d'activation pour la renouveler";
                            YourLicenseExpiresToday = "Votre licence expire aujourd'hui. Veuillez entrer votre email ou code d'activation pour la renouveler";
                            YourLicenseHasExpired = "Votre licence a expiré. Veuillez entrer votre email ou code d'activation pour la renouveler";
                            SmartFormatTitle = "Sublimez vos tableaux";
                            SmartFormatSubtitle = "En un clic, mettez vos graphiques et données à la charte de votre entreprise.";
                            PowerPointExportTitle = "Envoyez vos données dans PowerPoint";
                            PowerPointExportSubtitle = "Vos tableaux, graphiques et chiffres mis à jour facilement dans vos présentations PowerPoint.";
                            ExcelLibraryTitle = "Accédez à vos documents clés";
                            ExcelLibrarySubtitle = "Vos modèles de graphes et vos feuilles de calculs à votre charte graphique dans la Bibliothèque.";
                            TemplatesTitle = "Accédez à vos documents clés";
                            TemplatesSubtitle = "Les modèles de contrats, vos disclaimers, les CVs de vos collaborateurs, à jour dans Word.";
                            SmartCheckTitle = "Obtenez un document irréprochable";
                            SmartCheckSubtitle = "LorviLin détecte et corrige les erreurs de mise en forme, les coquilles, les doubles espaces et bien plus.";
                            XOfY = "{0} sur {1}";
                            GotIt = "J'ai compris";
                            LearnMore = "En savoir plus";
                            BoostYourEfficiencyInOffice = "Boostez votre efficacité dans Microsoft Office";
                            StreamlineDocumentCreation = "Rationalisez la création de documents en automatisant les tâches fastidieuses et répétitives. Avec LorviLin, vous pouvez rapidement créer des documents précis et conformes à votre charte graphique. Autant de temps gagné pour vous concentrer sur le plus important.";
                            Next = "Suivant";
                            break;
                        }
                }

                // The child groups are built after the switch whatever its outcome, so these
                // properties are never null, even for an unmatched language. Each child receives
                // the same raw language string and applies its own matching, so an unmatched value
                // leaves their strings null too.
                ActivationWindow = new ActivationWindowMessages(language);
                PowerPointRibbon = new PowerPointRibbonMessages(language);
                ExcelRibbon = new ExcelRibbonMessages(language);
                WordRibbon = new WordRibbonMessages(language);
                FreshIcons = new FreshIconsMessages(language);
                LinkEvolution = new LinkEvolutionMessages(language);
                AdminOnboarding = new AdminOnboardingMessages(language);
                TableStyle = new TableStyleMessages(language);
                ExcelLinkContextualMenu = new ExcelLinkContextualMenuMessages(language);
            }

            /// <summary>
            /// The string properties have public setters. The outer Onboarding accessor returns the
            /// same object on every read, so an assignment made through it changes the text for
            /// every later reader of that Messages instance.
            /// </summary>
            public string LorviLin { get; set; }
            public string RenewLicense { get; set; }
            public string YourLicenseExpiresInXx { get; set; }
            public string YourLicenseExpiresToday { get; set; }
            public string YourLicenseHasExpired { get; set; }
            public string PowerPointLibraryTitle { get; set; }
            public string PowerPointLibrarySubtitle { get; set; }
            public string SlideCheckTitle { get; set; }
            public string SlideCheckSubtitle { get; set; }
            public string UpdateTitle { get; set; }
            public string UpdateSubtitle { get; set; }
            public string SmartFormatTitle { get; set; }
            public string SmartFormatSubtitle { get; set; }
            public string PowerPointExportTitle { get; set; }
            public string PowerPointExportSubtitle { get; set; }
            public string ExcelLibraryTitle { get; set; }
            public string ExcelLibrarySubtitle { get; set; }
            public string TemplatesTitle { get; set; }
            public string TemplatesSubtitle { get; set; }
            public string SmartCheckTitle { get; set; }
            public string SmartCheckSubtitle { get; set; }
            public string XOfY { get; set; }
            public string GotIt { get; set; }
            public string LearnMore { get; set; }
            public string BoostYourEfficiencyInOffice { get; set; }
            public string StreamlineDocumentCreation { get; set; }
            public string Next { get; set; }
            /// <summary>
            /// The child groups are get-only and set once by the constructor. The group objects
            /// cannot be swapped, but the strings inside them keep public setters.
            /// </summary>
            public ActivationWindowMessages ActivationWindow { get; }
            public PowerPointRibbonMessages PowerPointRibbon { get; }
            public ExcelRibbonMessages ExcelRibbon { get; }
            public WordRibbonMessages WordRibbon { get; }
            public FreshIconsMessages FreshIcons { get; }
            public LinkEvolutionMessages LinkEvolution { get; }
            public AdminOnboardingMessages AdminOnboarding { get; }
            public TableStyleMessages TableStyle { get; }
            public ExcelLinkContextualMenuMessages ExcelLinkContextualMenu { get; }

            /// <summary>
            /// Text for the license activation window. Both language branches assign each of the 17
            /// properties declared below. RequestCouldNotBeSentDescription is a format string; the
            /// other values carry no placeholder.
            /// </summary>
            public class ActivationWindowMessages
            {
                /// <summary>
                /// Same exact-match rule as the onboarding constructor: only "en" and "fr" fill the
                /// properties, and any other value leaves all 17 null.
                /// </summary>
                public ActivationWindowMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            {
                                ActivateTheNewFeatures = "Activate LorviLin features";
                                ActivationRequest = "Activation request";
                                // Hint text for the email input. It is a constant sample value,
                                // and the French branch assigns its own variant.
                                PlaceHolderEnterYourEmail = "mail@example.net";
                                GetALicenseCode = "Get a license code by email";
                                GetALicenseCodeTooltip = "(if connection to LorviLin servers is blocked by your security team)";
                                EnterEmailOrLicenseCode = "Enter your email or a license code";
                                EnterValidInputMessage = "Please enter a valid email or valid license code";
                                // Built by concatenation at run time because Environment.NewLine
                                // is a property, not a constant. The two newlines leave one blank
                                // line between the request notice and the support sentence. The
                                // French text below is built the same way.
                                RequestSentDescription = "An activation request has been sent to your license administrator(s). You will receive an email update once the request has been processed."
                                                         + Environment.NewLine
                                                         + Environment.NewLine
                                                         + "If LorviLin is still not activated after 48 hours, contact support@product.example.";
                                CoworkerDescription = "To make sure we send your request to the right person, please enter the email of a coworker already using LorviLin.";
                                CoworkerEmail = "Email address of your coworker";
                                BackToLogin = "Back to login";
                                InvalidCoworkerError = "We couldn't find a license matching your details. Please check it is written correctly or try with another email address.";
                                InvalidEmailOrLicenseCode = "We couldn't find a license matching your details. Please retry or send an activation request to your license administrator.";
                                RequestCouldNotBeSent = "Request could not be sent";
                                // Contains a {0} placeholder for the value that was looked up.
                                // Shown without string.Format, the braces would appear literally;
                                // formatting with the entered value places it right after "for".
                                RequestCouldNotBeSentDescription = "We couldn't find the license administrator for {0}. Please try a new email or contact LorviLin support.";
                                ProblemSendingRequest = "There was a problem sending the request. Please contact LorviLin support.";
                                RequestSentOnTooltip = "A request is already in progress, please wait for your administrator to activate your license";
                                break;
                            }

                        case "fr":
                            {
                                ActivateTheNewFeatures = "Activer les nouvelles fonctionnalités";
                                ActivationRequest = "Demande d'activation";
                                PlaceHolderEnterYourEmail = "mail@exemple.net";
                                GetALicenseCode = "Demander un code d'activation";
                                GetALicenseCodeTooltip = "(si la connection aux serveurs LorviLin est bloquée par votre équipe de sécurité)";
                                EnterEmailOrLicenseCode = "Entrez votre email ou un code d'activation";
                                EnterValidInputMessage = "Veuillez entrez un email ou une licence valide";
                                RequestSentDescription = "Une demande d'activation a été envoyée à vos administrateurs. Vous recevrez une notification par email une fois votre demande traitée."
                                                         + Environment.NewLine
                                                         + Environment.NewLine
                                                         + "Si LorviLin n'a toujours pas été activé après 48 heures, contactez support@product.example.";
                                CoworkerDescription = "Afin d'envoyer votre demande à la bonne personne, merci de renseigner l'email d'un collègue utilisant déjà LorviLin.";
                                CoworkerEmail = "Email de votre collègue";
                                BackToLogin = "Retour";
                                InvalidCoworkerError = "Nous n'avons pas pu trouver de licence correspondant à vos informations. Merci de vérifier qu'il n'y a pas d'erreur ou essayez avec un autre email.";
                                InvalidEmailOrLicenseCode = "Nous n'avons pas pu trouver de licence correspondant à vos informations. Merci de réessayer ou d'envoyer une demande d'activation à votre administrateur.";
                                RequestCouldNotBeSent = "La demande n'a pas pu être envoyée.";
                                RequestCouldNotBeSentDescription = "Nous n'avons pas trouvé d'administrateur pour {0}. Merci d'essayer avec un autre email ou contactez le support LorviLin.";
                                ProblemSendingRequest = "Problème lors de l'envoi de la requête. Merci de contacter le support LorviLin.";
                                RequestSentOnTooltip = "Une requête est déjà en cours, veuillez attendre que votre administrateur active votre licence";
                                break;
                            }
                    }
                }

                public string ActivateTheNewFeatures { get; set; }
                public string ActivationRequest { get; set; }
                public string PlaceHolderEnterYourEmail { get; set; }
                public string GetALicenseCode { get; set; }
                public string GetALicenseCodeTooltip { get; set; }
                public string EnterEmailOrLicenseCode { get; set; }
                public string EnterValidInputMessage { get; set; }
                public string RequestSentDescription { get; set; }
                public string CoworkerDescription { get; set; }
                public string CoworkerEmail { get; set; }
                public string BackToLogin { get; set; }
                public string InvalidCoworkerError { get; set; }
                public string InvalidEmailOrLicenseCode { get; set; }
                public string RequestCouldNotBeSent { get; set; }
                public string RequestCouldNotBeSentDescription { get; set; }
                public string ProblemSendingRequest { get; set; }
                public string RequestSentOnTooltip { get; set; }
            }

            /// <summary>
            /// Labels for the PowerPoint ribbon groups and buttons; both branches set all eight.
            /// SlideCheckButtonName and FormatGroupName have the same text in English and French,
            /// but they are still assigned per branch, so an unmatched language leaves them null
            /// like the rest.
            /// </summary>
            public class PowerPointRibbonMessages
            {
                public PowerPointRibbonMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            {
                                ContentGroupName = "Content";
                                LibraryButtonName = "Library";
                                SlideCheckButtonName = "Slide Check";
                                ExcelDataGroupName = "Excel Data";
                                UpdateButtonName = "Update";
                                FormatGroupName = "Format";
                                OtherGroupName = "Other";
                                HelpButtonName = "Help";
                                break;
                            }

                        case "fr":
                            {
                                ContentGroupName = "Contenu";
                                LibraryButtonName = "Bibliothèque";
                                SlideCheckButtonName = "Slide Check";
                                ExcelDataGroupName = "Excel";
                                UpdateButtonName = "Mise à jour";
                                FormatGroupName = "Format";
                                OtherGroupName = "Autre";
                                HelpButtonName = "Aide";
                                break;
                            }
                    }
                }

                public string ContentGroupName { get; set; }
                public string LibraryButtonName { get; set; }
                public string SlideCheckButtonName { get; set; }
                public string ExcelDataGroupName { get; set; }
                public string UpdateButtonName { get; set; }
                public string FormatGroupName { get; set; }
                public string OtherGroupName { get; set; }
                public string HelpButtonName { get; set; }
            }

            /// <summary>
            /// Labels for the Excel ribbon; both branches set all ten. LibraryButtonName,
            /// OtherGroupName and HelpButtonName repeat text from the PowerPoint ribbon group but
            /// are separate properties on a separate object, so changing one ribbon's label leaves
            /// the other unchanged.
            /// </summary>
            public class ExcelRibbonMessages
            {
                public ExcelRibbonMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            {
                                SmartFormatButtonName = "Smart Format";
                                PowerPointExportButtonName = "PowerPoint";
                                AdvancedExportButtonName = "Advanced Export";
                                HighlightLinksButtonName = "Highlight Links";
                                ExportAndResizeGroupName = "Export and Resize";
                                LibraryButtonName = "Library";
                                OtherGroupName = "Other";
                                FormatTablesGroupName = "Format Tables";
                                ToolboxGroupName = "Toolbox";
                                HelpButtonName = "Help";
                                break;
                            }

                        case "fr":
                            {
                                SmartFormatButtonName = "Smart Format";
                                PowerPointExportButtonName = "PowerPoint";
                                AdvancedExportButtonName = "Export avancé";
                                HighlightLinksButtonName = "Afficher les liens";
                                ExportAndResizeGroupName = "Export";
                                LibraryButtonName = "Bibliothèque";
                                OtherGroupName = "Autre";
                                FormatTablesGroupName = "Mise en forme de tableaux";
                                ToolboxGroupName = "Accès rapide";
                                HelpButtonName = "Aide";
                                break;
                            }
                    }
                }

                public string SmartFormatButtonName { get; set; }
                public string PowerPointExportButtonName { get; set; }
                public string AdvancedExportButtonName { get; set; }
                public string HighlightLinksButtonName { get; set; }
                public string ExportAndResizeGroupName { get; set; }
                public string LibraryButtonName { get; set; }
                public string OtherGroupName { get; set; }
                public string FormatTablesGroupName { get; set; }
                public string ToolboxGroupName { get; set; }
                public string HelpButtonName { get; set; }
            }

            /// <summary>
            /// Labels for the Word ribbon; both branches set all eight. This ribbon has no library
            /// button but adds Insert, Templates and Smart Check entries, and SmartCheckButtonName
            /// keeps the same text in both languages.
            /// </summary>
            public class WordRibbonMessages
            {
                public WordRibbonMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            {
                                ContentGroupName = "Content";
                                InsertGroupName = "Insert";
                                OtherGroupName = "Other";
                                HelpButtonName = "Help";
                                TemplatesButtonName = "Templates";
                                UpdateButtonName = "Update";
                                ExcelDataGroupName = "Excel Data";
                                SmartCheckButtonName = "Smart Check";
                                break;
                            }

                        case "fr":
                            {
                                ContentGroupName = "Contenu";
                                InsertGroupName = "Insérer";
                                OtherGroupName = "Autre";
                                HelpButtonName = "Aide";
                                TemplatesButtonName = "Modèles";
                                UpdateButtonName = "Mise à jour";
                                ExcelDataGroupName = "Excel";
                                SmartCheckButtonName = "Smart Check";
                                break;
                            }
                    }
                }

                public string ContentGroupName { get; set; }
                public string InsertGroupName { get; set; }
                public string OtherGroupName { get; set; }
                public string HelpButtonName { get; set; }
                public string TemplatesButtonName { get; set; }
                public string UpdateButtonName { get; set; }
                public string ExcelDataGroupName { get; set; }
                public string SmartCheckButtonName { get; set; }
            }

            /// <summary>
            /// Three title and subtitle pairs, one pair per screen. FirstScreen, SecondScreen and
            /// ThirdScreen are independent properties; the class holds no order or count, so any
            /// paging through them is up to the caller.
            /// </summary>
            public class FreshIconsMessages
            {
                public FreshIconsMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            {
                                FirstScreenTitle = "LorviLin has new icons!";
                                FirstScreenSubtitle = "Work faster with optimally rearranged buttons.";
                                SecondScreenTitle = "The best of Office";
                                SecondScreenSubtitle = "Key Office buttons are now included in the LorviLin tab.";
                                ThirdScreenTitle = "Your favorite button is missing?";
                                ThirdScreenSubtitle = "Help us improve our button selection.";
                                break;
                            }

                        case "fr":
                            {
                                FirstScreenTitle = "LorviLin fait peau neuve !";
                                FirstScreenSubtitle = "Gagnez du temps grâce au réagencement optimal des boutons.";
                                SecondScreenTitle = "Le meilleur d'Office";
                                SecondScreenSubtitle = "Plus besoin de changer d'onglet, retrouvez les boutons essentiels d'Office dans LorviLin.";
                                ThirdScreenTitle = "Nous avons oublié votre bouton préféré ?";
                                ThirdScreenSubtitle = "Dites-le nous pour que nous puissions le rajouter.";
                                break;
                            }
                    }
                }

                public string FirstScreenTitle { get; set; }
                public string FirstScreenSubtitle { get; set; }
                public string SecondScreenTitle { get; set; }
                public string SecondScreenSubtitle { get; set; }
                public string ThirdScreenTitle { get; set; }
                public string ThirdScreenSubtitle { get; set; }
            }

            /// <summary>
            /// Same six-property layout as FreshIconsMessages but a distinct type, with no shared
            /// base or interface here. Code written against one of them cannot take the other.
            /// </summary>
            public class LinkEvolutionMessages
            {
                public LinkEvolutionMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            {
                                FirstScreenTitle = "The LorviLin Link has evolved!";
                                FirstScreenSubtitle = "Work faster and better with brand new features.";
                                SecondScreenTitle = "New exports options";
                                SecondScreenSubtitle = "For instance, you can now preserve the visibility of columns and rows when updating tables.";
                                ThirdScreenTitle = "Highlight Links";
                                ThirdScreenSubtitle = "Identify in no time which tables or charts are linked and how editing them might impact other documents.";
                                break;
                            }

                        case "fr":
                            {
                                FirstScreenTitle = "Le lien LorviLin évolue!";
                                FirstScreenSubtitle = "Travaillez mieux et plus rapidement avec de toutes nouvelles fonctionnalités.";
                                SecondScreenTitle = "Nouvelles options d'export";
                                SecondScreenSubtitle = "Par exemple, vous pouvez conserver la visibilité des colonnes et lignes quand vous mettez à jour vos tableaux.";
                                ThirdScreenTitle = "Afficher les liens";
                                ThirdScreenSubtitle = "Identifiez rapidement les tableaux et graphiques liés et comment leur modification peut impacter d'autres documents.";
                                break;
                            }
                    }
                }

                public string FirstScreenTitle { get; set; }
                public string FirstScreenSubtitle { get; set; }
                public string SecondScreenTitle { get; set; }
                public string SecondScreenSubtitle { get; set; }
                public string ThirdScreenTitle { get; set; }
                public string ThirdScreenSubtitle { get; set; }
            }

            /// <summary>
            /// Has no language switch of its own; it only forwards the language to
            /// TemplatesAndStylesMessages. Unlike the groups held by OnboardingMessages, its
            /// TemplatesAndStyles property has a public setter, so the child object can be replaced
            /// after construction.
            /// </summary>
            public class AdminOnboardingMessages
            {
                public AdminOnboardingMessages(string language)
                {
                    TemplatesAndStyles = new TemplatesAndStylesMessages(language);
                }

                public TemplatesAndStylesMessages TemplatesAndStyles { get; set; }

                /// <summary>
                /// A title and subtitle pair. "en" and "fr" each set both strings; any other
                /// language leaves both null.
                /// </summary>
                public class TemplatesAndStylesMessages
                {
                    public TemplatesAndStylesMessages(string language)
                    {
                        switch (language)
                        {
                            case "en":
                                {
                                    Title = "Ready to publish?";
                                    Subtitle = "When you are finished with your changes, share them with your team.";
                                    break;
                                }

                            case "fr":
                                {
                                    Title = "Vos modifications sont prêtes ?";
                                    Subtitle = "Partagez-les avec votre équipe.";
                                    break;
                                }
                        }
                    }

                    public string Title { get; set; }
                    public string Subtitle { get; set; }
                }
            }

            /// <summary>
            /// A title and subtitle pair under the same exact-match rule as its siblings. An
            /// unmatched language leaves both null.
            /// </summary>
            public class TableStyleMessages
            {
                public TableStyleMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            {
                                Title = "Take advantage of LorviLin's formatting features!";
                                Subtitle = "Apply predefined styles to your shapes, paragraphs and tables.";
                                break;
                            }

                        case "fr":
                            {
                                Title = "Tirez parti des fonctionnalités de mise en forme d'LorviLin !";
                                Subtitle = "Appliquez des styles prédéfinis à vos formes, paragraphes et tableaux.";
                                break;
                            }
                    }
                }

                public string Title { get; set; }
                public string Subtitle { get; set; }
            }

            /// <summary>
            /// Same two-string layout as TableStyleMessages, in a separate type. Both language
            /// branches set Title and Subtitle.
            /// </summary>
            public class ExcelLinkContextualMenuMessages
            {
                public ExcelLinkContextualMenuMessages(string language)
                {
                    switch (language)
                    {
                        case "en":
                            {
                                Title = "Link to Excel in one click";
                                Subtitle = "Create a link to keep your PowerPoint presentation up-to-date when your data changes in Excel.";
                                break;
                            }

                        case "fr":
                            {
                                Title = "Lier à Excel en un clic";
                                Subtitle = "Créez un lien pour maintenir à jour votre présentation PowerPoint lorsque vos données changent dans Excel.";
                                break;
                            }
                    }
                }

                public string Title { get; set; }
                public string Subtitle { get; set; }
            }
        }
        #endregion

        #region Common2

        /// <summary>
        /// Instance text, get-only and set only by the private constructor. It is French when the
        /// language equals the French code and English otherwise, so unlike the onboarding strings
        /// it is never null. Its value follows the Messages object Instance returns, not the static
        /// classes around it.
        /// </summary>
        public string LorviLinCustomizationCorrupted { get; }

        /// <summary>
        /// Ends with a path label followed by a colon and a space, so it reads as intended only
        /// with a folder path appended after it. The two Environment.NewLine values before the
        /// label leave a blank line between the warning and the path.
        /// </summary>
        public string ConfigFolderInaccessible { get; }

        /// <summary>
        /// Shared button and status labels. Like every nested static class here, each property is a
        /// process-wide static with a public setter, and nothing in Messages assigns it, so a read
        /// returns null until some other code sets it. Building a new Messages, including after
        /// ForceLanguage, does not touch these values.
        /// </summary>
        public static class Common2
        {
            public static string NoResults { get; set; }
            public static string Ok { get; set; }
            public static string Yes { get; set; }
            public static string Cancel { get; set; }
            public static string Loading { get; set; }
            public static string Apply { get; set; }
            public static string Create { get; set; }
            public static string Rename { get; set; }
            /// <summary>
            /// Read by AppendPreviewSuffix. While it is null, string concatenation treats it as
            /// empty, so AppendPreviewSuffix returns the message unchanged rather than throwing.
            /// </summary>
            public static string PreviewSuffix { get; set; }
            public static string Help { get; set; }
            public static string Next { get; set; }
            public static string Close { get; set; }
            public static string Retry { get; set; }
            public static string Error { get; set; }
            public static string AuthenticationError { get; set; }
            public static string Stop { get; set; }
            public static string SelectAll { get; set; }
            public static string Confirm { get; set; }
            public static string Insert { get; set; }
            public static string Submit { get; set; }
        }
        #endregion Common2

        #region ExcelThemeManager
        /// <summary>
        /// Labels and messages reached as Messages.ExcelThemeManager followed by the property name.
        /// Being static, one assignment serves every window that reads them, and no per-window copy
        /// exists. EnterNewName and similarly named properties elsewhere in this file are separate
        /// statics.
        /// </summary>
        public static class ExcelThemeManager
        {
            public static string ThemeManagerTitle { get; set; }
            public static string Name { get; set; }
            public static string LastEditionDate { get; set; }
            public static string Edit { get; set; }
            public static string Delete { get; set; }
            public static string Duplicate { get; set; }
            public static string New { get; set; }

            /// <summary>
            /// The warning texts come as title and message pairs stored as two properties; setting
            /// one never fills the other.
            /// </summary>
            public static string WarningWindowTitle { get; set; }
            public static string WarningWindowMessage { get; set; }

            public static string ConfirmThemeDeletionWindowTitle { get; set; }
            public static string ConfirmThemeDeletionDetails { get; set; }

            public static string ErrorDeletingTheme { get; set; }
            public static string ErrorSavingNameAlreadyUsed { get; set; }

            public static string RenameWindowTitle { get; set; }
            public static string DuplicateTheme { get; set; }
            public static string EnterNewName { get; set; }
            public static string DefaultNewThemeName { get; set; }

            public static string ErrorFileInUse { get; set; }

            public static string ThemeNameAlreadyExists { get; set; }
        }
        #endregion ExcelThemeManager

        #region BrokenTextExportsWindow

        /// <summary>
        /// Four static strings with no per-instance state. Like the other static groups they are
        /// null until assigned outside Messages.
        /// </summary>
        public static class BrokenTextExportsWindow
        {
            public static string Title { get; set; }
            public static string TooltipBreakingCases { get; set; }
            public static string BrokenTextLinksInfo { get; set; }
            public static string InitialText { get; set; }
        }
        #endregion BrokenTextExportsWindow

        #region CleanSuccessWindow
        /// <summary>
        /// Singular and plural forms are stored as separate properties, for example
        /// CellsDeletedSingular and CellsDeletedPlural, in the shape Pluralize expects. With such a
        /// pair, in English a count of 1 picks the singular and 0 or 3 picks the plural. In French,
        /// 0 and 1 both pick the singular and 3 picks the plural.
        /// </summary>
        public static class CleanSuccessWindow
        {
            public static string Title { get; set; }
            public static string CleanSuccessfullyCompleted { get; set; }
            public static string SizeReduction { get; set; }
            public static string SizeReductionNotComputable { get; set; }
            public static string NoSizeReduction { get; set; }
            public static string SizeReductionDetails { get; set; }
            public static string CellsDeletedSingular { get; set; }
            public static string CellsDeletedPlural { get; set; }
            public static string StylesDeletedSingular { get; set; }
            public static string StylesDeletedPlural { get; set; }
            public static string FileSizeIsNotRelevantForThisFormat { get; set; }
            /// <summary>
            /// NameDeletedSingular pairs with NamesDeletedPlural even though their stems differ, so
            /// a lookup that derives one name from the other by changing the suffix would not find
            /// it.
            /// </summary>
            public static string NameDeletedSingular { get; set; }
            public static string NamesDeletedPlural { get; set; }
            public static string CleanSuccessButton { get; set; }
        }
        #endregion CleanSuccessWindow

        #region CleanWaitWindow
        /// <summary>
        /// A class with a single static string, reached as
        /// Messages.CleanWaitWindow.LorviLinIsCleaningYourFile.
        /// </summary>
        public static class CleanWaitWindow
        {
            public static string LorviLinIsCleaningYourFile { get; set; }
        }
        #endregion CleanWaitWindow

        #region CleanWindow
        /// <summary>
        /// Option labels come with Tooltip properties of the same stem, such as RemoveUnusedStyles
        /// and RemoveUnusedStylesTooltip. Each pair is two independent statics.
        /// RemoveNamesWithThirdPartyNames has no tooltip counterpart in this class.
        /// </summary>
        public static class CleanWindow
        {
            public static string CleanTitle { get; set; }
            public static string NamesOperations { get; set; }
            public static string RemoveFullyCorruptedNames { get; set; }
            public static string RemoveFullyCorruptedNamesTooltip { get; set; }
            public static string RemoveNamesWithError { get; set; }
            public static string RemoveNamesWithErrorTooltip { get; set; }
            public static string RemoveValidReferencesWarning { get; set; }
            public static string RemoveUnavailableNames { get; set; }
            public static string RemoveUnavailableNamesTooltip { get; set; }
            public static string RemoveNamesWithThirdPartyNames { get; set; }
            public static string StylesOperations { get; set; }
            public static string RemoveUnusedStyles { get; set; }
            public static string RemoveUnusedStylesTooltip { get; set; }
            public static string ViewOperations { get; set; }
            public static string Crop { get; set; }
            public static string CropTooltip { get; set; }
            public static string CropWarning { get; set; }
            public static string CleanButton { get; set; }
        }

        #endregion CleanWindow

        #region Tags
        /// <summary>
        /// A window title and an empty-state text. Both are static and null until assigned
        /// elsewhere.
        /// </summary>
        public static class TagsWindow
        {
            public static string WindowTitle { get; set; }
            public static string NoTags { get; set; }
        }
        #endregion Tags

        #region UpdateAllWindow
        /// <summary>
        /// SectionTypePpt and SectionTypeWrd are separate labels per host. The
        /// TryTheExcelLinkManager family has four variants: plain, pane toggle, description and
        /// tooltip. Each is its own static.
        /// </summary>
        public static class UpdateAllWindow
        {
            public static string WindowTitle { get; set; }
            public static string SelectedItems { get; set; }
            public static string IgnoreOutdatedWarnings { get; set; }
            public static string IncludeAllOpenFiles { get; set; }
            public static string Update { get; set; }
            public static string BreakAllLinks { get; set; }
            public static string HiddenLinksWarning { get; set; }
            public static string OpenSourceFile { get; set; }
            public static string DisplaySourceInformation { get; set; }
            public static string SectionTypePpt { get; set; }
            public static string SectionTypeWrd { get; set; }
            public static string SectionNumber { get; set; }
            public static string ObjectName { get; set; }
            public static string LastUpdatedOn { get; set; }
            public static string LastUpdatedBy { get; set; }
            public static string LastLocatedAt { get; set; }
            public static string SheetName { get; set; }
            public static string UpdateStatus { get; set; }
            public static string TryTheExcelLinkManager { get; set; }
            public static string TryTheExcelLinkManagerTogglePane { get; set; }
            public static string TryTheExcelLinkManagerDescription { get; set; }
            public static string TryTheExcelLinkManagerToolTip { get; set; }
        }
        #endregion UpdateAllWindow

        #region SourceFinderWindow
        /// <summary>
        /// Several labels come with tooltips. The casing of the tooltip suffix varies, as in
        /// LastUpdateDateTooltip and LastUpdateWorksheetToolTip; C# names are case-sensitive, so
        /// each name must be written exactly as declared.
        /// </summary>
        public static class SourceFinderWindow
        {
            public static string WindowTitle { get; set; }
            public static string UpdateOptions { get; set; }
            public static string ExportOptions { get; set; }
            public static string LastUpdate { get; set; }
            public static string PotentialSources { get; set; }
            public static string RefreshButton { get; set; }
            public static string PreserveInitialVisibility { get; set; }
            public static string PreserveWidth { get; set; }
            public static string DisplaySourceButton { get; set; }
            public static string UseForUpdateButton { get; set; }
            public static string AssignSourceButton { get; set; }
            public static string AssignSourceTooltip { get; set; }
            public static string WarningTitle { get; set; }
            public static string SourceOutdated { get; set; }
            public static string SourceOutdatedExplanation { get; set; }
            public static string OpenTooltip { get; set; }
            public static string CopySourcePath { get; set; }
            public static string CopySourcePathTooltip { get; set; }
            public static string LastUpdateDateTooltip { get; set; }
            public static string LastUpdateWorksheetToolTip { get; set; }
            public static string LastUpdateUserTooltip { get; set; }
            public static string NoPotentialSources { get; set; }
        }
        #endregion SourceFinderWindow

        #region AdvancedExportWindow
        /// <summary>
        /// Each property repeats the AdvancedExport prefix. PreserveVisibility and PreserveWidth
        /// have counterparts in SourceFinderWindow, but the two classes store them separately.
        /// </summary>
        public static class AdvancedExportWindow
        {
            public static string AdvancedExportWindowTitle { get; set; }
            public static string AdvancedExportExportTo { get; set; }
            public static string AdvancedExportPowerpoint { get; set; }
            public static string AdvancedExportWord { get; set; }
            public static string AdvancedExportResizeTitle { get; set; }
            public static string AdvancedExportResizeTitleTooltip { get; set; }
            public static string AdvancedExportResizeNo { get; set; }
            public static string AdvancedExportResizeYes { get; set; }
            public static string AdvancedExportPreserveTitle { get; set; }
            public static string AdvancedExportPreserveVisibility { get; set; }
            public static string AdvancedExportPreserveVisibilityTooltip { get; set; }
            public static string AdvancedExportPreserveWidth { get; set; }
            public static string AdvancedExportPreserveWidthTooltip { get; set; }
            public static string AdvancedExportCancelButton { get; set; }
        }
        #endregion AdvancedExportWindow

        #region HighlightsFailure
        /// <summary>
        /// Confirmation texts. ConfirmSaving and ConfirmClosing are separate from their Message
        /// counterparts, so a dialog needs both reads to show a title and a body.
        /// </summary>
        public static class HighlightsFailure
        {
            public static string ConfirmSaving { get; set; }
            public static string ConfirmSavingMessage { get; set; }
            public static string ConfirmClosingMessage { get; set; }
            public static string ConfirmClosing { get; set; }
        }



        #endregion HighlightsFailure

        #region SampleDocument

        /// <summary>
        /// Window labels sit directly on this class, and per-host text lives in the nested Ppt and
        /// Xls classes, reached as Messages.SampleDocument.Ppt followed by the name. The instance
        /// accessor SampleDocumentPPT is a separate per-instance group and is not tied to these
        /// statics.
        /// </summary>
        public static class SampleDocument
        {
            public static string WindowTitle { get; set; }
            public static string FileName { get; set; }
            public static string SaveInFolder { get; set; }
            public static string GenerateButton { get; set; }

            /// <summary>
            /// Tooltip pairs for the two layout choices, plus a chart-slide option and a wait
            /// window title. Like its parent, all of it is static.
            /// </summary>
            public static class Ppt
            {
                public static string TitleAndContentLayout { get; set; }
                public static string TitleAndContentLayoutTooltip { get; set; }
                public static string TitleOnlyLayout { get; set; }
                public static string TitleOnlyLayoutTooltip { get; set; }
                public static string GenerateChartsSlide { get; set; }
                public static string WaitWindowTitle { get; set; }
            }

            /// <summary>
            /// The property named Language here is only a static string; assigning it does not
            /// change the language Messages or the onboarding classes use.
            /// </summary>
            public static class Xls
            {
                public static string TemplateMissing { get; set; }
                public static string StyleSelected { get; set; }
                public static string Language { get; set; }
            }
        }

        #endregion SampleDocument

        #region UpdateSuccessWindow
        /// <summary>
        /// Two static strings, a body text and a checkbox label.
        /// </summary>
        public static class UpdateSuccessWindow
        {
            public static string UpdateSuccessBodyText { get; set; }

            public static string DoNotDisplayCheckBox { get; set; }
        }

        #endregion UpdateSuccessWindow

        #region TemplateWizard

        /// <summary>
        /// Create here is independent of Common2.Create even where the text is the same, because
        /// each is its own static. The nested WaitForm class groups the progress texts.
        /// </summary>
        public static class TemplateWizard
        {
            public static string FieldCannotBeEmpty { get; set; }
            public static string IncorrectValue { get; set; }
            public static string Create { get; set; }
            public static string Convert { get; set; }
            public static string PreparingGeneration { get; set; }
            public static string MandatoryField { get; set; }
            public static string MissingDataInCVPartner { get; set; }
            public static string MissingDataInAPI { get; set; }
            public static string MissingImage { get; set; }
            public static string NoAccountInCVPartner { get; set; }
            public static string InvalidVersion { get; set; }

            /// <summary>
            /// Step headings end in Title and sub-steps end in Details. Each is a separate static,
            /// so showing a heading with its detail lines takes one read per string.
            /// </summary>
            public static class WaitForm
            {
                public static string TextPartGenerationTitle { get; set; }
                public static string TextPartSlideDetails { get; set; }
                public static string TextPartLayoutDetails { get; set; }
                public static string TextPartMasterDetails { get; set; }
                public static string RetrieveDataTitle { get; set; }
                public static string RetrieveDataFromConfigDetails { get; set; }
                public static string RetrieveDataFromApiDetails { get; set; }
                public static string RetrieveDataFromLibraryDetails { get; set; }
                public static string SynchronizingLibraryTitle { get; set; }
                public static string SkipLibrarySyncMessage { get; set; }
                public static string SkipLibrarySyncButtonText { get; set; }
                public static string GeneratingSlidesTitle { get; set; }
                public static string AnalysingTemplateDetails { get; set; }
                public static string ReplaceSlideFromLibraryPartsDetails { get; set; }
                public static string ReplaceSlideClonePartsDetails { get; set; }
                public static string ReplaceShapePartsDetails { get; set; }
                public static string CreatingPresentationTitle { get; set; }
            }
        }

        #endregion TemplateWizard

        #region TextExportWindow

        /// <summary>
        /// Export window texts. The text and image choices each have a title and subtitle property,
        /// and ExportButton labels the action.
        /// </summary>
        public static class TextExportWindow
        {
            public static string TextExportWindowTitle { get; set; }
            public static string TextExportHeader { get; set; }
            public static string TextOptionTitle { get; set; }
            public static string TextOptionSubtitle { get; set; }
            public static string ImageOptionTitle { get; set; }
            public static string ImageOptionSubtitle { get; set; }
            public static string ExportButton { get; set; }
        }

        #endregion TextExportWindow

        #region FinalizeWindow

        /// <summary>
        /// Finalize window texts: fields for name, format and folder; title and description pairs
        /// per cleanup option; and error texts. FileName also exists in SampleDocument as a
        /// different static.
        /// </summary>
        public static class FinalizeWindow
        {
            public static string WindowTitle { get; set; }
            public static string FileName { get; set; }
            public static string Format { get; set; }
            public static string Folder { get; set; }
            public static string FinalizeSuffix { get; set; }
            public static string RefreshTitle { get; set; }
            public static string RefreshDescription { get; set; }
            public static string RemoveCrossRefTitle { get; set; }
            public static string RemoveCrossRefDescription { get; set; }
            public static string RemoveDividerTitle { get; set; }
            public static string RemoveDividerDescription { get; set; }
            public static string BreakExcelLinkTitle { get; set; }
            public static string BreakExcelLinkDescription { get; set; }
            public static string BreakPowerBiLinkTitle { get; set; }
            public static string BreakPowerBiLinkDescription { get; set; }
            public static string RemoveNotesAndCommentsTitle { get; set; }
            public static string RemoveNotesAndCommentsDescription { get; set; }
            public static string ReplacementConfirmation { get; set; }
            public static string CannotFinalizePresentationsThatAreMarkedFinal { get; set; }
            public static string FullPathTooLong { get; set; }
            public static string FilePathInvalid { get; set; }
            public static string PresentationIsEmpty { get; set; }
            public static string DocumentIsOpened { get; set; }

            /// <summary>
            /// Nested under FinalizeWindow, so it is reached as Messages.FinalizeWindow.AddPdf
            /// followed by the name. Title here is distinct from the many other Title properties in
            /// this file.
            /// </summary>
            public static class AddPdf
            {
                public static string Title { get; set; }
                public static string Description { get; set; }
                public static string SelectDocument { get; set; }
                public static string InsertedDocuments { get; set; }
                public static string ConfigurationFile { get; set; }
            }
        }

        #endregion FinalizeWindow


        #region UnmanagedErrorWindow

        /// <summary>
        /// Texts for an error window with an introduction, a details header and a send button.
        /// </summary>
        public static class UnmanagedErrorWindow
        {
            public static string ErrorTitle { get; set; }
            public static string Introduction { get; set; }
            public static string HeaderErrorDetails { get; set; }
            public static string SendButton { get; set; }
        }

        #endregion UnmanagedErrorWindow

        #region Error

        /// <summary>
        /// A single static title.
        /// </summary>
        public static class ErrorWindow
        {
            public static string Title { get; set; }
        }

        #endregion Error


        #region ExplorerPane

        /// <summary>
        /// A single static pane title.
        /// </summary>
        public static class ExplorerPane
        {
            public static string PaneTitle { get; set; }
        }

        #endregion ExplorerPane

        #region Cross Referencing

        /// <summary>
        /// CrossReferencing.DisplayOptions is a string property, while
        /// PowerPoint.Toc.EditAgenda.DisplayOptions is a nested class. The full path decides which
        /// one a name refers to.
        /// </summary>
        public static class CrossReferencing
        {
            public static string CrossReferencingPaneTitle { get; set; }
            public static string Slide { get; set; }
            public static string Section { get; set; }
            public static string Subsection { get; set; }
            public static string Preview { get; set; }
            public static string InsertReferenceTo { get; set; }
            public static string InvalidSelectionMessage { get; set; }
            public static string InvalidCustomFormatMessage { get; set; }
            public static string SelectionIsInTheMiddleOfAHyperlinkMessage { get; set; }
            public static string SubsectionNotYetSupported { get; set; }
            public static string DisplayOptions { get; set; }
            public static string Name { get; set; }
            public static string SectionNumber { get; set; }
            public static string SlideNumber { get; set; }
            public static string Custom { get; set; }
            public static string SectionCustomTooltip { get; set; }
            public static string SlideCustomTooltip { get; set; }
            public static string InvalidReference { get; set; }
        }
        #endregion Cross Referencing

        /// <summary>
        /// Sits outside any #region, unlike its neighbours. It is still an ordinary nested static
        /// class, reached as Messages.NewOutline.PaneTitle.
        /// </summary>
        public static class NewOutline
        {
            public static string PaneTitle { get; set; }
        }


        #region SettingsWindow
        /// <summary>
        /// Window title and team-settings warnings sit directly on this class, and each tab's text
        /// sits in a nested class. Several nested classes share names with properties of Tabs, as
        /// with About, so SettingsWindow.Tabs.About is a string while SettingsWindow.About is a
        /// class.
        /// </summary>
        public static class SettingsWindow
        {
            public static string WindowTitle { get; set; }

            /// <summary>
            /// Tab captions only. The contents of a tab live in the sibling class of the same name,
            /// where one exists.
            /// </summary>
            public static class Tabs
            {
                public static string About { get; set; }
                public static string Charts { get; set; }
                public static string Library { get; set; }
                public static string Export { get; set; }
                public static string Shortcuts { get; set; }
                public static string Print { get; set; }
                public static string TemplatesAndStyles { get; set; }
                public static string SlideConverter { get; set; }
                public static string AiPane { get; set; }
                public static string Miscellaneous { get; set; }
                public static string Preview { get; set; }
            }

            /// <summary>
            /// Version, license and interface-language labels, plus the tab-position choices and
            /// their tooltips. These are labels only; nothing here changes the language.
            /// </summary>
            public static class About
            {
                public static string Version { get; set; }
                public static string LicensedTo { get; set; }
                public static string Options { get; set; }
                public static string Until { get; set; }
                public static string InterfaceLanguage { get; set; }

                public static string LorviLinTabPosition { get; set; }
                public static string LorviLinTabPositionFirst { get; set; }
                public static string LorviLinTabPositionLast { get; set; }
                public static string LorviLinTabPositionFirstTooltip { get; set; }
                public static string LorviLinTabPositionLastTooltip { get; set; }

                public static string CheckForUpdates { get; set; }
                public static string CheckForUpdatesDetails { get; set; }
                public static string UpdateLicense { get; set; }
                public static string UpdateLicenseDetails { get; set; }

            }

            /// <summary>
            /// Two option labels, each with its own Tooltip property.
            /// </summary>
            public static class Charts
            {
                public static string StackPillars { get; set; }
                public static string StackPillarsTooltip { get; set; }
                public static string StackVariations { get; set; }
                public static string StackVariationsTooltip { get; set; }
            }

            /// <summary>
            /// A title and message pair for a library deletion warning.
            /// </summary>
            public static class Library
            {
                public static string DeleteLibraryWarningMessage { get; set; }
                public static string DeleteLibraryWarningTitle { get; set; }
            }

            /// <summary>
            /// Separate from PowerPoint.Print, which holds print-related errors rather than
            /// settings labels.
            /// </summary>
            public static class Print
            {
                public static string FacingPages { get; set; }
                public static string TwoSidePrinting { get; set; }
                public static string FacingPagesDefaultLayout { get; set; }
                public static string UseALayoutForAutogeneratedFacingPages { get; set; }
                public static string TableOfContent { get; set; }
                public static string RemoveRedundantDividers { get; set; }
            }

            /// <summary>
            /// Named Customization even though Tabs has no Customization caption. Its labels cover
            /// publishing, local changes, templates, history columns and an auto-format toggle.
            /// </summary>
            public static class Customization
            {
                public static string PublishedContentLocation { get; set; }
                public static string Install { get; set; }
                public static string Delete { get; set; }

                public static string AutoSmartFormatOn { get; set; }
                public static string AutoSmartFormatTooltip { get; set; }
                public static string LocalChanges { get; set; }
                public static string Publish { get; set; }

                public static string InstallAndPublishFromFile { get; set; }
                public static string PublishCurrentTooltipTitle { get; set; }
                public static string PublishCurrentTooltipBody { get; set; }
                public static string NoChanges { get; set; }

                public static string PowerPointTemplates { get; set; }
                public static string PowerPointDefaultTemplate { get; set; }
                public static string PowerPointTemplatesOrder { get; set; }
                public static string PowerPointTableStyles { get; set; }
                public static string ExcelThemes { get; set; }
                public static string WordTemplates { get; set; }
                public static string History { get; set; }
                public static string Changes { get; set; }
                public static string Author { get; set; }
                public static string Date { get; set; }
                public static string Status { get; set; }
            }

            /// <summary>
            /// The link properties sit next to their labels. Nothing in this class formats or
            /// checks their values.
            /// </summary>
            public static class Miscellaneous
            {
                public static string SendStatisticsToServer { get; set; }
                public static string ForMoreInformation { get; set; }
                public static string ClickHere { get; set; }
                public static string WebsiteLinkLabel { get; set; }
                public static string WebsiteLink { get; set; }
                public static string BlogLinkLabel { get; set; }
                public static string BlogLink { get; set; }
                public static string ThirdPartyNoticesLabel { get; set; }
                public static string ThirdPartyNoticesLink { get; set; }
                public static string Translator { get; set; }
                public static string TranslatorAuthenticationKey { get; set; }
                public static string TranslationDirection { get; set; }
            }

            /// <summary>
            /// Placed on SettingsWindow itself, outside any tab class.
            /// </summary>
            public static string UseTeamSettingsWarningMessage { get; set; }
            public static string UseTeamSettingsWarningTitle { get; set; }
        }
        #endregion SettingsWindow

        #region PowerPoint
        /// <summary>
        /// The largest group: messages placed directly on the class plus nested classes up to five
        /// levels deep, for example
        /// Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections. Names such
        /// as Print, Publish and Tombstone also appear elsewhere in Messages, so the enclosing path
        /// decides which static is meant.
        /// </summary>
        public static class PowerPoint
        {
            #region Ppt
            /// <summary>
            /// Messages for selection, view and presentation-state checks. Most are complete
            /// sentences with no placeholder, and each is read straight from its static property.
            /// </summary>
            public static string PleaseUngroup { get; set; }
            public static string SlideLibraryUnavailable { get; set; }
            public static string PresMissing { get; set; }
            public static string PresReadOnly { get; set; }
            public static string CheckPresReadOnly { get; set; }
            public static string TargetPresentationIsFinal { get; set; }

            public static string WrongPptView { get; set; }
            public static string ActivePresentationShouldContainSlides { get; set; }
            public static string EmptyPresentation { get; set; }
            public static string PptMissing { get; set; }
            public static string PptSeveralInstanceDetected { get; set; }
            public static string PptProcessFoundButAppNotFound { get; set; }
            public static string NoSlideSelected { get; set; }
            public static string SeveralShapesSelected { get; set; }
            public static string ShapeMustBeSelected { get; set; }
            public static string SingleShapeMustBeSelected { get; set; }
            public static string SlideOrShapeMustBeSelected { get; set; }
            public static string PleaseSelectlang { get; set; }
            public static string ModalFormMustBeClosed { get; set; }
            public static string OleLinkFoundInSelection { get; set; }
            public static string SpellCheckingLangChangedTo { get; set; }
            public static string UnableToForceViewToNormal { get; set; }
            public static string DefaultTemplate { get; set; }
            public static string DropImagesToImport { get; set; }
            public static string MessageForImageImport { get; set; }
            public static string NothingToImport { get; set; }
            public static string AlsoApplyToMaster { get; set; }
            public static string InsertSectionNotSupported { get; set; }
            public static string OutlineNotSupported { get; set; }
            public static string InsertSubSectionNotSupported { get; set; }
            public static string InsertTableOfContentsNotSupported { get; set; }
            public static string RefreshNotSupported { get; set; }
            public static string CrossReferencesNotSupported { get; set; }
            public static string PresentationOptionsPaneNotSupported { get; set; }
            public static string NeedPowerPointUpdate { get; set; }
            public static string RegenerateSlides { get; set; }
            public static string RegenerateSlidesExplanation { get; set; }
            #endregion

            /// <summary>
            /// Six messages for swapping positions or text between shapes.
            /// </summary>
            public static class Swap
            {
                public static string SelectOnlyTwoShapesToSwapTheirPositions { get; set; }
                public static string SwapTextOnlySupportShapesThatCanContainText { get; set; }
                public static string SwapTextDoesNotSupportTable { get; set; }
                public static string SelectTwoShapesToSwapTheirText { get; set; }
                public static string SelectAGroupWithTwoShapesOrTwoShapesWithinAGroupToSwapTheirText { get; set; }
                public static string SelectOnlyTwoShapesToSwapTheirText { get; set; }
            }

            /// <summary>
            /// A single message.
            /// </summary>
            public static class LayoutOptions
            {
                public static string LayoutOptionsVersionMismatch { get; set; }
            }

            /// <summary>
            /// A single message.
            /// </summary>
            public static class Anonymizing
            {
                public static string CouldNotAnonymize { get; set; }
            }

            /// <summary>
            /// Two messages about adding slides.
            /// </summary>
            public static class SlideLib
            {
                public static string SlideMustBeSelectedtoAdd { get; set; }
                public static string PresentationNotLorviLinTemplateActionImpossible { get; set; }
            }

            /// <summary>
            /// A container with no members of its own; every string is in one of its nested
            /// classes, reached as Messages.PowerPoint.ShapeManipulation followed by the nested
            /// class and property names.
            /// </summary>
            public static class ShapeManipulation
            {
                /// <summary>
                /// Table and shape style texts. Add, rename and delete prompts come as title and
                /// body properties. ApplyXx is kept under its declared name.
                /// </summary>
                public static class ShapeStyles
                {
                    public static string RibbonTableStyleButtonLabel { get; set; }
                    public static string CouldNotApplyTableStyle { get; set; }
                    public static string TableStyleSerializationVersionIsTooRecent { get; set; }
                    public static string NoTextPlaceholderOnSlideMaster { get; set; }
                    public static string AddShapeStyleTitle { get; set; }
                    public static string AddShapeStyle { get; set; }
                    public static string NewTableStyle { get; set; }
                    public static string AddTableStyleTitle { get; set; }
                    public static string AddTableStyle { get; set; }
                    public static string TableStylesManagerTitle { get; set; }

                    public static string TeamTableStyleCanOnlyBeEditedByYourLorviLinAdmin { get; set; }
                    public static string NoTableStyleConfigured { get; set; }
                    public static string InsertIntoCurrentSlide { get; set; }
                    public static string ReplaceWithSelectedTable { get; set; }
                    public static string ReplaceWithSelectedTableConfirmTitle { get; set; }
                    public static string RenameTableStyleTitle { get; set; }
                    public static string EnterNewName { get; set; }
                    public static string NewShapeStyle { get; set; }
                    public static string StyleNameAlreadyExists { get; set; }
                    public static string ConfirmDeletionTitle { get; set; }
                    public static string ConfirmDeletion { get; set; }
                    public static string TableStyles { get; set; }
                    public static string ApplyXx { get; set; }
                    public static string PreparingTableStyles { get; set; }
                    public static string CreatingTableStyles { get; set; }
                    public static string CannotExtractShapeStyle { get; set; }
                    public static string TableStylesSuccessfullyCreated { get; set; }
                }

                /// <summary>
                /// A single message.
                /// </summary>
                public static class TableSorter
                {
                    public static string TableMustBeSelected { get; set; }
                }

                /// <summary>
                /// Labels for a format-copying pane. Slide, Shape, Master, Layout and the other
                /// target names are plain labels. SmartPainter.LockRatio is distinct from
                /// Organizer.LockRatio.
                /// </summary>
                public static class SmartPainter
                {
                    public static string Reset { get; set; }
                    public static string ResetToolTip { get; set; }
                    public static string FormatGroupAndTableNotSupported { get; set; }
                    public static string FormatFailed { get; set; }
                    public static string PaneTitle { get; set; }
                    public static string SmartPainterInfo { get; set; }
                    public static string Slide { get; set; }
                    public static string Shape { get; set; }
                    public static string NotesMaster { get; set; }
                    public static string HandoutMaster { get; set; }
                    public static string Master { get; set; }
                    public static string Layout { get; set; }
                    public static string NotesPage { get; set; }
                    public static string ReferenceShape { get; set; }
                    public static string PropertiesToCopy { get; set; }
                    public static string Format { get; set; }
                    public static string FormatTooltip { get; set; }
                    public static string AllFormatting { get; set; }
                    public static string Size { get; set; }
                    public static string WidthInPt { get; set; }
                    public static string HeightInPt { get; set; }
                    public static string LockRatio { get; set; }
                    public static string Position { get; set; }
                    public static string Horizontal { get; set; }
                    public static string Vertical { get; set; }
                    public static string AlignLeft { get; set; }
                    public static string AlignCenter { get; set; }
                    public static string AlignRight { get; set; }
                    public static string AlignTop { get; set; }
                    public static string AlignMiddle { get; set; }
                    public static string AlignBottom { get; set; }
                    public static string SelectAShape { get; set; }
                    public static string ChangeReferenceToolTip { get; set; }
                    public static string AllFormattingNotSupported { get; set; }
                    public static string GoToReferenceShape { get; set; }
                }

                /// <summary>
                /// Two validation messages.
                /// </summary>
                public static class Freezer
                {
                    public static string InvalidShapeSelection { get; set; }
                    public static string CannotFreezeASinglePlaceholderWithoutText { get; set; }
                }

                /// <summary>
                /// Arrangement pane texts. Several options come with Description or Tooltip
                /// properties of the same stem, and DisplayMore and DisplayLess are separate
                /// statics for the two toggle states.
                /// </summary>
                public static class Organizer
                {
                    public static string InvalidSelection { get; set; }
                    public static string AutomaticDetection { get; set; }
                    public static string AutomaticDetectionDescription { get; set; }
                    public static string SmallestContainer { get; set; }
                    public static string SmallestContainerDescription { get; set; }
                    public static string PleaseSelectSeveralShapesToArrange { get; set; }
                    public static string Containers { get; set; }
                    public static string Solutions { get; set; }
                    public static string Settings { get; set; }
                    public static string Alignment { get; set; }
                    public static string Margins { get; set; }
                    public static string UpperLeftCorner { get; set; }
                    public static string Centered { get; set; }
                    public static string InitialPositions { get; set; }
                    public static string SpreadEvenly { get; set; }
                    public static string AlignWithBorders { get; set; }
                    public static string AlignWithTextMargins { get; set; }
                    public static string SplitOnSlides { get; set; }
                    public static string SplitOnSlidesToolTip { get; set; }
                    public static string NumberOfShape { get; set; }
                    public static string SelectArea { get; set; }
                    public static string SelectAreaExplanation { get; set; }
                    public static string SelectArrangement { get; set; }
                    public static string DisplayMore { get; set; }
                    public static string DisplayLess { get; set; }
                    public static string FitOnOneSlide { get; set; }
                    public static string Split { get; set; }
                    public static string ShapesPerSlide { get; set; }
                    public static string AlignmentMargins { get; set; }
                    public static string AlignmentMiddle { get; set; }
                    public static string AlignmentTopLeft { get; set; }
                    public static string MarginsAuto { get; set; }
                    public static string MarginsText { get; set; }
                    public static string MarginsNone { get; set; }
                    public static string AlignmentCenterTooltip { get; set; }
                    public static string AlignmentTopLeftTooltip { get; set; }
                    public static string MarginsAutoTooltip { get; set; }
                    public static string MarginsTextTooltip { get; set; }
                    public static string MarginsNoneTooltip { get; set; }
                    public static string ArrangeInfo { get; set; }
                    public static string SelectSize { get; set; }
                    public static string Height { get; set; }
                    public static string Width { get; set; }
                    public static string LockRatio { get; set; }
                }

                /// <summary>
                /// StylesDeleteConfirmationWindowBodyPlural and BodySingular are in
                /// plural-then-singular order, while Pluralize takes the singular first; passing
                /// them in declaration order would swap the choice.
                /// </summary>
                public static class Formatting
                {
                    public static string StyleNameAlreadyTaken { get; set; }
                    public static string StylesDeleteWindowTitle { get; set; }
                    public static string StylesDeleteConfirmationWindowTitle { get; set; }
                    public static string StylesDeleteConfirmationWindowBodyPlural { get; set; }
                    public static string StylesDeleteConfirmationWindowBodySingular { get; set; }
                    public static string StylesDeleteFail { get; set; }
                    public static string CouldNotApplyStyle { get; set; }

                    /// <summary>
                    /// Nested under Formatting. Its single property keeps its declared name.
                    /// </summary>
                    public static class ParagraphStyles
                    {
                        public static string LevelXxNameAndSize { get; set; }
                    }
                }
            }

            /// <summary>
            /// Title and two section headers.
            /// </summary>
            public static class ConversionTools
            {
                public static string Title { get; set; }
                public static string LayoutsHeaderText { get; set; }
                public static string ColorsHeaderText { get; set; }
            }

            /// <summary>
            /// Color replacement labels for scope, target and actions.
            /// </summary>
            public static class RecoloringTool
            {
                public static string ThemeColors { get; set; }
                public static string CustomColors { get; set; }
                public static string Fill { get; set; }
                public static string Outline { get; set; }
                public static string Font { get; set; }
                public static string WholePresentation { get; set; }
                public static string Selection { get; set; }
                public static string SelectionToolTip { get; set; }
                public static string Error { get; set; }
                public static string ApplyChangesTo { get; set; }
                public static string Replace { get; set; }
                public static string By { get; set; }
                public static string NoColors { get; set; }
            }

            /// <summary>
            /// Print errors and save prompts. The nested FacingPage class holds the facing-page
            /// validation messages.
            /// </summary>
            public static class Print
            {
                public static string TocSlidesMustBeConsecutive { get; set; }
                public static string SaveBeforeContinue { get; set; }
                public static string SaveBeforeContinueText { get; set; }

                public static string Errors { get; set; }

                /// <summary>
                /// Five validation messages, each a separate static.
                /// </summary>
                public static class FacingPage
                {
                    public static string FirstSlideCannotBeAFacingPage { get; set; }
                    public static string TwoConsecutiveFacingPages { get; set; }
                    public static string FacingPageWithoutVisualHelp { get; set; }
                    public static string InvalidLocation { get; set; }
                    public static string FacingBetweenSectionAndSubsection { get; set; }
                }
            }

            /// <summary>
            /// Separate from LibraryV2.Publish; the two classes share no members.
            /// </summary>
            public static class Publish
            {
                public static string Title { get; set; }
                public static string SelectedSlides { get; set; }
                public static string FullPresentation { get; set; }
                public static string Options { get; set; }
                public static string Send { get; set; }
                public static string PresentationCouldNotBeSaved { get; set; }
                public static string BothFormats { get; set; }
                public static string DifferentNames { get; set; }
                public static string UniqueName { get; set; }
            }

            /// <summary>
            /// Pane-level labels sit on this class, and each feature area has its own nested class.
            /// This static class is unrelated to the instance Tombstone accessor on Messages, which
            /// returns a TombstoneMessages object.
            /// </summary>
            public static class Tombstone
            {
                public static string PaneTitle { get; set; }
                public static string ShapeCannotBeTable { get; set; }
                public static string FiltersWaitToolTip { get; set; }
                public static string SearchPlaceholder { get; set; }
                public static string ActiveFilters { get; set; }
                public static string Clear { get; set; }
                public static string ClearSingleFilter { get; set; }
                public static string NoResultsFound { get; set; }
                public static string FilterTabToolTip { get; set; }
                public static string ArrangeTabToolTip { get; set; }
                public static string Yes { get; set; }
                public static string No { get; set; }
                public static string SelectAllTooltip { get; set; }
                public static string DisplayMore { get; set; }
                public static string DisplayMoreTooltip { get; set; }

                /// <summary>
                /// Label and tooltip for an option to include missing values.
                /// </summary>
                public static class Filter
                {
                    public static string IncludeNA { get; set; }
                    public static string IncludeNATooltip { get; set; }
                }

                /// <summary>
                /// Display names for six field types. Property names such as Boolean and Double are
                /// plain identifiers here and do not refer to the System types.
                /// </summary>
                public static class FieldType
                {
                    public static string Text { get; set; }
                    public static string Date { get; set; }
                    public static string Boolean { get; set; }
                    public static string Double { get; set; }
                    public static string ConstrainedText { get; set; }
                    public static string Image { get; set; }
                }

                /// <summary>
                /// Success and fail texts plus a window title. SuccessMessage and FailMessage also
                /// exist in Delete as separate statics.
                /// </summary>
                public static class Edition
                {
                    public static string SuccessMessage { get; set; }
                    public static string FailMessage { get; set; }
                    public static string EditWindowTitle { get; set; }
                }

                /// <summary>
                /// Confirmation and result texts for deleting an entry.
                /// </summary>
                public static class Delete
                {
                    public static string DeleteTombstone { get; set; }
                    public static string ConfirmTombstoneSuppression { get; set; }
                    public static string SuccessMessage { get; set; }
                    public static string FailMessage { get; set; }
                }

                /// <summary>
                /// Insert window texts and validation errors. The Insert prefix on the last three
                /// keeps them apart from the validation messages.
                /// </summary>
                public static class InsertInDb
                {
                    public static string InsertWindowTitle { get; set; }
                    public static string UseNewShape { get; set; }
                    public static string AddConstrainedTextInputTitle { get; set; }
                    public static string AddConstrainedTextInputDescription { get; set; }
                    public static string EmptyInput { get; set; }
                    public static string InputAlreadyExists { get; set; }
                    public static string ValidationMustNotBeEmptyError { get; set; }
                    public static string DatePickerWatermark { get; set; }
                    public static string NumberValidationError { get; set; }
                    public static string ConstrainedTextValidationError { get; set; }
                    public static string InsertTombstoneSuccessMessage { get; set; }
                    public static string InsertTombstoneFailMessage { get; set; }
                    public static string InsertTombstoneGroupFailedMessage { get; set; }
                }

                /// <summary>
                /// Field management texts. The edit and delete prompts come as message and title
                /// pairs, and the FriendlyName rules are separate error texts.
                /// </summary>
                public static class Settings
                {
                    public static string SettingsWindowTitle { get; set; }
                    public static string AddField { get; set; }
                    public static string IsRequired { get; set; }
                    public static string EditFieldNameMessage { get; set; }
                    public static string EditFieldNameTitle { get; set; }
                    public static string DeleteFieldNameMessage { get; set; }
                    public static string DeleteFieldNameTitle { get; set; }
                    public static string AddFailed { get; set; }
                    public static string DeleteFailed { get; set; }
                    public static string EditFailed { get; set; }
                    public static string FriendlyNameCannotBeEmpty { get; set; }
                    public static string FriendlyNameAlreadyExists { get; set; }
                    public static string FriendlyNameCannotStartWithSingleQuote { get; set; }
                    public static string UpdatePositionFail { get; set; }
                    public static string MoveUp { get; set; }
                    public static string MoveDown { get; set; }
                    public static string DatabaseEditionWarning { get; set; }
                    public static string AllDatabasesTooltip { get; set; }
                    public static string AllDatabases { get; set; }

                }

                /// <summary>
                /// Import and export texts grouped by target: all databases, a single database,
                /// Excel files and PowerPoint files. The Excel import errors are split by cause
                /// into separate statics.
                /// </summary>
                public static class ImportExport
                {
                    public static string AllDatabasesExportTitle { get; set; }
                    public static string AllDatabasesExportTooltip { get; set; }
                    public static string AllDatabasesExportConfirmation { get; set; }
                    public static string AllDatabasesExportSucceeded { get; set; }
                    public static string AllDatabasesExportFailed { get; set; }

                    public static string DatabaseExportFailed { get; set; }
                    public static string DatabaseImportExportTooltip { get; set; }

                    public static string DatabaseExportTooltip { get; set; }
                    public static string ShareWithTeamTitle { get; set; }
                    public static string ShareWithTeamTooltip { get; set; }
                    public static string DatabaseExportConfirmation { get; set; }
                    public static string DatabaseExportWaitFormTitle { get; set; }
                    public static string DatabaseExportWaitFormContent { get; set; }
                    public static string DatabaseExportCanceled { get; set; }
                    public static string DatabaseExportSucceeded { get; set; }

                    public static string DatabaseImportFromExcelTitle { get; set; }
                    public static string DatabaseImportFromExcelTooltip { get; set; }
                    public static string DatabaseExportToExcelTitle { get; set; }
                    public static string DatabaseExportToExcelTooltip { get; set; }
                    public static string DatabaseExportToPptTitle { get; set; }
                    public static string DatabaseExportToPptTooltip { get; set; }
                    public static string DatabaseImportFromPptTitle { get; set; }
                    public static string DatabaseImportFromPptTooltip { get; set; }
                    public static string DatabaseExportChooseFileTitle { get; set; }
                    public static string ExcelExportSaveFileError { get; set; }
                    public static string ImportSucceeded { get; set; }
                    public static string ImportOpenFileError { get; set; }
                    public static string ExcelImportInvalidFileFields { get; set; }
                    public static string ExcelImportFieldsAreIncompatible { get; set; }
                    public static string ImportFailed { get; set; }
                    public static string DatabaseImportChooseFileTitle { get; set; }
                    public static string ExcelImportGenericError { get; set; }
                    public static string ExcelImportUnknownFieldType { get; set; }
                    public static string ExcelImportInvalidNumber { get; set; }
                    public static string ExcelImportInvalidPath { get; set; }
                    public static string ExcelImportInvalidDate { get; set; }
                    public static string ExcelImportInvalidTrueFalse { get; set; }
                    public static string PptImportDuplicateID { get; set; }
                    public static string PptImportCouldNotInterpretNotes { get; set; }
                    public static string PptImportTooManyShapes { get; set; }
                    public static string PptExportSelectTombstones { get; set; }
                }

                /// <summary>
                /// TombstonesFound and OneTombstoneFound split plural and singular by name, and the
                /// sort label is stored as three parts.
                /// </summary>
                public static class CountAndSort
                {
                    public static string TombstonesFound { get; set; }
                    public static string OneTombstoneFound { get; set; }
                    public static string ResultsSortLabelFirstPart { get; set; }
                    public static string ResultsSortLabelSecondPart { get; set; }
                    public static string ResultsSortLabelThirdPart { get; set; }
                    public static string AscendingSortLabel { get; set; }
                    public static string DescendingSortLabel { get; set; }
                    public static string SelectedCountLabelSingular { get; set; }
                    public static string SelectedCountLabelPlural { get; set; }
                    public static string Limit { get; set; }
                }

                /// <summary>
                /// Two tooltips.
                /// </summary>
                public static class InsertInPres
                {
                    public static string InsertInPresButtonTooltip { get; set; }
                    public static string SelectionTooltip { get; set; }
                }

                /// <summary>
                /// Errors worded for end users. PleaseSelectLessThanXElements keeps its declared
                /// name.
                /// </summary>
                public static class UserFriendlyExceptions
                {
                    public static string DatabaseLoadFailed { get; set; }
                    public static string ImpossibleToRetrieveTombstone { get; set; }
                    public static string PleaseSelectLessThanXElements { get; set; }
                    public static string AuthenticationFailed { get; set; }
                }
            }

            #region Toc
            /// <summary>
            /// Texts for sections, subsections and the table-of-contents slide. Deeper option
            /// screens live in the nested EditAgenda, and refresh, footer and shape-check messages
            /// live in sibling classes.
            /// </summary>
            public static class Toc
            {
                public static string TocSeveralTocSlidesFound { get; set; }
                public static string TocTooManyItemsInSection { get; set; }
                public static string SectionSlideStyleChange { get; set; }
                public static string NotEnoughSpaceToDisplayItemOnToc { get; set; }
                public static string SubSectionSlideStyleChange { get; set; }
                public static string DefautSlideName { get; set; }
                public static string TitleSlideUIName { get; set; }
                public static string TocName { get; set; }
                public static string TocSystemUnexpectedBehavior { get; set; }
                public static string WrongItemSelectionForSubsection { get; set; }
                public static string SubSectionCannotStartOnDevider { get; set; }
                public static string ConfirmDeletion { get; set; }
                public static string TitleConfirmDeletion { get; set; }
                public static string TaskPaneTitle { get; set; }
                public static string OpenOutlineToInsertSubSec { get; set; }
                public static string TableOfContentsSlide { get; set; }
                public static string Section { get; set; }
                public static string Subsection { get; set; }
                public static string TitleNewSection { get; set; }
                public static string TitleNewSubsection { get; set; }
                public static string PleaseEnterTheName { get; set; }
                public static string DefaultNewSectionName { get; set; }
                public static string DefaultNewSubsectionName { get; set; }
                public static string ThreeLevelSection { get; set; }
                public static string AddASection { get; set; }
                public static string NumberedSection { get; set; }
                public static string NumberedSections { get; set; }
                public static string NumberedSectionTooltip { get; set; }
                public static string AppendixSection { get; set; }
                public static string AppendixSections { get; set; }
                public static string AppendixSectionTooltip { get; set; }

                /// <summary>
                /// Pane-level strings sit here, and each option screen is a nested class. Many of
                /// them declare Title and Description, so a caller must name the enclosing class to
                /// get the right one.
                /// </summary>
                public static class EditAgenda
                {
                    public static string PresentationOptionsPaneTitle { get; set; }
                    public static string RefreshPreview { get; set; }
                    public static string CopyDesign { get; set; }
                    public static string CopyDesignTooltip { get; set; }
                    public static string From { get; set; }
                    public static string To { get; set; }
                    public static string Copy { get; set; }
                    public static string SelectOnlyOneShape { get; set; }
                    public static string SelectAShape { get; set; }
                    public static string InsertTextVariable { get; set; }
                    public static string Layout { get; set; }
                    public static string Content { get; set; }
                    public static string DisplayUnnumberedSections { get; set; }
                    public static string DisplayUnnumberedSectionsToolTip { get; set; }
                    public static string DisplayOtherSections { get; set; }
                    public static string DisplayOtherSubsections { get; set; }
                    public static string DisplayAppendixSections { get; set; }
                    public static string LayoutDoesNotExistAnymore { get; set; }
                    public static string Agenda { get; set; }

                    /// <summary>
                    /// Three strings: title, body and button.
                    /// </summary>
                    public static class CustomizeAgendaAssistantWindow
                    {
                        public static string Title { get; set; }
                        public static string Text { get; set; }
                        public static string GoToOptions { get; set; }
                    }
                    /// <summary>
                    /// A class, unlike CrossReferencing.DisplayOptions, which is a string. The
                    /// SectionDividersAreDisabled and SubsectionDividersAreDisabled messages sit
                    /// apart from the display labels.
                    /// </summary>
                    public static class DisplayOptions //Page Options
                    {
                        public static string Title { get; set; }
                        public static string SectionDividersContainOwnSlideTitles { get; set; }
                        public static string SubSectionDividersContainOwnSlideTitles { get; set; }
                        public static string SectionDividers { get; set; }
                        public static string SubsectionDividers { get; set; }
                        public static string SkipSlideNumbersOnHiddenSlides { get; set; }

                        public static string General { get; set; }
                        public static string AgendaSlide { get; set; }
                        public static string DisplayReminders { get; set; }
                        public static string DisplayRemindersInSlides { get; set; }
                        public static string DisplayBreadcrumbs { get; set; }
                        public static string DisplayBreadcrumbsInSlides { get; set; }
                        public static string DisplaySlideTitles { get; set; }
                        public static string SubsectionTitles { get; set; }
                        public static string DisplaySlideTitlesInAgendaSlide { get; set; }
                        public static string DisplaySubsectionTitlesInAgendaSlide { get; set; }
                        public static string DisplaySubsectionTitlesInSectionDivider { get; set; }
                        public static string OptionDisabledGoToTab { get; set; }
                        public static string DisplayDividers { get; set; }
                        public static string DisplaySectionDividers { get; set; }
                        public static string DisplaySubsectionDividers { get; set; }
                        public static string OptionDisabledForThisTemplate { get; set; }
                        public static string AgendaDisplayOptionsDescription { get; set; }
                        public static string Pagination { get; set; }

                        public static string SectionDividersAreDisabled { get; set; }
                        public static string SubsectionDividersAreDisabled { get; set; }
                    }

                    /// <summary>
                    /// Numbering labels plus a set of choice labels: Always, OnlyIfNeeded, Never,
                    /// YesButCanBeDeactivatedByUser and No. No here is separate from Tombstone.No.
                    /// </summary>
                    public static class AgendaSlideOptions
                    {
                        public static string Title { get; set; }

                        public static string Description { get; set; }
                        public static string ChooseLayout { get; set; }
                        public static string ChooseLayoutToolTip { get; set; }
                        public static string ShowSectionNumber { get; set; }
                        public static string ShowSectionNumberToolTip { get; set; }
                        public static string ShowSlideIndex { get; set; }
                        public static string ShowSlideIndexToolTip { get; set; }
                        public static string Numbering { get; set; }
                        public static string DisplayAgendaOnTwoColumnns { get; set; }
                        public static string DisplayAgendaOnTwoColumnnsToolTip { get; set; }
                        public static string SectionNumbering { get; set; }

                        public static string AppendixSubsectionNumbering { get; set; }
                        public static string Always { get; set; }
                        public static string OnlyIfNeeded { get; set; }
                        public static string Never { get; set; }
                        public static string YesButCanBeDeactivatedByUser { get; set; }
                        public static string No { get; set; }

                        public static string ShowSubSectionTitles { get; set; }
                        public static string ShowSubSectionTitlesToolTip { get; set; }
                        public static string ShowSlideTitles { get; set; }
                        public static string ShowSlideTitlesToolTip { get; set; }
                        public static string SetAgendaSlideTitle { get; set; }
                        public static string SetAgendaSlideTitleToolTip { get; set; }
                        /// <summary>
                        /// Tooltip texts, one static per numbering style, with a further nested
                        /// class for appendix subsections.
                        /// </summary>
                        public static class NumberingTypesTooltips
                        {
                            // numbering type
                            public static string FullArabic { get; set; }
                            public static string ArabicAndLetters { get; set; }
                            public static string ArabicAndCapitalLetters { get; set; }
                            public static string RomanAndArabic { get; set; }
                            public static string RomanAndArabic2 { get; set; }
                            public static string RomanAndSmallLetters { get; set; }
                            public static string RomanAndSmallLettersLight { get; set; }
                            public static string RomanAndCapitalLettersLight { get; set; }
                            public static string LettersAndArabic { get; set; }
                            public static string FullChineseLight { get; set; }
                            public static string ArabicAndSmallRomanLight { get; set; }

                            /// <summary>
                            /// Reached as
                            /// Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections
                            /// followed by the name, the deepest path in this file.
                            /// </summary>
                            public static class AppendixSubsections //Only for Sub-Sections in Appendix Section
                            {
                                public static string Arabic { get; set; }
                                public static string SmallLetters { get; set; }
                                public static string CapitalLetters { get; set; }
                                public static string SmallLettersLight { get; set; }
                                public static string CapitalLettersLight { get; set; }
                                public static string AppendixChineseLight { get; set; }
                                public static string SmallRomanLight { get; set; }
                            }
                        }
                    }

                    /// <summary>
                    /// Title and description plus a choice between two layout options.
                    /// </summary>
                    public static class AppendixOptions
                    {
                        public static string Title { get; set; }
                        public static string Description { get; set; }
                        public static string UseSectionDividerLayout { get; set; }
                        public static string UseSpecificLayout { get; set; }
                        public static string ChooseAppendixLayout { get; set; }
                    }

                    /// <summary>
                    /// Title, description and section-divider labels.
                    /// </summary>
                    public static class SectionOptions
                    {
                        public static string Title { get; set; }
                        public static string Description { get; set; }
                        public static string ChooseSectionLayout { get; set; }
                        public static string SectionDividerTitle { get; set; }
                        public static string DisplayOwnSlideTitles { get; set; }
                        public static string DisplayOwnSubsectionTitles { get; set; }
                    }

                    /// <summary>
                    /// Mirrors SectionOptions for subsections, adding divider and parent-section
                    /// toggles.
                    /// </summary>
                    public static class SubsectionOptions
                    {
                        public static string Title { get; set; }
                        public static string Description { get; set; }
                        public static string ChooseSubsectionLayout { get; set; }
                        public static string StartSubsectionsWithDivider { get; set; }
                        public static string SubsectionSlideTitle { get; set; }
                        public static string DisplaySlideTitlesInSubsectionDividers { get; set; }
                        public static string DisplayParentSection { get; set; }
                    }

                    /// <summary>
                    /// Title, description and a preset label.
                    /// </summary>
                    public static class TemplateOptions
                    {
                        public static string Title { get; set; }
                        public static string Description { get; set; }
                        public static string PresetUsedForThisTemplate { get; set; }
                    }

                    /// <summary>
                    /// The region label inside this class refers only to these four strings. Each
                    /// ends in DoNotDelete as part of its name.
                    /// </summary>
                    public static class TocLayoutShapes
                    {
                        #region Test Slide Link Shapes
                        public static string SectionTitleDoNotDelete { get; set; }
                        public static string SubsectionTitleDoNotDelete { get; set; }
                        public static string SlideTitleDoNotDelete { get; set; }
                        public static string WorkspaceDoNotDelete { get; set; }
                        #endregion
                    }


                    /// <summary>
                    /// Wizard texts. The nested ConfirmationWindow holds its own Title and
                    /// Description.
                    /// </summary>
                    public static class AgendaWizard
                    {
                        public static string Title { get; set; }
                        public static string ChoosePresetAgendaDesign { get; set; }
                        public static string SetUpAgendaDescription { get; set; }
                        public static string ChangeAgenda { get; set; }
                        public static string CouldNotSetUpAgenda { get; set; }
                        public static string SourcePresentationIsUnreachable { get; set; }
                        public static string SetUp { get; set; }
                        public static string PresetDesigns { get; set; }
                        public static string FromOpenPresentation { get; set; }

                        /// <summary>
                        /// A title and description pair, reached through AgendaWizard.
                        /// </summary>
                        public static class ConfirmationWindow
                        {
                            public static string Title { get; set; }
                            public static string Description { get; set; }
                        }
                    }

                    /// <summary>
                    /// Shape1, Shape2 and Shape3 are three independent labels; nothing here ties
                    /// them to a count.
                    /// </summary>
                    public static class ScriptedShapes
                    {
                        public static string Script { get; set; }
                        public static string DisplayShape { get; set; }
                        public static string Shape1 { get; set; }
                        public static string Shape2 { get; set; }
                        public static string Shape3 { get; set; }
                        public static string SectionContentOptionsDescription { get; set; }
                        public static string SubSectionContentOptionsDescription { get; set; }
                    }

                    /// <summary>
                    /// Title, description and a label for layouts without breadcrumb or reminder.
                    /// </summary>
                    public static class ReminderOptions
                    {
                        public static string Title { get; set; }
                        public static string Description { get; set; }
                        public static string LayoutsWithNoBreadcrumbNorReminder { get; set; }
                    }

                    /// <summary>
                    /// Footer option labels. The nested SelectFooterComponentWindow holds the link
                    /// window texts and its validation messages.
                    /// </summary>
                    public static class FooterOptions
                    {
                        public static string Title { get; set; }
                        public static string Description { get; set; }
                        public static string Footer { get; set; }
                        public static string Date { get; set; }
                        public static string LinkToShape { get; set; }

                        /// <summary>
                        /// Two window titles and the footer-shape validation messages, each a
                        /// separate static.
                        /// </summary>
                        public static class SelectFooterComponentWindow
                        {
                            public static string FootersWindowTitle { get; set; }
                            public static string DateWindowTitle { get; set; }
                            public static string FooterShapeNameLabel { get; set; }
                            public static string SelectShapeOnTitleSlide { get; set; }
                            public static string Link { get; set; }
                            public static string FootersMustBeOnTitleSlide { get; set; }
                            public static string FootersMustBeTextShapes { get; set; }
                            public static string FootersCannotBeTables { get; set; }
                            public static string FootersCannotBeGroupedShapes { get; set; }
                        }
                    }

                    /// <summary>
                    /// Title and description only.
                    /// </summary>
                    public static class BreadcrumbOptions
                    {
                        public static string Title { get; set; }
                        public static string Description { get; set; }
                    }

                    /// <summary>
                    /// Spacing, numbering and decoration labels. The Before and After properties
                    /// each hold a single label.
                    /// </summary>
                    public static class AdvancedOptions
                    {
                        public static string Title { get; set; }
                        public static string Description { get; set; }
                        public static string General { get; set; }
                        public static string CurrentSectionFormat { get; set; }
                        public static string NonCurrentSectionFormat { get; set; }
                        public static string DecorateAgendaSlidesAndDividers { get; set; }
                        public static string VerticalSpacing { get; set; }
                        public static string ApplyBannerOnSubsections { get; set; }
                        public static string ApplyBannerToSectionsOnSubsectionDividers { get; set; }
                        public static string ApplyBoldFontForCurrentSection { get; set; }
                        public static string R { get; set; }
                        public static string G { get; set; }
                        public static string B { get; set; }
                        public static string InsertBanner { get; set; }
                        public static string InsertLine { get; set; }
                        public static string LineHorizontalOffset { get; set; }
                        public static string LineVerticalOffset { get; set; }
                        public static string LineWeight { get; set; }
                        public static string Color { get; set; }
                        public static string SubsectionFormatTooltip { get; set; }
                        public static string FormatAdjustmentsForNonCurrentItems { get; set; }
                        public static string Attenuation { get; set; }
                        public static string UseSpecificFontColor { get; set; }
                        public static string GrayThemOut { get; set; }
                        public static string VerticalSpacingDescription { get; set; }
                        public static string AgendaSlide { get; set; }
                        public static string SectionDivider { get; set; }
                        public static string SubsectionDivider { get; set; }
                        public static string SpaceBeforeSections { get; set; }
                        public static string SpaceBeforeSubsections { get; set; }
                        public static string SpaceBeforeSlides { get; set; }
                        public static string SetSpecificSpacing { get; set; }
                        public static string DecorateAgendaSlidesAndDividersDescription { get; set; }
                        public static string SectionNumbering { get; set; }
                        public static string SubsectionNumbering { get; set; }
                        public static string PageNumbering { get; set; }
                        public static string BeforeSectionNumber { get; set; }
                        public static string AddZeroBeforeSecNum { get; set; }
                        public static string AfterSectionNumber { get; set; }
                        public static string BeforeSubsectionTitle { get; set; }
                        public static string BeforeSubsectionNumber { get; set; }
                        public static string AfterSubsectionNumber { get; set; }
                        public static string BeforePageNumber { get; set; }
                    }

                    /// <summary>
                    /// Four progress and action labels.
                    /// </summary>
                    public static class AgendaPreview
                    {
                        public static string GeneratingPreview { get; set; }
                        public static string PreparingPreview { get; set; }
                        public static string RefreshingAgenda { get; set; }
                        public static string PreviewMyChanges { get; set; }
                    }
                }

                /// <summary>
                /// A single message.
                /// </summary>
                public static class Algorithm
                {
                    public static string TocAlgorithmNotFound { get; set; }
                }

                /// <summary>
                /// Four context action labels.
                /// </summary>
                public static class Actions
                {
                    public static string Delete { get; set; }
                    public static string Rename { get; set; }
                    public static string InsertSubsectionBefore { get; set; }
                    public static string InsertSubsectionAfter { get; set; }
                }

                /// <summary>
                /// Progress texts for a refresh, each step its own static, plus slide index labels
                /// and two error texts.
                /// </summary>
                public static class Refresh
                {
                    public static string GatherTableOfContentsInformation { get; set; }

                    #region Start Refresh Window Text Part
                    public static string UpdatingAgendaSlides { get; set; }
                    public static string UpdatingSectionSlides { get; set; }
                    public static string UpdateSubsectionSlides { get; set; }
                    public static string UpdatingBreadcrumbs { get; set; }
                    public static string UpdatingFooters { get; set; }
                    public static string UpdatingFootnotes { get; set; }
                    public static string UpdatingReminders { get; set; }
                    public static string UpdatingPageNumbers { get; set; }
                    #endregion
                    public static string SlideIndexOverTotal { get; set; }
                    public static string SlideIndex { get; set; }
                    public static string RefreshError { get; set; }
                    public static string ClipboardUnavailable { get; set; }
                }
                /// <summary>
                /// Footer errors. PleaseRepairFooters here is separate from
                /// TemplateManager.PleaseRepairFooters, so the two can hold different text.
                /// </summary>
                public static class Footers
                {
                    public static string NoTitleSlideFound { get; set; }
                    public static string ShapesNotFoundOnTitleSlide { get; set; }
                    public static string ShapeNotInTitleSlide { get; set; }
                    public static string ShapeNameNotInTitleSlide { get; set; }
                    public static string ShapeNamesNotInTitleSlide { get; set; }
                    public static string LorviLinCouldNotRefreshFooters { get; set; }
                    public static string Repair { get; set; }

                    public static string FooterError { get; set; }
                    public static string PleaseRepairFooters { get; set; }
                    public static string FooterContainsAnError { get; set; }
                    public static string MissingClosingTag { get; set; }
                }
                /// <summary>
                /// Type-check messages for template shapes.
                /// </summary>
                public static class TemplateShapes
                {
                    public static string ShapeMustBeTable { get; set; }
                    public static string ShapeMustHaveTextRange { get; set; }
                    public static string ShapeMustBePicture { get; set; }
                    public static string ShapeIsOfWrongType { get; set; }
                    public static string CannotUsePlaceholders { get; set; }
                }
            }
            #endregion Toc


            /// <summary>
            /// Insert, format management, filter and logo search texts. Singular and plural result
            /// labels are separate statics in singular-then-plural order, which matches Pluralize's
            /// argument order.
            /// </summary>
            public static class ContentSource
            {
                public static string InsertButton { get; set; }
                public static string IntegratorInsertButton { get; set; }
                public static string InsertInPresButtonTooltip { get; set; }
                public static string CreateSlides { get; set; }
                public static string CreateSlidesButtonTooltip { get; set; }
                public static string InsertFailed { get; set; }
                public static string FormatButton { get; set; }
                public static string FormatButtonTooltip { get; set; }
                public static string OpenFolderButtonText { get; set; }
                public static string ManageFormatButtonText { get; set; }
                public static string AddFormat { get; set; }
                public static string IntegratorsOnly { get; set; }
                public static string InsertFormat { get; set; }
                public static string ReplaceFormat { get; set; }
                public static string DeleteFormat { get; set; }
                public static string DeleteConfirmMessage { get; set; }
                public static string EnterFormatName { get; set; }
                public static string ErrorDuplicateFormatName { get; set; }
                public static string FailedToSaveFormat { get; set; }
                public static string FailedToDeleteFormat { get; set; }
                public static string FailedToRenameFormat { get; set; }
                public static string SettingsButtonTooltip { get; set; }
                public static string FormatWindowTitle { get; set; }
                public static string FailedToRetrieveFormats { get; set; }
                public static string NotSupportedFormatDetails { get; set; }
                public static string NoSupportedFormatFound { get; set; }
                public static string GoBackTo { get; set; }
                public static string SortedBy { get; set; }
                public static string SortBy { get; set; }
                public static string SelectAll { get; set; }
                public static string NoFiltersApplied { get; set; }
                public static string NoAccessToContentSource { get; set; }
                public static string NoContentFound { get; set; }
                public static string FailedToRetrieveItems { get; set; }
                public static string GeneratingPreviews { get; set; }
                public static string RibbonButtonScreenTip { get; set; }
                public static string RibbonButtonSuperTip { get; set; }
                public static string ResultsSingular { get; set; }
                public static string ResultsPlural { get; set; }
                public static string InvalidRows { get; set; }
                public static string MoreFilters { get; set; }
                public static string DynamicLibrarySettings { get; set; }
                public static string PrepareImagesTitle { get; set; }
                public static string DownloadingImage { get; set; }
                public static string EditConfigurationFile { get; set; }
                public static string EditScriptFile { get; set; }
                public static string ReloadFormats { get; set; }
                public static string DisplayDynamicLibrariesFromCustomization { get; set; }
                public static string DisplayDynamicLibrariesFromCustomizationTooltip { get; set; }
                public static string RenameFormatTitle { get; set; }
                public static string ReloadFormatsTooltip { get; set; }
                public static string UseCtrlShift { get; set; }

                public static string LogoFinder { get; set; }
                public static string RequestLogo { get; set; }
                public static string RequestLogoTooltip { get; set; }
                public static string RequestLogoDescription { get; set; }
                public static string Request { get; set; }
                public static string TooManyRequests { get; set; }
                public static string WebsiteNotFound { get; set; }
                public static string EmptyUrlValidation { get; set; }
                public static string InvalidUrlValidation { get; set; }
                public static string FindLogoNewSearch { get; set; }
                public static string NoSearchMatch { get; set; }
                public static string TryAnotherRequest { get; set; }
                public static string SelectedLogos { get; set; }
                public static string SearchFor { get; set; }
                public static string LogoNotFound { get; set; }
                public static string PoweredBy { get; set; }
                public static string PoweredByBrandfetch { get; set; }
            }

            #region Translator
            /// <summary>
            /// Two strings.
            /// </summary>
            public static class Translator
            {
                public static string Translating { get; set; }
                public static string TranslationInfo { get; set; }
            }
            #endregion  Translator

            #region SlideConverter

            /// <summary>
            /// Errors sit directly on this class, and the nested classes hold pane, option, wait
            /// window and assistant texts.
            /// </summary>
            public static class SlideConverter
            {
                public static string Title { get; set; }

                public static string SaveCopyAsFailed { get; set; }
                public static string CouldNotOpenSourcePresentation { get; set; }
                public static string OneSourceSlideWasDeleted { get; set; }
                public static string NoPresentationFound { get; set; }
                public static string OnlyTocSlidesFound { get; set; }
                public static string MigrationFailed { get; set; }
                /// <summary>
                /// Two strings.
                /// </summary>
                public static class Source
                {
                    public static string ConvertToAnotherPresentation { get; set; }
                    public static string NoOtherOpenPres { get; set; }
                }


                /// <summary>
                /// Pane and success texts. The success texts have separate singular and plural
                /// title properties.
                /// </summary>
                public static class Destination
                {
                    public static string PaneTitle { get; set; }

                    public static string Options { get; set; }
                    public static string LayoutAdjustments { get; set; }

                    public static string LayoutConversionDescription { get; set; }

                    public static string LayoutsDescription { get; set; }

                    public static string SuccessPaneSingular { get; set; }
                    public static string SuccessPaneTitlePlural { get; set; }
                    public static string SuccessPaneText { get; set; }
                    public static string SuccessPaneButton { get; set; }
                }

                /// <summary>
                /// Same four property names as the sibling Descriptions class, so an option's label
                /// and its description share a name but live on different classes.
                /// </summary>
                public static class Names
                {
                    public static string ConvertThemeColors { get; set; }
                    public static string ResetFooters { get; set; }
                    public static string ConvertFonts { get; set; }
                    public static string AutoFillPlaceHolders { get; set; }
                }

                /// <summary>
                /// Each property matches a property of Names with the same name.
                /// </summary>
                public static class Descriptions
                {
                    public static string ConvertThemeColors { get; set; }
                    public static string ResetFooters { get; set; }
                    public static string ConvertFonts { get; set; }
                    public static string AutoFillPlaceHolders { get; set; }
                }

                /// <summary>
                /// Progress texts, each a separate static.
                /// </summary>
                public static class SlideConverterWaitWindow
                {
                    public static string WaitWindowTitle { get; set; }
                    public static string CopyingSlides { get; set; }
                    public static string AdjustingSlidesNewLayouts { get; set; }
                    public static string ConvertingColorsFonts { get; set; }
                    public static string ConvertingBulletStyles { get; set; }
                    public static string RefreshingToc { get; set; }
                    public static string ConvertingFonts { get; set; }
                }

                /// <summary>
                /// Title, text and a button label. GotIt here is separate from the onboarding GotIt
                /// instance string.
                /// </summary>
                public static class AssistantWindow
                {
                    public static string Title { get; set; }
                    public static string Text { get; set; }
                    public static string GotIt { get; set; }
                }
            }

            #endregion

            #region SlideCheck
            /// <summary>
            /// Pane labels sit on this class, and warning texts are split across the nested
            /// classes.
            /// </summary>
            public static class SlideCheck
            {
                public static string PaneTitle { get; set; }
                public static string SlidesTab { get; set; }
                public static string WarningTypeTab { get; set; }
                public static string Slide { get; set; }
                public static string Warnings { get; set; }
                public static string SolvedWarnings { get; set; }
                public static string Actions { get; set; }
                public static string CheckPresentation { get; set; }
                public static string Congratulations { get; set; }
                public static string NoWarnings { get; set; }
                public static string Refresh { get; set; }
                public static string OutdatedSlidesFound { get; set; }
                public static string FixAll { get; set; }
                public static string FixAllWarningsOfType { get; set; }
                public static string FixAllUsingDefaultSolution { get; set; }
                public static string Fix { get; set; }
                public static string FixUsingDefaultSolution { get; set; }
                public static string InvalidComObject { get; set; }

                public static string FilterBySlide { get; set; }
                public static string FilterByType { get; set; }
                public static string LibraryCacheSynchronizing { get; set; }
                public static string SlideIsBeingProcessed { get; set; }
                public static string PresentationIsBeingProcessed { get; set; }

                #region Warning Title
                /// <summary>
                /// Shares several property names with WarningType, but this class has
                /// PunctuationSpacing where WarningType has PunctuationSpace, so the two cannot be
                /// read with one property name.
                /// </summary>
                public static class Description //Description of slide warning
                {
                    public static string DoubleSpace { get; set; }
                    public static string FontDeviatesFromLayout { get; set; }
                    public static string NonCompliantFont { get; set; }
                    public static string EmptyPlaceholder { get; set; }
                    public static string ShapeAlignment { get; set; }
                    public static string LibraryItemOutdated { get; set; }
                    public static string PunctuationSpacing { get; set; }
                    public static string HighLightedText { get; set; }
                }
                #endregion Warning Title

                #region Extended Context
                /// <summary>
                /// Two strings for outdated library content.
                /// </summary>
                public static class ExtendedContext //Description of slide warning (Context Area)
                {
                    public static string LibraryShapeOutdated { get; set; }
                    public static string LibrarySlideOutdated { get; set; }
                }
                #endregion Extended Context

                #region Context
                /// <summary>
                /// Context.PunctuationSpacing is a nested class, while
                /// Description.PunctuationSpacing is a string, even though the names are the same.
                /// </summary>
                public static class Context //Description of slide warning (Context Area)
                {
                    public static string ShapeAlignment { get; set; }
                    public static string TopAlignment { get; set; }
                    public static string LeftAlignment { get; set; }
                    public static string BottomAlignment { get; set; }
                    public static string RightAlignment { get; set; }
                    public static string Height { get; set; }
                    public static string Width { get; set; }

                    /// <summary>
                    /// Punctuation names, two language labels and three Rule strings, each a
                    /// separate static.
                    /// </summary>
                    public static class PunctuationSpacing
                    {
                        public static string FullStop { get; set; }
                        public static string Comma { get; set; }
                        public static string OpeningParenthesis { get; set; }
                        public static string ClosingParenthesis { get; set; }
                        public static string QuestionMark { get; set; }
                        public static string ExclamationMark { get; set; }
                        public static string Colon { get; set; }
                        public static string SemiColon { get; set; }
                        public static string InEnglish { get; set; }
                        public static string InFrench { get; set; }

                        public static string RuleNoSpaceBeforeOneSpaceAfter { get; set; }
                        public static string RuleOneSpaceBeforeOneSpaceAfter { get; set; }
                        public static string RuleOneSpaceBeforeNoSpaceAfter { get; set; }
                    }
                }
                #endregion Context

                #region Solution Context
                /// <summary>
                /// Three strings. ShapeAlignment here is distinct from Context.ShapeAlignment and
                /// Description.ShapeAlignment.
                /// </summary>
                public static class SolutionContext //Description of slide warning's solution (Context Area)
                {
                    public static string LibraryItemOutdated { get; set; }
                    public static string ShapeAlignment { get; set; }
                    public static string ShapeResizeAlignment { get; set; }
                }
                #endregion Context

                #region Warning Type
                /// <summary>
                /// Warning type names. NonCompliantFontPlaceHolder appears only here.
                /// </summary>
                public static class WarningType //Description of slide warning type
                {
                    public static string DoubleSpace { get; set; }
                    public static string FontDeviatesFromLayout { get; set; }
                    public static string NonCompliantFont { get; set; }
                    public static string EmptyPlaceholder { get; set; }
                    public static string ShapeAlignment { get; set; }
                    public static string LibraryShapeOutdated { get; set; }
                    public static string LibrarySlidesOutdated { get; set; }
                    public static string PunctuationSpace { get; set; }
                    public static string HighlightedText { get; set; }
                    public static string NonCompliantFontPlaceHolder { get; set; }
                }
                #endregion Warning Type
            }
            #endregion SlideCheck

            #region TemplateManager
            /// <summary>
            /// Template list texts. Cancel and PleaseRepairFooters also exist in Common2 and
            /// Toc.Footers as separate statics.
            /// </summary>
            public static class TemplateManager
            {
                #region UI
                public static string TemplateManagerTitle { get; set; }

                public static string Name { get; set; }

                public static string LastEditionDate { get; set; }

                public static string Default { get; set; }

                public static string ReadyToBePublished { get; set; }

                public static string MoveUp { get; set; }

                public static string MoveDown { get; set; }

                public static string SetAsDefault { get; set; }

                public static string DeleteTooltip { get; set; }

                public static string ConfirmTemplateDeletionWindowTitle { get; set; }

                public static string ConfirmTemplateDeletionDetails { get; set; }

                public static string EditTooltip { get; set; }

                public static string EditDefaultPresentations { get; set; }

                public static string EditJsonConfiguration { get; set; }

                public static string TemplateAlreadyBeingEdited { get; set; }

                public static string TemplateAlreadyBeingEditedDetails { get; set; }

                public static string RenameTemplateTitle { get; set; }

                public static string AddDynamicTemplateFromFolderTooltip { get; set; }

                public static string TemplateNameAlreadyExists { get; set; }

                public static string CannotDeleteOpenTemplate { get; set; }

                public static string CannotRenameOpenTemplate { get; set; }

                public static string CannotMoveOpenTemplate { get; set; }

                public static string CouldNotCreateTemplate { get; set; }

                public static string CouldNotReplaceTemplate { get; set; }

                public static string CouldNotSaveTemplate { get; set; }

                public static string TooManyTemplatesError { get; set; }

                public static string NoActivePresentationError { get; set; }

                public static string ReplaceWithActivePresentation { get; set; }

                public static string ReplaceWithActivePresentationTooltip { get; set; }

                public static string AddDynamicTemplate { get; set; }

                public static string AddFromFolder { get; set; }

                public static string CreateFromPresentation { get; set; }

                public static string CreateFromPresentationTooltip { get; set; }

                public static string DynamicTemplate { get; set; }

                public static string DynamicTemplateTooltip { get; set; }

                public static string Cancel { get; set; }
                public static string TemplateDescription { get; set; }
                public static string TemplateConfigurationFile { get; set; }
                public static string EditTemplateTooltip { get; set; }

                public static string IncorrectFolderContent { get; set; }

                public static string MissingTemplateOrConfig { get; set; }

                public static string PleaseSetUpAgenda { get; set; }

                public static string SetUpAgenda { get; set; }

                public static string PleaseRepairFooters { get; set; }

                public static string CreateTemplate { get; set; }

                public static string NewTemplate { get; set; }

                public static string TemplateDetails { get; set; }


                public static string RestoreLastVersion { get; set; }
                public static string RestoreLastPublishedVersion { get; set; }
                public static string CannotRestoreOpenTemplate { get; set; }

                #endregion UI

                #region Move Templates

                /// <summary>
                /// Labels for moving templates between locations. LibraryPathFormat keeps its
                /// declared name.
                /// </summary>
                public static string GeneralTemplates { get; set; }

                public static string EveryoneHasAccess { get; set; }

                public static string UsersNeedAccessToLibrary { get; set; }

                public static string LibraryPathFormat { get; set; }

                public static string MoveToOtherLocation { get; set; }

                public static string Move { get; set; }

                public static string To { get; set; }

                public static string MoveTemplate { get; set; }

                public static string TemplateLocation { get; set; }

                public static string SelectALocation { get; set; }

                public static string NoTemplatesInLibrary { get; set; }

                public static string CreateOrMoveTemplate { get; set; }

                public static string MoveFailed { get; set; }

                public static string CannotMoveDynamicTemplate { get; set; }

                public static string DiscoverHowToShareTemplates { get; set; }

                public static string SelectATemplate { get; set; }

                public static string MoveATemplateToALibrary { get; set; }

                #endregion Move Templates

                #region Edit Template

                /// <summary>
                /// Texts for publishing template edits.
                /// </summary>
                public static string PublishChanges { get; set; }

                public static string PublishTooltipTitle { get; set; }

                public static string PublishTooltip { get; set; }

                public static string PublishMyChanges { get; set; }

                public static string MyChanges { get; set; }

                public static string SummarizeYourChanges { get; set; }

                public static string Deleted { get; set; }

                #endregion Edit Template
            }

            /// <summary>
            /// A non-static class holding static properties. It is declared inside the
            /// TemplateManager region but is a member of PowerPoint, reached as
            /// Messages.PowerPoint.LockedSlides, and any instance of it would carry no text.
            /// </summary>
            public class LockedSlides
            {
                public static string SlideLocked { get; set; }
                public static string Unlock { get; set; }
                public static string SlideLockedByAdmin { get; set; }
            }
            #endregion TemplateManager

            #region AiPane

            /// <summary>
            /// Labels for an AI pane. The model name properties are display strings; nothing in
            /// this class selects or sends them.
            /// </summary>
            public static class AiPane
            {
                public static string AiPaneTitle { get; set; }
                public static string AiInput { get; set; }
                public static string AiSuggestion { get; set; }
                public static string ApiKey { get; set; }
                public static string DallEAndGpt4ApiKey { get; set; }
                public static string PictureHistory { get; set; }
                public static string AiModelUrl { get; set; }
                public static string KeepKeySecret { get; set; }
                public static string AiModel { get; set; }
                public static string GetInputFromSelection { get; set; }
                public static string GetInputFromSelectionDescription { get; set; }
                public static string Generate { get; set; }
                public static string AiSuggestionHint { get; set; }
                public static string PromptHint { get; set; }
                public static string Generating { get; set; }
                public static string Copy { get; set; }
                public static string Regenerate { get; set; }
                public static string Gpt35TurboModelName { get; set;}
                public static string DaVinci003ModelName { get; set;}
                public static string Gpt4ModelName { get; set;}
                public static string SelectAShape { get; set;}
                public static string SelectAShapeThatCanContainText { get; set;}
                public static string UnauthorizeApiKeyError { get; set;}
                public static string UnauthorizedOAuthGrantError { get; set; }
            }

            #endregion

        }
        #endregion PowerPoint

        #region LibraryV2
        /// <summary>
        /// Cache messages sit directly on this class, and each library feature has its own nested
        /// class. Settings and Publish here are separate from Tombstone.Settings and
        /// PowerPoint.Publish.
        /// </summary>
        public static class LibraryV2
        {
            public static string CacheCorrupted { get; set; }
            public static string CacheCleared { get; set; }
            public static string CacheClearedDescription { get; set; }
            public static string PaneOutOfDate { get; set; }

            #region Settings
            /// <summary>
            /// Library path and name validation messages, tooltip texts and one activation message.
            /// </summary>
            public static class Settings
            {
                public static string NameMustBeNotEmpty { get; set; }
                public static string NameMustBeUnique { get; set; }
                public static string PathMustBeNotEmpty { get; set; }
                public static string PathMustBeUnique { get; set; }
                public static string PathMustBeValid { get; set; }
                public static string PathIsContainedInAnother { get; set; }
                public static string PathIsLibraryCacheParent { get; set; }

                public static string TooltipBarredCloud { get; set; }
                public static string TooltipLock { get; set; }
                public static string TooltipGreenTick { get; set; }
                public static string TooltipRedCross { get; set; }
                public static string TooltipGreenKey { get; set; }
                public static string TooltipRedKey { get; set; }

                public static string DefaultLibraryActivated { get; set; }
            }
            #endregion Settings

            #region Insert
            /// <summary>
            /// Insert failure messages by content type. CannotInsertMoreThanXItems keeps its
            /// declared name.
            /// </summary>
            public static class Insert
            {
                public static string InsertFromLibrary { get; set; }
                public static string CouldNotInsertShape { get; set; }
                public static string CouldNotInsertSlideDeck { get; set; }
                public static string CouldNotInsertWorkbook { get; set; }
                public static string CouldNotInsertSheetDeck { get; set; }
                public static string CouldNotInsertDocument { get; set; }
                public static string CouldNotInsertText { get; set; }
                public static string CouldNotInsertDrawingObject { get; set; }
                public static string CannotInsertMoreThanXItems { get; set; }
                public static string CannotInsertDifferentTypesOfItems { get; set; }
                public static string TablesCanOnlyBeInsertedInPowerPoint { get; set; }
                public static string LinkedSlideSourceUnavailable { get; set; }
                public static string LinkedSlideSourceUnavailableWarning { get; set; }
                public static string CannotInsertAndResizeOnGroupedShape { get; set; }
                public static string CannotInsertAndResizeOnSmartArt { get; set; }
            }
            #endregion Insert

            #region Publish
            /// <summary>
            /// Publish failure messages and warnings. The nested PublishWindow and ReplaceWindow
            /// hold window-specific labels.
            /// </summary>
            public static class Publish
            {
                public static string FileInUse { get; set; }
                public static string NetworkPathNotFound { get; set; }
                public static string NoPermission { get; set; }
                public static string FileCorrupted { get; set; }
                public static string CannotPublishMoreThanXItems { get; set; }
                public static string MaxNumberOfItemReached { get; set; }
                public static string ShapeMustNotBePlaceHolderWithoutText { get; set; }
                public static string CannotGroupAndInsert { get; set; }
                public static string PleaseSelectASingleItem { get; set; }
                public static string WarningBeforeOverwriteTitle { get; set; }
                public static string WarningBeforeOverwriteMessage { get; set; }
                public static string You { get; set; }

                public static string NoPublishableSlides { get; set; }
                public static string NoPublishableShapes { get; set; }
                public static string NoCompatibleShapeSelected { get; set; }
                public static string CacheOutOfDateRestartPane { get; set; }
                public static string TempFileFoundRestartPane { get; set; }
                public static string ByLastEditor { get; set; }
                public static string CannotAddSheetsToProtectedWorkbook { get; set; }
                public static string SomeLinksExist { get; set; }
                public static string SomeSheetsAreProtected { get; set; }
                public static string UploadingContent { get; set; }

                public static string CanOnlyPublishFloatingPicturesInWord { get; set; }
                public static string CrossReferencesWillBeMarkedAsInvalid { get; set; }

                /// <summary>
                /// Declares a property named Publish, which C# allows because the enclosing type is
                /// PublishWindow, not Publish.
                /// </summary>
                public static class PublishWindow
                {
                    public static string PublishSlidesIn { get; set; }
                    public static string ReplaceSlidesIn { get; set; }
                    public static string PublishIndividually { get; set; }
                    public static string PublishAsDeck { get; set; }
                    public static string LinkSlideToItsSource { get; set; }
                    public static string LinkSlideToTheirSources { get; set; }
                    public static string Publish { get; set; }
                    public static string SlideCannotBeLinked { get; set; }
                    public static string LockSlidesPushUpdates { get; set; }
                    public static string LockSlides { get; set; }
                    public static string LockSlidesPushUpdatesTooltip { get; set; }
                    public static string UnlockInformation { get; set; }
                    public static string ForbiddenToLockInPowerPoint2013 { get; set; }
                    public static string PreviewTrackSlideNumber { get; set; }
                    public static string SelectAll { get; set; }
                    public static string UntitledSlide { get; set; }
                    public static string NameAlreadyExists { get; set; }
                    public static string UnlockableWarning { get; set; }
                }

                /// <summary>
                /// Three strings.
                /// </summary>
                public static class ReplaceWindow
                {
                    public static string Replace { get; set; }
                    public static string PushOutdatedWarning { get; set; }
                    public static string PushOutdatedWarningTooltip { get; set; }
                }
            }
            #endregion Publish

            #region Synchronization service
            /// <summary>
            /// Progress texts, each a separate static.
            /// </summary>
            public static class Synchronization
            {
                public static string Adding { get; set; }
                public static string Removing { get; set; }
                public static string ProcessFile { get; set; }
                public static string ProcessDummyFile { get; set; }
                public static string ParsingFolder { get; set; }
                public static string ParsingFolderDetail { get; set; }
                public static string LookingForNewContent { get; set; }
                public static string LoadingContent { get; set; }
            }
            #endregion Synchronization service

            #region User Interface
            /// <summary>
            /// Pane, context menu, tooltip and notification texts. Context menu entries and their
            /// tooltips do not always share a stem, for example CtxMenuShowInExplorer and
            /// TooltipDisplayInExplorer, so one name cannot be derived from the other.
            /// </summary>
            public static class UI
            {
                public static string PaneName { get; set; }

                public static string SavedSearchesTabName { get; set; }

                public static string TxtNoLibrarySetup { get; set; }
                public static string TxtNoLibraryAccessible { get; set; }
                public static string TxtSetItUpManually { get; set; }
                public static string TxtCheckLibWithIT { get; set; }
                public static string TxtContactSupport { get; set; }

                public static string OpenSettings { get; set; }
                public static string SearchPlaceHolder { get; set; }
                public static string SearchPlaceHolderBrandfetch { get; set; }
                public static string MostUsedContent { get; set; }
                public static string EnterNewItemName { get; set; }
                public static string Rename { get; set; }

                public static string EnterNewFolderName { get; set; }
                public static string NewFolder { get; set; }

                public static string ItemIsOutdated { get; set; }

                public static string BtnAdd { get; set; }
                public static string TooltipAddLibrary { get; set; }
                public static string LibraryName { get; set; }
                public static string LibraryPath { get; set; }
                public static string TooltipPath { get; set; }

                public static string CtxMenuPublish { get; set; }
                public static string CtxMenuPublishCurrentWorkbook { get; set; }
                public static string CtxMenuPublishSelectedSheetsAsDeck { get; set; }
                public static string CtxMenuPublishSelectedSheetsIndividually { get; set; }
                public static string CtxMenuPublishCurrentDocument { get; set; }
                public static string CtxMenuPublishSelectedText { get; set; }
                public static string CtxMenuPublishSelectedShapes { get; set; }
                public static string CtxMenuPublishSelectedSlidesAsDeck { get; set; }
                public static string CtxMenuPublishSelectedSlidesIndividually { get; set; }
                public static string CtxMenuRegenerateSlides { get; set; }
                public static string CtxMenuAdvancedPublish { get; set; }
                public static string CtxMenuRenameMoveDelete { get; set; }
                public static string CtxMenuShowInExplorer { get; set; }
                public static string CtxMenuShowInCache { get; set; }
                public static string CtxMenuCreateNewFolder { get; set; }
                public static string CtxMenuAddShape { get; set; }
                public static string CtxMenuAddSelectedSlidesAsDeck { get; set; }
                public static string CtxMenuAddSelectedSlidesIndividually { get; set; }
                public static string CtxMenuAddSelectedSheetsAsDeck { get; set; }
                public static string CtxMenuAddSelectedSheetsIndividually { get; set; }
                public static string CtxMenuAddWorkbook { get; set; }
                public static string CtxMenuAddDocument { get; set; }
                public static string CtxMenuAddText { get; set; }
                public static string CtxMenuInsertAndResizeSlides { get; set; }
                public static string CtxMenuInsertOrRemoveFromMaster { get; set; }
                public static string CtxMenuOpenAsNewPresentation { get; set; }
                public static string CtxMenuAddAsFavorite { get; set; }
                public static string CtxMenuRemoveFromFavorites { get; set; }
                public static string CtxMenuDelete { get; set; }
                public static string CtxMenuRename { get; set; }
                public static string CtxMenuEditShape { get; set; }
                public static string CtxMenuReplaceSlides { get; set; }
                public static string CtxMenuViewSuggestions { get; set; }
                public static string CtxMenuSuggestSlides { get; set; }
                public static string CtxMenuViewSourceSlides { get; set; }
                public static string CtxMenuViewDependentSlides { get; set; }
                public static string CtxMenuEditWorkbook { get; set; }
                public static string CtxMenuEditDocument { get; set; }
                public static string CtxMenuEditRange { get; set; }
                public static string CtxMenuEditSheetDeck { get; set; }
                public static string CtxMenuFilterByContentType { get; set; }
                public static string CtxMenuShape { get; set; }
                public static string CtxMenuSlide { get; set; }
                public static string CtxMenuTemplate { get; set; }
                public static string CtxMenuWorkbook { get; set; }
                public static string CtxMenuSheet { get; set; }
                public static string CtxMenuDocument { get; set; }
                public static string CtxMenuText { get; set; }
                public static string CtxMenuTags { get; set; }
                public static string CtxMenuManageTags { get; set; }
                public static string CtxMenuManageTagsTooltip { get; set; }
                public static string CtxMenuNotifyUsers { get; set; }
                public static string CtxMenuChooseSlidesToInsert { get; set; }

                public static string ToolTipChooseSlidesToInsert { get; set; }
                public static string TooltipLockedSlide { get; set; }
                public static string TooltipSourceSlide { get; set; }
                public static string TooltipLinkedSlide { get; set; }
                public static string NoNotifications { get; set; }
                public static string MarkAsReadButton { get; set; }
                public static string TooltipInsertElement { get; set; }
                public static string TooltipInsertWorkbook { get; set; }
                public static string TooltipInsertDocument { get; set; }

                public static string TooltipInsertShapeInMask { get; set; }
                public static string TooltipInsertResizeShape { get; set; }
                public static string TooltipInsertAndResizeSlides { get; set; }
                public static string TooltipInsertIntoNewPresentation { get; set; }
                public static string TooltipSearch { get; set; }

                // Context menu
                public static string TooltipPublishCurrentWorkbook { get; set; }
                public static string TooltipPublishSelectedSheetsAsDeck { get; set; }
                public static string TooltipPublishSelectedSheetsIndividually { get; set; }
                public static string TooltipAddSelectedSheetsIndividually { get; set; }
                public static string TooltipPublishCurrentDocument { get; set; }
                public static string TooltipPublishSelectedText { get; set; }
                public static string TooltipPublishSelectedShapesFromPresentation { get; set; }
                public static string TooltipPublishSelectedShapesFromDocument { get; set; }
                public static string TooltipPublishSelectedSlidesAsDeck { get; set; }
                public static string TooltipPublishSelectedSlidesAsLinkedDeck { get; set; }
                public static string TooltipPublishSelectedSlidesIndividually { get; set; }
                public static string TooltipRegenerateSlides { get; set; }
                public static string TooltipAdvancedPublish { get; set; }
                public static string TooltipDisplayInExplorer { get; set; }
                public static string TooltipShowInCache { get; set; }
                public static string TooltipAddShape { get; set; }
                public static string TooltipAddSelectedSheetsAsDeck { get; set; }
                public static string TooltipCannotAddWorkbook { get; set; }
                public static string TooltipCannotAddDocument { get; set; }
                public static string TooltipAddText { get; set; }
                public static string TooltipEditShape { get; set; }
                public static string TooltipEditSlides { get; set; }
                public static string TooltipViewSuggestions { get; set; }
                public static string TooltipSuggestSlides { get; set; }
                public static string TooltipEditWorkbook { get; set; }
                public static string TooltipEditSheetDeck { get; set; }
                public static string TooltipEditDocument { get; set; }
                public static string TooltipEditRange { get; set; }
                public static string TooltipFilterByContentType { get; set; }
                public static string TooltipNotifyUsers { get; set; }

                public static string NotificationConfirm { get; set; }

                public static string TooltipShowNotifications { get; set; }
                public static string TooltipDeleteNotification { get; set; }

                public static string CtxMenuRemoveFromFavoritesTooltip { get; set; }

                public static string CtxMenuAddAsFavoriteTooltip { get; set; }
                public static string CtxMenuNotifications { get; set; }
                public static string NotificationItemUpdated { get; set; }
                public static string NotificationReplacementSuggestion { get; set; }
                public static string AcceptedReplacementSuggestion { get; set; }
                public static string NotificationDateMessage { get; set; }
                public static string NotificationUserLabel { get; set; }
                public static string NotificationItemLabel { get; set; }
                public static string NotificationAdminLabel { get; set; }
                /// <summary>
                /// TextItemCountPanePlural comes before its singular. When passing the pair to
                /// Pluralize, the singular goes first, as in Pluralize(n,
                /// TextItemCountPaneSingular, TextItemCountPanePlural, n).
                /// </summary>
                public static string TextItemCountPanePlural { get; set; }
                public static string TextItemCountPaneSingular { get; set; }
                public static string WarningBeforeDeleteMessage { get; set; }
                public static string WarningBeforeMultipleDeleteMessage { get; set; }
                public static string WarningBeforeEditMessage { get; set; }
                public static string WarningBeforeDeleteTitle { get; set; }
                public static string WarningBeforeEditTitle { get; set; }
                public static string AdminActionImpossibleWhileSyncing { get; set; }
                public static string AdminActionImpossibleWhileSyncingTitle { get; set; }
                public static string AdminActionImpossibleWithoutIndexer { get; set; }
                public static string AdminActionImpossibleWithoutIndexerTitle { get; set; }

                public static string TooltipNumberOfShapes { get; set; }
                public static string TooltipNumberOfSlides { get; set; }
                public static string TooltipNumberOfWorkbooks { get; set; }
                public static string TooltipNumberOfSheets { get; set; }
                public static string TooltipNumberOfDocuments { get; set; }
                public static string TooltipNumberOfTexts { get; set; }
                public static string TooltipDemoCheckBox { get; set; }

                public static string FolderCouldNotBeCreated { get; set; }
                public static string ConfirmNodeDeletion { get; set; }
                /// <summary>
                /// A singular and plural pair. Pluralize(1, ItemSingular, ItemPlural) picks
                /// ItemSingular, and a count of 2 picks ItemPlural in both languages.
                /// </summary>
                public static string ItemSingular { get; set; }
                public static string ItemPlural { get; set; }
                public static string ConfirmNodeDeletionTitle { get; set; }
                public static string FolderNotDeleted { get; set; }
                public static string FolderContainsUnrecognizedFiles { get; set; }
                public static string OpenInFileExplorer { get; set; }

                public static string CtxMenuNodeDelete { get; set; }
                public static string TooltipFolderDelete { get; set; }
                public static string TooltipLeafDelete { get; set; }

                public static string CtxMenuInsertInCurrentWorkbook { get; set; }
                public static string TooltipInsertInCurrentWorkbook { get; set; }
                public static string TooltipEmptyFolder { get; set; }
                public static string LoggedInSharePointAs { get; set; }
                public static string LogOut { get; set; }
                public static string ConfirmFolderDragAndDrop { get; set; }
                public static string ConfirmFileDragAndDrop { get; set; }
                public static string ConfirmDragAndDropTitle { get; set; }
                public static string GoBackToLibrary { get; set; }

                public static string ReplacementSuggestion { get; set; }
                public static string Original { get; set; }
                /// <summary>
                /// With a count of 0, Pluralize picks SuggestionsSingular in French and
                /// SuggestionsPlural in English.
                /// </summary>
                public static string SuggestionsSingular { get; set; }
                public static string SuggestionsPlural { get; set; }
                public static string User { get; set; }
                public static string Date { get; set; }
                public static string Approve { get; set; }
                public static string Reject { get; set; }
                public static string InsertIntoCurrentPresentation { get; set; }
                public static string SuggestAReplacement { get; set; }
                public static string AboutToSuggestReplacingItem { get; set; }
                public static string PleaseExplainYourRequest { get; set; }
                public static string Send { get; set; }
                public static string SuggestionAlreadyProcessed { get; set; }
                public static string SuggestionHasBeenSubmitted { get; set; }
                public static string RequestHasBeenSent { get; set; }
                public static string LibraryMismatchErrorMessage { get; set; }
                public static string EmailNotSentErrorMessage { get; set; }
                public static string SourceSlidesOf { get; set; }
                public static string DependentSlidesOf { get; set; }
                public static string ItemDefaultTitle { get; set; }
                public static string AddedToMyFavorites { get; set; }
                public static string GoToFavoriteTab { get; set; }
            }

            /// <summary>
            /// PlaceholderBeginning, PlaceholderMiddle and PlaceholderEnd are three separate parts;
            /// nothing in this class joins them.
            /// </summary>
            public static class ManageTagsWindow
            {
                public static string Title { get; set; }
                public static string Cancel { get; set; }
                public static string PlaceholderBeginning { get; set; }
                public static string PlaceholderMiddle { get; set; }
                public static string PlaceholderEnd { get; set; }
                public static string TagsWillBeAssignedToXxItems { get; set; }
            }

            /// <summary>
            /// Confirmation texts for replacing or deleting items.
            /// DeleteXxItemsIncludingSourceSlideConfirmation keeps its declared name.
            /// </summary>
            public static class LinkedSlideSourceOperation
            {
                public static string ConfirmationTitle { get; set; }
                public static string ReplaceSourceSlideWithDeckConfirmation { get; set; }
                public static string ReplaceAnyway { get; set; }
                public static string DeleteSourceSlideConfirmation { get; set; }
                public static string DeleteXxItemsIncludingSourceSlideConfirmation { get; set; }
                public static string DeleteAnyway { get; set; }
            }

            /// <summary>
            /// Empty-state, save, rename and delete texts for saved searches.
            /// </summary>
            public static class SavedSearches
            {
                public static string NoSavedSearchesYetTitle { get; set; }
                public static string NoSavedSearchesYetDescription { get; set; }
                public static string SaveSearch { get; set; }

                public static string SaveSearchInputBoxTitle { get; set; }
                public static string SaveSearchInputBoxDescription { get; set; }

                public static string SearchSuccessfullySaved { get; set; }
                public static string SearchSuccessfullySavedDescription { get; set; }

                public static string YourSavedSearches { get; set; }

                public static string Rename { get; set; }

                public static string RenameSearch { get; set; }
                public static string EnterNewName { get; set; }
                public static string SearchNameAlreadyExists { get; set; }

                public static string Delete { get; set; }

                public static string ConfirmSearchDeletionWindowTitle { get; set; }
                public static string ConfirmSearchDeletionDetails { get; set; }

                public static string ContentNoLongerAvailable { get; set; }
                public static string ActionButtonLabel { get; set; }
            }

            /// <summary>
            /// Empty-state texts and a navigation label.
            /// </summary>
            public static class FavoritesPane
            {
                public static string TitlePane { get; set; }
                public static string NoFavoritesYet { get; set; }
                public static string NoFavoritesYetDescription { get; set; }
                public static string GoToMyLibrary { get; set; }
            }

            #endregion User Interface
        }

        /// <summary>
        /// Sits inside the LibraryV2 region but after the closing brace of LibraryV2, so it is
        /// reached as Messages.Authentication, not as a member of LibraryV2.
        /// </summary>
        public static class Authentication
        {
            public static string AuthenticationTitle { get; set; }
        }

        #endregion LibraryV2

        #region CommonConstants
        /// <summary>
        /// A single static string, reached as Messages.DebugPane.ToolsPaneName.
        /// </summary>
        public static class DebugPane
        {
            public static string ToolsPaneName { get; set; }
        }
        #endregion CommonConstants

        #endregion

        /// <summary>
        /// Chooses between a singular and a plural format string from count and the current
        /// language, then formats with values. count only steers the choice and is not inserted
        /// unless it is also passed in values. For example, Pluralize(3, "{0} item", "{0} items",
        /// 3) gives "3 items", and a count of 1 gives "1 item".
        /// </summary>
        public static string Pluralize(int count, string singular, string plural, params object[] values)
        {
            var modifiedFormat = GetPluralizedFormat(count, singular, plural);
            // Numbers and dates are formatted with LorviLinUICulture, so under a French culture
            // 2.5 prints as "2,5". A placeholder index beyond values.Length throws
            // FormatException.
            return string.Format(LangManager.LorviLinUICulture, modifiedFormat, values);
        }

        /// <summary>
        /// French treats 0 and 1 as singular, and English treats only exactly 1 as singular.
        /// Traced: count 0 is singular in French and plural in English; count 1 is singular in
        /// both; count 2 is plural in both; a negative count is singular in French and plural in
        /// English.
        /// </summary>
        private static string GetPluralizedFormat(int count, string singular, string plural)
        {
            if (LangManager.IsInFrench)
            {
                // With count 1, 1 >= 2 is false, so the singular is returned. With count 2 the
                // plural is returned.
                return count >= 2 ? plural : singular;
            }
            // Every count other than 1 is plural here, including 0 and negative counts.
            return count != 1 ? plural : singular;
        }

        /// <summary>
        /// Appends Common2.PreviewSuffix directly with no separator, so any spacing must be part of
        /// the suffix text. Concatenation treats a null message or a null suffix as empty, so null
        /// plus null gives an empty string rather than an exception.
        /// </summary>
        public static string AppendPreviewSuffix(string message)
        {
            return message + Common2.PreviewSuffix;
        }

        #region Ctor
        /// <summary>
        /// A static field initializer, so it runs just before the static constructor body. Creating
        /// the Lazy reads no culture. LorviLinUICulture is read only when Value is first requested.
        /// The field is not readonly because ForceLanguage replaces it. This Lazy constructor uses
        /// thread-safe ExecutionAndPublication mode: concurrent first reads build one Messages
        /// object, and an exception from the factory is cached and rethrown on every later read.
        /// </summary>
        private static Lazy<Messages> _lazyInstance = new Lazy<Messages>(() => new Messages(LangManager.LorviLinUICulture.ToString()));

        /// <summary>
        /// One Lazy per message group, each readonly and created in the private constructor. An
        /// instance's set of groups is fixed, so a different culture means a whole new Messages.
        /// Each Lazy is built with the default constructor, so a group is created once even when
        /// several threads read it first at the same time.
        /// </summary>
        private readonly Lazy<UiMessages.CommonMessages>                  _lazyCommon;
        private readonly Lazy<UiMessages.ExcelMessages>                   _lazyExcel;

        /// <summary>
        /// Onboarding is held the same way as the groups around it, though its factory is set later
        /// in the constructor.
        /// </summary>
        private readonly Lazy<OnboardingMessages>                         _lazyOnboarding;
        private readonly Lazy<SampleDocumentMessages>                     _lazySampleDocumentPPT;
        private readonly Lazy<CustomizationMessages>                      _lazyCustomization;
        private readonly Lazy<AutoUpdateMessages>                         _lazyAutoUpdate;
        private readonly Lazy<ChartLabelingMessages>                      _lazyChartLabeling;
        private readonly Lazy<ContextualMenuMessages>                     _lazyContextualMenu;
        private readonly Lazy<CustomChartsMessages>                       _lazyCustomCharts;
        private readonly Lazy<CustomizationExchangeMessages>              _lazyCustomizationExchange;
        private readonly Lazy<DateTimeMessages>                           _lazyDateTime;
        private readonly Lazy<ExcelWdPptLinkMessages>                     _lazyExcelWdPptLink;
        private readonly Lazy<LibraryDetailsMessages>                     _lazyLibraryDetails;
        private readonly Lazy<LibraryItemPopupMessages>                   _lazyLibraryItemPopup;
        private readonly Lazy<LicensingMessages>                          _lazyLicensing;
        private readonly Lazy<MailMessages>                               _lazyMail;
        private readonly Lazy<OnlineFileStorageMessages>                  _lazyOnlineFileStorage;
        private readonly Lazy<ServerRequestMessages>                      _lazyServerRequest;
        private readonly Lazy<SmartCheckMessages>                         _lazySmartCheck;
        private readonly Lazy<TombstoneMessages>                          _lazyTombstone;
        private readonly Lazy<WaitFormMessages>                           _lazyWaitForm;
        private readonly Lazy<WordMessages>                               _lazyWord;
        private readonly Lazy<StudioMessages>                             _lazyStudio;
        private readonly Lazy<JstoMessages>                               _lazyJsto;
        private readonly Lazy<FootnoteMessages>                           _lazyFootnote;
        private readonly Lazy<AbbreviationsGlossaryMessages>              _lazyAbbreviationsGlossary;
        private readonly Lazy<PreviewMessages>                            _lazyPreviewMessages;
        private readonly Lazy<CustomShapesMessages>                       _lazyCustomShapesMessages;
        private readonly Lazy<ColorsPaneMessages>                         _lazyColorsPaneMessages;

        /// <summary>
        /// Runs once per application domain, before the first access to any static member of
        /// Messages or the first instance. It reads the culture name once and passes it to each
        /// SetTranslations call in turn. If any call throws, the type initializer fails and every
        /// later use of Messages throws TypeInitializationException.
        /// </summary>
        static Messages()
        {
            #region Initialize messages static classes

            // CultureInfo.ToString returns the culture name, such as "fr-FR" or "en". The default
            // _lazyInstance factory computes its language the same way, but reads
            // LorviLinUICulture again when it runs.
            string lang = LangManager.LorviLinUICulture.ToString();

            //Global
            DebugPaneMessages.SetTranslations(lang);

            //Settings window
            AuthenticationMessages.SetTranslations(lang);

            //Engine
            LorviLin.Common.Language.EngineMessages.CommonMessages.SetTranslations(lang);
            // Each call receives only the language string, so in this code no call uses another's
            // result.
            LibraryV2Messages.SetTranslations(lang);
            PowerPointMessages.SetTranslations(lang);
            SettingsWindowMessages.SetTranslations(lang);
            CrossReferencingMessages.SetTranslations(lang);
            ExplorerPaneMessages.SetTranslations(lang);
            ErrorMessages.SetTranslations(lang);
            FinalizeMessages.SetTranslations(lang);
            TextExportMessages.SetTranslations(lang);
            TemplateWizardMessages.SetTranslations(lang);
            UpdateSuccessMessages.SetTranslations(lang);
            SampleDocumentWindowMessages.SetTranslations(lang);
            HighlightsFailures.SetTranslations(lang);
            AdvancedExportMessages.SetTranslations(lang);
            SourceFinderMessages.SetTranslations(lang);
            UpdateAllMessages.SetTranslations(lang);
            TagsMessages.SetTranslations(lang);

            //Excel Addin
            LorviLin.Common.Language.UiMessages.CleanMessages.SetTranslations(lang);
            // Written fully qualified, as are the CommonMessages references elsewhere in this
            // file. Both EngineMessages and UiMessages are imported and each has a CommonMessages
            // type, so an unqualified CommonMessages would be ambiguous.
            LorviLin.Common.Language.UiMessages.CleanWaitMessages.SetTranslations(lang);
            LorviLin.Common.Language.UiMessages.CleanSuccessMessages.SetTranslations(lang);
            LorviLin.Common.Language.UiMessages.BrokenTextExportsMessages.SetTranslations(lang);
            ExcelThemeManagerMessage.SetTranslations(lang);
            LorviLin.Common.Language.UiMessages.PowerBiLinkMessages.SetTranslations(lang);
            ExcelCommonMessages.SetTranslations(lang);
            #endregion Initialize messages static classes
        }


        /// <summary>
        /// Each read returns _lazyInstance.Value. ForceLanguage can replace the field, so reads
        /// before and after it may return different objects, and a caller that keeps the result
        /// keeps the old language.
        /// </summary>
        public static Messages Instance => _lazyInstance.Value;

        /// <summary>
        /// Private, so only the _lazyInstance factories create it. It stores factories, not
        /// messages: each Lazy captures the language parameter and builds its group on the first
        /// Value read, so building Messages is cheap, and a failing group constructor shows up only
        /// when its accessor is read.
        /// </summary>
        private Messages(string language)
        {
            // Each lambda closes over the same language parameter, so every group of one instance
            // is built for one language string.
            _lazyCommon = new Lazy<UiMessages.CommonMessages>(() => new UiMessages.CommonMessages(language));
            _lazyExcel = new Lazy<UiMessages.ExcelMessages>(() => new UiMessages.ExcelMessages(language));

            _lazySampleDocumentPPT = new Lazy<SampleDocumentMessages>(() => new SampleDocumentMessages(language));
            _lazyCustomization = new Lazy<CustomizationMessages>(() => new CustomizationMessages(language));
            _lazyAutoUpdate = new Lazy<AutoUpdateMessages>(() => new AutoUpdateMessages(language));
            _lazyChartLabeling = new Lazy<ChartLabelingMessages>(() => new ChartLabelingMessages(language));
            _lazyContextualMenu = new Lazy<ContextualMenuMessages>(() => new ContextualMenuMessages(language));
            _lazyCustomCharts = new Lazy<CustomChartsMessages>(() => new CustomChartsMessages(language));
            _lazyCustomizationExchange = new Lazy<CustomizationExchangeMessages>(() => new CustomizationExchangeMessages(language));
            _lazyDateTime = new Lazy<DateTimeMessages>(() => new DateTimeMessages(language));
            _lazyExcelWdPptLink = new Lazy<ExcelWdPptLinkMessages>(() => new ExcelWdPptLinkMessages(language));
            _lazyLibraryDetails = new Lazy<LibraryDetailsMessages>(() => new LibraryDetailsMessages(language));
            _lazyLibraryItemPopup = new Lazy<LibraryItemPopupMessages>(() => new LibraryItemPopupMessages(language));
            _lazyLicensing = new Lazy<LicensingMessages>(() => new LicensingMessages(language));
            _lazyMail = new Lazy<MailMessages>(() => new MailMessages(language));
            _lazyOnlineFileStorage = new Lazy<OnlineFileStorageMessages>(() => new OnlineFileStorageMessages(language));
            _lazyServerRequest = new Lazy<ServerRequestMessages>(() => new ServerRequestMessages(language));
            _lazySmartCheck = new Lazy<SmartCheckMessages>(() => new SmartCheckMessages(language));
            _lazyTombstone = new Lazy<TombstoneMessages>(() => new TombstoneMessages(language));
            _lazyWaitForm = new Lazy<WaitFormMessages>(() => new WaitFormMessages(language));
            _lazyWord = new Lazy<WordMessages>(() => new WordMessages(language));
            _lazyStudio = new Lazy<StudioMessages>(() => new StudioMessages(language));
            _lazyJsto = new Lazy<JstoMessages>(() => new JstoMessages(language));
            _lazyFootnote = new Lazy<FootnoteMessages>(() => new FootnoteMessages(language));
            _lazyAbbreviationsGlossary = new Lazy<AbbreviationsGlossaryMessages>(() => new AbbreviationsGlossaryMessages(language));

            // OnboardingMessages matches only "en" or "fr" exactly, while the check below compares
            // with the French code from SupportedLanguages. For a language that is neither "en"
            // nor "fr", the onboarding strings are null while the five direct strings fall back to
            // English.
            _lazyOnboarding = new Lazy<OnboardingMessages>(() => new OnboardingMessages(language));

            _lazyPreviewMessages = new Lazy<PreviewMessages>(() => new PreviewMessages(language));
            _lazyCustomShapesMessages = new Lazy<CustomShapesMessages>(() => new CustomShapesMessages(language));
            _lazyColorsPaneMessages = new Lazy<ColorsPaneMessages>(() => new ColorsPaneMessages(language));

            // Any value other than the French code, including null or a regional name that differs
            // from it, takes the English branch, so all five properties set here are always
            // non-null.
            if (language == SupportedLanguages.French.ToLanguageString())
            {
                ImpossibleAction = "Action impossible";
                // Concatenated at run time with Environment.NewLine, leaving a blank line before
                // the path label.
                ConfigFolderInaccessible = "Le dossier de configuration est inaccessible. Lorvilin ne fonctionnera pas correctement." + Environment.NewLine + Environment.NewLine + "Chemin du dossier de configuration : ";
                LorviLinCustomizationCorrupted = "L'installation d'LorviLin est corrompue. Veuillez réinstaller le logiciel.";
                // {0} is filled by the caller through string.Format. Formatting with a folder name
                // puts that name at the start of the sentence.
                DirectoryCurrentlyInaccessible = "{0} est actuellement inaccessible.";
                DirectoryInaccessibleBecauseNetworkIsInaccessible = "{0} est actuellement inaccessible. Veuillez vérifier votre connexion.";
            }
            else
            {
                ImpossibleAction = "Impossible Action";
                ConfigFolderInaccessible = "Configuration folder cannot be accessed. Lorvilin will not function properly." + Environment.NewLine + Environment.NewLine + "Configuration folder path : ";
                LorviLinCustomizationCorrupted = "LorviLin installation has been corrupted. Please reinstall.";
                DirectoryCurrentlyInaccessible = "{0} is currently inaccessible.";
                DirectoryInaccessibleBecauseNetworkIsInaccessible = "{0} is currently inaccessible. Please check your connection.";
            }
        }


        /// <summary>
        /// Reads Instance and discards it. This runs the static constructor if needed and builds
        /// the Messages object now, so the cost and any exception come at this call instead of at
        /// the first message read. The group objects inside stay unbuilt until their accessors are
        /// read.
        /// </summary>
        public static void Initialize()
        {
            // The discard keeps only the side effect of the read.
            var _ = Instance;
        }

        /// <summary>
        /// Swaps in a new Lazy whose factory uses culture.Name. Nothing is built until the next
        /// Instance read. The old instance is left as it was, the static constructor does not run
        /// again, and the nested static classes keep their current values. culture.Name is read
        /// inside the factory, so a null culture fails at the next Instance read, not here.
        /// </summary>
        public static void ForceLanguage(CultureInfo culture)
        {
            _lazyInstance = new Lazy<Messages>(() => new Messages(culture.Name));
        }
        #endregion Ctor

        #region Accessors
        /// <summary>
        /// Each accessor returns its Lazy's Value. The first read runs the group constructor with
        /// the instance's language, and later reads return that same object.
        /// </summary>
        public UiMessages.CommonMessages                              Common              => _lazyCommon.Value;
        public UiMessages.ExcelMessages                               Excel               => _lazyExcel.Value;
        public CustomizationMessages                                  Customization       => _lazyCustomization.Value;
        public StudioMessages                                         Studio              => _lazyStudio.Value;
        public SampleDocumentMessages                                 SampleDocumentPPT   => _lazySampleDocumentPPT.Value;
        public AutoUpdateMessages                                     AutoUpdate          => _lazyAutoUpdate.Value;
        public ChartLabelingMessages                                  ChartLabeling       => _lazyChartLabeling.Value;
        public ContextualMenuMessages                                 ContextualMenu      => _lazyContextualMenu.Value;
        public CustomChartsMessages                                   CustomCharts        => _lazyCustomCharts.Value;
        public CustomizationExchangeMessages                          CustomizationExchange => _lazyCustomizationExchange.Value;
        /// <summary>
        /// Inside Messages the simple name DateTime binds to this property, not to System.DateTime,
        /// so code in this class that needs the system type must write System.DateTime.
        /// </summary>
        public DateTimeMessages                                       DateTime            => _lazyDateTime.Value;
        public ExcelWdPptLinkMessages                                 ExcelWordPptLink    => _lazyExcelWdPptLink.Value;
        public JstoMessages                                           Jsto                => _lazyJsto.Value;
        public LibraryDetailsMessages                                 LibraryDetails      => _lazyLibraryDetails.Value;
        public LibraryItemPopupMessages                               LibraryItemPopup    => _lazyLibraryItemPopup.Value;
        public LicensingMessages                                      Licensing           => _lazyLicensing.Value;
        public MailMessages                                           Mail                => _lazyMail.Value;
        public OnlineFileStorageMessages                              OnlineFileStorage   => _lazyOnlineFileStorage.Value;
        public SmartCheckMessages                                     SmartCheck          => _lazySmartCheck.Value;
        public ServerRequestMessages                                  ServerRequest       => _lazyServerRequest.Value;
        public TombstoneMessages                                      Tombstone           => _lazyTombstone.Value;
        public WaitFormMessages                                       WaitForm            => _lazyWaitForm.Value;
        public WordMessages                                           Word                => _lazyWord.Value;
        public FootnoteMessages                                       Footnote            => _lazyFootnote.Value;
        public AbbreviationsGlossaryMessages                          AbbreviationsGlossary => _lazyAbbreviationsGlossary.Value;
        public PreviewMessages                                        Preview             => _lazyPreviewMessages.Value;
        public CustomShapesMessages                                   CustomShapes        => _lazyCustomShapesMessages.Value;
        public ColorsPaneMessages                                     ColorsPane          => _lazyColorsPaneMessages.Value;
        /// <summary>
        /// Returns the same OnboardingMessages object on every read of one Messages instance, so
        /// changes made to its settable strings persist for that instance.
        /// </summary>
        public OnboardingMessages                                     Onboarding          => _lazyOnboarding.Value;
        /// <summary>
        /// Get-only and set once by the constructor. DirectoryCurrentlyInaccessible and
        /// DirectoryInaccessibleBecauseNetworkIsInaccessible are format strings that need a {0}
        /// argument.
        /// </summary>
        public string ImpossibleAction { get; }
        public string DirectoryCurrentlyInaccessible { get; }
        public string DirectoryInaccessibleBecauseNetworkIsInaccessible { get; }
        #endregion Accessors
    }
}
