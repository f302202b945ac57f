/*
 * Fills the PowerPoint-side user interface text by writing a translated string into each member of
 * the shared static Messages.PowerPoint tree, for the language code it receives. Only the codes
 * "fr" and "en" are handled, and each branch is a flat run of assignments, so whichever branch ran
 * last decides the text that every later reader of those members sees. Any other code, including
 * null, leaves every member as it was. A few values are built from members assigned earlier in the
 * same branch, so those particular assignments must keep their relative order. Strings holding {n}
 * markers are composite-format templates whose arguments are supplied wherever the text is
 * displayed.
 */
using LorviLin.Common.Language.EngineMessages;

namespace LorviLin.Common.Language.EngineMessages
{
    /// <summary>
    /// Declares no fields of its own. The only state it touches is the set of static
    /// Messages.PowerPoint members, which keep their values between calls and across all callers.
    /// </summary>
    public static class PowerPointMessages
    {
        /// <summary>
        /// The result is a side effect on the shared message members; nothing is returned and
        /// nothing is reported. Calling it twice with the same code writes the same values again,
        /// so repeated calls change nothing. Calling it with the other code overwrites each member
        /// that branch assigns, while a member assigned in only one branch keeps whatever the
        /// earlier call left. Because .NET strings are immutable, text a caller already read out of
        /// a member before the call keeps the old language; only later reads see the new value.
        /// </summary>
        public static void SetTranslations(string language)
        {
            // A C# switch on a string compares ordinally and case-sensitively, so "FR", "fr-FR",
            // "en-US" or " en" match no case. A null language also matches no case and throws
            // nothing. With no default label, an unmatched code assigns nothing at all, and the
            // members keep their previous text, or their initial values if this method has never
            // matched before.
            switch (language)
            {
                // The French text follows French typography, with a space before colons, question
                // marks and exclamation marks and inside guillemets, as in " : " and " ?". The
                // SlideCheck punctuation rule templates further down describe this same difference
                // between the two languages.
                case "fr":
                    // The members from here to ModalFormMustBeClosed are generic precondition
                    // messages about grouping, open or read-only presentations, the active view
                    // and the selection. None of them contains a format placeholder, so each can
                    // be shown exactly as stored.
                    Messages.PowerPoint.PleaseUngroup = "Veuillez dégrouper l'objet et recommencer.";
                    Messages.PowerPoint.SlideLibraryUnavailable = "La Bibliothèque de diapositives distribuée a été déplacée ou supprimée, veuillez réinstaller LorviLin.";
                    Messages.PowerPoint.PresMissing = "Une présentation doit être ouverte pour effectuer cette action.";
                    Messages.PowerPoint.PresReadOnly = "Impossible d'exécuter cette action sur une présentation en lecture seule.";
                    Messages.PowerPoint.CheckPresReadOnly = "Vérifiez que la présentation n'est pas ouverte en lecture seule.";
                    Messages.PowerPoint.TargetPresentationIsFinal = "Action impossible. La présentation de destination est marquée comme finale.";
                    Messages.PowerPoint.WrongPptView = "Mode incorrect pour exécuter cette action. Veuillez passer PowerPoint en mode normal.";
                    Messages.PowerPoint.ActivePresentationShouldContainSlides = "Veuillez sélectionner une présentation contenant des diapositives avant d'exécuter cette action.";
                    Messages.PowerPoint.EmptyPresentation = "La présentation est vide.";
                    Messages.PowerPoint.PptMissing = "Veuillez ouvrir un document PowerPoint avant de faire appel à cette fonction.";
                    // One of the few long precondition messages; it is a single literal, so no
                    // line breaks appear in it, and any wrapping is left to the control that
                    // displays it.
                    Messages.PowerPoint.PptSeveralInstanceDetected = "Plusieurs instances de PowerPoint sont détectées. Cette situation peut entrainer des erreurs. Veuillez supprimer les instances superflues à l'aide du gestionnaire des taches.";
                    Messages.PowerPoint.PptProcessFoundButAppNotFound = "Veuillez sélectionner une diapositive et réessayer.";
                    Messages.PowerPoint.NoSlideSelected = "Veuillez sélectionner une diapositive avant d'exécuter cette action.";
                    Messages.PowerPoint.SeveralShapesSelected = "Veuillez sélectionner un unique objet et recommencer.";
                    Messages.PowerPoint.ShapeMustBeSelected = "Veuillez sélectionner un objet.";
                    Messages.PowerPoint.SingleShapeMustBeSelected = "Veuillez sélectionner un seul objet.";
                    Messages.PowerPoint.SlideOrShapeMustBeSelected = "Veuillez sélectionner un objet ou une diapositive.";
                    Messages.PowerPoint.PleaseSelectlang = "Veuillez sélectionner la langue avant d'exécuter cette action.";
                    Messages.PowerPoint.ModalFormMustBeClosed = "Veuillez fermer les boîtes de dialogue actives dans PowerPoint avant d'effectuer cette action.";
                    // Built from three pieces. Two Environment.NewLine values in a row put an
                    // empty line between the warning and the question; on Windows each NewLine is
                    // "\r\n", giving four characters in all. The question piece starts with a
                    // space, so the last line begins with one. The text ends with a question, so
                    // it reads as a yes/no prompt rather than a plain notice.
                    Messages.PowerPoint.OleLinkFoundInSelection = "Les éléments sélectionnés contiennent des liens vers d'autres fichiers. Il est déconseillé d'intégrer de tels éléments à la bibliothèque car ils peuvent ralentir fortement le logiciel." +
                                                                  System.Environment.NewLine + System.Environment.NewLine +
                                                                  " Voulez-vous supprimer ces liens ?";
                    // The trailing space separates this prefix from whatever is appended after it.
                    // For example, appending "Anglais" gives "Langue du correcteur orthographique
                    // changée à Anglais".
                    Messages.PowerPoint.SpellCheckingLangChangedTo = "Langue du correcteur orthographique changée à ";
                    Messages.PowerPoint.UnableToForceViewToNormal = "Cette action est impossible dans la vue active. Veuillez repasser en vue normale.";
                    // The leading space and brackets let the value be appended directly after a
                    // template name, for example "Standard" becomes "Standard [défaut]". The
                    // English branch uses the same layout with a different word.
                    Messages.PowerPoint.DefaultTemplate = " [défaut]";
                    Messages.PowerPoint.DropImagesToImport = "Glisser-déposer les images à importer.";
                    // {0} takes the count. The "(s)" forms cover both singular and plural, so one
                    // format works for every count: 1 gives "1 image(s) importée(s)." and 7 gives
                    // "7 image(s) importée(s).".
                    Messages.PowerPoint.MessageForImageImport = "{0} image(s) importée(s).";
                    Messages.PowerPoint.NothingToImport = "Aucune image à importer.";
                    Messages.PowerPoint.AlsoApplyToMaster = "Appliquer aussi au masque";
                    // This member and the five that follow share one sentence shape ending with
                    // "template courant"; none takes an argument, so the feature name is fixed
                    // inside each string rather than inserted.
                    Messages.PowerPoint.InsertSectionNotSupported = "L'insertion d'une section n'est pas prise en charge dans le template courant.";
                    Messages.PowerPoint.InsertSubSectionNotSupported = "L'insertion d'une sous-section n'est pas prise en charge dans le template courant.";
                    Messages.PowerPoint.InsertTableOfContentsNotSupported = "L'insertion de la table des matières n'est pas prise en charge dans le template courant.";
                    Messages.PowerPoint.RefreshNotSupported = "La mise à jour de la table des matières n'est pas prise en charge dans le template courant.";
                    Messages.PowerPoint.OutlineNotSupported = "L'affichage du plan n'est pas pris en charge dans le template courant.";
                    Messages.PowerPoint.CrossReferencesNotSupported = "Les renvois ne sont pas pris en charge dans le template courant.";
                    Messages.PowerPoint.PresentationOptionsPaneNotSupported = "L'édition des options de présentation n'est pas prise en charge dans le template courant.";
                    // Uses a literal "\r\n" rather than Environment.NewLine. On Windows both
                    // produce the same two characters, so the message splits into the same two
                    // lines either way.
                    Messages.PowerPoint.NeedPowerPointUpdate = "Cette fonctionnalité n'est pas compatible avec PowerPoint 2013.\r\nVeuillez mettre à jour vers 2016 ou une version ultérieure.";
                    Messages.PowerPoint.RegenerateSlides = "Régénérer les diapositives";
                    // {0} is placed between escaped double quotes, which appear in the text as
                    // plain quote marks. With "Budget" the result reads: Cela régénérera toutes
                    // les diapositives de "Budget" en utilisant le masque des diapositives de la
                    // présentation courante.
                    Messages.PowerPoint.RegenerateSlidesExplanation = "Cela régénérera toutes les diapositives de \"{0}\" en utilisant le masque des diapositives de la présentation courante.";
                    // The Swap messages separate the cases of too many shapes, shapes that cannot
                    // hold text, tables, a missing second shape and groups. None of them takes an
                    // argument.
                    Messages.PowerPoint.Swap.SelectOnlyTwoShapesToSwapTheirPositions = "Veuillez ne sélectionner que deux formes pour échanger leurs positions.";
                    Messages.PowerPoint.Swap.SwapTextOnlySupportShapesThatCanContainText = "L'échange de texte n'est possible qu'entre deux formes pouvant contenir du texte.";
                    Messages.PowerPoint.Swap.SwapTextDoesNotSupportTable = "L'échange de texte n'est pas disponible pour les tableaux.";
                    Messages.PowerPoint.Swap.SelectTwoShapesToSwapTheirText = "Veuillez sélectionner deux formes pour pouvoir échanger leurs textes.";
                    Messages.PowerPoint.Swap.SelectAGroupWithTwoShapesOrTwoShapesWithinAGroupToSwapTheirText = "Veuillez sélectionner un groupe contenant deux formes ou deux formes dans un groupe pour pouvoir échanger leurs textes.";
                    Messages.PowerPoint.Swap.SelectOnlyTwoShapesToSwapTheirText = "Veuillez ne sélectionner que deux formes pour pouvoir échanger leurs textes.";
                    // Two placeholders: by the sentence, {0} is the lowest version the theme
                    // accepts and {1} the running version. Formatting with "5.2" and "5.1" gives
                    // "...postérieure ou égale à 5.2 (version actuelle : 5.1)".
                    Messages.PowerPoint.LayoutOptions.LayoutOptionsVersionMismatch = "Ce thème nécessite une version d'LorviLin postérieure ou égale à {0} (version actuelle : {1})";
                    // Refers the user to the logs for detail, so the message itself carries no
                    // exception text and takes no argument.
                    Messages.PowerPoint.Anonymizing.CouldNotAnonymize = "Le document n'a pas pu être anonymisé à cause d'une erreur inattendue. Veuillez vous référer aux logs pour plus d'informations.";
                    Messages.PowerPoint.SlideLib.SlideMustBeSelectedtoAdd = "Veuillez sélectionner les diapositives à ajouter à la bibliothèque.";
                    // "\r\n\r\n" leaves an empty line between the restriction and the hint about
                    // the conversion module, so the hint stands as its own paragraph.
                    Messages.PowerPoint.SlideLib.PresentationNotLorviLinTemplateActionImpossible = "Pour préserver la taille et la cohérence de la bibliothèque, seules les diapositives d'une présentation LorviLin peuvent être insérées.\r\n\r\nVous pouvez utiliser le module de conversion de diapositive.";
                    // In the ShapeStyles group, CouldNotApplyTableStyle takes a failure detail in
                    // {0}, TableStyleSerializationVersionIsTooRecent takes a required version, and
                    // ConfirmDeletion and ApplyXx take a style name shown between quotes; every
                    // other member of the group is fixed text.
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.RibbonTableStyleButtonLabel = "Tableau";
                    // {0} sits after " : ", so the inserted detail follows the colon, e.g.
                    // "Impossible d'appliquer le style de tableau choisi : nom introuvable".
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.CouldNotApplyTableStyle = "Impossible d'appliquer le style de tableau choisi : {0}";
                    // {0} is placed inside parentheses after the product name, so a version such
                    // as "6.0" reads "(6.0)" at the end of the sentence.
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStyleSerializationVersionIsTooRecent = "Certains styles de tableau n'ont pas pu être chargés car ils requièrent une version plus récente d'LorviLin ({0}).";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.NoTextPlaceholderOnSlideMaster = "Aucun texte d'espace réservé n'a été trouvé sur le masque des diapositives.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddShapeStyleTitle = "Ajouter un style de forme";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddShapeStyle = "Veuillez renseigner un nom pour le style de forme";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddTableStyleTitle = "Ajouter un style de tableau";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.NewTableStyle = "Nouveau style de tableau";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddTableStyle = "Veuillez renseigner un nom pour le style de tableau";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStylesManagerTitle = "Gérer les styles de tableaux";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TeamTableStyleCanOnlyBeEditedByYourLorviLinAdmin = "Ce style de tableau est partagé avec votre équipe. Il ne peut être modifié que par votre administrateur LorviLin.";
                    // "\r\n" puts the suggestion about creating or importing styles on its own
                    // line under the first sentence.
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.NoTableStyleConfigured = "Vous n'avez actuellement aucun style de tableau configuré.\r\nVous pouvez en créer directement dans PowerPoint, ou en importer depuis Excel.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.InsertIntoCurrentSlide = "Insérer dans la diapositive courante";
                    // ReplaceWithSelectedTable and ReplaceWithSelectedTableConfirmTitle hold
                    // identical text here and in the English branch, but they are separate
                    // members, so changing one leaves the other as it is.
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ReplaceWithSelectedTable = "Remplacer par le tableau sélectionné";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ReplaceWithSelectedTableConfirmTitle = "Remplacer par le tableau sélectionné";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.RenameTableStyleTitle = "Renommer le style de tableau";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.EnterNewName = "Veuillez renseigner un nouveau nom pour le style.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.NewShapeStyle = "Nouveau style de forme";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.StyleNameAlreadyExists = "Un style ayant le même nom existe déjà.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ConfirmDeletionTitle = "Supprimer un style de tableau";
                    // The style name goes between escaped quotes and the sentence ends with " ?"
                    // as French spacing requires, e.g. Êtes-vous sûr de vouloir supprimer le style
                    // de tableau "Bleu" ?
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ConfirmDeletion = "Êtes-vous sûr de vouloir supprimer le style de tableau \"{0}\" ?";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStyles = "Styles de tableau";
                    // With "Bleu" in {0}, the label reads Appliquer "Bleu"; the quotes come from
                    // the escaped \" pairs in the literal.
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ApplyXx = "Appliquer \"{0}\"";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.PreparingTableStyles = "LorviLin prépare vos styles de tableau !";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.CreatingTableStyles = "Création de styles basés sur les thèmes Excel.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.CannotExtractShapeStyle = "Impossible d'extraire le style de la forme sélectionnée.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStylesSuccessfullyCreated = "Les styles de tableaux basés sur les thèmes Excel ont été créés avec succès !";
                    Messages.PowerPoint.ShapeManipulation.TableSorter.TableMustBeSelected = "Veuillez sélectionner un tableau ou les cellules d'un tableau.";
                    // The SmartPainter labels are mostly fixed words for a pane; WidthInPt and
                    // HeightInPt are the only members of the group that take an argument.
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Reset = "Réinitialiser";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.ResetToolTip = "Désélectionner toutes les propriétés";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.FormatGroupAndTableNotSupported = "La fonction format n'est pas supportée avec les groupes de formes ou les tableaux.";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.FormatFailed = "La fonction format n'est pas supportée par la forme source ou par la forme de destination.";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.PaneTitle = "Smart Painter";
                    // The leading ⓘ is an ordinary Unicode character inside the string, not
                    // markup, so any control that renders text shows it as typed.
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.SmartPainterInfo = "ⓘ Cliquez sur une forme pour appliquer les propriétés copiées depuis la forme de référence.";
                    // Slide, Shape, NotesMaster, HandoutMaster, Master, Layout and NotesPage are
                    // single-word names for kinds of PowerPoint objects; they are short so they
                    // can serve as labels.
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Slide = "Diapositive";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Shape = "Forme";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.NotesMaster = "Masque des pages de notes";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.HandoutMaster = "Masque du document";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Master = "Masque";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Layout = "Disposition";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.NotesPage = "Page de notes";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.ReferenceShape = "Forme de référence";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.PropertiesToCopy = "Propriétés à copier";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Format = "Mise en forme";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.FormatTooltip = "Inclut la bordure, la couleur d'arrière-plan, les niveaux de texte...";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AllFormatting = "Toute la mise en forme";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Size = "Dimensions";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.WidthInPt = "Largeur ({0}\u00A0pt)";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.HeightInPt = "Hauteur ({0}\u00A0pt)";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.LockRatio = "Conserver les proportions";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Position = "Position";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Horizontal = "Horizontal";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Vertical = "Vertical";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignLeft = "Aligner à gauche";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignCenter = "Aligner les centres";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignRight = "Aligner à droite";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignTop = "Aligner en haut";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignMiddle = "Aligner au milieu";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignBottom = "Aligner en bas";
                    // Environment.NewLine splits the prompt over two lines. In this French value
                    // the second line starts with a space, which the English value does not have.
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.SelectAShape = "Choisissez une forme" + System.Environment.NewLine + " pour appliquer ses propriétés";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.ChangeReferenceToolTip = "Sélectionner une autre forme de référence";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AllFormattingNotSupported = "L'option \"Toute la mise en forme\" n'est pas disponible pour les formes groupées, les éléments de bibliothèques dynamiques, et les tableaux";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.GoToReferenceShape = "Aller à la forme de référence";
                    // Environment.NewLine separates the headline from the rule listing which kinds
                    // of shape are excluded, so the two parts appear on separate lines.
                    Messages.PowerPoint.ShapeManipulation.Freezer.InvalidShapeSelection = "Aucune des formes sélectionnées ne peut être figée :" + System.Environment.NewLine + "Les titres, pieds de page et images (y compris les formes déjà figées) ne peuvent pas être figées.";
                    // A single long sentence with no placeholders; the explanation and the two
                    // suggested workarounds are all in one literal.
                    Messages.PowerPoint.ShapeManipulation.Freezer.CannotFreezeASinglePlaceholderWithoutText = "A cause d'une limitation de PowerPoint, il est impossible de figer un seul espace réservé (placeholder) sans texte. Pour le figer, veuillez rajouter un espace vide à l'espace réservé, ou sélectionner au moins deux éléments à figer.";
                    // The Organizer group holds labels and tooltips for arranging shapes in an
                    // area. None of its members takes an argument.
                    Messages.PowerPoint.ShapeManipulation.Organizer.InvalidSelection = "Sélection invalide. Les entêtes et pieds de pages ne sont pas traités.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AutomaticDetection = "Automatique";
                    // Shown in parentheses, so it reads as a description under the short
                    // AutomaticDetection label; SmallestContainerDescription follows the same
                    // pattern.
                    Messages.PowerPoint.ShapeManipulation.Organizer.AutomaticDetectionDescription = "(plus grand emplacement entre les pieds de page et les en-têtes des diapositives)";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SmallestContainer = "Plus petit";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SmallestContainerDescription = "(encadrement minimal déterminé par la position initiale des formes)";
                    Messages.PowerPoint.ShapeManipulation.Organizer.PleaseSelectSeveralShapesToArrange = "Veuillez sélectionner les formes à organiser.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Containers = "Conteneurs";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Solutions = "Solutions";
                    Messages.PowerPoint.ShapeManipulation.Organizer.UpperLeftCorner = "Aligné en haut";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Centered = "Aligné au centre";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Settings = "Réglages";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Alignment = "Alignement";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Margins = "Marges";
                    Messages.PowerPoint.ShapeManipulation.Organizer.InitialPositions = "Positions initiales";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SpreadEvenly = "Marges automatiques";
                    // "\r\n" splits the value into a short option name and an explanation below
                    // it; AlignWithTextMargins on the next line uses the same two-line layout.
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignWithBorders = "Pas de marges\r\nAligne les formes extérieures sur les bordures du conteneur.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignWithTextMargins = "Aligné avec le texte\r\nAligne les formes extérieures sur les marges de texte.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SplitOnSlides = "Scinder en plusieurs diapositives";
                    // Each numbered step sits on its own line, separated by "\r\n", after an
                    // introductory line ending with " :".
                    Messages.PowerPoint.ShapeManipulation.Organizer.SplitOnSlidesToolTip = "Pour utiliser cette option :\r\n1. Cochez la case et renseignez le nombre de formes par diapositives\r\n2. Sélectionnez le conteneur ainsi que la solution\r\n3. La diapositive sera alors dupliquée autant de fois que nécessaire pour organiser toutes les formes.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.NumberOfShape = "Nombre de formes";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SelectArea = "Choisir un emplacement";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SelectAreaExplanation = "Les formes seront disposées dans l'emplacement choisi";
                    Messages.PowerPoint.ShapeManipulation.Organizer.DisplayMore = "Afficher plus";
                    Messages.PowerPoint.ShapeManipulation.Organizer.DisplayLess = "Afficher moins";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SelectArrangement = "Choisir une disposition";
                    Messages.PowerPoint.ShapeManipulation.Organizer.FitOnOneSlide = "Organiser sur une diapositive";
                    // Split and ShapesPerSlide are fragments: with a count placed between them
                    // they read as one phrase, e.g. "Scinder en 4 formes par diapositive".
                    Messages.PowerPoint.ShapeManipulation.Organizer.Split = "Scinder en";
                    Messages.PowerPoint.ShapeManipulation.Organizer.ShapesPerSlide = "formes par diapositive";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentMargins = "Alignement / Marges";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentMiddle = "Milieu";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentTopLeft = "Haut/gauche";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsAuto = "Auto";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsText = "Texte";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsNone = "Aucune";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentCenterTooltip = "Aligner le centre des formes";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentTopLeftTooltip = "Aligner le coin supérieur gauche des formes";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsAutoTooltip = "Répartir uniformément les formes dans l'emplacement sélectionné";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsTextTooltip = "Aligner les formes sur les marges de texte de l'emplacement sélectionné";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsNoneTooltip = "Aligner les formes sur les bords de l'emplacement sélectionné";
                    Messages.PowerPoint.ShapeManipulation.Organizer.ArrangeInfo = "Utilisez ce volet pour positionner les formes. LorviLin vous propose quelques options d'alignement. Il est toujours possible de les positionner manuellement par la suite.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SelectSize = "Choisir la taille";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Height = "Hauteur";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Width = "Largeur";
                    Messages.PowerPoint.ShapeManipulation.Organizer.LockRatio = "Conserver les proportions";
                    // The Formatting group concerns named styles. CouldNotApplyStyle and the two
                    // deletion confirmation bodies take a style name or list in {0}; the rest are
                    // fixed text.
                    Messages.PowerPoint.ShapeManipulation.Formatting.StyleNameAlreadyTaken = "Ce nom est déjà utilisé par un style existant.";
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteWindowTitle = "Supprimer des styles";
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteConfirmationWindowTitle = "Confirmez la suppression";
                    // {0} follows the colon with no space, so whatever is inserted starts right
                    // after it; a list that begins with a line break would put each style on its
                    // own line.
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteConfirmationWindowBodyPlural = "Veuillez confirmer la suppression des styles sélectionnés :{0}";
                    // The singular form puts the one style name inside parentheses and quotes,
                    // e.g. "...du style sélectionné ("Titre")."
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteConfirmationWindowBodySingular = "Veuillez confirmer la suppression du style sélectionné (\"{0}\").";
                    // Ends with "\r\n", so a style name appended after it starts on a new line
                    // below the sentence.
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteFail = "Une erreur est survenue pendant la suppression du style suivant :\r\n";
                    Messages.PowerPoint.ShapeManipulation.Formatting.CouldNotApplyStyle = "Impossible d'appliquer le style \"{0}\" à la sélection.";
                    // {0} and {1} are filled in order: with 2 and "Arial 14" the result is "Niveau
                    // 2, Arial 14".
                    Messages.PowerPoint.ShapeManipulation.Formatting.ParagraphStyles.LevelXxNameAndSize = "Niveau {0}, {1}";
                    Messages.PowerPoint.ConversionTools.Title = "Outils de conversion";
                    Messages.PowerPoint.ConversionTools.LayoutsHeaderText = "Dispositions";
                    Messages.PowerPoint.ConversionTools.ColorsHeaderText = "Couleurs";
                    // In the RecoloringTool group, Replace and By are fragments that read as one
                    // phrase around two colors, e.g. "Remplacer [couleur] par [couleur]".
                    Messages.PowerPoint.RecoloringTool.ThemeColors = "Couleurs du thème";
                    Messages.PowerPoint.RecoloringTool.CustomColors = "Couleurs personnalisées";
                    Messages.PowerPoint.RecoloringTool.Fill = "Remplissage";
                    Messages.PowerPoint.RecoloringTool.Outline = "Bordure";
                    Messages.PowerPoint.RecoloringTool.Font = "Texte";
                    Messages.PowerPoint.RecoloringTool.WholePresentation = "Toute la présentation";
                    Messages.PowerPoint.RecoloringTool.Selection = "La sélection";
                    Messages.PowerPoint.RecoloringTool.SelectionToolTip = "Sélection de diapositives ou de formes dans une diapositive";
                    Messages.PowerPoint.RecoloringTool.Error = "Une erreur est survenue pendant la recoloration";
                    Messages.PowerPoint.RecoloringTool.ApplyChangesTo = "Appliquer les changements à";
                    Messages.PowerPoint.RecoloringTool.Replace = "Remplacer";
                    Messages.PowerPoint.RecoloringTool.By = "par";
                    Messages.PowerPoint.RecoloringTool.NoColors = "Aucune couleur";
                    // The facing-page messages number slides with "n°{0}" in French where the
                    // English branch uses "#{0}".
                    Messages.PowerPoint.Print.FacingPage.FirstSlideCannotBeAFacingPage = "La première diapositive ne peut pas être une Facing Page.";
                    // Takes both slide numbers: with 4 and 5 it reads "Deux Facing Pages
                    // consécutives (diapositives n°4 et 5)."
                    Messages.PowerPoint.Print.FacingPage.TwoConsecutiveFacingPages = "Deux Facing Pages consécutives (diapositives n°{0} et {1}).";
                    // Ends with a question, so the message reads as a yes/no prompt about turning
                    // the slide back into a normal page.
                    Messages.PowerPoint.Print.FacingPage.FacingPageWithoutVisualHelp = "La diapositive n°{0} est une Facing Page dont la forme servant à l'identifier a été supprimée. Voulez-vous faire de cette diapositive une page normale ?";
                    // {0} is a position number, and the sentence asks whether to continue despite
                    // double-sided printing becoming unavailable.
                    Messages.PowerPoint.Print.FacingPage.InvalidLocation = "La position {0} n'est pas une position valide pour une Facing Page. Êtes-vous sûr de vouloir continuer ? (L'impression recto-verso ne pourra pas être utilisée)";
                    Messages.PowerPoint.Print.FacingPage.FacingBetweenSectionAndSubsection = "Facing Page entre un séparateur de section et de sous-section à la position {0}.";
                    Messages.PowerPoint.Print.TocSlidesMustBeConsecutive = "Les diapositives de la table des matières doivent être consécutives.";
                    Messages.PowerPoint.Print.SaveBeforeContinue = "Veuillez sauvegarder la présentation avant de continuer.";
                    Messages.PowerPoint.Print.SaveBeforeContinueText = "La présentation doit être sauvegardée avant de continuer. Souhaitez-vous continuer ?";
                    // Ends with " :" so a list of errors can follow it.
                    Messages.PowerPoint.Print.Errors = "La présentation contient les erreurs suivantes :";
                    // The Publish group labels the sending window; BothFormats holds the same text
                    // in both branches.
                    Messages.PowerPoint.Publish.Title = "Envoyer la présentation";
                    Messages.PowerPoint.Publish.SelectedSlides = "Diapositives sélectionnées";
                    Messages.PowerPoint.Publish.FullPresentation = "Présentation";
                    Messages.PowerPoint.Publish.Options = "Options";
                    Messages.PowerPoint.Publish.Send = "Envoyer";
                    Messages.PowerPoint.Publish.PresentationCouldNotBeSaved = "La présentation n'a pas pu être sauvegardée.";
                    Messages.PowerPoint.Publish.BothFormats = "PPTX & PDF";
                    Messages.PowerPoint.Publish.DifferentNames = "Utiliser deux noms différents";
                    Messages.PowerPoint.Publish.UniqueName = "Utiliser un nom unique";
                    // Start of the Tombstone group, the largest block of members; within it the
                    // placeholders appear in the import/export, count and exception members.
                    Messages.PowerPoint.Tombstone.PaneTitle = "Tombstones";
                    Messages.PowerPoint.Tombstone.ShapeCannotBeTable = "Les tableaux ne peuvent pas être sauvegardés.";
                    Messages.PowerPoint.Tombstone.FiltersWaitToolTip = "Chargement des filtres...";
                    Messages.PowerPoint.Tombstone.SearchPlaceholder = "Recherche";
                    Messages.PowerPoint.Tombstone.ActiveFilters = "Filtres actifs : ";
                    Messages.PowerPoint.Tombstone.Clear = "Réinitialiser";
                    Messages.PowerPoint.Tombstone.ClearSingleFilter = "Réinitialiser le filtre";
                    Messages.PowerPoint.Tombstone.NoResultsFound = "Aucun résultat";
                    Messages.PowerPoint.Tombstone.FilterTabToolTip = "Filtres";
                    Messages.PowerPoint.Tombstone.ArrangeTabToolTip = "Arranger";
                    Messages.PowerPoint.Tombstone.Yes = "Oui";
                    Messages.PowerPoint.Tombstone.No = "Non";
                    // Says the selection covers every matching result, including those not shown
                    // in the preview, so it may cover more items than are visible.
                    Messages.PowerPoint.Tombstone.SelectAllTooltip = "Sélectionne (ou désélectionne) la totalité des tombstones qui correspondent aux critères de recherche (y compris celles qui ne sont pas prévisualisées).";
                    Messages.PowerPoint.Tombstone.DisplayMore = "Afficher plus";
                    Messages.PowerPoint.Tombstone.DisplayMoreTooltip = "Affiche plus de tombstones correspondant aux critères de recherche.";
                    // IncludeNA and its tooltip concern entries whose value for the filtered field
                    // is empty.
                    Messages.PowerPoint.Tombstone.Filter.IncludeNA = "Inclure N/A";
                    Messages.PowerPoint.Tombstone.Filter.IncludeNATooltip = "Rechercher aussi les tombstones avec une valeur non renseignée pour ce filtre";
                    // One label per field kind. The member named Double is shown as "Nombre" and
                    // Boolean as "Oui/Non", so the labels do not repeat the member names.
                    Messages.PowerPoint.Tombstone.FieldType.Text = "Texte";
                    Messages.PowerPoint.Tombstone.FieldType.Date = "Date";
                    Messages.PowerPoint.Tombstone.FieldType.Boolean = "Oui/Non";
                    Messages.PowerPoint.Tombstone.FieldType.Double = "Nombre";
                    Messages.PowerPoint.Tombstone.FieldType.ConstrainedText = "Choix multiple";
                    Messages.PowerPoint.Tombstone.FieldType.Image = "Image";
                    // Edition, Delete and InsertInDb each have a success and a failure message;
                    // none of these takes an argument.
                    Messages.PowerPoint.Tombstone.Edition.SuccessMessage = "Tombstone modifiée avec succès";
                    Messages.PowerPoint.Tombstone.Edition.FailMessage = "Échec de la modification de la Tombstone";
                    Messages.PowerPoint.Tombstone.Edition.EditWindowTitle = "Modifier une Tombstone";
                    Messages.PowerPoint.Tombstone.Delete.DeleteTombstone = "Supprimer une Tombstone";
                    Messages.PowerPoint.Tombstone.Delete.ConfirmTombstoneSuppression = "Êtes-vous sûr de vouloir supprimer cette Tombstone ?";
                    Messages.PowerPoint.Tombstone.Delete.SuccessMessage = "Tombstone supprimée avec succès";
                    Messages.PowerPoint.Tombstone.Delete.FailMessage = "Échec de la suppression de la Tombstone";
                    Messages.PowerPoint.Tombstone.InsertInDb.InsertWindowTitle = "Ajouter une Tombstone";
                    Messages.PowerPoint.Tombstone.InsertInDb.UseNewShape = "Remplacer la forme par la sélection active";
                    Messages.PowerPoint.Tombstone.InsertInDb.AddConstrainedTextInputTitle = "Ajouter un élément";
                    Messages.PowerPoint.Tombstone.InsertInDb.AddConstrainedTextInputDescription = "Nom du nouvel élément :";
                    // EmptyInput and InputAlreadyExists are the two validation messages for the
                    // new-element name entered under AddConstrainedTextInputTitle.
                    Messages.PowerPoint.Tombstone.InsertInDb.EmptyInput = "Le nom ne peut pas être vide.";
                    Messages.PowerPoint.Tombstone.InsertInDb.InputAlreadyExists = "Ce nom existe déjà.";
                    Messages.PowerPoint.Tombstone.InsertInDb.InsertTombstoneSuccessMessage = "Tombstone insérée avec succès";
                    Messages.PowerPoint.Tombstone.InsertInDb.InsertTombstoneFailMessage = "Échec de l'insertion de la Tombstone";
                    Messages.PowerPoint.Tombstone.InsertInDb.InsertTombstoneGroupFailedMessage = "Ces formes ne peuvent pas être groupées. Impossible de les ajouter à la base de données de Tombstones.";
                    // Starts lowercase and has no subject, so it reads as the end of a sentence
                    // after a field name, e.g. "Nom ne peut pas être vide".
                    Messages.PowerPoint.Tombstone.InsertInDb.ValidationMustNotBeEmptyError = "ne peut pas être vide";
                    Messages.PowerPoint.Tombstone.InsertInDb.DatePickerWatermark = "Sélectionner une date";
                    // Same sentence-ending shape as the empty-value message; it also states that
                    // only "." is accepted as the decimal separator.
                    Messages.PowerPoint.Tombstone.InsertInDb.NumberValidationError = "n'est pas un nombre valide (uniquement utiliser . comme séparateur)";
                    Messages.PowerPoint.Tombstone.InsertInDb.ConstrainedTextValidationError = "Veuillez ajouter un élément";
                    // The Settings group covers adding, renaming, deleting and reordering
                    // tombstone fields.
                    Messages.PowerPoint.Tombstone.Settings.SettingsWindowTitle = "Modifier les champs des Tombstones";
                    Messages.PowerPoint.Tombstone.Settings.AddField = "Ajouter un champ";
                    Messages.PowerPoint.Tombstone.Settings.IsRequired = "Champ requis";
                    Messages.PowerPoint.Tombstone.Settings.EditFieldNameMessage = "Veuillez entrer un nouveau nom :";
                    Messages.PowerPoint.Tombstone.Settings.FriendlyNameCannotBeEmpty = "Le nom ne peut pas être vide";
                    // The apostrophe in the rule is shown in parentheses so users see the exact
                    // character that is refused.
                    Messages.PowerPoint.Tombstone.Settings.FriendlyNameCannotStartWithSingleQuote = "Le nom ne peut pas commencer par une apostrophe (')";
                    Messages.PowerPoint.Tombstone.Settings.EditFieldNameTitle = "Modifier le nom du champ";
                    Messages.PowerPoint.Tombstone.Settings.DeleteFieldNameMessage = "Êtes-vous sûr de vouloir supprimer ce champ ?";
                    Messages.PowerPoint.Tombstone.Settings.DeleteFieldNameTitle = "Supprimer le champ";
                    Messages.PowerPoint.Tombstone.Settings.AddFailed = "Une erreur est survenue pendant la création du champ";
                    Messages.PowerPoint.Tombstone.Settings.DeleteFailed = "Une erreur est survenue pendant la suppression du champ";
                    Messages.PowerPoint.Tombstone.Settings.EditFailed = "Une erreur est survenue pendant l'édition du champ";
                    // Ends with ": " so the name of the database holding the duplicate can be
                    // appended directly.
                    Messages.PowerPoint.Tombstone.Settings.FriendlyNameAlreadyExists = "Un champ du même nom existe dans la base de données suivante : ";
                    Messages.PowerPoint.Tombstone.Settings.UpdatePositionFail = "Une erreur est survenue pendant la réorganisation des champs.";
                    Messages.PowerPoint.Tombstone.Settings.MoveUp = "Monter le champ";
                    Messages.PowerPoint.Tombstone.Settings.MoveDown = "Descendre le champ";
                    // Environment.NewLine separates the warning from a worked example of two
                    // databases whose users would have to filter on two field names.
                    Messages.PowerPoint.Tombstone.Settings.DatabaseEditionWarning = "ATTENTION : Éditer séparément une base de données va compliquer l'utilisation des filtres." +
                                                                                    System.Environment.NewLine + "Par exemple, si vous renommez le champ 'Secteur' en 'Industrie' pour la base de données 'France' en présence d'une seconde base 'UK', les utilisateurs devront à la fois filtrer sur 'Secteur' (pour la base 'UK') et sur 'Industrie' (pour la base 'France').";
                    // Environment.NewLine puts the note that fields are matched by name and type
                    // on a second line.
                    Messages.PowerPoint.Tombstone.Settings.AllDatabasesTooltip = "Vous pouvez éditer les champs communs à toutes les bases de données." +
                                                              System.Environment.NewLine + "LorviLin comparera le nom et le type pour décider si deux champs sont les mêmes.";
                    Messages.PowerPoint.Tombstone.Settings.AllDatabases = "Champs communs à toutes les bases de données";
                    // The ImportExport group mixes titles, tooltips and results; the members with
                    // placeholders are the all-databases failure, the export tooltip, the Excel
                    // import errors and the PowerPoint import errors.
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportTitle = "Partager tout avec l'équipe";
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportSucceeded = "Toutes les bases de données ont été exportées avec succès";
                    // {0} receives the names of the databases that failed, placed after " : ".
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportFailed = "Une erreur est survenue pendant l'export des bases de données suivantes : {0}";
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportTooltip = "Exporter l'ensemble des bases de données de tombstones et le partager avec votre équipe";
                    // Ends with a question, so the text reads as a confirmation prompt.
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportConfirmation = "Vous êtes sur le point de partager l'état actuel de toutes vos bases de données de Tombstones avec les autres utilisateurs d'Lorvilin. Souhaitez-vous continuer?";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportFailed = "Une erreur est survenue pendant l'export de la base de données";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportSucceeded = "La base de données a été exportée avec succès";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportExportTooltip = "Importer/Exporter Tombstones";
                    // {0} is the database name, placed in the middle of the sentence.
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportTooltip = "Exporter la base de données de tombstones {0} et la partager avec votre équipe";
                    Messages.PowerPoint.Tombstone.ImportExport.ShareWithTeamTitle = "Partager une base de données avec l'équipe";
                    Messages.PowerPoint.Tombstone.ImportExport.ShareWithTeamTooltip = "Exporter une base de données de tombstones et la partager avec votre équipe";
                    // Two NewLines leave an empty line before the closing phrase, which ends with
                    // " : " so a destination can be appended after it.
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportConfirmation = "Souhaitez-vous partager l'état actuel de votre base de données de Tombstones avec les autres utilisateurs d'LorviLin ?" +
                                                                                            System.Environment.NewLine + System.Environment.NewLine +
                                                                                            "La base de donnée sera exportée vers : ";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportWaitFormTitle = "Export de votre base de données";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportWaitFormContent = "Veuillez patienter pendant l'export de vos Tombstones.";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportCanceled = "L'export de la base de données a été annulé";
                    // Points to a file of the same name being already open as the probable cause.
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelExportSaveFileError = "Le fichier Excel n'a pas pu être sauvegardé. Assurez-vous qu'un fichier portant le même nom n'est pas déjà ouvert.";
                    Messages.PowerPoint.Tombstone.ImportExport.ImportSucceeded = "La base de données a été importée avec succès";
                    Messages.PowerPoint.Tombstone.ImportExport.ImportOpenFileError = "Le fichier n'a pas pu être ouvert";
                    // The first line says the file cannot be imported; Environment.NewLine puts
                    // the expected layout, field names in the first row starting with ID, on the
                    // next line.
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidFileFields = "Le fichier ne peut pas être importé par le module Tombstone." +
                                                                                              System.Environment.NewLine + "La première ligne du premier onglet devrait contenir les noms des champs, en commençant par le champ ID.";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportFieldsAreIncompatible = "Import impossible. Les entêtes des colonnes du fichier ne correspondent pas aux champs de la base de données.";
                    Messages.PowerPoint.Tombstone.ImportExport.ImportFailed = "Une erreur est survenue pendant l'import du fichier.";
                    // Four placeholders in order: line {0}, column {1}, a value shown in
                    // parentheses {2}, and the message {3}. With 12, 3, "Date" and "format
                    // inconnu" the text reads "Une erreur est survenue ligne 12, colonne 3 (Date)
                    // avec le message : format inconnu".
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportGenericError = "Une erreur est survenue ligne {0}, colonne {1} ({2}) avec le message : {3}";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportUnknownFieldType = "Type de champ inconnu";
                    // ExcelImportInvalidNumber, InvalidPath and InvalidDate each show the rejected
                    // value after " : " in {0}.
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidNumber = "Nombre invalide : {0}";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidPath = "Chemin invalide : {0}";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidDate = "Date invalide : {0}";
                    // {0} is the rejected value and {1} the list of accepted values, e.g. "Valeur
                    // vrai/faux invalide : peut-être. Les valeurs autorisées sont : oui, non".
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidTrueFalse = "Valeur vrai/faux invalide : {0}. Les valeurs autorisées sont : {1}";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportFromExcelTitle = "Importer un fichier Excel";
                    // Both import tooltips state that entries without an ID are added, which
                    // implies entries with an ID are treated as existing ones.
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportFromExcelTooltip = "Importer les Tombstones depuis un fichier Excel (les Tombstones sans ID seront ajoutées)";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportFromPptTitle = "Importer un fichier PowerPoint";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportFromPptTooltip = "Importer les Tombstones depuis un fichier PowerPoint (les Tombstones sans ID seront ajoutées)";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportToExcelTitle = "Exporter vers un fichier Excel";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportToExcelTooltip = "Exporter toutes les Tombstones vers un fichier Excel";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportToPptTitle = "Exporter la sélection vers un fichier PowerPoint";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportToPptTooltip = "Exporter les Tombstones sélectionnées vers un fichier PowerPoint";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportChooseFileTitle = "Fichier à importer.";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportChooseFileTitle = "Enregistrer les données sous";
                    // {0} is the duplicated UID and {1} the list of slides carrying it, both
                    // placed inside one sentence.
                    Messages.PowerPoint.Tombstone.ImportExport.PptImportDuplicateID = "Le même UID ({0}) est utilisé sur les diapositives suivantes : {1}.";
                    // {0} is the slide number; the rest spells out the expected notes layout: UID
                    // on the first line, database name on the second, JSON metadata on the third.
                    Messages.PowerPoint.Tombstone.ImportExport.PptImportCouldNotInterpretNotes = "Impossible d'extraire des données depuis les notes de la diapositive {0}. La première ligne devrait contenir l'UID (peut être vide ou manquante en cas d'ajout d'une nouvelle tombstone), la seconde le nom de la base de donnée, et la troisième l'intégralité des meta données (format JSON).";
                    // {0} is the slide number; the message asks for one grouped shape per slide.
                    Messages.PowerPoint.Tombstone.ImportExport.PptImportTooManyShapes = "La diapositive {0} ne semble pas contenir de tombstone. Veuillez insérer un unique tombstone par diapositive sous la forme d'une forme groupée.";
                    Messages.PowerPoint.Tombstone.ImportExport.PptExportSelectTombstones = "Veuillez sélectionner les tombstones à exporter depuis l'onglet de recherche.";
                    // The CountAndSort members are fragments whose leading and trailing spaces let
                    // them be joined into one line. In French, joining "12 Tombstones trouvées, ",
                    // "triées par ", a field, " par ordre ", "croissant", ", ", a count and "
                    // sélectionnées. " gives "12 Tombstones trouvées, triées par Nom par ordre
                    // croissant, 3 sélectionnées. ".
                    Messages.PowerPoint.Tombstone.CountAndSort.TombstonesFound = "{0} Tombstones trouvées, ";
                    // The count is written into the text, so this member takes no argument and
                    // stands in for the {0} form when exactly one result is found.
                    Messages.PowerPoint.Tombstone.CountAndSort.OneTombstoneFound = "1 Tombstone trouvée, ";
                    Messages.PowerPoint.Tombstone.CountAndSort.ResultsSortLabelFirstPart = "triées par ";
                    Messages.PowerPoint.Tombstone.CountAndSort.ResultsSortLabelSecondPart = " par ordre ";
                    Messages.PowerPoint.Tombstone.CountAndSort.ResultsSortLabelThirdPart = ", ";
                    // French needs separate singular and plural forms because the past participle
                    // agrees in number: " sélectionnée. " for one, " sélectionnées. " for several.
                    Messages.PowerPoint.Tombstone.CountAndSort.SelectedCountLabelSingular = " sélectionnée. ";
                    Messages.PowerPoint.Tombstone.CountAndSort.SelectedCountLabelPlural = " sélectionnées. ";
                    Messages.PowerPoint.Tombstone.CountAndSort.AscendingSortLabel = "croissant";
                    Messages.PowerPoint.Tombstone.CountAndSort.DescendingSortLabel = "décroissant";
                    // {0} is the display limit: with 200 it reads "Seuls les 200 premiers
                    // résultats ont été affichés."
                    Messages.PowerPoint.Tombstone.CountAndSort.Limit = "Seuls les {0} premiers résultats ont été affichés.";
                    Messages.PowerPoint.Tombstone.InsertInPres.InsertInPresButtonTooltip = "Insérer les Tombstones sélectionnées dans la diapositive active";
                    Messages.PowerPoint.Tombstone.InsertInPres.SelectionTooltip = "Ajouter la Tombstone à la sélection";
                    // "\r\n" separates the generic error line from the likely cause in both
                    // exception texts.
                    Messages.PowerPoint.Tombstone.UserFriendlyExceptions.DatabaseLoadFailed = "Une erreur est survenue.\r\nBase de données introuvable ou corrompue.";
                    Messages.PowerPoint.Tombstone.UserFriendlyExceptions.ImpossibleToRetrieveTombstone = "Une erreur est survenue pendant le chargement d'une Tombstone.\r\nLa base de données est peut-être corrompue.";
                    // {0} is the upper bound on the selection, e.g. "Veuillez sélectionner moins
                    // de 50 éléments."
                    Messages.PowerPoint.Tombstone.UserFriendlyExceptions.PleaseSelectLessThanXElements = "Veuillez sélectionner moins de {0} éléments.";
                    Messages.PowerPoint.Tombstone.UserFriendlyExceptions.AuthenticationFailed = "Impossible de contacter le fournisseur, l'authentification a échoué.";
                    // Start of the Toc group, which covers the table of contents, section dividers
                    // and reminders; its nested EditAgenda members form the options panes.
                    Messages.PowerPoint.Toc.TocSeveralTocSlidesFound = "Attention, plusieurs diapositives de table des matières ont été détectées. Seule la première a été conservée.";
                    // {0} is the slide number whose title could not fit.
                    Messages.PowerPoint.Toc.NotEnoughSpaceToDisplayItemOnToc = "Par manque de place, le titre de la diapositive {0} ne peut pas être présenté dans la table des matières.";
                    Messages.PowerPoint.Toc.TocTooManyItemsInSection = "Par manque de place, les derniers éléments de cette section n'apparaissent pas dans la table des matières.";
                    Messages.PowerPoint.Toc.SectionSlideStyleChange = "Pour améliorer la lisibilité, seul le titre de la section courante sera affiché sur les intercalaires.";
                    Messages.PowerPoint.Toc.SubSectionSlideStyleChange = "Pour améliorer la lisibilité, seul le titre de la sous-section sera affiché sur les intercalaires.";
                    Messages.PowerPoint.Toc.DefautSlideName = "Diapositive sans titre";
                    Messages.PowerPoint.Toc.TitleSlideUIName = "Diapositive de titre";
                    Messages.PowerPoint.Toc.TocName = "Table des matières";
                    Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior = "Le programme a rencontré un problème. Veuillez contacter le support LorviLin.";
                    Messages.PowerPoint.Toc.WrongItemSelectionForSubsection = "Veuillez sélectionner la première diapositive de la sous-section.";
                    Messages.PowerPoint.Toc.SubSectionCannotStartOnDevider = "Impossible de débuter la sous-section par une diapositive de titre, de table des matières, ou par un séparateur de section.";
                    Messages.PowerPoint.Toc.ConfirmDeletion = "Cette opération est irréversible, souhaitez-vous supprimer l'élément sélectionné?";
                    Messages.PowerPoint.Toc.TitleConfirmDeletion = "Confirmation de la suppression";
                    Messages.PowerPoint.Toc.TaskPaneTitle = "Plan de la présentation";
                    Messages.PowerPoint.Toc.OpenOutlineToInsertSubSec = "Pour insérer une sous-section, veuillez afficher le plan et effectuer un clic droit à l'emplacement souhaité.";
                    Messages.PowerPoint.Toc.AddASection = "Ajouter une section";
                    Messages.PowerPoint.Toc.NumberedSection = "Section numérotée";
                    Messages.PowerPoint.Toc.NumberedSections = "Section(s) numérotée(s)";
                    // "\r\n" puts the note that later sections are renumbered on its own line.
                    Messages.PowerPoint.Toc.NumberedSectionTooltip = "Si vous choisissez de ne pas numéroter une section, son numéro sera retiré des intercalaires de section et des rappels.\r\nNaturellement, les sections suivantes verront leur numéro modifié.";
                    Messages.PowerPoint.Toc.AppendixSection = "Section d'annexes";
                    Messages.PowerPoint.Toc.AppendixSections = "Section(s) d'annexes";
                    Messages.PowerPoint.Toc.AppendixSectionTooltip = "Si vous choisissez une section pour marquer le début des annexes, ses sous-sections seront considérées comme telles, et auront une numérotation différente.";
                    Messages.PowerPoint.Toc.TableOfContentsSlide = "Diapositive de table des matières";
                    Messages.PowerPoint.Toc.Section = "Section";
                    Messages.PowerPoint.Toc.Subsection = "Sous-section";
                    Messages.PowerPoint.Toc.TitleNewSection = "Nouvelle section";
                    Messages.PowerPoint.Toc.TitleNewSubsection = "Nouvelle sous-section";
                    Messages.PowerPoint.Toc.PleaseEnterTheName = "Veuillez renseigner le nom";
                    Messages.PowerPoint.Toc.DefaultNewSectionName = "Nouvelle section";
                    Messages.PowerPoint.Toc.DefaultNewSubsectionName = "Nouvelle sous-section";
                    Messages.PowerPoint.Toc.ThreeLevelSection = "Section de niveau 3";
                    // {0} is placed between escaped quotes, e.g. Options de "Rapport".
                    Messages.PowerPoint.Toc.EditAgenda.PresentationOptionsPaneTitle = "Options de \"{0}\"";
                    Messages.PowerPoint.Toc.EditAgenda.RefreshPreview = "Mettre à jour l'aperçu";
                    // The 🛠 emoji is a literal character in the label. The same symbol appears in
                    // ContentSource.IntegratorInsertButton and TemplateManager.DynamicTemplate.
                    Messages.PowerPoint.Toc.EditAgenda.CopyDesign = "Copier le design des intercalaires (🛠)";
                    // Uses a bare "\n" line break, unlike the "\r\n" used elsewhere; how it
                    // renders depends on the control that shows it.
                    Messages.PowerPoint.Toc.EditAgenda.CopyDesignTooltip = "Copier les formes de la table des matières d'une disposition à une autre.\nÀ utiliser par exemple lorsque les intercalaires de section et de sous-section sont similaires.";
                    Messages.PowerPoint.Toc.EditAgenda.From = "De";
                    Messages.PowerPoint.Toc.EditAgenda.To = "Vers";
                    Messages.PowerPoint.Toc.EditAgenda.SelectOnlyOneShape = "Veuillez sélectionner une seule forme.";
                    Messages.PowerPoint.Toc.EditAgenda.SelectAShape = "Veuillez sélectionner une forme.";
                    Messages.PowerPoint.Toc.EditAgenda.InsertTextVariable = "Insérer une variable";
                    Messages.PowerPoint.Toc.EditAgenda.Layout = "Disposition";
                    Messages.PowerPoint.Toc.EditAgenda.Content = "Contenu";
                    Messages.PowerPoint.Toc.EditAgenda.Copy = "Copier";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayUnnumberedSections = "Afficher les sections non numérotées";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayUnnumberedSectionsToolTip = "Si cette option est activée, les titres des sections non numérotées seront affichés dans la table des matières.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOtherSections = "Afficher les autres sections";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayAppendixSections = "Afficher les sections d'annexes";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOtherSubsections = "Afficher les autres sous-sections";
                    // {0} is the layout name and {1} the master name, both in quotes; "\n\n"
                    // leaves an empty line before the request to pick another layout.
                    Messages.PowerPoint.Toc.EditAgenda.LayoutDoesNotExistAnymore = "La disposition \"{0}\" du masque \"{1}\" n'existe plus.\n\nVeuillez en sélectionner une autre.";
                    Messages.PowerPoint.Toc.EditAgenda.Agenda = "Table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.CustomizeAgendaAssistantWindow.Title = "Personnalisez votre nouvelle table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.CustomizeAgendaAssistantWindow.Text = "Vous venez d'appliquer un modèle de table des matières. Vous pouvez désormais paramétrer la diapositive de table des matières, les intercalaires, le fil d'Ariane et plus encore.";
                    Messages.PowerPoint.Toc.EditAgenda.CustomizeAgendaAssistantWindow.GoToOptions = "Voir les options disponibles";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.Title = "Affichage";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SectionDividersContainOwnSlideTitles = "Afficher les titres de diapositives dans les intercalaires de section.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubSectionDividersContainOwnSlideTitles = "Afficher les titres de diapositives dans les intercalaires de sous-section.";
                    // {0} names the tab where the option can be turned back on, shown between
                    // quotes.
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledGoToTab = "Cette option a été désactivée. Pour l'activer, aller sur l'onglet \"{0}\".";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SectionDividers = "Intercalaires de section";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubsectionDividers = "Intercalaires de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SkipSlideNumbersOnHiddenSlides = "Ne pas numéroter les diapositives cachées";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.General = "Général";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.AgendaSlide = "Diapositive de table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayReminders = "Rappels";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayRemindersInSlides = "Afficher les rappels sur les diapositives.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayBreadcrumbs = "Fil d'Ariane";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayBreadcrumbsInSlides = "Afficher le fil d'Ariane sur les diapositives.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySlideTitles = "Titre des diapositives";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubsectionTitles = "Titre des sous-sections";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayDividers = "Intercalaires";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySectionDividers = "Afficher les intercalaires de section.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySubsectionDividers = "Afficher les intercalaires de sous-section.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySubsectionTitlesInAgendaSlide = "Afficher le titre des sous-sections dans la table des matières.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySlideTitlesInAgendaSlide = "Afficher le titre des diapositives dans la table des matières.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySubsectionTitlesInSectionDivider = "Afficher le titre des sous-sections dans les intercalaires de section.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledForThisTemplate = "Cette option a été désactivée pour ce modèle de présentation.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.AgendaDisplayOptionsDescription = "Ajuster le niveau de détail de la table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.Pagination = "Pagination";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SectionDividersAreDisabled = "Activer les intercalaires de section pour accéder à cette fonctionnalité.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubsectionDividersAreDisabled = "Activer les intercalaires de sous-section pour accéder à cette fonctionnalité.";
                    // The AgendaSlideOptions group holds labels for the table-of-contents slide;
                    // the two title-visibility tooltips are the only members that take an
                    // argument.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Title = "Table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Description = "Pour personnaliser les diapositives de table des matières, veuillez formater/redimensionner/déplacer les formes dans la disposition de table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ChooseLayout = "Disposition de la table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ChooseLayoutToolTip = "Cette disposition contient l'arrière-plan et les espaces réservés de titre/pieds de page pour la table des matières.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSectionNumber = "Afficher les numéros de section / sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSectionNumberToolTip = "Désactiver cette option pour cacher les numéros de section / sous-section.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideIndex = "Afficher les numéros de diapositive";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideIndexToolTip = "Désactiver cette option pour cacher les numéros de diapositive.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Numbering = "Numérotation";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.DisplayAgendaOnTwoColumnns = "Afficher la table des matières sur deux colonnes";
                    // The tooltip describes the three choices offered by Always, OnlyIfNeeded and
                    // Never below.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.DisplayAgendaOnTwoColumnnsToolTip = "Si cette option est activée, la table des matières sera toujours présentée sur deux colonnes. Vous pouvez également choisir d'appliquer ce format uniquement si la table des matières est trop longue pour être affichée sur une seule colonne.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.SectionNumbering = "Numérotation des sections / sous-sections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.AppendixSubsectionNumbering = "Numérotation des sous-sections d'annexes";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Always = "Toujours";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.OnlyIfNeeded = "Si la table des matières est trop longue";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Never = "Jamais";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.YesButCanBeDeactivatedByUser = "Oui, mais désactivable";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.No = "Non";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSubSectionTitles = "Afficher les titres de sous-section";
                    // {0} names the tab where the user can hide the titles; ShowSlideTitlesToolTip
                    // below uses the same placeholder.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSubSectionTitlesToolTip = "Si cette option est activée, les titres de sous-section apparaîtront dans la table des matières (à moins que l'utilisateur choisisse de ne pas les afficher via l'onglet \"{0}\").";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideTitles = "Afficher les titres des diapositives";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideTitlesToolTip = "Si cette option est activée, les titres de diapositives apparaîtront dans la table des matières (à moins que l'utilisateur choisisse de ne pas les afficher via l'onglet \"{0}\").";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.SetAgendaSlideTitle = "Titre de la table des matières";
                    // States the rule that an empty title field leaves the existing slide title
                    // untouched.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.SetAgendaSlideTitleToolTip = "Texte à insérer dans le titre de la diapositive de table des matières. Si ce champ est vide, LorviLin laisse ce titre intact.";
                    // Numbering tooltips: each names the style for sections then subsections, and
                    // the "Light" variants add that the section number is not repeated in front of
                    // subsection numbers.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.FullArabic = "Chiffres arabes";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.ArabicAndLetters = "Chiffres arabes pour les sections, lettres minuscules pour les sous-sections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.ArabicAndCapitalLetters = "Chiffres arabes pour les sections, lettres majuscules pour les sous-sections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndArabic = "Chiffres romains pour les sections seules, chiffres arabes pour les sections et sous-sections ensemble";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndArabic2 = "Chiffres romains pour les sections, chiffres arabes pour les sous-sections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndSmallLetters = "Chiffres romains pour les sections, lettres minuscules pour les sous-sections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndSmallLettersLight = "Chiffres romains pour les sections, lettres minuscules pour les sous-sections (sans répéter le numéro de section)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndCapitalLettersLight = "Chiffres romaines pour les sections, lettres majuscules pour les sous-sections (sans répéter le numéro de section)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.LettersAndArabic = "Lettres majuscules pour les sections, chiffres arabes pour les sous-sections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.FullChineseLight = "Chinois simplifié (sans répéter le numéro de section dans les sous-sections)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.ArabicAndSmallRomanLight = "Chiffres arabe pour les sections, chiffres romains en minuscule pour les sous-sections (sans répéter le numéro de section dans les sous-sections)";
                    // The AppendixSubsections tooltips mirror the main list but describe only the
                    // subsection part, since appendix sections are numbered separately.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.Arabic = "Chiffres arabes";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.SmallLetters = "Lettres minuscules";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.CapitalLetters = "Lettres majuscules";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.SmallLettersLight = "Lettres minuscules pour les sous-sections (sans répéter le numéro de section)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.CapitalLettersLight = "Lettres majuscules pour les sous-sections (sans répéter le numéro de section)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.AppendixChineseLight = "Chinois simplifié pour les sous-sections (sans répéter le numéro de section)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.SmallRomanLight = "Chiffres romains en minuscule pour les sous-sections (sans répéter le numéro de section)";
                    // UseSectionDividerLayout and UseSpecificLayout are the two choices for
                    // appendix dividers; ChooseAppendixLayout labels the layout picker used with
                    // the second one.
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.UseSectionDividerLayout = "Utiliser la disposition de l'intercalaire de section";
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.UseSpecificLayout = "Utiliser une disposition spécifique";
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.ChooseAppendixLayout = "Disposition de l'intercalaire d'annexes :";
                    // The Description below uses "\n" to place an uppercase instruction not to
                    // delete the layout's shapes on a separate line.
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.Title = "Intercalaire de section";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.Description = "Configurer et mettre en forme l'intercalaire de section.\nNE PAS SUPPRIMER LES FORMES DE CETTE DISPOSITION !";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.DisplayOwnSlideTitles = "Afficher les titres des diapositives de la section courante";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.ChooseSectionLayout = "Disposition de l'intercalaire de section";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.SectionDividerTitle = "Titre de l'intercalaire de section";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.DisplayOwnSubsectionTitles = "Afficher les titres des sous-sections de la section courante";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.Title = "Intercalaire de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.Description = "Configurer et mettre en forme l'intercalaire de sous-section.\nNE PAS SUPPRIMER LES FORMES DE CETTE DISPOSITION !";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.ChooseSubsectionLayout = "Disposition de l'intercalaire de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.StartSubsectionsWithDivider = "Afficher les intercalaires de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.SubsectionSlideTitle = "Titre des intercalaires de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.DisplaySlideTitlesInSubsectionDividers = "Afficher les titres des diapositives dans l'intercalaire de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.DisplayParentSection = "Afficher la section parente";
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.Title = "Intercalaire d'annexes";
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.Description = "L'intercalaire d'annexes est identique à l'intercalaire de section, mais elles peuvent bénéficier d'une disposition spécifique.";
                    Messages.PowerPoint.Toc.EditAgenda.BreadcrumbOptions.Title = "Fil d'Ariane";
                    // The layout name is written between escaped quotes with a space inside each
                    // quote, so it reads as " <name> " in the displayed text.
                    Messages.PowerPoint.Toc.EditAgenda.BreadcrumbOptions.Description = "Le fil d'Ariane illustre la progression dans la présentation. Pour le configurer, vous devez créer des formes dans la disposition \" LorviLin Breadcrumb \" et les renommer pour qu'elles soient reconnues par LorviLin.";
                    Messages.PowerPoint.Toc.EditAgenda.ReminderOptions.Title = "Rappels";
                    // The "<%SectionNum%>" and "<%SectionName%>" tokens are plain text in this
                    // message, shown to the user as examples of the reminder syntax. The string
                    // contains no braces, so composite formatting would leave it unchanged; "\n"
                    // starts the second paragraph.
                    Messages.PowerPoint.Toc.EditAgenda.ReminderOptions.Description = "Créer des rappels en insérant des formes directement dans la disposition \" Reminder shapes Storage Layout \". Au rafraîchissement de la table des matières, LorviLin insèrera les rappels dans chaque diapositive.\nLe texte des rappels s'adapte à la section / sous-section courante. Par exemple, \"<%SectionNum%> <%SectionName%>\" affichera le numéro et le titre de la section courante sur chaque diapositive.";
                    Messages.PowerPoint.Toc.EditAgenda.ReminderOptions.LayoutsWithNoBreadcrumbNorReminder = "Dispositions sans rappel ni fil d'Ariane";
                    // The FooterOptions group and its SelectFooterComponentWindow messages concern
                    // linking footer placeholders to shapes on the title slide.
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Title = "Pieds de page";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Description = "Configurer les espaces réservés de date et de pied de page. Pour une automatisation complète, veuillez les lier à des formes de la diapositive de titre.";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Footer = "Pied de page";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Date = "Date";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.LinkToShape = "Lier à une forme";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersWindowTitle = "Utiliser le texte dans la forme pour les pieds de page";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.DateWindowTitle = "Utiliser le texte dans la forme pour les rappels de date";
                    // The examples in parentheses show the kind of name a linked shape is expected
                    // to carry.
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FooterShapeNameLabel = "Renommer la forme selon ce qu'elle désigne (ex. Titre, Date, Confidentiel...)";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.Link = "Lier";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.SelectShapeOnTitleSlide = "Veuillez sélectionner une forme sur la diapositive de titre.";
                    // The four validation messages starting here list the conditions for a footer
                    // shape: on the title slide, able to hold text, not a table and not a group.
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersMustBeOnTitleSlide = "Les formes de pieds de page doivent être sur la diapositive de titre.";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersMustBeTextShapes = "Les formes de pieds de page doivent pouvoir contenir du texte.";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersCannotBeTables = "Les formes de pieds de page ne peuvent pas être des tableaux.";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersCannotBeGroupedShapes = "Les formes de pieds de page ne peuvent pas être des formes groupées.";
                    Messages.PowerPoint.Toc.EditAgenda.TemplateOptions.Title = "Templates";
                    Messages.PowerPoint.Toc.EditAgenda.TemplateOptions.Description = "Appliquer un modèle de table des matières prédéfini.";
                    // The leading space and parentheses let this be appended after a preset name.
                    Messages.PowerPoint.Toc.EditAgenda.TemplateOptions.PresetUsedForThisTemplate = " (Modèle utilisé pour ce template)";
                    // The TocLayoutShapes texts end with an uppercase instruction not to delete,
                    // so they read as warnings wherever the text is placed.
                    Messages.PowerPoint.Toc.EditAgenda.TocLayoutShapes.SectionTitleDoNotDelete = "Titre de section (NE PAS SUPPRIMER)";
                    Messages.PowerPoint.Toc.EditAgenda.TocLayoutShapes.SubsectionTitleDoNotDelete = "Titre de sous-section (NE PAS SUPPRIMER)";
                    Messages.PowerPoint.Toc.EditAgenda.TocLayoutShapes.SlideTitleDoNotDelete = "Titre de diapositive (NE PAS SUPPRIMER)";
                    Messages.PowerPoint.Toc.EditAgenda.TocLayoutShapes.WorkspaceDoNotDelete = "Zone de tracé (NE PAS SUPPRIMER): cette forme délimite le haut et le bas de la zone dédiée à la table des matières.";
                    // The AgendaWizard group covers choosing a preset or copying from an open
                    // presentation; its confirmation text states that all agenda options are
                    // overwritten.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.Title = "Créer la table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ChoosePresetAgendaDesign = "Choisir une table des matières prédéfinie";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.SetUpAgendaDescription = "Vous pourrez ensuite modifier son style en cliquant sur le bouton \"Options\".";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.SetUp = "Créer";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.PresetDesigns = "Modèles prédéfinis";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.FromOpenPresentation = "Depuis une présentation ouverte";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ChangeAgenda = "Changer de table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.CouldNotSetUpAgenda = "Impossible de créer la table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.SourcePresentationIsUnreachable = "La présentation source est inaccessible.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ConfirmationWindow.Title = "Appliquer le modèle de table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ConfirmationWindow.Description = "Ceci écrasera toutes les options de table des matières.";
                    // DisplayShape takes one of Shape1, Shape2 or Shape3 in {0}: in French
                    // "Afficher {0}" with "la forme 2" gives "Afficher la forme 2", which is why
                    // the French shape names carry the article.
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Script = "Script";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.DisplayShape = "Afficher {0}";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape1 = "la forme 1";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape2 = "la forme 2";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape3 = "la forme 3";
                    // "\n" separates the layout advice from the note on automatic filling; the
                    // <%SectionName%> token inside is an example of the syntax, not a placeholder.
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.SectionContentOptionsDescription = "Les intercalaires de section contiennent 3 formes. Ajustez leur mise en forme, leur taille et leur position selon vos besoins.\nLorviLin remplira automatiquement ces formes en utilisant la syntaxe des rappels (ex: <%SectionName%> sera remplacé par le nom de la section courante)";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.SubSectionContentOptionsDescription = "Les intercalaires de sous-section contiennent 3 formes. Ajustez leur mise en forme, leur taille et leur position selon vos besoins.\nLorviLin remplira automatiquement ces formes en utilisant la syntaxe des rappels (ex: <%SubSectionName%> sera remplacé par le nom de la sous-section courante)";
                    // The AdvancedOptions group mixes labels with input hints; the hints that take
                    // {0} show an example value in the expected unit.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Title = "Options avancées";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Description = "Toutes les options avancées pour personnaliser la table des matières et les intercalaires.";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.CurrentSectionFormat = "Section / sous-section courante";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.General = "Général";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.NonCurrentSectionFormat = "Autres sections / sous-sections";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.DecorateAgendaSlidesAndDividers = "Décorer les diapositives de table des matières et les intercalaires";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.VerticalSpacing = "Espacement vertical";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.ApplyBannerOnSubsections = "Utiliser la bannière pour les sous-sections";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.ApplyBannerToSectionsOnSubsectionDividers = "Utiliser la bannière pour les sections dans les intercalaires de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.ApplyBoldFontForCurrentSection = "Afficher la section / sous-section courante en gras";
                    // R, G and B label the three color inputs; in French G is shown as "V" for the
                    // green component.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.R = "R";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.G = "V";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.B = "B";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.InsertBanner = "Insérer une bannière";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.InsertLine = "Insérer une ligne sous les titres de section";
                    // {0} receives a sample value; each hint states the unit, pt, and LineWeight
                    // adds that the value must be positive.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.LineHorizontalOffset = "Décalage horizontal (nombre décimal en pt, par ex. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.LineVerticalOffset = "Décalage vertical (nombre décimal en pt, par ex. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.LineWeight = "Épaisseur de ligne (nombre décimal positif en pt, par ex. {0})";
                    // States the accepted range for each color component, whole numbers from 0 to
                    // 255.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Color = "Couleur (nombres entiers entre 0 et 255)";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SubsectionFormatTooltip = "Par défaut, dans les intercalaires, toutes les sections / sous-sections à l'exception de la section / sous-section en cours sont grisées pour clarifier la position dans le document. Paramétrez ce comportement à l'aide des options ci-dessous.";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.FormatAdjustmentsForNonCurrentItems = "Mise en forme des éléments différents de la section / sous-section courante";
                    // {0} receives a sample attenuation; the stated range is a decimal from 0 to
                    // 1, e.g. 0.5.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Attenuation = "Atténuation (nombre décimal entre 0 et 1, par ex. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.UseSpecificFontColor = "Utiliser une couleur de police particulière";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.GrayThemOut = "Les griser";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.VerticalSpacingDescription = "Modifier l'espacement vertical appliqué entre les sections/sous-sections/diapositives (dans les diapositives d'intercalaire et de table des matières).";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AgendaSlide = "Table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SectionDivider = "Intercalaire de section";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SubsectionDivider = "Intercalaire de sous-section";
                    // The three spacing hints share one shape, with a sample point value in {0}.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSections = "Avant les sections (nombre décimal en pt, par ex. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSubsections = "Avant les sous-sections (nombre décimal en pt, par ex. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSlides = "Avant les slides (nombre décimal en pt, par ex. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SetSpecificSpacing = "Appliquer un espacement spécifique";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.DecorateAgendaSlidesAndDividersDescription = "Options communes aux diapositives de table des matières et intercalaires";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SectionNumbering = "Format des numéros de section";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SubsectionNumbering = "Format des numéros de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.PageNumbering = "Format des numéros de page";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforeSectionNumber = "Texte avant le numéro de section";
                    // States the range the option covers: only section numbers 1 to 9 get a
                    // leading zero, e.g. 3 becomes 03 while 12 stays 12.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AddZeroBeforeSecNum = "Ajouter un 0 avant le numéro de section (seulement pour les sections allant de 1 à 9)";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AfterSectionNumber = "Texte après le numéro de section";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforeSubsectionTitle = "Texte avant le titre de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforeSubsectionNumber = "Texte avant le numéro de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AfterSubsectionNumber = "Texte après le numéro de sous-section";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforePageNumber = "Texte avant le numéro de page";
                    // The AgendaPreview and Refresh messages are progress texts.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.GeneratingPreview = "Génération de l'aperçu";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.PreparingPreview = "Préparation de l'aperçu";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.RefreshingAgenda = "Mise à jour de la table des matières";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.PreviewMyChanges = "Prévisualiser mes changements";
                    Messages.PowerPoint.Toc.Algorithm.TocAlgorithmNotFound = "L'algorithme de création de la table des matières utilisée sur cette présentation est introuvable.";
                    Messages.PowerPoint.Toc.Actions.Delete = "Retirer";
                    Messages.PowerPoint.Toc.Actions.Rename = "Renommer";
                    Messages.PowerPoint.Toc.Actions.InsertSubsectionBefore = "Sous-section (avant)";
                    Messages.PowerPoint.Toc.Actions.InsertSubsectionAfter = "Sous-section";
                    // Refresh progress steps; SlideIndexOverTotal and SlideIndex are the only
                    // members here with placeholders.
                    Messages.PowerPoint.Toc.Refresh.GatherTableOfContentsInformation = "Récupération de la liste des sections";
                    Messages.PowerPoint.Toc.Refresh.UpdatingSectionSlides = "Mise à jour des rappels de section";
                    Messages.PowerPoint.Toc.Refresh.UpdateSubsectionSlides = "Mise à jour des rappels de sous-section";
                    Messages.PowerPoint.Toc.Refresh.UpdatingAgendaSlides = "Mise à jour des diapositives de table des matières";
                    Messages.PowerPoint.Toc.Refresh.UpdatingBreadcrumbs = "Mise à jour du fil d'Ariane";
                    Messages.PowerPoint.Toc.Refresh.UpdatingFooters = "Mise à jour des pieds de page";
                    Messages.PowerPoint.Toc.Refresh.UpdatingFootnotes = "Mise à jour des notes de bas de page";
                    Messages.PowerPoint.Toc.Refresh.UpdatingReminders = "Mise à jour des rappels";
                    Messages.PowerPoint.Toc.Refresh.UpdatingPageNumbers = "Mise à jour des numéros de page";
                    // {0} is the current slide and {1} the total, e.g. "Diapositive 3/12".
                    Messages.PowerPoint.Toc.Refresh.SlideIndexOverTotal = "Diapositive {0}/{1}";
                    Messages.PowerPoint.Toc.Refresh.SlideIndex = "Diapositive {0}";
                    Messages.PowerPoint.Toc.Refresh.RefreshError = "Erreur lors de la mise à jour";
                    // Names the clipboard being unavailable as the cause and asks the user to
                    // close the Office programs before retrying.
                    Messages.PowerPoint.Toc.Refresh.ClipboardUnavailable = "Le presse-papier étant temporairement indisponible, la mise à jour de votre table des matières n'a pas pu être effectuée. Veuillez fermer Excel, Word et PowerPoint et réessayer.";
                    // The Footers group holds footer errors; ShapeNameNotInTitleSlide and
                    // ShapeNamesNotInTitleSlide take one or more shape names in {0}.
                    Messages.PowerPoint.Toc.Footers.NoTitleSlideFound = "La diapositive de titre est introuvable.";
                    Messages.PowerPoint.Toc.Footers.ShapesNotFoundOnTitleSlide = "Il manque une forme sur la diapositive de titre.";
                    Messages.PowerPoint.Toc.Footers.ShapeNotInTitleSlide = "La forme sélectionnée doit appartenir à la diapositive de titre de la présentation en cours.";
                    Messages.PowerPoint.Toc.Footers.ShapeNameNotInTitleSlide = "Aucune forme portant le nom {0} n'a été trouvée dans la diapositive de titre. Veuillez utiliser le bouton de lien ci-dessous.";
                    Messages.PowerPoint.Toc.Footers.ShapeNamesNotInTitleSlide = "Aucune forme portant les noms {0} n'a été trouvée dans la diapositive de titre. Veuillez utiliser le bouton de lien ci-dessous.";
                    Messages.PowerPoint.Toc.Footers.LorviLinCouldNotRefreshFooters = "LorviLin n'a pas pu mettre à jour les pieds de page.";
                    Messages.PowerPoint.Toc.Footers.Repair = "Réparer";
                    Messages.PowerPoint.Toc.Footers.FooterError = "Erreur dans les pieds de page";
                    Messages.PowerPoint.Toc.Footers.PleaseRepairFooters = "Le modèle n'a pas pu être enregistré. Veuillez réparer l'erreur dans vos pieds de page.";
                    // The closing tag is shown between escaped quotes so the user sees exactly %>
                    // in the message.
                    Messages.PowerPoint.Toc.Footers.MissingClosingTag = "Il manque une balise \"%>\" de fermeture.";
                    Messages.PowerPoint.Toc.Footers.FooterContainsAnError = "Le pied de page contient une erreur. Veuillez lier à nouveau la forme.";
                    // The TemplateShapes messages share the opening "La forme sélectionnée ne peut
                    // pas être utilisée dans ce contexte."; the first three add the kind of shape
                    // expected.
                    Messages.PowerPoint.Toc.TemplateShapes.ShapeMustBePicture = "La forme sélectionnée ne peut pas être utilisée dans ce contexte. Veuillez sélectionner une image.";
                    Messages.PowerPoint.Toc.TemplateShapes.ShapeMustBeTable = "La forme sélectionnée ne peut pas être utilisée dans ce contexte. Veuillez sélectionner un tableau.";
                    Messages.PowerPoint.Toc.TemplateShapes.ShapeMustHaveTextRange = "La forme sélectionnée ne peut pas être utilisée dans ce contexte. Veuillez sélectionner une forme à même de contenir du texte.";
                    Messages.PowerPoint.Toc.TemplateShapes.ShapeIsOfWrongType = "La forme sélectionnée ne peut pas être utilisée dans ce contexte.";
                    Messages.PowerPoint.Toc.TemplateShapes.CannotUsePlaceholders = "Impossible d'utiliser un espace réservé (placeholder) pour la construction de la table des matières ou des reminders.";
                    // In the ContentSource group, {0} in InsertButton, IntegratorInsertButton,
                    // CreateSlides and SelectAll is a count shown in parentheses, e.g. "Insérer
                    // (3)".
                    Messages.PowerPoint.ContentSource.InsertButton = "Insérer ({0})";
                    Messages.PowerPoint.ContentSource.IntegratorInsertButton = "🛠 Insérer ({0})";
                    Messages.PowerPoint.ContentSource.InsertInPresButtonTooltip = "Insérer les éléments sélectionnés dans la diapositive active";
                    Messages.PowerPoint.ContentSource.CreateSlides = "Générer les diapositives ({0})";
                    Messages.PowerPoint.ContentSource.CreateSlidesButtonTooltip = "Générer une diapositive pour chaque élément sélectionné";
                    Messages.PowerPoint.ContentSource.InsertFailed = "Une erreur est survenue lors de l'insertion d'un élément dans la diapositive active.";
                    Messages.PowerPoint.ContentSource.FormatButton = "Format";
                    Messages.PowerPoint.ContentSource.FormatButtonTooltip = "Choisir le format des éléments";
                    Messages.PowerPoint.ContentSource.OpenFolderButtonText = "Ouvrir le répertoire source";
                    Messages.PowerPoint.ContentSource.ManageFormatButtonText = "Gérer les Formats (intégrateurs seulement)";
                    Messages.PowerPoint.ContentSource.AddFormat = "Ajouter un format";
                    Messages.PowerPoint.ContentSource.IntegratorsOnly = "(intégrateurs seulement)";
                    Messages.PowerPoint.ContentSource.InsertFormat = "Insérer le format dans la diapositive courante";
                    Messages.PowerPoint.ContentSource.ReplaceFormat = "Remplacer le format par la forme sélectionnée";
                    Messages.PowerPoint.ContentSource.DeleteFormat = "Supprimer le format";
                    // {0} is the format name, placed before " ?".
                    Messages.PowerPoint.ContentSource.DeleteConfirmMessage = "Êtes-vous sûr de vouloir supprimer le format {0} ?";
                    Messages.PowerPoint.ContentSource.EnterFormatName = "Entrez le nom du nouveau format";
                    Messages.PowerPoint.ContentSource.ErrorDuplicateFormatName = "Un format ayant le même nom existe déjà.";
                    Messages.PowerPoint.ContentSource.FailedToSaveFormat = "Impossible de sauvegarder le format";
                    Messages.PowerPoint.ContentSource.FailedToDeleteFormat = "Impossible de supprimer le format";
                    Messages.PowerPoint.ContentSource.FailedToRenameFormat = "Impossible de renommer le format";
                    Messages.PowerPoint.ContentSource.SettingsButtonTooltip = "Réglages";
                    Messages.PowerPoint.ContentSource.FormatWindowTitle = "Formats disponibles";
                    Messages.PowerPoint.ContentSource.FailedToRetrieveFormats = "Une erreur est survenue lors de la récupération des formats.";
                    Messages.PowerPoint.ContentSource.NotSupportedFormatDetails = "Le format sélectionné n'est pas supporté par votre version d'LorviLin. Veuillez mettre à jour et réessayer.";
                    Messages.PowerPoint.ContentSource.NoSupportedFormatFound = "Veuillez mettre à jour pour utiliser cette fonctionnalité.";
                    Messages.PowerPoint.ContentSource.GoBackTo = "Retourner aux";
                    Messages.PowerPoint.ContentSource.SortedBy = "Triés par :";
                    Messages.PowerPoint.ContentSource.SortBy = "Trier par";
                    Messages.PowerPoint.ContentSource.SelectAll = "Tout sélectionner ({0})";
                    Messages.PowerPoint.ContentSource.NoFiltersApplied = "Aucun filtre actif";
                    // {0} is the source name; Environment.NewLine starts the request to contact IT
                    // on a second line.
                    Messages.PowerPoint.ContentSource.NoAccessToContentSource = "{0} n'est pas accessible," + System.Environment.NewLine + "veuillez contacter votre département IT.";
                    Messages.PowerPoint.ContentSource.NoContentFound = "Aucun résultat";
                    // {0} names the kind of item being fetched, so the sentence reads e.g.
                    // "...lors de la récupération des logos."
                    Messages.PowerPoint.ContentSource.FailedToRetrieveItems = "Une erreur est survenue lors de la récupération des {0}.";
                    Messages.PowerPoint.ContentSource.GeneratingPreviews = "Génération des aperçus";
                    // RibbonButtonScreenTip and RibbonButtonSuperTip take the same kind of value
                    // in {0}, a plural item name.
                    Messages.PowerPoint.ContentSource.RibbonButtonScreenTip = "Ouvrir le panneau des {0}";
                    Messages.PowerPoint.ContentSource.RibbonButtonSuperTip = "Ce panneau permet de générer des {0}.";
                    // The singular form uses plain {0}; the plural form uses {0:N0}, which adds
                    // the culture's group separator and no decimals.
                    Messages.PowerPoint.ContentSource.ResultsSingular = "{0} résultat";
                    // {0:N0} formats with thousands separators and zero decimals: 12345 gives "12
                    // 345 résultats" under a French culture, with a space-like separator, and
                    // "12,345" under an English one.
                    Messages.PowerPoint.ContentSource.ResultsPlural = "{0:N0} résultats";
                    // {0} is the count of invalid rows and {1} the total, e.g. "(3 parmi 250
                    // lignes)".
                    Messages.PowerPoint.ContentSource.InvalidRows = "Le fichier source contient des données invalides ({0} parmi {1} lignes), plus de détails sont disponibles dans les logs.";
                    Messages.PowerPoint.ContentSource.MoreFilters = "Plus de filtres";
                    Messages.PowerPoint.ContentSource.DynamicLibrarySettings = "Bibliothèques Dynamiques";
                    Messages.PowerPoint.ContentSource.PrepareImagesTitle = "LorviLin génère votre contenu";
                    // {0} is the image being downloaded and {1} the total, e.g. "Téléchargement de
                    // l'image 2/10".
                    Messages.PowerPoint.ContentSource.DownloadingImage = "Téléchargement de l'image {0}/{1}";
                    Messages.PowerPoint.ContentSource.EditConfigurationFile = "Éditer le fichier de configuration (.json ou .txt)";
                    Messages.PowerPoint.ContentSource.EditScriptFile = "Éditer le fichier de script (.js)";
                    Messages.PowerPoint.ContentSource.ReloadFormats = "Recharger les formats";
                    Messages.PowerPoint.ContentSource.ReloadFormatsTooltip = "À utiliser après avoir modifié les fichiers des formats manuellement (intégrateurs seulement)";
                    // The doubled backslashes are C# escapes, so the displayed path has single
                    // backslashes; the tooltip on the next line uses the same escaping.
                    Messages.PowerPoint.ContentSource.DisplayDynamicLibrariesFromCustomization = "Afficher les bibliothèques dynamiques trouvées dans C:\\Customization\\Dynamic Libraries";
                    Messages.PowerPoint.ContentSource.DisplayDynamicLibrariesFromCustomizationTooltip = "Un nouvel onglet sera automatiquement ajouté à la bibliothèque pour chaque sous-dossier contenu dans C:\\Customization\\Dynamic Libraries.";
                    Messages.PowerPoint.ContentSource.RenameFormatTitle = "Renommer le format";
                    Messages.PowerPoint.ContentSource.UseCtrlShift = "Utiliser Ctrl/Maj pour sélectionner plusieurs éléments";
                    // The logo members cover searching, requesting a missing logo and URL
                    // validation; SearchFor is the only one with a placeholder.
                    Messages.PowerPoint.ContentSource.LogoFinder = "Logo Finder";
                    Messages.PowerPoint.ContentSource.RequestLogo = "Demander un logo";
                    Messages.PowerPoint.ContentSource.RequestLogoTooltip = "Si vous ne trouvez pas le logo d'une entreprise, vous pouvez faire une demande en nous partageant le site de l'entreprise";
                    Messages.PowerPoint.ContentSource.RequestLogoDescription = "Veuillez entrer le site de l'entreprise";
                    Messages.PowerPoint.ContentSource.Request = "Envoyer";
                    Messages.PowerPoint.ContentSource.TooManyRequests = "Le nombre maximum de requêtes a été atteint. Veuillez contacter le support.";
                    Messages.PowerPoint.ContentSource.WebsiteNotFound = "Le site internet n'a pas été trouvé.";
                    Messages.PowerPoint.ContentSource.EmptyUrlValidation = "Le site de l'entreprise ne doit pas être vide";
                    Messages.PowerPoint.ContentSource.InvalidUrlValidation = "Le site de l'entreprise n'est pas valide. Veuillez revoir le site de l'entreprise.";
                    Messages.PowerPoint.ContentSource.FindLogoNewSearch = "Veuillez lancer une nouvelle recherche";
                    Messages.PowerPoint.ContentSource.NoSearchMatch = "Aucun logo ne correspond au terme de recherche spécifiée.";
                    Messages.PowerPoint.ContentSource.TryAnotherRequest = "Veuillez essayer un autre terme ou faire une demande.";
                    Messages.PowerPoint.ContentSource.SelectedLogos = "Logos sélectionnés";
                    // {0} is the search text between escaped quotes, e.g. Rechercher "acme".
                    Messages.PowerPoint.ContentSource.SearchFor = "Rechercher \"{0}\"";
                    Messages.PowerPoint.ContentSource.LogoNotFound = "Logo introuvable ?";
                    Messages.PowerPoint.ContentSource.PoweredBy = "Powered by";
                    // Built from PoweredBy, assigned on the line before, so it must stay after
                    // that assignment. If moved earlier it would pick up the other language's
                    // value from a previous call, or, on a first call with a null member, C#
                    // concatenation would treat null as empty and give only the provider name with
                    // a leading space.
                    Messages.PowerPoint.ContentSource.PoweredByBrandfetch = Messages.PowerPoint.ContentSource.PoweredBy + " Brandfetch";
                    Messages.PowerPoint.Translator.Translating = "Traduction en cours...";
                    // {0} is the target language name, e.g. "Votre sélection est en cours de
                    // traduction vers anglais".
                    Messages.PowerPoint.Translator.TranslationInfo = "Votre sélection est en cours de traduction vers {0}";
                    // The SlideConverter group holds errors, pane texts, option names with
                    // descriptions, progress steps and an introduction window.
                    Messages.PowerPoint.SlideConverter.Title = "Slide converter";
                    Messages.PowerPoint.SlideConverter.SaveCopyAsFailed = "LorviLin n'a pas réussi à sauvegarder une copie de la présentation.";
                    Messages.PowerPoint.SlideConverter.CouldNotOpenSourcePresentation = "LorviLin a rencontré une erreur pendant l'ouverture de la copie de la présentation source.";
                    Messages.PowerPoint.SlideConverter.OneSourceSlideWasDeleted = "Il semble que l'une des diapositives source a été supprimée. Veuillez relancer la conversion.";
                    Messages.PowerPoint.SlideConverter.NoPresentationFound = "LorviLin n'a pas pu trouver la présentation.";
                    Messages.PowerPoint.SlideConverter.MigrationFailed = "Échec de la migration.";
                    // {0} names the destination where the table of contents should be inserted
                    // instead.
                    Messages.PowerPoint.SlideConverter.OnlyTocSlidesFound = "La table des matières ne peut pas être convertie. Pour obtenir le même résultat, veuillez insérer une table des matières dans {0}.";
                    Messages.PowerPoint.SlideConverter.Source.NoOtherOpenPres = "Il n'y a pas d'autre présentation ouverte.";
                    Messages.PowerPoint.SlideConverter.Source.ConvertToAnotherPresentation = "Convertir vers une autre présentation";
                    Messages.PowerPoint.SlideConverter.Destination.PaneTitle = "Slide Converter";
                    Messages.PowerPoint.SlideConverter.Destination.Options = "Options";
                    Messages.PowerPoint.SlideConverter.Destination.LayoutAdjustments = "Modifier les dispositions";
                    // Two literals are joined; the second begins with "\n", so the note about
                    // saved choices starts on a new line.
                    Messages.PowerPoint.SlideConverter.Destination.LayoutConversionDescription = "LorviLin fait automatiquement correspondre toute diapositive du masque de la présentation source avec la diapositive la plus similaire parmi celles du masque de la presentation de destination." +
                                                                                                 "\nVous pouvez toujours choisir une autre diapositive à l'aide de ce volet. Vos choix seront enregistrés et utilisés par défaut la prochaine fois.";
                    Messages.PowerPoint.SlideConverter.Destination.LayoutsDescription = "Veuillez sélectionner dans le tableau ci-dessous la façon dont les dispositions vont être converties vers le nouveau masque. Sans intervention de votre part, LorviLin va choisir la dernière disposition utilisée ou, à défaut, celle dont le nom est le plus proche.";
                    // SuccessPaneSingular and SuccessPaneTitlePlural both take the count in {0};
                    // keeping two members lets French write "convertie" and "converties" for one
                    // and for several slides.
                    Messages.PowerPoint.SlideConverter.Destination.SuccessPaneSingular = "{0} diapositive convertie avec succès";
                    Messages.PowerPoint.SlideConverter.Destination.SuccessPaneTitlePlural = "{0} diapositives converties avec succès";
                    Messages.PowerPoint.SlideConverter.Destination.SuccessPaneText = "Vous pouvez encore ajuster les dispositions et les couleurs des diapositives.";
                    Messages.PowerPoint.SlideConverter.Destination.SuccessPaneButton = "Outils de conversion";
                    Messages.PowerPoint.SlideConverter.Names.ConvertThemeColors = "Convertir les couleurs de thème";
                    Messages.PowerPoint.SlideConverter.Names.ResetFooters = "Réinitialiser les pieds de page";
                    Messages.PowerPoint.SlideConverter.Names.ConvertFonts = "Convertir les polices";
                    Messages.PowerPoint.SlideConverter.Names.AutoFillPlaceHolders = "Remplir les espaces réservés";
                    // Environment.NewLine puts the limitation, that colors outside the theme are
                    // not replaced, on its own line.
                    Messages.PowerPoint.SlideConverter.Descriptions.ConvertThemeColors = "Chaque couleur de remplissage, de contour et de police du thème de présentation source est remplacée par la couleur ayant la même position dans le sélecteur de couleurs natif de la présentation de destination." +
                                                                                         System.Environment.NewLine + "Veuillez noter que les couleurs qui ne figurent pas dans le thème de la présentation source ne sont pas remplacées.";
                    Messages.PowerPoint.SlideConverter.Descriptions.ResetFooters = "Assurez-vous que vos diapositives utilisent les pieds de page du modèle de destination (par exemple numéro de page, date).";
                    Messages.PowerPoint.SlideConverter.Descriptions.ConvertFonts = "Assurez-vous que seules les polices présentes dans la présentation de destination sont utilisées. Toutes les polices qui n'existent pas dans la présentation de destination sont remplacées par la police de masque par défaut du Slide Master.";
                    // Three pieces joined by NewLine. {0:P0} and {1:P0} format ratios as whole
                    // percentages: 0.1 and 0.8 give "+/- 10 %" and "plus de 80 %" under a French
                    // culture, and "10%"/"80%" under an English one. A fraction is expected, since
                    // P multiplies by 100.
                    Messages.PowerPoint.SlideConverter.Descriptions.AutoFillPlaceHolders = "Si un espace réservé (placeholder) reste vide à l'issue de la migration, et qu'une forme contenant du texte lui correspond, cette forme sera supprimée et son contenu inséré dans l'espace réservé." +
                                                                                           System.Environment.NewLine + "Cette option permet de convertir des diapositives n'utilisant pas d'espaces réservés sans intervention manuelle." +
                                                                                           System.Environment.NewLine + "Une forme correspond à un espace réservé si elle a la même taille (+/- {0:P0}) et qu'elle le recouvre à plus de {1:P0}.";
                    // Progress texts shown while conversion runs; none takes an argument.
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.WaitWindowTitle = "La conversion des diapositives peut prendre quelques minutes";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.CopyingSlides = "Copie des diapositives";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.AdjustingSlidesNewLayouts = "Ajustement des diapositives aux nouvelles dispositions";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingColorsFonts = "Conversion des couleurs et des polices";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingBulletStyles = "Conversion des styles de puces";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.RefreshingToc = "Mise à jour de la table des matières";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingFonts = "Conversion des polices";
                    Messages.PowerPoint.SlideConverter.AssistantWindow.Title = "Changez de charte";
                    // "\r\n" separates the introduction from the comparison with native copy and
                    // paste.
                    Messages.PowerPoint.SlideConverter.AssistantWindow.Text = "Avec le nouveau Slide Converter, vous pouvez convertir votre présentation vers une autre charte PowerPoint.\r\nÀ la différence du copier/coller natif, LorviLin convertit les puces, les polices, les couleurs, etc.";
                    Messages.PowerPoint.SlideConverter.AssistantWindow.GotIt = "J'ai compris";
                    // The SlideCheck group holds pane labels, warning descriptions, context
                    // fragments, proposed solutions and warning type names.
                    Messages.PowerPoint.SlideCheck.PaneTitle = "Slide Check";
                    Messages.PowerPoint.SlideCheck.SlidesTab = "Diapositives";
                    Messages.PowerPoint.SlideCheck.WarningTypeTab = "Types";
                    // The trailing space lets a slide number be appended directly, e.g.
                    // "Diapositive 4".
                    Messages.PowerPoint.SlideCheck.Slide = "Diapositive ";
                    Messages.PowerPoint.SlideCheck.Warnings = "Problèmes";
                    Messages.PowerPoint.SlideCheck.SolvedWarnings = "Corrigés";
                    Messages.PowerPoint.SlideCheck.Actions = "Actions";
                    Messages.PowerPoint.SlideCheck.CheckPresentation = "Analyser la présentation";
                    Messages.PowerPoint.SlideCheck.Congratulations = "Félicitations !";
                    Messages.PowerPoint.SlideCheck.NoWarnings = "Nous n'avons trouvé aucun défaut à votre présentation.";
                    Messages.PowerPoint.SlideCheck.Refresh = "Rafraîchir";
                    Messages.PowerPoint.SlideCheck.OutdatedSlidesFound = "Cette présentation contient des diapositives qui ne sont plus à jour";
                    Messages.PowerPoint.SlideCheck.FixAll = "Corriger tout";
                    Messages.PowerPoint.SlideCheck.FixAllWarningsOfType = "Corriger tous les warnings de type :";
                    Messages.PowerPoint.SlideCheck.FixAllUsingDefaultSolution = "Corriger tout en utilisant la solution par défaut";
                    Messages.PowerPoint.SlideCheck.Fix = "Corriger";
                    Messages.PowerPoint.SlideCheck.FixUsingDefaultSolution = "Corriger en utilisant la solution par défaut";
                    Messages.PowerPoint.SlideCheck.InvalidComObject = "Avez-vous modifié la présentation ? Veuillez cliquer sur le bouton Slide Check du ruban LorviLin afin de relancer la vérification.";
                    Messages.PowerPoint.SlideCheck.FilterBySlide = "Filtrer par diapositive";
                    Messages.PowerPoint.SlideCheck.FilterByType = "Filtrer par type";
                    Messages.PowerPoint.SlideCheck.LibraryCacheSynchronizing = "Synchronisation de la bibliothèque";
                    // {0} is the slide being checked and {1} the total, e.g. "Vérification de la
                    // diapositive 5/20".
                    Messages.PowerPoint.SlideCheck.SlideIsBeingProcessed = "Vérification de la diapositive {0}/{1}";
                    Messages.PowerPoint.SlideCheck.PresentationIsBeingProcessed = "Vérification de la présentation";
                    // The Description members explain each warning kind; ShapeAlignment states a
                    // 10 pt threshold inside its text, while the others contain no numbers.
                    Messages.PowerPoint.SlideCheck.Description.EmptyPlaceholder = "Le texte semble contenir des emplacements réservés vides (texte de la forme XXXX ou XXXYYYZZZ). Assurez vous qu'il ne s'agit pas d'un oubli.";
                    // "\r\n" separates what is detected from the advice on using tabs or spacing
                    // settings instead.
                    Messages.PowerPoint.SlideCheck.Description.DoubleSpace = "Des doubles espaces se glissent souvent dans nos présentations. LorviLin les détecte et vous en débarrasse en un clic.\r\nSi vous en avez ajouté volontairement, nous vous recommandons d'utiliser plutôt des tabulations, ou encore d'ajuster vos réglages d'espacement.";
                    Messages.PowerPoint.SlideCheck.Description.FontDeviatesFromLayout = "La police de caractère ne correspond pas au masque des diapositives.";
                    Messages.PowerPoint.SlideCheck.Description.NonCompliantFont = "Ce document utilise une police qui n'est ni dans le thème, ni dans le masque des diapositives.";
                    Messages.PowerPoint.SlideCheck.Description.ShapeAlignment = "Il semble que certains éléments ne soient pas tout à fait alignés.\r\nLorviLin vous signale toutes les formes qui sont à moins de 10pt de l'alignement parfait.";
                    Messages.PowerPoint.SlideCheck.Description.LibraryItemOutdated = "LorviLin s'assure que votre présentation utilise bien la dernière version du contenu de la bibliothèque.\r\nSi ce n'est pas le cas, cliquez sur corriger pour remplacer les diapositives ou formes par leurs version à jour.";
                    Messages.PowerPoint.SlideCheck.Description.PunctuationSpacing = "LorviLin signale tous les problèmes d'espace autour des virgules, points, points d'interrogation, points d'exclamation, deux-points ou encore points-virgules.\r\nSi nécessaire, LorviLin utilise la langue du correcteur orthographique pour déterminer la règle de ponctuation à appliquer.";
                    Messages.PowerPoint.SlideCheck.Description.HighLightedText = "Le texte en surbrillance signale généralement une modification restant à accomplir. LorviLin en signale toutes les occurrences.";
                    // {0} is the object and {1} its date; "\r\n" puts the note about a newer
                    // library version on the next line. LibrarySlideOutdated below has the same
                    // layout for slides.
                    Messages.PowerPoint.SlideCheck.ExtendedContext.LibraryShapeOutdated = "La version de l'objet {0} date du {1}.\r\nUne nouvelle version est désormais disponible en bibliothèque.";
                    Messages.PowerPoint.SlideCheck.ExtendedContext.LibrarySlideOutdated = "La version de la diapositive {0} date du {1}.\r\nUne nouvelle version est désormais disponible en bibliothèque.";
                    // {0} takes one of the side names just below and {1} a gap in points: "Haut"
                    // and 3 give "Haut ±3pt".
                    Messages.PowerPoint.SlideCheck.Context.ShapeAlignment = "{0} ±{1}pt";
                    Messages.PowerPoint.SlideCheck.Context.TopAlignment = "Haut";
                    Messages.PowerPoint.SlideCheck.Context.LeftAlignment = "Gauche";
                    Messages.PowerPoint.SlideCheck.Context.BottomAlignment = "Bas";
                    Messages.PowerPoint.SlideCheck.Context.RightAlignment = "Droite";
                    Messages.PowerPoint.SlideCheck.Context.Height = "Hauteur";
                    Messages.PowerPoint.SlideCheck.Context.Width = "Largeur";
                    // Names of the punctuation marks and of the two languages, used as the two
                    // arguments of the rule templates below.
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.FullStop = "Point";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.Comma = "Virgule";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.OpeningParenthesis = "Parenthèse ouvrante";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.ClosingParenthesis = "Parenthèse fermante";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.QuestionMark = "Point d'interrogation";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.ExclamationMark = "Point d'exclamation";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.Colon = "Deux-points";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.SemiColon = "Point-virgule";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.InEnglish = "en anglais";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.InFrench = "en français";
                    // {0} is a punctuation name and {1} a language phrase, e.g. "Virgule en
                    // français : Pas d'espace avant, un espace après". The three templates cover
                    // the three spacing rules.
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleNoSpaceBeforeOneSpaceAfter = "{0} {1} : Pas d'espace avant, un espace après";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleOneSpaceBeforeOneSpaceAfter = "{0} {1} : Un espace avant, un espace après";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleOneSpaceBeforeNoSpaceAfter = "{0} {1} : Un espace avant, pas d'espace après";
                    // {0} is a date, e.g. "Version du 12/03".
                    Messages.PowerPoint.SlideCheck.SolutionContext.LibraryItemOutdated = "Version du {0}";
                    // ShapeAlignment takes a position in points; ShapeResizeAlignment takes a side
                    // name in {0} and a position in {1}, e.g. "Redimensionner et aligner sur
                    // Gauche: 40pt".
                    Messages.PowerPoint.SlideCheck.SolutionContext.ShapeAlignment = "Aligner sur {0}pt";
                    Messages.PowerPoint.SlideCheck.SolutionContext.ShapeResizeAlignment = "Redimensionner et aligner sur {0}: {1}pt";
                    // One short name per warning kind; NonCompliantFontPlaceHolder reads as a
                    // prompt rather than a warning name.
                    Messages.PowerPoint.SlideCheck.WarningType.DoubleSpace = "Double espace";
                    Messages.PowerPoint.SlideCheck.WarningType.FontDeviatesFromLayout = "Police non conforme";
                    Messages.PowerPoint.SlideCheck.WarningType.NonCompliantFont = "Police incohérente";
                    Messages.PowerPoint.SlideCheck.WarningType.EmptyPlaceholder = "Espace réservé non rempli";
                    Messages.PowerPoint.SlideCheck.WarningType.ShapeAlignment = "Forme non alignée";
                    Messages.PowerPoint.SlideCheck.WarningType.LibraryShapeOutdated = "Forme à mettre à jour";
                    Messages.PowerPoint.SlideCheck.WarningType.LibrarySlidesOutdated = "Diapositive à mettre à jour";
                    Messages.PowerPoint.SlideCheck.WarningType.PunctuationSpace = "Espacements et ponctuation";
                    Messages.PowerPoint.SlideCheck.WarningType.HighlightedText = "Texte en surbrillance";
                    Messages.PowerPoint.SlideCheck.WarningType.NonCompliantFontPlaceHolder = "Choisir la police";
                    // The TemplateManager group covers listing, editing, moving, publishing and
                    // deleting presentation templates.
                    Messages.PowerPoint.TemplateManager.TemplateManagerTitle = "Créer, éditer et organiser les modèles de présentation";
                    Messages.PowerPoint.TemplateManager.Name = "Nom";
                    Messages.PowerPoint.TemplateManager.LastEditionDate = "Édité le";
                    // Default and ReadyToBePublished start with a space and are wrapped in
                    // parentheses so they can be appended after a template name, e.g. "Standard
                    // (défaut)".
                    Messages.PowerPoint.TemplateManager.Default = " (défaut)";
                    Messages.PowerPoint.TemplateManager.ReadyToBePublished = " (Prêt à être publié)";
                    Messages.PowerPoint.TemplateManager.MoveUp = "Monter";
                    Messages.PowerPoint.TemplateManager.MoveDown = "Descendre";
                    Messages.PowerPoint.TemplateManager.SetAsDefault = "Définir par défaut";
                    Messages.PowerPoint.TemplateManager.DeleteTooltip = "Supprimer le modèle";
                    Messages.PowerPoint.TemplateManager.ConfirmTemplateDeletionWindowTitle = "Supprimer le modèle";
                    // {0} is the template name in quotes; "\n" puts the question on a second line.
                    Messages.PowerPoint.TemplateManager.ConfirmTemplateDeletionDetails = "Une fois supprimé, le modèle \"{0}\" ne pourra plus être rétabli.\nSouhaitez-vous le supprimer quand même ?";
                    Messages.PowerPoint.TemplateManager.EditTooltip = "Modifier le jeu de diapositives par défaut de votre modèle";
                    Messages.PowerPoint.TemplateManager.EditDefaultPresentations = "Modifier les présentations par défaut";
                    Messages.PowerPoint.TemplateManager.EditJsonConfiguration = "Modifier la configuration Json";
                    Messages.PowerPoint.TemplateManager.TemplateAlreadyBeingEdited = "Le modèle est déjà en cours d'édition.";
                    // {0} is the presentation to close, between escaped quotes.
                    Messages.PowerPoint.TemplateManager.TemplateAlreadyBeingEditedDetails = "Veuillez fermer la présentation \"{0}\" et réessayer.";
                    Messages.PowerPoint.TemplateManager.RenameTemplateTitle = "Renommer le modèle";
                    Messages.PowerPoint.TemplateManager.AddDynamicTemplateFromFolderTooltip = "Ajouter un modèle de présentation dynamique depuis un dossier (intégrateurs seulement)";
                    Messages.PowerPoint.TemplateManager.TemplateNameAlreadyExists = "Un modèle de présentation ayant le même nom existe déjà.";
                    Messages.PowerPoint.TemplateManager.CannotDeleteOpenTemplate = "Impossible de supprimer le modèle car il est ouvert";
                    Messages.PowerPoint.TemplateManager.CannotRenameOpenTemplate = "Impossible de renommer le modèle car il est ouvert";
                    Messages.PowerPoint.TemplateManager.CannotMoveOpenTemplate = "Impossible de déplacer le modèle car il est ouvert";
                    Messages.PowerPoint.TemplateManager.CouldNotCreateTemplate = "Impossible de créer le modèle";
                    Messages.PowerPoint.TemplateManager.CouldNotReplaceTemplate = "Impossible de remplacer le modèle";
                    Messages.PowerPoint.TemplateManager.CouldNotSaveTemplate = "Impossible de sauvegarder le modèle";
                    Messages.PowerPoint.TemplateManager.TooManyTemplatesError = "La liste des modèles est pleine.";
                    Messages.PowerPoint.TemplateManager.NoActivePresentationError = "Vous n'avez pas de présentation ouverte.";
                    Messages.PowerPoint.TemplateManager.ReplaceWithActivePresentation = "Remplacer par la présentation courante";
                    Messages.PowerPoint.TemplateManager.ReplaceWithActivePresentationTooltip = "Remplacer le modèle par la présentation courante";
                    Messages.PowerPoint.TemplateManager.AddDynamicTemplate = "Ajouter un modèle dynamique";
                    Messages.PowerPoint.TemplateManager.AddFromFolder = "Ajouter depuis un dossier";
                    Messages.PowerPoint.TemplateManager.CreateFromPresentation = "Créer à partir de la présentation";
                    Messages.PowerPoint.TemplateManager.CreateFromPresentationTooltip = "Créer un modèle à partir de la présentation";
                    Messages.PowerPoint.TemplateManager.DynamicTemplate = "Modèle dynamique 🛠";
                    Messages.PowerPoint.TemplateManager.DynamicTemplateTooltip = "Ajouter un modèle dynamique depuis la présentation courante ou depuis un dossier (intégrateurs seulement)";
                    Messages.PowerPoint.TemplateManager.Cancel = "Annuler";
                    Messages.PowerPoint.TemplateManager.TemplateDescription = "Description";
                    Messages.PowerPoint.TemplateManager.TemplateConfigurationFile = "Configuration";
                    Messages.PowerPoint.TemplateManager.EditTemplateTooltip = "Éditer la présentation du modèle de présentation";
                    // Joins literals with the char '\n'; string + char yields a string in C#, so
                    // each requirement lands on its own line. Each requirement line starts with a
                    // placeholder, {0} and {1}, so a marker supplied by the caller appears at the
                    // head of each line.
                    Messages.PowerPoint.TemplateManager.MissingTemplateOrConfig = "Dossier incomplet :" + '\n' +
                                                                                 "Pour publier un modèle dynamique, il faut :" + '\n' +
                                                                                 "{0} au moins un modèle .potx ;" + '\n' +
                                                                                 "{1} le fichier wizardConfiguration.json.";
                    // Same layout as the message above with three requirement lines, so it takes
                    // {0}, {1} and {2}, one per required file.
                    Messages.PowerPoint.TemplateManager.IncorrectFolderContent = "Dossier incomplet :" + '\n' +
                                                                                 "Pour créer un modèle dynamique à partir d'un dossier, il faut :" + '\n' +
                                                                                 "{0} une image PNG qui servira de miniature (thumbnail.png) ;" + '\n' +
                                                                                 "{1} au moins un modèle .potx ;" + '\n' +
                                                                                 "{2} le fichier wizardConfiguration.json.";
                    Messages.PowerPoint.TemplateManager.SetUpAgenda = "Créer la table des matières";
                    Messages.PowerPoint.TemplateManager.PleaseSetUpAgenda = "Veuillez créer une table des matières avant de créer un modèle.";
                    Messages.PowerPoint.TemplateManager.PleaseRepairFooters = "La présentation n'a pas pu être enregistrée. Veuillez réparer l'erreur dans vos pieds de page.";
                    Messages.PowerPoint.TemplateManager.CreateTemplate = "Créer un modèle";
                    Messages.PowerPoint.TemplateManager.NewTemplate = "Nouveau modèle";
                    Messages.PowerPoint.TemplateManager.TemplateDetails = "Détails du modèle";
                    Messages.PowerPoint.TemplateManager.RestoreLastVersion = "Restaurer la dernière version";
                    Messages.PowerPoint.TemplateManager.RestoreLastPublishedVersion = "Restaurer la dernière version publiée";
                    Messages.PowerPoint.TemplateManager.CannotRestoreOpenTemplate = "Impossible de restaurer le modèle car il est ouvert";
                    Messages.PowerPoint.TemplateManager.GeneralTemplates = "Templates Généraux";
                    Messages.PowerPoint.TemplateManager.EveryoneHasAccess = "Toute votre organisation a accès à ces templates.";
                    Messages.PowerPoint.TemplateManager.UsersNeedAccessToLibrary = "Modèles de présentations visibles uniquement pour les utilisateurs ayant accès à la bibliothèque : ";
                    // LibraryPathFormat and TemplateLocation each take a path or location in {0}
                    // after " : ".
                    Messages.PowerPoint.TemplateManager.LibraryPathFormat = "Chemin de la bibliothèque : {0}";
                    Messages.PowerPoint.TemplateManager.MoveToOtherLocation = "Déplacer vers un autre emplacement";
                    Messages.PowerPoint.TemplateManager.Move = "Déplacer";
                    Messages.PowerPoint.TemplateManager.To = "Vers";
                    Messages.PowerPoint.TemplateManager.MoveTemplate = "Déplacer un modèle";
                    Messages.PowerPoint.TemplateManager.TemplateLocation = "Emplacement : {0}";
                    Messages.PowerPoint.TemplateManager.SelectALocation = "Choisir un emplacement";
                    Messages.PowerPoint.TemplateManager.NoTemplatesInLibrary = "Il n'y a pas de modèles dans cette bibliothèque";
                    Messages.PowerPoint.TemplateManager.CreateOrMoveTemplate = "Créez-en un depuis la présentation courante ou déplacez-en un ici depuis une autre bibliothèque.";
                    // Four arguments: template {0}, source {1}, destination {2} and a reason {3}.
                    // The string adds the final period after {3}, so a reason such as "accès
                    // refusé" gives "... vers "B". accès refusé.".
                    Messages.PowerPoint.TemplateManager.MoveFailed = "Impossible de déplacer le modèle \"{0}\" depuis l'emplacement \"{1}\" vers \"{2}\". {3}.";
                    Messages.PowerPoint.TemplateManager.CannotMoveDynamicTemplate = "Impossible de déplacer un template dynamique.";
                    Messages.PowerPoint.TemplateManager.DiscoverHowToShareTemplates = "Découvrez comment partager des modèles avec certains groupes d'utilisateurs";
                    Messages.PowerPoint.TemplateManager.SelectATemplate = "Choisir un modèle";
                    Messages.PowerPoint.TemplateManager.MoveATemplateToALibrary = "Déplacer un modèle de présentation vers une bibliothèque liée à certains groupes d'utilisateurs. Seuls les utilisateurs ayant accès à cette bibliothèque auront accès au modèle.";
                    Messages.PowerPoint.TemplateManager.PublishChanges = "Publier";
                    Messages.PowerPoint.TemplateManager.PublishTooltipTitle = "Publiez vos modifications.";
                    Messages.PowerPoint.TemplateManager.PublishTooltip = "Publiez vos modifications à tous les membres de votre entreprise. Lorsque d'autres utilisateurs d'LorviLin redémarreront Excel/Word/PowerPoint, les modifications seront automatiquement installées.";
                    Messages.PowerPoint.TemplateManager.PublishMyChanges = "Publier mes changements";
                    Messages.PowerPoint.TemplateManager.MyChanges = "Mes changements";
                    Messages.PowerPoint.TemplateManager.SummarizeYourChanges = "Résumez vos changements";
                    // Leading " - " lets this be appended after a template name to mark it
                    // deleted, e.g. "Standard - supprimé".
                    Messages.PowerPoint.TemplateManager.Deleted = " - supprimé";
                    // The LockedSlides messages distinguish a lock the user can remove from one
                    // set by an administrator.
                    Messages.PowerPoint.LockedSlides.SlideLocked = "Cette diapositive est verrouillée.";
                    Messages.PowerPoint.LockedSlides.Unlock = "Déverrouiller";
                    Messages.PowerPoint.LockedSlides.SlideLockedByAdmin = "Cette diapositive est verrouillée par votre administrateur.";
                    // The AiPane labels are mostly the same strings as in the English branch; only
                    // the two authorization errors at the end are written in French.
                    Messages.PowerPoint.AiPane.AiPaneTitle = "AI Pane";
                    Messages.PowerPoint.AiPane.AiInput = "Input";
                    Messages.PowerPoint.AiPane.AiSuggestion = "AI Suggestion";
                    Messages.PowerPoint.AiPane.ApiKey = "API Key:";
                    Messages.PowerPoint.AiPane.DallEAndGpt4ApiKey = "Dall⸳E 3 et Gpt 4 API Key:";
                    Messages.PowerPoint.AiPane.PictureHistory = "Picture History";
                    Messages.PowerPoint.AiPane.AiModelUrl = "AI Model URL:";
                    Messages.PowerPoint.AiPane.KeepKeySecret = "Please keep this key a secret!";
                    Messages.PowerPoint.AiPane.AiModel = "AI Model:";
                    Messages.PowerPoint.AiPane.GetInputFromSelection = "Get input from selection";
                    Messages.PowerPoint.AiPane.GetInputFromSelectionDescription = "Automatically fill the input field of the pane with the content you select.";
                    Messages.PowerPoint.AiPane.Generate = "Generate";
                    Messages.PowerPoint.AiPane.AiSuggestionHint = "The AI-generated content appears here";
                    Messages.PowerPoint.AiPane.PromptHint = "Write your own prompt here";
                    Messages.PowerPoint.AiPane.Generating = "Generating";
                    Messages.PowerPoint.AiPane.Copy = "Copy";
                    Messages.PowerPoint.AiPane.Regenerate = "Regenerate";
                    Messages.PowerPoint.AiPane.Gpt35TurboModelName = "gpt-35-turbo (recommended)";
                    Messages.PowerPoint.AiPane.DaVinci003ModelName = "text-davinci-003";
                    Messages.PowerPoint.AiPane.Gpt4ModelName = "gpt-4";
                    Messages.PowerPoint.AiPane.SelectAShape = "Please select a shape.";
                    Messages.PowerPoint.AiPane.SelectAShapeThatCanContainText = "Please select a shape that can contain text.";
                    // Embeds the value of AiPaneTitle assigned earlier in this branch, so that
                    // assignment must stay above this line. The value is copied at assignment
                    // time: with "AI Pane" the message reads ...l'onglet « AI Pane » de la fenêtre
                    // de paramètres. A later change to AiPaneTitle does not update this text.
                    Messages.PowerPoint.AiPane.UnauthorizeApiKeyError = "Accès non autorisé. Vérifiez votre clef d'API dans l'onglet « " + Messages.PowerPoint.AiPane.AiPaneTitle + " » de la fenêtre de paramètres.";
                    Messages.PowerPoint.AiPane.UnauthorizedOAuthGrantError = "Accès non autorisé. Vérifiez vos droits d'accès avec votre administrateur";
                    // Without this break the French branch would not compile, since C# forbids
                    // falling through into the next case label.
                    break;
                // The English branch sets the same members in a slightly different order in
                // places. Order only matters for the few members built from others, so the
                // independent assignments can be reordered freely.
                case "en":
                    Messages.PowerPoint.PleaseUngroup = "Please ungroup the object and retry.";
                    Messages.PowerPoint.SlideLibraryUnavailable = "The custom templates deployed with LorviLin have been moved or deleted, please reinstall LorviLin.";
                    Messages.PowerPoint.PresMissing = "A presentation must be opened to perform this action.";
                    Messages.PowerPoint.PresReadOnly = "Cannot perform this action on a read-only presentation.";
                    Messages.PowerPoint.CheckPresReadOnly = "Please check that this presentation was not opened in Read-Only mode.";
                    Messages.PowerPoint.TargetPresentationIsFinal = "Impossible action. The target presentation is marked as final.";
                    Messages.PowerPoint.WrongPptView = "Incorrect view to perform this action. Please switch PowerPoint to normal view.";
                    Messages.PowerPoint.ActivePresentationShouldContainSlides = "Please select a presentation containing slides before performing this action.";
                    Messages.PowerPoint.EmptyPresentation = "Presentation is empty.";
                    Messages.PowerPoint.PptMissing = "Please start PowerPoint and open a presentation before performing this action.";
                    Messages.PowerPoint.PptSeveralInstanceDetected = "Several instances of PowerPoint are detected. This might result in errors. Please close all extra instances using the Task Manager.";
                    Messages.PowerPoint.PptProcessFoundButAppNotFound = "Please select a slide in PowerPoint and retry.";
                    Messages.PowerPoint.NoSlideSelected = "Please select a slide before performing this action.";
                    Messages.PowerPoint.SeveralShapesSelected = "Please select a single object and try again.";
                    Messages.PowerPoint.ShapeMustBeSelected = "Please select an object.";
                    Messages.PowerPoint.SingleShapeMustBeSelected = "Please select a single object.";
                    Messages.PowerPoint.SlideOrShapeMustBeSelected = "Please select an object or a slide.";
                    Messages.PowerPoint.PleaseSelectlang = "Please select the desired language before clicking on this button.";
                    Messages.PowerPoint.ModalFormMustBeClosed = "For this action to complete, please close any dialog form opened in PowerPoint.";
                    // The NewLine values sit at the end of the first piece and at the start of the
                    // second, unlike the French layout, but the joined result is the same:
                    // warning, empty line, then a question starting with a space.
                    Messages.PowerPoint.OleLinkFoundInSelection = "The selected items contain links to other files. We recommend that you remove these links to speed up the library." + System.Environment.NewLine +
                                                                  System.Environment.NewLine +
                                                                  " Do you wish to remove these links?";
                    Messages.PowerPoint.SpellCheckingLangChangedTo = "Spell checking language changed to ";
                    Messages.PowerPoint.UnableToForceViewToNormal = "This action cannot be performed in this view. Please select the normal view.";
                    // Like the French value, the leading space and brackets let it follow a
                    // template name, e.g. "Standard [default]".
                    Messages.PowerPoint.DefaultTemplate = " [default]";
                    Messages.PowerPoint.DropImagesToImport = "Drag and drop the images to import.";
                    // {0} is the imported count; "(s)" covers singular and plural, so 1 gives "1
                    // image(s) successfully imported.".
                    Messages.PowerPoint.MessageForImageImport = "{0} image(s) successfully imported.";
                    Messages.PowerPoint.NothingToImport = "No image imported.";
                    Messages.PowerPoint.AlsoApplyToMaster = "Also apply to Master";
                    Messages.PowerPoint.InsertSectionNotSupported = "Inserting a section is not supported in the current template";
                    Messages.PowerPoint.InsertSubSectionNotSupported = "Inserting a subsection is not supported in the current template";
                    Messages.PowerPoint.InsertTableOfContentsNotSupported = "Inserting the table of contents is not supported in the current template";
                    Messages.PowerPoint.RefreshNotSupported = "Refresh is not supported in the current template";
                    Messages.PowerPoint.OutlineNotSupported = "Outline pane is not supported in the current template";
                    Messages.PowerPoint.CrossReferencesNotSupported = "Cross references are not supported in the current template";
                    Messages.PowerPoint.PresentationOptionsPaneNotSupported = "Presentation options are not supported in the current template";
                    // Splits the message into two lines with a literal "\r\n", as the French value
                    // does.
                    Messages.PowerPoint.NeedPowerPointUpdate = "This feature is not compatible with PowerPoint 2013.\r\nPlease update to 2016 or newer.";
                    Messages.PowerPoint.RegenerateSlides = "Regenerate Slides";
                    // {0} goes between escaped quotes, e.g. This will regenerate all slides in
                    // "Budget" using current presentation slide master.
                    Messages.PowerPoint.RegenerateSlidesExplanation = "This will regenerate all slides in \"{0}\" using current presentation slide master.";
                    Messages.PowerPoint.Swap.SelectOnlyTwoShapesToSwapTheirPositions = "Please select only two shapes to swap their positions.";
                    Messages.PowerPoint.Swap.SwapTextOnlySupportShapesThatCanContainText = "Swap text only support shapes that can contain text.";
                    Messages.PowerPoint.Swap.SwapTextDoesNotSupportTable = "Swap text does not support tables.";
                    Messages.PowerPoint.Swap.SelectTwoShapesToSwapTheirText = "Please select two shapes to swap their texts.";
                    Messages.PowerPoint.Swap.SelectAGroupWithTwoShapesOrTwoShapesWithinAGroupToSwapTheirText = "Please select a group with two shapes or two shapes within a group to swap their texts.";
                    Messages.PowerPoint.Swap.SelectOnlyTwoShapesToSwapTheirText = "Please select only two shapes to swap their texts.";
                    // {0} is the lowest accepted version and {1} the running one: "5.2" and "5.1"
                    // give "(at least 5.2, current version is 5.1)".
                    Messages.PowerPoint.LayoutOptions.LayoutOptionsVersionMismatch = "This theme needs a more recent LorviLin version (at least {0}, current version is {1})";
                    Messages.PowerPoint.Anonymizing.CouldNotAnonymize = "The document could not be anonymized because of an unexpected error. Please refer to the logs for more information.";
                    Messages.PowerPoint.SlideLib.SlideMustBeSelectedtoAdd = "Please select the slides to be added to the library.";
                    // Two literals joined by +; the second begins with "\r\n\r\n", leaving an
                    // empty line before the hint about the slide converter.
                    Messages.PowerPoint.SlideLib.PresentationNotLorviLinTemplateActionImpossible = "To preserve the size and quality of the library, you can only insert slides from an LorviLin template." +
                                                                                   "\r\n\r\nUse the slide converter if necessary.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.RibbonTableStyleButtonLabel = "Table";
                    // {0} follows " : ", so a detail reads "Selected table style could not be
                    // applied : not found".
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.CouldNotApplyTableStyle = "Selected table style could not be applied : {0}";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStyleSerializationVersionIsTooRecent = "Some table styles could not be loaded as they require a more recent LorviLin version ({0}).";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.NoTextPlaceholderOnSlideMaster = "No text placeholder was found on the slide master.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddShapeStyleTitle = "Add a shape style";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddShapeStyle = "Please enter a shape style name";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.NewShapeStyle = "New Shape Style";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddTableStyleTitle = "Add a table style";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.AddTableStyle = "Please enter a table style name";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.NewTableStyle = "New Table Style";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStylesManagerTitle = "Manage Table Styles";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TeamTableStyleCanOnlyBeEditedByYourLorviLinAdmin = "This table style is shared with your team. It can only be edited by your LorviLin administrator.";
                    // "\r\n" puts the suggestion to create or import styles on its own line.
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.NoTableStyleConfigured = "You currently have no table styles configured.\r\nYou can either create them directly in PowerPoint or import them from Excel.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.InsertIntoCurrentSlide = "Insert into current slide";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ReplaceWithSelectedTable = "Replace with selected table";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ReplaceWithSelectedTableConfirmTitle = "Replace with selected table";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.RenameTableStyleTitle = "Rename Table Style";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.EnterNewName = "Please enter a new style name.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.StyleNameAlreadyExists = "A style with the same name already exists.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ConfirmDeletionTitle = "Delete Table Style";
                    // The style name goes between escaped quotes, e.g. Are you sure you want to
                    // delete the table style "Blue"?
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ConfirmDeletion = "Are you sure you want to delete the table style \"{0}\"?";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStyles = "Table Styles";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.ApplyXx = "Apply \"{0}\"";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.PreparingTableStyles = "LorviLin is preparing your Table Styles!";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.CreatingTableStyles = "Creating styles based on Excel Themes.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.CannotExtractShapeStyle = "Cannot extract the style of the selected shape.";
                    Messages.PowerPoint.ShapeManipulation.ShapeStyles.TableStylesSuccessfullyCreated = "Table styles based on Excel themes have been successfully created!";
                    Messages.PowerPoint.ShapeManipulation.TableSorter.TableMustBeSelected = "Please select a table or the cells of a table.";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Reset = "Reset";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.ResetToolTip = "Unselect all properties";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.FormatGroupAndTableNotSupported = "Format functionality using groups of shapes or tables is not supported.";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.FormatFailed = "The source or the target shape doesn't support formatting.";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.PaneTitle = "Smart Painter";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.SmartPainterInfo = "ⓘ Click any shape to apply properties copied from your reference shape.";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Slide = "Slide";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Shape = "Shape";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.NotesMaster = "Notes Master";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.HandoutMaster = "Handout Master";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Master = "Master";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Layout = "Layout";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.NotesPage = "Notes Page";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Master = "Outline";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.ReferenceShape = "Reference Shape";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.PropertiesToCopy = "Properties to Copy";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Format = "Format";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.FormatTooltip = "Includes outline, background color, text levels...";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AllFormatting = "All Formatting";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Size = "Size";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.WidthInPt = "Width ({0}\u00A0pt)";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.HeightInPt = "Height ({0}\u00A0pt)";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.LockRatio = "Lock Ratio";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Position = "Position";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Horizontal = "Horizontal";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.Vertical = "Vertical";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignLeft = "Align Left";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignCenter = "Align Center";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignRight = "Align Right";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignTop = "Align Top";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignMiddle = "Align Middle";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AlignBottom = "Align Bottom";
                    // Environment.NewLine splits the prompt over two lines; here the second line
                    // has no leading space.
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.SelectAShape = "Select a shape" + System.Environment.NewLine + "to apply its properties";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.ChangeReferenceToolTip = "Pick another reference shape";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.AllFormattingNotSupported = "Grouped shapes, dynamic library items, and tables are not supported by the \"All Formatting\" option";
                    Messages.PowerPoint.ShapeManipulation.SmartPainter.GoToReferenceShape = "Go to the reference shape";
                    // Environment.NewLine separates the headline from the list of shape kinds that
                    // cannot be frozen.
                    Messages.PowerPoint.ShapeManipulation.Freezer.InvalidShapeSelection = "None of the selected shapes can be frozen:" + System.Environment.NewLine + "Titles, footers and pictures (including already frozen shapes) cannot be frozen.";
                    Messages.PowerPoint.ShapeManipulation.Freezer.CannotFreezeASinglePlaceholderWithoutText = "Due to a limitation in PowerPoint, a single placeholder without text cannot be frozen by itself. Please select at least two shapes, or add a blank space in the placeholder before freezing it.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.InvalidSelection = "Invalid selection. Headers and footers are not handled.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AutomaticDetection = "Automatic";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AutomaticDetectionDescription = "(largest area between slide footers and headers)";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SmallestContainer = "Smallest";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SmallestContainerDescription = "(minimum bounding box using shapes initial position)";
                    Messages.PowerPoint.ShapeManipulation.Organizer.PleaseSelectSeveralShapesToArrange = "Please select the shapes to arrange.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Containers = "Containers";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Solutions = "Solutions";
                    Messages.PowerPoint.ShapeManipulation.Organizer.UpperLeftCorner = "Top Alignment";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Centered = "Center Alignment";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Settings = "Settings";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Alignment = "Alignment";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Margins = "Margins";
                    Messages.PowerPoint.ShapeManipulation.Organizer.InitialPositions = "Initial Positions";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SpreadEvenly = "Auto Margins";
                    // "\r\n" separates the short option name from its explanation, the same
                    // two-line layout as the French value; AlignWithTextMargins follows it.
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignWithBorders = "No Margins\r\nAligns the outer shapes with the borders of the container.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignWithTextMargins = "Align With Text\r\nAligns the outer shapes with the text margins of the container.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SplitOnSlides = "Split on Several Slides";
                    // Each numbered step sits on its own line after an introductory line ending
                    // with a colon.
                    Messages.PowerPoint.ShapeManipulation.Organizer.SplitOnSlidesToolTip = "To use this option:\r\n1. Check it and choose the number of shapes per slide\r\n2. Select container and solution\r\n3. The current slide will be duplicated as many times as necessary to fit all shapes";
                    Messages.PowerPoint.ShapeManipulation.Organizer.NumberOfShape = "Shapes per slide";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SelectArea = "Select area";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SelectAreaExplanation = "The shapes will be arranged within the selected area";
                    Messages.PowerPoint.ShapeManipulation.Organizer.DisplayMore = "Display more";
                    Messages.PowerPoint.ShapeManipulation.Organizer.DisplayLess = "Display less";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SelectArrangement = "Select arrangement";
                    Messages.PowerPoint.ShapeManipulation.Organizer.FitOnOneSlide = "Fit on one slide";
                    // Split and ShapesPerSlide read as one phrase with a count between them, e.g.
                    // "Split 4 shapes per slide".
                    Messages.PowerPoint.ShapeManipulation.Organizer.Split = "Split";
                    Messages.PowerPoint.ShapeManipulation.Organizer.ShapesPerSlide = "shapes per slide";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentMargins = "Alignment / Margins";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentMiddle = "Middle";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentTopLeft = "Top/left";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsAuto = "Auto";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsText = "Text";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsNone = "None";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentCenterTooltip = "Align the center of the shapes";
                    Messages.PowerPoint.ShapeManipulation.Organizer.AlignmentTopLeftTooltip = "Align the top left corner of the shapes";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsAutoTooltip = "Spread evenly the shapes in the selected area";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsTextTooltip = "Align the shapes with the text margins of the selected area";
                    Messages.PowerPoint.ShapeManipulation.Organizer.MarginsNoneTooltip = "Align the shapes with the borders of the selected area";
                    Messages.PowerPoint.ShapeManipulation.Organizer.ArrangeInfo = "Use this pane to position the shapes. LorviLin proposes some alignment options for you to choose. It is still possible to position them manually afterwards.";
                    Messages.PowerPoint.ShapeManipulation.Organizer.SelectSize = "Select size";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Height = "Height";
                    Messages.PowerPoint.ShapeManipulation.Organizer.Width = "Width";
                    Messages.PowerPoint.ShapeManipulation.Organizer.LockRatio = "Lock ratio";
                    Messages.PowerPoint.ShapeManipulation.Formatting.StyleNameAlreadyTaken = "A style already uses this name.";
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteWindowTitle = "Delete Styles";
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteConfirmationWindowTitle = "Please confirm deletion";
                    // {0} follows the colon directly, so the inserted list supplies its own
                    // spacing or line breaks.
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteConfirmationWindowBodyPlural = "Please confirm deletion of selected styles:{0}";
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteConfirmationWindowBodySingular = "Please confirm deletion of selected style (\"{0}\").";
                    // Ends with "\r\n", so an appended style name appears on the next line.
                    Messages.PowerPoint.ShapeManipulation.Formatting.StylesDeleteFail = "An error occurred while deleting the following style:\r\n";
                    Messages.PowerPoint.ShapeManipulation.Formatting.CouldNotApplyStyle = "Could not apply style \"{0}\" to selection.";
                    // {0} and {1} fill in order: 2 and "Arial 14" give "Level 2, Arial 14".
                    Messages.PowerPoint.ShapeManipulation.Formatting.ParagraphStyles.LevelXxNameAndSize = "Level {0}, {1}";
                    Messages.PowerPoint.ConversionTools.Title = "Conversion Tools";
                    Messages.PowerPoint.ConversionTools.LayoutsHeaderText = "Layouts";
                    Messages.PowerPoint.ConversionTools.ColorsHeaderText = "Colors";
                    Messages.PowerPoint.RecoloringTool.ThemeColors = "Theme Colors";
                    Messages.PowerPoint.RecoloringTool.CustomColors = "Custom Colors";
                    Messages.PowerPoint.RecoloringTool.Fill = "Fill";
                    Messages.PowerPoint.RecoloringTool.Outline = "Outline";
                    Messages.PowerPoint.RecoloringTool.Font = "Font";
                    Messages.PowerPoint.RecoloringTool.WholePresentation = "Whole Presentation";
                    Messages.PowerPoint.RecoloringTool.Selection = "Selection";
                    Messages.PowerPoint.RecoloringTool.SelectionToolTip = "Selection of slides or shapes within a slide";
                    Messages.PowerPoint.RecoloringTool.Error = "Something went wrong during recoloring";
                    Messages.PowerPoint.RecoloringTool.ApplyChangesTo = "Apply changes to";
                    // Replace and By read as one phrase around two colors, "Replace [color] by
                    // [color]".
                    Messages.PowerPoint.RecoloringTool.Replace = "Replace";
                    Messages.PowerPoint.RecoloringTool.By = "by";
                    Messages.PowerPoint.RecoloringTool.NoColors = "No colors";
                    Messages.PowerPoint.Print.FacingPage.FirstSlideCannotBeAFacingPage = "The first slide cannot be a Facing Page.";
                    // Uses "#" before each number where French uses "n°": 4 and 5 give "Two
                    // consecutive Facing Pages (slides #4 and #5).".
                    Messages.PowerPoint.Print.FacingPage.TwoConsecutiveFacingPages = "Two consecutive Facing Pages (slides #{0} and #{1}).";
                    Messages.PowerPoint.Print.FacingPage.FacingPageWithoutVisualHelp = "The slide #{0} is a Facing Page but its shape marking it as such was deleted. Do you want to convert this facing page to a regular slide?";
                    // {0} is a position; the sentence asks whether to continue even though
                    // double-sided printing will not be available.
                    Messages.PowerPoint.Print.FacingPage.InvalidLocation = "The position #{0} is not a valid location for a Facing Page. Are you sure you want to continue? (Two side printing will not be available)";
                    Messages.PowerPoint.Print.FacingPage.FacingBetweenSectionAndSubsection = "Facing Page between a section divider and a subsection divider at position #{0}.";
                    Messages.PowerPoint.Print.TocSlidesMustBeConsecutive = "The slides of the table of contents must be consecutive.";
                    Messages.PowerPoint.Print.SaveBeforeContinue = "Please save your presentation before continuing.";
                    Messages.PowerPoint.Print.SaveBeforeContinueText = "LorviLin needs to save the presentation before continuing. Do you wish to continue?";
                    Messages.PowerPoint.Print.Errors = "The presentation contains the following errors:";
                    Messages.PowerPoint.Publish.Title = "Send presentation";
                    Messages.PowerPoint.Publish.SelectedSlides = "Selected slides";
                    Messages.PowerPoint.Publish.FullPresentation = "Full presentation";
                    Messages.PowerPoint.Publish.Options = "Options";
                    Messages.PowerPoint.Publish.Send = "Send";
                    Messages.PowerPoint.Publish.PresentationCouldNotBeSaved = "The presentation could not be saved.";
                    Messages.PowerPoint.Publish.BothFormats = "PPTX & PDF";
                    Messages.PowerPoint.Publish.DifferentNames = "Use two different names";
                    Messages.PowerPoint.Publish.UniqueName = "Use same name for both";
                    // Start of the English Tombstone group; the placeholders sit in the same
                    // members as in the French branch.
                    Messages.PowerPoint.Tombstone.PaneTitle = "Tombstones";
                    Messages.PowerPoint.Tombstone.ShapeCannotBeTable = "Tables cannot be saved.";
                    Messages.PowerPoint.Tombstone.FiltersWaitToolTip = "Loading filters...";
                    Messages.PowerPoint.Tombstone.SearchPlaceholder = "Search";
                    Messages.PowerPoint.Tombstone.ActiveFilters = "Active filters: ";
                    Messages.PowerPoint.Tombstone.Clear = "Clear";
                    Messages.PowerPoint.Tombstone.ClearSingleFilter = "Clear filter";
                    Messages.PowerPoint.Tombstone.NoResultsFound = "No results";
                    Messages.PowerPoint.Tombstone.FilterTabToolTip = "Filters";
                    Messages.PowerPoint.Tombstone.ArrangeTabToolTip = "Arrange";
                    Messages.PowerPoint.Tombstone.Yes = "Yes";
                    Messages.PowerPoint.Tombstone.No = "No";
                    Messages.PowerPoint.Tombstone.SelectAllTooltip = "Select (or unselect) all tombstones matching the search criteria (including those that are not previewed in the pane).";
                    Messages.PowerPoint.Tombstone.DisplayMore = "Display more";
                    Messages.PowerPoint.Tombstone.DisplayMoreTooltip = "Display more tombstones matching the search criteria.";
                    Messages.PowerPoint.Tombstone.Filter.IncludeNA = "Include N/A";
                    Messages.PowerPoint.Tombstone.Filter.IncludeNATooltip = "Also retrieve tombstones with no value specified for this filter";
                    Messages.PowerPoint.Tombstone.FieldType.Text = "Text";
                    Messages.PowerPoint.Tombstone.FieldType.Date = "Date";
                    Messages.PowerPoint.Tombstone.FieldType.Boolean = "Yes/No";
                    Messages.PowerPoint.Tombstone.FieldType.Double = "Number";
                    Messages.PowerPoint.Tombstone.FieldType.ConstrainedText = "Multiple Choice";
                    // The English label for the Image field kind says "Image path", more specific
                    // than the French "Image".
                    Messages.PowerPoint.Tombstone.FieldType.Image = "Image path";
                    Messages.PowerPoint.Tombstone.Edition.SuccessMessage = "Tombstone successfully edited";
                    Messages.PowerPoint.Tombstone.Edition.FailMessage = "Tombstone edition failed";
                    Messages.PowerPoint.Tombstone.Edition.EditWindowTitle = "Edit Tombstone";
                    Messages.PowerPoint.Tombstone.Delete.DeleteTombstone = "Delete Tombstone";
                    Messages.PowerPoint.Tombstone.Delete.ConfirmTombstoneSuppression = "Are you sure you want to delete this Tombstone?";
                    Messages.PowerPoint.Tombstone.Delete.SuccessMessage = "Tombstone successfully deleted";
                    Messages.PowerPoint.Tombstone.Delete.FailMessage = "Tombstone deletion failed";
                    Messages.PowerPoint.Tombstone.InsertInDb.InsertWindowTitle = "Insert Tombstone";
                    Messages.PowerPoint.Tombstone.InsertInDb.UseNewShape = "Replace with selected shape";
                    Messages.PowerPoint.Tombstone.InsertInDb.AddConstrainedTextInputTitle = "Add an element";
                    Messages.PowerPoint.Tombstone.InsertInDb.AddConstrainedTextInputDescription = "New element name:";
                    Messages.PowerPoint.Tombstone.InsertInDb.EmptyInput = "The name cannot be empty.";
                    Messages.PowerPoint.Tombstone.InsertInDb.InputAlreadyExists = "This name already exists.";
                    Messages.PowerPoint.Tombstone.InsertInDb.InsertTombstoneSuccessMessage = "Insert new Tombstone succeeded";
                    Messages.PowerPoint.Tombstone.InsertInDb.InsertTombstoneFailMessage = "Insert new Tombstone failed";
                    Messages.PowerPoint.Tombstone.InsertInDb.InsertTombstoneGroupFailedMessage = "LorviLin cannot group the selected shapes. They cannot be inserted in the Tombstone database.";
                    // Starts lowercase, so it reads as the end of a sentence after a field name,
                    // e.g. "Name must not be empty".
                    Messages.PowerPoint.Tombstone.InsertInDb.ValidationMustNotBeEmptyError = "must not be empty";
                    Messages.PowerPoint.Tombstone.InsertInDb.DatePickerWatermark = "Select a date";
                    // Same sentence-ending shape; it states that only "." is accepted as a decimal
                    // separator.
                    Messages.PowerPoint.Tombstone.InsertInDb.NumberValidationError = "is not a valid number (only use . as separators)";
                    Messages.PowerPoint.Tombstone.InsertInDb.ConstrainedTextValidationError = "Please add an item";
                    Messages.PowerPoint.Tombstone.Settings.SettingsWindowTitle = "Edit Tombstone Fields";
                    Messages.PowerPoint.Tombstone.Settings.AddField = "Add Field";
                    Messages.PowerPoint.Tombstone.Settings.IsRequired = "Is Required";
                    Messages.PowerPoint.Tombstone.Settings.EditFieldNameMessage = "Enter a new name:";
                    Messages.PowerPoint.Tombstone.Settings.FriendlyNameCannotBeEmpty = "The name cannot be empty";
                    Messages.PowerPoint.Tombstone.Settings.FriendlyNameCannotStartWithSingleQuote = "The name cannot start with an apostrophe (')";
                    Messages.PowerPoint.Tombstone.Settings.EditFieldNameTitle = "Edit Field Name";
                    Messages.PowerPoint.Tombstone.Settings.DeleteFieldNameMessage = "Are you sure you want to delete this field?";
                    Messages.PowerPoint.Tombstone.Settings.DeleteFieldNameTitle = "Delete Field";
                    Messages.PowerPoint.Tombstone.Settings.AddFailed = "An error occurred while creating the field";
                    Messages.PowerPoint.Tombstone.Settings.DeleteFailed = "An error occurred while deleting the field";
                    Messages.PowerPoint.Tombstone.Settings.EditFailed = "An error occurred while editing the field";
                    // Ends with ": " so the database name can be appended directly.
                    Messages.PowerPoint.Tombstone.Settings.FriendlyNameAlreadyExists = "This field name already exists in the following database: ";
                    Messages.PowerPoint.Tombstone.Settings.UpdatePositionFail = "An error occurred while reordering the fields.";
                    Messages.PowerPoint.Tombstone.Settings.MoveUp = "Move Field Up";
                    Messages.PowerPoint.Tombstone.Settings.MoveDown = "Move Field Down";
                    // Environment.NewLine separates the warning from the worked example about
                    // renaming a field in one of two databases.
                    Messages.PowerPoint.Tombstone.Settings.DatabaseEditionWarning = "WARNING: Editing a database separately might make filtering difficult." +
                                                                                    System.Environment.NewLine + "For example, if your rename field 'Sector' into 'Industry' in the database 'UK' in the presence of a second database 'France', your users will have to filter on both 'Sector' (corresponding to the database 'France') and 'Industry' (corresponding to the database 'UK').";
                    Messages.PowerPoint.Tombstone.Settings.AllDatabasesTooltip = "You can edit the fields common to all databases." +
                                                              System.Environment.NewLine + "LorviLin will compare names and types to decide if two fields are the same.";
                    Messages.PowerPoint.Tombstone.Settings.AllDatabases = "Fields common to all databases";
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportSucceeded = "All the databases were successfully exported";
                    // {0} receives the failed database names after " : ".
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportFailed = "An error occurred while exporting the following databases : {0}";
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportTitle = "Share all with team";
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportTooltip = "Export every tombstone databases and share it with your team";
                    Messages.PowerPoint.Tombstone.ImportExport.AllDatabasesExportConfirmation = "You are about to share the current state of every Tombstone database with all other Lorvilin users. Do you wish to continue?";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportFailed = "An error occurred while exporting the database";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportSucceeded = "The database was successfully exported";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportWaitFormTitle = "Exporting Tombstone Database";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportWaitFormContent = "Please wait, your Tombstones are being exported.";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportExportTooltip = "Import/Export Tombstones";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportTooltip = "Export tombstone database {0} and share it with your team";
                    Messages.PowerPoint.Tombstone.ImportExport.ShareWithTeamTitle = "Share databases with team";
                    Messages.PowerPoint.Tombstone.ImportExport.ShareWithTeamTooltip = "Export a tombstone database and share it with your team";
                    // Two NewLines leave an empty line before the closing phrase, which ends with
                    // ": " so the export destination can be appended.
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportConfirmation = "Do you want to share the current state of your Tombstone database with all other LorviLin users?" +
                                                                                            System.Environment.NewLine + System.Environment.NewLine +
                                                                                            "The database will be exported to: ";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportCanceled = "Database export was canceled";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelExportSaveFileError = "The Excel file could not be saved. Make sure a file with the same name is not already opened.";
                    Messages.PowerPoint.Tombstone.ImportExport.ImportSucceeded = "The database was successfully imported.";
                    Messages.PowerPoint.Tombstone.ImportExport.ImportOpenFileError = "Import failed. The file could not be opened.";
                    // Environment.NewLine puts the expected sheet layout on a second line.
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidFileFields = "Excel file is not recognized by the Tombstone module." +
                                                                                              System.Environment.NewLine + "The first line should contain the field names, starting with the ID column.";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportFieldsAreIncompatible = "Import failed. The Excel file column headers do not match the Tombstone database fields.";
                    Messages.PowerPoint.Tombstone.ImportExport.ImportFailed = "An error occurred while importing file.";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportChooseFileTitle = "Choose file to import";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportGenericError = "Error at Line {0}, Column {1} ({2}) with Message: {3}";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportUnknownFieldType = "Unknown field type";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidNumber = "Invalid number: {0}";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidPath = "Invalid path: {0}";
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidDate = "Invalid date: {0}";
                    // {0} is the rejected value and {1} the accepted ones, e.g. "Invalid
                    // true/false value: maybe. The authorized values are: yes, no".
                    Messages.PowerPoint.Tombstone.ImportExport.ExcelImportInvalidTrueFalse = "Invalid true/false value: {0}. The authorized values are: {1}";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportChooseFileTitle = "Save database As";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportFromExcelTitle = "Import Excel File";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportFromExcelTooltip = "Import Tombstones from an Excel file (Tombstones without an ID will be added)";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportFromPptTitle = "Import PowerPoint file";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseImportFromPptTooltip = "Import Tombstones from a PowerPoint file (Tombstones without an ID will be added)";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportToExcelTitle = "Export as Excel File";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportToExcelTooltip = "Export all Tombstones to an Excel file";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportToPptTitle = "Export selection as PowerPoint File";
                    Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportToPptTooltip = "Export selected Tombstones to a PowerPoint file";
                    // {0} is the UID and {1} the slide list.
                    Messages.PowerPoint.Tombstone.ImportExport.PptImportDuplicateID = "The same UID ({0}) is used on following slides: {1}.";
                    // {0} is the slide number; the rest describes the three expected notes lines:
                    // UID, database name, JSON metadata.
                    Messages.PowerPoint.Tombstone.ImportExport.PptImportCouldNotInterpretNotes = "Could not read metadata from notes on slide {0}. First line should contain the UID (may be missing or empty in case of a new tombstone), second line should contain the Database name, and third line should contain all metadata as JSON.";
                    Messages.PowerPoint.Tombstone.ImportExport.PptImportTooManyShapes = "Slide {0} does not seem to contain a tombstone. Please insert a single grouped shape per slide.";
                    Messages.PowerPoint.Tombstone.ImportExport.PptExportSelectTombstones = "Please select the tombstones to export in the Search tab.";
                    // English fragments joined in order: "12 Tombstones found, " + "sorted by " +
                    // "Name" + " in " + "ascending" + " order, " + "3" + " selected. " gives "12
                    // Tombstones found, sorted by Name in ascending order, 3 selected. ". Here the
                    // word "order" sits in the third piece, after the direction, whereas French
                    // puts it in the second.
                    Messages.PowerPoint.Tombstone.CountAndSort.TombstonesFound = "{0} Tombstones found, ";
                    Messages.PowerPoint.Tombstone.CountAndSort.OneTombstoneFound = "1 Tombstone found, ";
                    Messages.PowerPoint.Tombstone.CountAndSort.ResultsSortLabelFirstPart = "sorted by ";
                    Messages.PowerPoint.Tombstone.CountAndSort.ResultsSortLabelSecondPart = " in ";
                    Messages.PowerPoint.Tombstone.CountAndSort.ResultsSortLabelThirdPart = " order, ";
                    Messages.PowerPoint.Tombstone.CountAndSort.SelectedCountLabelSingular = " selected. ";
                    // English uses the same word for one or several selected items, so the plural
                    // copies the singular assigned on the line above. It must stay after that
                    // line: moved earlier, it would copy whatever the singular held before, e.g.
                    // the French " sélectionnée. " after a previous French call.
                    Messages.PowerPoint.Tombstone.CountAndSort.SelectedCountLabelPlural = Messages.PowerPoint.Tombstone.CountAndSort.SelectedCountLabelSingular;
                    Messages.PowerPoint.Tombstone.CountAndSort.AscendingSortLabel = "ascending";
                    Messages.PowerPoint.Tombstone.CountAndSort.DescendingSortLabel = "descending";
                    // {0} is the display limit, e.g. "Only the first 200 results were displayed.".
                    Messages.PowerPoint.Tombstone.CountAndSort.Limit = "Only the first {0} results were displayed.";
                    Messages.PowerPoint.Tombstone.InsertInPres.InsertInPresButtonTooltip = "Insert Selected Tombstones in Current Slide";
                    Messages.PowerPoint.Tombstone.InsertInPres.SelectionTooltip = "Add Tombstone to Selection";
                    // "\r\n" separates the generic error line from the likely cause in both
                    // exception texts.
                    Messages.PowerPoint.Tombstone.UserFriendlyExceptions.DatabaseLoadFailed = "An error occurred.\r\nDatabase could not be found or was corrupted.";
                    Messages.PowerPoint.Tombstone.UserFriendlyExceptions.ImpossibleToRetrieveTombstone = "An error occurred while loading a Tombstone.\r\nDatabase may have been corrupted.";
                    // {0} is the upper bound on the selection.
                    Messages.PowerPoint.Tombstone.UserFriendlyExceptions.PleaseSelectLessThanXElements = "Please select less than {0} elements.";
                    Messages.PowerPoint.Tombstone.UserFriendlyExceptions.AuthenticationFailed = "Failed to contact provider, authentication failed.";
                    // The trailing space is part of the stored text and shows after the final
                    // period.
                    Messages.PowerPoint.Toc.TocSeveralTocSlidesFound = "Several copies of the table of contents have been detected. Only the first one will be kept. ";
                    Messages.PowerPoint.Toc.TocTooManyItemsInSection = "Not enough space to display all items in this section.";
                    // {0} is the slide number whose title could not fit.
                    Messages.PowerPoint.Toc.NotEnoughSpaceToDisplayItemOnToc = "Not enough space to display the title of slide {0} on the table of contents.";
                    Messages.PowerPoint.Toc.SectionSlideStyleChange = "To improve display, only the title of the current section will be displayed on the divider slides.";
                    Messages.PowerPoint.Toc.SubSectionSlideStyleChange = "To improve display, only the title of current subsection will be displayed on the divider slides.";
                    Messages.PowerPoint.Toc.DefautSlideName = "Untitled Slide";
                    Messages.PowerPoint.Toc.TitleSlideUIName = "Title slide";
                    Messages.PowerPoint.Toc.TocName = "Table of contents";
                    Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior = "LorviLin encountered an error. Please contact LorviLin support team.";
                    Messages.PowerPoint.Toc.WrongItemSelectionForSubsection = "Please select the first slide of the subsection.";
                    Messages.PowerPoint.Toc.SubSectionCannotStartOnDevider = "Cannot start subsection on title slide, table of contents slide, or divider slide.";
                    Messages.PowerPoint.Toc.ConfirmDeletion = "Do you wish to delete the selected item? This operation cannot be reversed.";
                    Messages.PowerPoint.Toc.TitleConfirmDeletion = "Confirm deletion";
                    Messages.PowerPoint.Toc.TaskPaneTitle = "Outline";
                    Messages.PowerPoint.Toc.OpenOutlineToInsertSubSec = "To insert subsections, please use the Outline pane, and right click on the desired location.";
                    Messages.PowerPoint.Toc.AddASection = "Add a section";
                    Messages.PowerPoint.Toc.NumberedSection = "Numbered Section";
                    Messages.PowerPoint.Toc.NumberedSections = "Numbered Section(s)";
                    Messages.PowerPoint.Toc.NumberedSectionTooltip = "Should you choose not to number a section, its number will be removed from divider slides and from all the reminders.";
                    Messages.PowerPoint.Toc.AppendixSection = "Appendix Section";
                    Messages.PowerPoint.Toc.AppendixSections = "Appendix Section(s)";
                    Messages.PowerPoint.Toc.AppendixSectionTooltip = "Should you choose a section to mark Appendices beginning, its subsection will be deemed such, and will have a different numbering from standard ones.";
                    Messages.PowerPoint.Toc.TableOfContentsSlide = "Table of contents slide";
                    Messages.PowerPoint.Toc.Section = "Section";
                    Messages.PowerPoint.Toc.Subsection = "Subsection";
                    Messages.PowerPoint.Toc.TitleNewSection = "New Section";
                    Messages.PowerPoint.Toc.TitleNewSubsection = "New Subsection";
                    Messages.PowerPoint.Toc.PleaseEnterTheName = "Please enter the name";
                    Messages.PowerPoint.Toc.DefaultNewSectionName = "New Section";
                    Messages.PowerPoint.Toc.DefaultNewSubsectionName = "New Subsection";
                    Messages.PowerPoint.Toc.ThreeLevelSection = "3rd level section";
                    // {0} goes between escaped quotes, e.g. Options for "Report".
                    Messages.PowerPoint.Toc.EditAgenda.PresentationOptionsPaneTitle = "Options for \"{0}\"";
                    Messages.PowerPoint.Toc.EditAgenda.RefreshPreview = "Refresh preview";
                    Messages.PowerPoint.Toc.EditAgenda.CopyDesign = "Copy Divider Design (🛠)";
                    // Unlike the French tooltip, this one has no line break between its two
                    // sentences.
                    Messages.PowerPoint.Toc.EditAgenda.CopyDesignTooltip = "Copy agenda shapes across layouts. Use it for example when section and subsection dividers are similar.";
                    Messages.PowerPoint.Toc.EditAgenda.From = "From";
                    Messages.PowerPoint.Toc.EditAgenda.To = "To";
                    Messages.PowerPoint.Toc.EditAgenda.SelectOnlyOneShape = "Please select only one shape.";
                    Messages.PowerPoint.Toc.EditAgenda.SelectAShape = "Please select a shape.";
                    Messages.PowerPoint.Toc.EditAgenda.InsertTextVariable = "Insert Text Variable";
                    Messages.PowerPoint.Toc.EditAgenda.Layout = "Layout";
                    Messages.PowerPoint.Toc.EditAgenda.Content = "Content";
                    Messages.PowerPoint.Toc.EditAgenda.Copy = "Copy";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayUnnumberedSections = "Display unnumbered sections";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayUnnumberedSectionsToolTip = "If enabled, unnumbered section titles will be displayed in the Agenda slide.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOtherSections = "Display other sections";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayAppendixSections = "Display appendix sections";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOtherSubsections = "Display other subsections";
                    // {0} is the layout and {1} the master, both quoted; "\n\n" leaves an empty
                    // line before the request to pick another.
                    Messages.PowerPoint.Toc.EditAgenda.LayoutDoesNotExistAnymore = "Layout \"{0}\" does not exist in \"{1}\" master anymore.\n\nPlease select another one.";
                    Messages.PowerPoint.Toc.EditAgenda.Agenda = "Agenda";
                    Messages.PowerPoint.Toc.EditAgenda.CustomizeAgendaAssistantWindow.Title = "Customize your new Agenda";
                    Messages.PowerPoint.Toc.EditAgenda.CustomizeAgendaAssistantWindow.Text = "This presentation now has a preset Agenda design. You can adjust the Agenda slide, dividers, add breadcrumbs and more.";
                    Messages.PowerPoint.Toc.EditAgenda.CustomizeAgendaAssistantWindow.GoToOptions = "See available options";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.Title = "Display Options";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SectionDividersContainOwnSlideTitles = "Display slide titles in section dividers.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubSectionDividersContainOwnSlideTitles = "Display slide titles in subsection dividers.";
                    // {0} names the tab where the option can be turned back on, in escaped quotes.
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledGoToTab = "This option has been disabled. To enable it go to the \"{0}\" tab.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SectionDividers = "Section dividers";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubsectionDividers = "Subsection dividers";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SkipSlideNumbersOnHiddenSlides = "Skip slide numbers on hidden slides";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.General = "General";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.AgendaSlide = "Agenda slide";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayReminders = "Reminders";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayRemindersInSlides = "Display reminders in slides.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayBreadcrumbs = "Breadcrumbs";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayBreadcrumbsInSlides = "Display breadcrumbs in slides.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySlideTitles = "Slide titles";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubsectionTitles = "Subsection titles";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplayDividers = "Dividers";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySectionDividers = "Display section dividers.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySubsectionDividers = "Display subsection dividers.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySubsectionTitlesInAgendaSlide = "Display subsection titles in agenda slide.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySlideTitlesInAgendaSlide = "Display slide titles in agenda slide.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.DisplaySubsectionTitlesInSectionDivider = "Display subsection titles in section dividers.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.OptionDisabledForThisTemplate = "This option has been disabled for this template.";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.AgendaDisplayOptionsDescription = "Adjust the level of detail of the agenda";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.Pagination = "Pagination";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SectionDividersAreDisabled = "Enable section dividers to access this feature";
                    Messages.PowerPoint.Toc.EditAgenda.DisplayOptions.SubsectionDividersAreDisabled = "Enable subsection dividers to access this feature";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Title = "Agenda";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Description = "To customize the Agenda slides, format/resize/move the shapes in the Agenda layout.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ChooseLayout = "Layout for the agenda slide";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ChooseLayoutToolTip = "This layout contains the background and title/footer placeholders for the Agenda slide.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSectionNumber = "Display Section / Subsection numbers";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSectionNumberToolTip = "Disable to hide section/subsection numbers.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideIndex = "Display slide numbers";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideIndexToolTip = "Disable to hide slide numbers.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Numbering = "Numbering";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.DisplayAgendaOnTwoColumnns = "Display Agenda on two columns";
                    // Describes the three choices that Always, OnlyIfNeeded and Never label below:
                    // always two columns, two columns only when one is too long, or never.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.DisplayAgendaOnTwoColumnnsToolTip = "If enabled, the Agenda will aways be presented in a 2-column format. You can also choose to apply this format only if the Agenda is too long to fit in one column.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.SectionNumbering = "Section / subsection numbering";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.AppendixSubsectionNumbering = "Appendix subsection numbering";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Always = "Always";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.OnlyIfNeeded = "If Table of Contents is too long";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.Never = "Never";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.YesButCanBeDeactivatedByUser = "Yes, but can be deactivated";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.No = "No";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSubSectionTitles = "Show Subsection titles";
                    // {0} names the tab where the user can hide the titles; ShowSlideTitlesToolTip
                    // uses the same placeholder.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSubSectionTitlesToolTip = "If enabled, subsection titles will be displayed in the Agenda slide (unless the user chooses not to display them, via the \"{0}\" tab).";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideTitles = "Show slide titles";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.ShowSlideTitlesToolTip = "If enabled, slide titles will be displayed in the Agenda slide (unless the user chooses not to display them, via the \"{0}\" tab).";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.SetAgendaSlideTitle = "Slide title";
                    // States the rule that an empty value leaves the existing slide title
                    // untouched.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.SetAgendaSlideTitleToolTip = "Text to be inserted in the Agenda slide title. If empty, LorviLin will leave the Agenda slide title untouched.";
                    // The numbering tooltips name the style for sections then subsections; the "do
                    // not repeat section number" variants match the French "Light" entries.
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.FullArabic = "Full Arabic";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.ArabicAndLetters = "Arabic for sections, small letters for subsections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.ArabicAndCapitalLetters = "Arabic for sections, capital letters for subsections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndArabic = "Roman for sections alone, Arabic for sections and subsections together";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndArabic2 = "Roman for sections, Arabic for subsections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndSmallLetters = "Roman for sections, small letters for subsections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndSmallLettersLight = "Roman for sections, small letters for subsections (do not repeat section number)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.RomanAndCapitalLettersLight = "Roman for sections, capital letters for subsections (do not repeat section number)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.LettersAndArabic = "Capital letters for sections, Arabic for subsections";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.FullChineseLight = "Simplified Chinese (do not repeat section number)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.ArabicAndSmallRomanLight = "Arabic for sections, small roman for subsections (do not repeat section number)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.Arabic = "Arabic";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.SmallLetters = "Small letters";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.SmallLettersLight = "Small letters for subsections (do not repeat section number)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.CapitalLettersLight = "Capital letters for subsections (do not repeat section number)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.AppendixChineseLight = "Simplified Chinese for subsections (do not repeat section number)";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.CapitalLetters = "Capital letters";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaSlideOptions.NumberingTypesTooltips.AppendixSubsections.SmallRomanLight = "Small roman for subsections (do not repeat section number)";
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.UseSectionDividerLayout = "Use the section divider layout";
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.UseSpecificLayout = "Use a specific layout";
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.ChooseAppendixLayout = "Layout for the appendix dividers:";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.Title = "Section Divider";
                    // "\n" puts the uppercase instruction not to delete the layout's shapes on its
                    // own line; the subsection description uses the same layout.
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.Description = "Configure and format the divider that marks the beginning of a section.\nDO NOT DELETE ANY SHAPES IN THIS LAYOUT!";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.ChooseSectionLayout = "Layout for the section slide";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.SectionDividerTitle = "Section divider title";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.DisplayOwnSlideTitles = "Display current section slide titles";
                    Messages.PowerPoint.Toc.EditAgenda.SectionOptions.DisplayOwnSubsectionTitles = "Display own subsection titles";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.Title = "Subsection Divider";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.Description = "Configure and format the divider that marks the beginning of a subsection.\nDO NOT DELETE ANY SHAPES IN THIS LAYOUT!";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.ChooseSubsectionLayout = "Subsection Layout";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.StartSubsectionsWithDivider = "Start subsections with a divider";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.SubsectionSlideTitle = "Subsection slide title";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.DisplaySlideTitlesInSubsectionDividers = "Display slide titles in subsection dividers";
                    Messages.PowerPoint.Toc.EditAgenda.SubsectionOptions.DisplayParentSection = "Display parent section";
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.Title = "Appendix Divider";
                    Messages.PowerPoint.Toc.EditAgenda.AppendixOptions.Description = "Appendix divider is identical to the section divider, but it can have a specific layout.";
                    Messages.PowerPoint.Toc.EditAgenda.TemplateOptions.Title = "Templates";
                    Messages.PowerPoint.Toc.EditAgenda.TemplateOptions.Description = "Apply a predefined template to your agenda.";
                    Messages.PowerPoint.Toc.EditAgenda.TemplateOptions.PresetUsedForThisTemplate = " (Preset used for this template)";
                    Messages.PowerPoint.Toc.EditAgenda.TocLayoutShapes.SectionTitleDoNotDelete = "Section Title (DO NOT DELETE)";
                    Messages.PowerPoint.Toc.EditAgenda.TocLayoutShapes.SubsectionTitleDoNotDelete = "Subsection Title (DO NOT DELETE)";
                    Messages.PowerPoint.Toc.EditAgenda.TocLayoutShapes.SlideTitleDoNotDelete = "Slide Title (DO NOT DELETE)";
                    Messages.PowerPoint.Toc.EditAgenda.TocLayoutShapes.WorkspaceDoNotDelete = "Workspace (DO NOT DELETE): this shape delimits the vertical space where LorviLin will draw the Agenda.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.Title = "Set Up your Agenda";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ChoosePresetAgendaDesign = "Choose a preset Agenda design";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.SetUpAgendaDescription = "You can then adjust its style using the \"Options\" button.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ChangeAgenda = "Change Agenda design";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.CouldNotSetUpAgenda = "Could not set up Agenda";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.SourcePresentationIsUnreachable = "Source presentation is unreachable.";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.SetUp = "Set up";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.PresetDesigns = "Preset designs";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.FromOpenPresentation = "Pick up from open presentation";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ConfirmationWindow.Title = "Apply Agenda template";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaWizard.ConfirmationWindow.Description = "This will overwrite all Agenda options";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Script = "Script";
                    // {0} takes Shape1, Shape2 or Shape3, giving e.g. "Display Shape 2".
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.DisplayShape = "Display {0}";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape1 = "Shape 1";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape2 = "Shape 2";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.Shape3 = "Shape 3";
                    // The <%SectionName%> token is literal example text of the reminder syntax;
                    // "\n" separates the layout advice from the note about automatic filling.
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.SectionContentOptionsDescription = "Section dividers contain 3 shapes. Format, size and position these to fit your needs.\nLorviLin will fill these shapes automatically using the reminder syntax (ex: <%SectionName%> will be converted into the current section name)";
                    Messages.PowerPoint.Toc.EditAgenda.ScriptedShapes.SubSectionContentOptionsDescription = "Subsection dividers contain 3 shapes. Format, size and position these to fit your needs.\nLorviLin will fill these shapes automatically using the reminder syntax (ex: <%SubSectionName%> will be converted into the current subsection name)";
                    Messages.PowerPoint.Toc.EditAgenda.ReminderOptions.Title = "Reminders";
                    // The layout name is between escaped quotes, and "\n" starts the paragraph on
                    // how reminder text adapts; the <%...%> tokens are shown as typed and contain
                    // no braces that composite formatting would read.
                    Messages.PowerPoint.Toc.EditAgenda.ReminderOptions.Description = "Create reminders by inserting shapes directly into the \"Reminder shapes Storage Layout\" layout. When refreshing the agenda, LorviLin will insert reminders into each slide.\nThe content of the reminders will adapt to the current section/subsection. For example, insert \"<%SectionNum%> <%SectionName%>\" to display the number and title of the current section on each slide.";
                    Messages.PowerPoint.Toc.EditAgenda.ReminderOptions.LayoutsWithNoBreadcrumbNorReminder = "Layouts with neither reminders nor breadcrumbs";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Title = "Footers";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Description = "Fill date and footer placeholders. For complete automation, you can link them to shapes on the title slide.";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Footer = "Footer";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.Date = "Date";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.LinkToShape = "Link to shape";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersWindowTitle = "Fill footers with shape content";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.DateWindowTitle = "Fill date placeholder with shape content";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FooterShapeNameLabel = "Rename the shape for what it represents (e.g. Title, Date, Privacy...)";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.Link = "Link";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.SelectShapeOnTitleSlide = "Please select a shape on the title slide.";
                    // The four validation messages starting here require a footer shape to be on
                    // the title slide, able to hold text, not a table and not a group.
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersMustBeOnTitleSlide = "You can only link footers to a shape on the title slide.";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersMustBeTextShapes = "You can only link footers to a textual shape.";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersCannotBeTables = "You cannot link footers to tables.";
                    Messages.PowerPoint.Toc.EditAgenda.FooterOptions.SelectFooterComponentWindow.FootersCannotBeGroupedShapes = "You cannot link footers to grouped shapes.";
                    Messages.PowerPoint.Toc.EditAgenda.BreadcrumbOptions.Title = "Breadcrumbs";
                    // The layout name is given between escaped quotes with no inner spaces, unlike
                    // the French value.
                    Messages.PowerPoint.Toc.EditAgenda.BreadcrumbOptions.Description = "Breadcrumbs allow you to add a visual reminder of where you are in a presentation. To set it up, you will need to create shapes in the \"LorviLin Breadcrumb\" layout and rename them so that LorviLin recognizes them.";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Title = "Advanced Options";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Description = "All advanced options to customize the look of the agenda and the dividers.";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.CurrentSectionFormat = "Current Section / Subsection Format";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.General = "General";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.NonCurrentSectionFormat = "Non-Current Section / Subsection Format";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.DecorateAgendaSlidesAndDividers = "Decorate agenda slides and dividers";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.VerticalSpacing = "Vertical Spacing";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.ApplyBannerOnSubsections = "Apply this banner to subsections";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.ApplyBannerToSectionsOnSubsectionDividers = "On subsection dividers, apply this banner to sections";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.ApplyBoldFontForCurrentSection = "Apply a bold font for current section / subsection";
                    // R, G and B label the three color inputs, each limited by the Color hint to
                    // whole numbers 0 to 255.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.R = "R";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.G = "G";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.B = "B";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.InsertBanner = "Insert a banner";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.InsertLine = "Insert a line below section titles";
                    // {0} receives a sample value; the three line hints state the unit pt, and
                    // LineWeight adds that it must be positive.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.LineHorizontalOffset = "Horizontal offset (decimal value in pt, e.g. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.LineVerticalOffset = "Vertical offset (decimal value in pt, e.g. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.LineWeight = "Line weight (positive decimal value in pt, e.g. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Color = "Color (integers between 0 and 255)";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SubsectionFormatTooltip = "By default, on dividers, all but the current section / subsection are grayed out to clarify where we stand in the document. Use these options to refine this behavior.";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.FormatAdjustmentsForNonCurrentItems = "Format adjustments for non-current items";
                    // {0} receives a sample attenuation between 0 and 1, e.g. 0.5.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.Attenuation = "Attenuation (decimal value between 0 and 1, e.g. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.UseSpecificFontColor = "Use a specific font color";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.GrayThemOut = "Gray them out";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.VerticalSpacingDescription = "Use these options to override the default vertical spacing between section/subsection/slide titles in the agenda slide and dividers.";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AgendaSlide = "Agenda slide";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SectionDivider = "Section divider";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SubsectionDivider = "Subsection divider";
                    // The three spacing hints take a sample point value in {0}.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSections = "Before sections (decimal value in pt, e.g. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSubsections = "Before subsections (decimal value in pt, e.g. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SpaceBeforeSlides = "Before slides (decimal value in pt, e.g. {0})";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SetSpecificSpacing = "Use a specific spacing";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.DecorateAgendaSlidesAndDividersDescription = "Options common to Agenda slides and dividers";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SectionNumbering = "Section number format";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.SubsectionNumbering = "Subsection number format";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.PageNumbering = "Page number format";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforeSectionNumber = "Text before section number";
                    // Only single-digit section numbers are padded: 3 becomes 03, while 10 stays
                    // 10.
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AddZeroBeforeSecNum = "Add a 0 before the section number (only for sections from 1 to 9)";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AfterSectionNumber = "Text after section number";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforeSubsectionTitle = "Text before subsection title";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforeSubsectionNumber = "Text before subsection number";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.AfterSubsectionNumber = "Text after subsection number";
                    Messages.PowerPoint.Toc.EditAgenda.AdvancedOptions.BeforePageNumber = "Text before page number";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.GeneratingPreview = "Generating preview";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.PreparingPreview = "Preparing to generate the preview";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.RefreshingAgenda = "Refreshing Agenda";
                    Messages.PowerPoint.Toc.EditAgenda.AgendaPreview.PreviewMyChanges = "Preview my changes";
                    // Longer than the French value: it adds the instruction to apply a new
                    // table-of-contents layout.
                    Messages.PowerPoint.Toc.Algorithm.TocAlgorithmNotFound = "The algorithm initially used to build the table of contents is not found in the customization. Please apply a new layout for the table of contents.";
                    Messages.PowerPoint.Toc.Actions.Delete = "Remove";
                    Messages.PowerPoint.Toc.Actions.Rename = "Rename";
                    Messages.PowerPoint.Toc.Actions.InsertSubsectionBefore = "Subsection (before)";
                    Messages.PowerPoint.Toc.Actions.InsertSubsectionAfter = "Subsection";
                    Messages.PowerPoint.Toc.Refresh.GatherTableOfContentsInformation = "Gathering table of contents information";
                    Messages.PowerPoint.Toc.Refresh.UpdatingSectionSlides = "Updating section slides";
                    Messages.PowerPoint.Toc.Refresh.UpdateSubsectionSlides = "Updating subsection slides";
                    Messages.PowerPoint.Toc.Refresh.UpdatingAgendaSlides = "Updating table of contents slides";
                    Messages.PowerPoint.Toc.Refresh.UpdatingBreadcrumbs = "Updating breadcrumbs";
                    Messages.PowerPoint.Toc.Refresh.UpdatingFooters = "Updating footers";
                    Messages.PowerPoint.Toc.Refresh.UpdatingFootnotes = "Updating footnotes";
                    Messages.PowerPoint.Toc.Refresh.UpdatingReminders = "Updating reminders";
                    Messages.PowerPoint.Toc.Refresh.UpdatingPageNumbers = "Updating page numbers";
                    // {0} is the current slide and {1} the total, e.g. "Slide 3/12".
                    Messages.PowerPoint.Toc.Refresh.SlideIndexOverTotal = "Slide {0}/{1}";
                    Messages.PowerPoint.Toc.Refresh.SlideIndex = "Slide {0}";
                    Messages.PowerPoint.Toc.Refresh.RefreshError = "Refresh error";
                    // Names the clipboard as the cause and warns that the presentation may not be
                    // up to date.
                    Messages.PowerPoint.Toc.Refresh.ClipboardUnavailable = "Due to the clipboard being temporarily unavailable, the refresh could not be completed and your presentation may not be up to date. Please close Excel, Word and PowerPoint and retry.";
                    Messages.PowerPoint.Toc.Footers.NoTitleSlideFound = "The title slide cannot be found.";
                    Messages.PowerPoint.Toc.Footers.ShapesNotFoundOnTitleSlide = "A shape is missing on the title slide.";
                    Messages.PowerPoint.Toc.Footers.ShapeNotInTitleSlide = "Shape not in title slide of the presentation under edition.";
                    // {0} carries one shape name; ShapeNamesNotInTitleSlide below carries several
                    // names in the same slot.
                    Messages.PowerPoint.Toc.Footers.ShapeNameNotInTitleSlide = "No shape named {0} could be found on the title slide. Use the link button below.";
                    Messages.PowerPoint.Toc.Footers.ShapeNamesNotInTitleSlide = "No shapes named {0} could be found on the title slide. Use the link button below.";
                    Messages.PowerPoint.Toc.Footers.LorviLinCouldNotRefreshFooters = "LorviLin could not refresh the footers.";
                    Messages.PowerPoint.Toc.Footers.Repair = "Repair";
                    Messages.PowerPoint.Toc.Footers.FooterError = "Footer Error";
                    Messages.PowerPoint.Toc.Footers.PleaseRepairFooters = "The template could not be saved. Please repair the error in your footers.";
                    // The closing tag is between escaped quotes, so the user sees exactly %> in
                    // the message.
                    Messages.PowerPoint.Toc.Footers.MissingClosingTag = "Missing closing tag \"%>\".";
                    Messages.PowerPoint.Toc.Footers.FooterContainsAnError = "The footer contains an error. Please re-link the shape.";
                    Messages.PowerPoint.Toc.TemplateShapes.ShapeMustBePicture = "The selected shape cannot be used in this context. Please select an image.";
                    Messages.PowerPoint.Toc.TemplateShapes.ShapeMustBeTable = "The selected shape cannot be used in this context. Please select a table.";
                    Messages.PowerPoint.Toc.TemplateShapes.ShapeMustHaveTextRange = "The selected shape cannot be used in this context. Please select a shape which can be filled with text.";
                    Messages.PowerPoint.Toc.TemplateShapes.ShapeIsOfWrongType = "The selected shape cannot be used in this context.";
                    // Longer than the French value: it adds the request to select a standard text
                    // box.
                    Messages.PowerPoint.Toc.TemplateShapes.CannotUsePlaceholders = "Cannot use placeholders as reminder or as part of the table of contents. Please select a standard text box.";
                    // {0} in InsertButton, IntegratorInsertButton and CreateSlides is a count in
                    // parentheses, e.g. "Insert (3)".
                    Messages.PowerPoint.ContentSource.InsertButton = "Insert ({0})";
                    Messages.PowerPoint.ContentSource.IntegratorInsertButton = "🛠 Insert ({0})";
                    Messages.PowerPoint.ContentSource.InsertInPresButtonTooltip = "Insert selected items in current slide";
                    Messages.PowerPoint.ContentSource.CreateSlides = "Create Slides ({0})";
                    Messages.PowerPoint.ContentSource.CreateSlidesButtonTooltip = "Create a slide for each selected item";
                    Messages.PowerPoint.ContentSource.InsertFailed = "An error occurred while inserting an item in current slide.";
                    Messages.PowerPoint.ContentSource.FormatButton = "Format";
                    Messages.PowerPoint.ContentSource.FormatButtonTooltip = "Choose items format";
                    Messages.PowerPoint.ContentSource.OpenFolderButtonText = "Open source folder";
                    Messages.PowerPoint.ContentSource.ManageFormatButtonText = "Manage Formats (integrators only)";
                    Messages.PowerPoint.ContentSource.AddFormat = "Add a format";
                    Messages.PowerPoint.ContentSource.IntegratorsOnly = "(integrators only)";
                    Messages.PowerPoint.ContentSource.InsertFormat = "Insert format into current slide";
                    Messages.PowerPoint.ContentSource.ReplaceFormat = "Replace format by selected shape";
                    Messages.PowerPoint.ContentSource.DeleteFormat = "Delete format";
                    // {0} is the format name, e.g. "Are you sure you want to delete Compact
                    // format?".
                    Messages.PowerPoint.ContentSource.DeleteConfirmMessage = "Are you sure you want to delete {0} format?";
                    Messages.PowerPoint.ContentSource.EnterFormatName = "Enter new format name";
                    Messages.PowerPoint.ContentSource.ErrorDuplicateFormatName = "A format with the same name already exists.";
                    Messages.PowerPoint.ContentSource.FailedToSaveFormat = "Failed to save format";
                    Messages.PowerPoint.ContentSource.FailedToDeleteFormat = "Failed to delete format";
                    Messages.PowerPoint.ContentSource.FailedToRenameFormat = "Failed to rename format";
                    Messages.PowerPoint.ContentSource.SettingsButtonTooltip = "Settings";
                    Messages.PowerPoint.ContentSource.FormatWindowTitle = "Available formats";
                    Messages.PowerPoint.ContentSource.FailedToRetrieveFormats = "Failed to retrieve formats.";
                    Messages.PowerPoint.ContentSource.NotSupportedFormatDetails = "The selected format is not supported by your current LorviLin version. Please update and try again.";
                    Messages.PowerPoint.ContentSource.NoSupportedFormatFound = "Please update LorviLin to use this feature.";
                    Messages.PowerPoint.ContentSource.GoBackTo = "Go back to";
                    Messages.PowerPoint.ContentSource.SortedBy = "Sorted by:";
                    Messages.PowerPoint.ContentSource.SortBy = "Sort by";
                    Messages.PowerPoint.ContentSource.SelectAll = "Select all ({0})";
                    Messages.PowerPoint.ContentSource.NoFiltersApplied = "No filters applied";
                    // {0} is the source name; Environment.NewLine starts the request to contact IT
                    // on a second line.
                    Messages.PowerPoint.ContentSource.NoAccessToContentSource = "{0} cannot be accessed," + System.Environment.NewLine + "please contact your IT department.";
                    Messages.PowerPoint.ContentSource.NoContentFound = "No content found";
                    // {0} names the kind of item, giving e.g. "Failed to retrieve logos.".
                    Messages.PowerPoint.ContentSource.FailedToRetrieveItems = "Failed to retrieve {0}.";
                    Messages.PowerPoint.ContentSource.GeneratingPreviews = "Generating previews";
                    Messages.PowerPoint.ContentSource.RibbonButtonScreenTip = "Open {0} Pane";
                    Messages.PowerPoint.ContentSource.RibbonButtonSuperTip = "Use this pane to generate {0}.";
                    Messages.PowerPoint.ContentSource.ResultsSingular = "{0} result";
                    // {0:N0} adds the culture's thousands separator and drops decimals: 12345
                    // gives "12,345 results" under an English culture; the singular form just
                    // above uses plain {0}.
                    Messages.PowerPoint.ContentSource.ResultsPlural = "{0:N0} results";
                    // {0} is the number of invalid rows and {1} the total, e.g. "(3 of 250 rows)".
                    Messages.PowerPoint.ContentSource.InvalidRows = "Source file contains invalid data ({0} of {1} rows), check logs for details.";
                    Messages.PowerPoint.ContentSource.MoreFilters = "More filters";
                    Messages.PowerPoint.ContentSource.DynamicLibrarySettings = "Dynamic Libraries";
                    Messages.PowerPoint.ContentSource.PrepareImagesTitle = "LorviLin is generating your content";
                    Messages.PowerPoint.ContentSource.DownloadingImage = "Downloading image {0}/{1}";
                    Messages.PowerPoint.ContentSource.EditConfigurationFile = "Edit configuration file (.json or .txt)";
                    Messages.PowerPoint.ContentSource.EditScriptFile = "Edit script file (.js)";
                    Messages.PowerPoint.ContentSource.ReloadFormats = "Reload formats";
                    Messages.PowerPoint.ContentSource.ReloadFormatsTooltip = "Use this when you edited the format files manually (integrators only)";
                    // The doubled backslashes are C# escapes, so the shown path has single
                    // backslashes; the tooltip below is escaped the same way.
                    Messages.PowerPoint.ContentSource.DisplayDynamicLibrariesFromCustomization = "Display dynamic libraries found in C:\\Customization\\Dynamic Libraries";
                    Messages.PowerPoint.ContentSource.DisplayDynamicLibrariesFromCustomizationTooltip = "A new tab will be automatically added in the library for each subfolder found in C:\\Customization\\Dynamic Libraries.";
                    Messages.PowerPoint.ContentSource.RenameFormatTitle = "Rename format";
                    Messages.PowerPoint.ContentSource.UseCtrlShift = "Use Ctrl/Shift to select multiple items";
                    Messages.PowerPoint.ContentSource.LogoFinder = "Logo Finder";
                    Messages.PowerPoint.ContentSource.RequestLogo = "Request logo";
                    Messages.PowerPoint.ContentSource.RequestLogoTooltip = "If a company logo is missing, it is possible to request it by entering the company website";
                    Messages.PowerPoint.ContentSource.RequestLogoDescription = "Please enter the company website";
                    Messages.PowerPoint.ContentSource.Request = "Request";
                    Messages.PowerPoint.ContentSource.TooManyRequests = "Maximum number of requests reached. Please contact support.";
                    Messages.PowerPoint.ContentSource.WebsiteNotFound = "Website not found.";
                    Messages.PowerPoint.ContentSource.EmptyUrlValidation = "Website should not be empty";
                    Messages.PowerPoint.ContentSource.InvalidUrlValidation = "Website is not valid";
                    Messages.PowerPoint.ContentSource.FindLogoNewSearch = "Find a logo by starting a new search";
                    Messages.PowerPoint.ContentSource.NoSearchMatch = "Your search didn't match any content.";
                    Messages.PowerPoint.ContentSource.TryAnotherRequest = "Please try another term or make a request.";
                    Messages.PowerPoint.ContentSource.SelectedLogos = "Selected logos";
                    // {0} is the search text between escaped quotes, e.g. Search "acme".
                    Messages.PowerPoint.ContentSource.SearchFor = "Search \"{0}\"";
                    Messages.PowerPoint.ContentSource.LogoNotFound = "Logo not found?";
                    Messages.PowerPoint.ContentSource.PoweredBy = "Powered by";
                    // Built from PoweredBy on the line above, so that assignment must come first;
                    // the value is copied here, so a later change to PoweredBy does not update it.
                    Messages.PowerPoint.ContentSource.PoweredByBrandfetch = Messages.PowerPoint.ContentSource.PoweredBy + " Brandfetch";
                    Messages.PowerPoint.Translator.Translating = "Translating...";
                    // {0} is the target language name.
                    Messages.PowerPoint.Translator.TranslationInfo = "Your selection is being translated into {0}";
                    Messages.PowerPoint.SlideConverter.Title = "Slide Converter";
                    Messages.PowerPoint.SlideConverter.SaveCopyAsFailed = "LorviLin could not save a copy of your presentation.";
                    Messages.PowerPoint.SlideConverter.CouldNotOpenSourcePresentation = "An error was encountered while creating a copy of the source presentation.";
                    Messages.PowerPoint.SlideConverter.OneSourceSlideWasDeleted = "It seems that a slide was deleted from the source presentation. Please restart conversion.";
                    Messages.PowerPoint.SlideConverter.NoPresentationFound = "Presentation could not be found.";
                    Messages.PowerPoint.SlideConverter.MigrationFailed = "The migration failed.";
                    // {0} names the destination presentation.
                    Messages.PowerPoint.SlideConverter.OnlyTocSlidesFound = "Table of contents slides cannot be converted. Insert a table of contents in {0} instead.";
                    Messages.PowerPoint.SlideConverter.Source.NoOtherOpenPres = "There is no other open presentation.";
                    Messages.PowerPoint.SlideConverter.Source.ConvertToAnotherPresentation = "Convert to another presentation";
                    Messages.PowerPoint.SlideConverter.Destination.PaneTitle = "Slide Converter";
                    Messages.PowerPoint.SlideConverter.Destination.Options = "Options";
                    Messages.PowerPoint.SlideConverter.Destination.LayoutAdjustments = "Layout Adjustments";
                    // Two literals joined; the second starts with "\n", so the note about saved
                    // choices begins a new line.
                    Messages.PowerPoint.SlideConverter.Destination.LayoutConversionDescription = "LorviLin automatically matches any layout in the source presentation with the most similar layout in the destination." +
                                                                                                 "\nYou can always choose another layout using this pane. Your choices will be saved and used by default the next time.";
                    Messages.PowerPoint.SlideConverter.Destination.LayoutsDescription = "Use the table below to choose how each layout should be converted. LorviLin will default to the last layout used or to the layout with the closest name.";
                    // Both success titles take the count in {0}; the singular and plural members
                    // differ by "slide" and "slides".
                    Messages.PowerPoint.SlideConverter.Destination.SuccessPaneSingular = "{0} slide successfully converted";
                    Messages.PowerPoint.SlideConverter.Destination.SuccessPaneTitlePlural = "{0} slides successfully converted";
                    Messages.PowerPoint.SlideConverter.Destination.SuccessPaneText = "You can still fine-tune layouts and colors of the slides";
                    Messages.PowerPoint.SlideConverter.Destination.SuccessPaneButton = "Conversion Tools";
                    Messages.PowerPoint.SlideConverter.Names.ConvertThemeColors = "Convert Theme Colors";
                    Messages.PowerPoint.SlideConverter.Names.ResetFooters = "Reset Footers";
                    Messages.PowerPoint.SlideConverter.Names.ConvertFonts = "Convert Fonts";
                    Messages.PowerPoint.SlideConverter.Names.AutoFillPlaceHolders = "Auto-Fill Placeholders";
                    // Environment.NewLine puts the limitation about colors outside the theme on
                    // its own line.
                    Messages.PowerPoint.SlideConverter.Descriptions.ConvertThemeColors = "Each fill, outline and font color in the source presentation theme is replaced by the color with the same position in the native color picker in the destination presentation." +
                                                                                         System.Environment.NewLine + "Please note that colors not in the source presentation theme are not replaced.";
                    Messages.PowerPoint.SlideConverter.Descriptions.ResetFooters = "Make sure your slides use the footers of the destination template (e.g. page number, date).";
                    Messages.PowerPoint.SlideConverter.Descriptions.ConvertFonts = "Make sure that only the fonts in the destination presentation are used. All fonts that do not exist in the destination presentation are replaced by the default body font of the Slide Master.";
                    // {0:P0} and {1:P0} format fractions as whole percentages: 0.1 and 0.8 give
                    // "+/-10%" and "more than 80%" under an English culture. The English text
                    // joins only two pieces, while the French one has an extra middle sentence.
                    Messages.PowerPoint.SlideConverter.Descriptions.AutoFillPlaceHolders = "If a placeholder is still empty after conversion and a shape matches its size and position, the shape will be deleted and its content inserted into the placeholder." +
                                                                                           System.Environment.NewLine + "A shape matches a placeholder if its area is +/-{0:P0} of the placeholder's area, and if it overlaps more than {1:P0} of the placeholder.";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.WaitWindowTitle = "Slide conversion may take a few minutes";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.CopyingSlides = "Copying slides";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.AdjustingSlidesNewLayouts = "Adjusting slides to new layouts";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingColorsFonts = "Converting colors and fonts";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingBulletStyles = "Converting bullet styles";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.RefreshingToc = "Refreshing table of contents";
                    Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingFonts = "Converting fonts";
                    Messages.PowerPoint.SlideConverter.AssistantWindow.Title = "Convert Slides Faster";
                    // "\r\n" separates the introduction from the comparison with native copy and
                    // paste.
                    Messages.PowerPoint.SlideConverter.AssistantWindow.Text = "Convert slides to a different branding faster with the new Slide Converter.\r\nUnlike native copy-paste, LorviLin will ensure smooth conversion of bullet points, fonts, colors, etc.";
                    Messages.PowerPoint.SlideConverter.AssistantWindow.GotIt = "Got It";
                    Messages.PowerPoint.SlideCheck.PaneTitle = "Slide Check";
                    Messages.PowerPoint.SlideCheck.SlidesTab = "Slides";
                    Messages.PowerPoint.SlideCheck.WarningTypeTab = "Warning Type";
                    // The trailing space lets a slide number follow directly, e.g. "Slide 4".
                    Messages.PowerPoint.SlideCheck.Slide = "Slide ";
                    Messages.PowerPoint.SlideCheck.Warnings = "Warnings";
                    Messages.PowerPoint.SlideCheck.SolvedWarnings = "Corrected";
                    Messages.PowerPoint.SlideCheck.Actions = "Actions";
                    Messages.PowerPoint.SlideCheck.CheckPresentation = "Check Presentation";
                    Messages.PowerPoint.SlideCheck.Congratulations = "Congratulations!";
                    Messages.PowerPoint.SlideCheck.NoWarnings = "Your presentation seems to be flawless.";
                    Messages.PowerPoint.SlideCheck.Refresh = "Refresh";
                    Messages.PowerPoint.SlideCheck.OutdatedSlidesFound = "This presentation contains outdated slides.";
                    Messages.PowerPoint.SlideCheck.FixAll = "Fix all";
                    Messages.PowerPoint.SlideCheck.FixAllWarningsOfType = "Fix all warnings of type:";
                    Messages.PowerPoint.SlideCheck.FixAllUsingDefaultSolution = "Fix all using default solution";
                    Messages.PowerPoint.SlideCheck.Fix = "Fix";
                    Messages.PowerPoint.SlideCheck.FixUsingDefaultSolution = "Fix using default solution";
                    Messages.PowerPoint.SlideCheck.InvalidComObject = "Did you edit the presentation? Please click on the Slide Check button in the LorviLin ribbon to check the presentation again.";
                    Messages.PowerPoint.SlideCheck.FilterBySlide = "Filter by slide";
                    Messages.PowerPoint.SlideCheck.FilterByType = "Filter by type";
                    Messages.PowerPoint.SlideCheck.LibraryCacheSynchronizing = "Synchronizing library";
                    // {0} is the slide being checked and {1} the total, e.g. "Checking slide
                    // 5/20".
                    Messages.PowerPoint.SlideCheck.SlideIsBeingProcessed = "Checking slide {0}/{1}";
                    Messages.PowerPoint.SlideCheck.PresentationIsBeingProcessed = "Checking presentation";
                    Messages.PowerPoint.SlideCheck.Description.EmptyPlaceholder = "The text seems to contain empty placeholders (text like \"XXXX\"). Please check if it is not an oversight before publishing the presentation.";
                    Messages.PowerPoint.SlideCheck.Description.DoubleSpace = "Double spaces often slip into our presentations. LorviLin detects and gets rid of them in one click.\r\nIf you have added double spacing on purpose, we suggest using tabulations or word spacing settings instead.";
                    Messages.PowerPoint.SlideCheck.Description.FontDeviatesFromLayout = "Font size and name do not match what is defined in the layout.";
                    Messages.PowerPoint.SlideCheck.Description.NonCompliantFont = "This document uses a font which is not part of the font theme or not used in the slide master";
                    // States the 10 pt threshold below which a shape counts as misaligned.
                    Messages.PowerPoint.SlideCheck.Description.ShapeAlignment = "Missed an alignment? Let LorviLin fix it for you and focus on content.\r\nLorviLin will report any shapes that are less than 10pt from perfect alignment.";
                    // Three sentences separated by "\r\n": what the library does, what is
                    // reported, and what replacing does.
                    Messages.PowerPoint.SlideCheck.Description.LibraryItemOutdated = "LorviLin libraries are regularly updated with content or formatting.\r\nLorviLin will report any slide or shape inserted from the library that have been modified since insertion.\r\nShould you choose to fix the warnings, the slides (or shapes) will be replaced by their new version in the library.";
                    Messages.PowerPoint.SlideCheck.Description.PunctuationSpacing = "LorviLin will report any invalid spacing around commas, full stops, question marks, exclamation marks, colons and semicolons.\r\nIf the punctuation rule is dependent on language, LorviLin will use the shape proofing language to decide on which rule to use.";
                    Messages.PowerPoint.SlideCheck.Description.HighLightedText = "Highlighted text is probably there to emphasize unfinished work or recent modifications. LorviLin will report each occurrence.";
                    // {0} is the object, {1} its date, and "\r\n" starts the note about a newer
                    // version on the next line; the slide variant below has the same layout.
                    Messages.PowerPoint.SlideCheck.ExtendedContext.LibraryShapeOutdated = "Shape {0} version dates from {1}.\r\nA new version is available in the library.";
                    Messages.PowerPoint.SlideCheck.ExtendedContext.LibrarySlideOutdated = "Slide {0} version dates from {1}.\r\nA new version is available in the library.";
                    // {0} takes a side name from the members below and {1} a gap: "Top" and 3 give
                    // "Top ±3pt".
                    Messages.PowerPoint.SlideCheck.Context.ShapeAlignment = "{0} ±{1}pt";
                    Messages.PowerPoint.SlideCheck.Context.TopAlignment = "Top";
                    Messages.PowerPoint.SlideCheck.Context.LeftAlignment = "Left";
                    Messages.PowerPoint.SlideCheck.Context.BottomAlignment = "Bottom";
                    Messages.PowerPoint.SlideCheck.Context.RightAlignment = "Right";
                    Messages.PowerPoint.SlideCheck.Context.Height = "Height";
                    Messages.PowerPoint.SlideCheck.Context.Width = "Width";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.FullStop = "Full Stop";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.Comma = "Comma";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.OpeningParenthesis = "Opening Parenthesis";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.ClosingParenthesis = "Closing Parenthesis";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.QuestionMark = "Question Mark";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.ExclamationMark = "Exclamation Mark";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.Colon = "Colon";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.SemiColon = "SemiColon";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.InEnglish = "in English";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.InFrench = "in French";
                    // {0} is a punctuation name and {1} a language phrase, e.g. "Comma in English:
                    // No space before, one space after". The English templates put the colon
                    // directly after the language, with no space before it.
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleNoSpaceBeforeOneSpaceAfter = "{0} {1}: No space before, one space after";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleOneSpaceBeforeOneSpaceAfter = "{0} {1}: One space before, one space after";
                    Messages.PowerPoint.SlideCheck.Context.PunctuationSpacing.RuleOneSpaceBeforeNoSpaceAfter = "{0} {1}: One space before, no space after";
                    Messages.PowerPoint.SlideCheck.SolutionContext.LibraryItemOutdated = "Version from {0}";
                    Messages.PowerPoint.SlideCheck.SolutionContext.ShapeAlignment = "Align on {0}pt";
                    // {0} is a side name and {1} a position, e.g. "Resize and align on Left:
                    // 40pt".
                    Messages.PowerPoint.SlideCheck.SolutionContext.ShapeResizeAlignment = "Resize and align on {0}: {1}pt";
                    Messages.PowerPoint.SlideCheck.WarningType.EmptyPlaceholder = "Empty Placeholder";
                    Messages.PowerPoint.SlideCheck.WarningType.DoubleSpace = "Double Space";
                    Messages.PowerPoint.SlideCheck.WarningType.FontDeviatesFromLayout = "Style deviates from layout";
                    Messages.PowerPoint.SlideCheck.WarningType.NonCompliantFont = "Non compliant font";
                    Messages.PowerPoint.SlideCheck.WarningType.ShapeAlignment = "Misaligned Shapes";
                    Messages.PowerPoint.SlideCheck.WarningType.LibraryShapeOutdated = "Library Object Outdated";
                    Messages.PowerPoint.SlideCheck.WarningType.LibrarySlidesOutdated = "Library Slides Outdated";
                    Messages.PowerPoint.SlideCheck.WarningType.PunctuationSpace = "Punctuation spacing";
                    Messages.PowerPoint.SlideCheck.WarningType.HighlightedText = "Highlighted Text";
                    Messages.PowerPoint.SlideCheck.WarningType.NonCompliantFontPlaceHolder = "Choose Font";
                    Messages.PowerPoint.TemplateManager.TemplateManagerTitle = "Create, edit and organize your presentation templates";
                    Messages.PowerPoint.TemplateManager.Name = "Name";
                    Messages.PowerPoint.TemplateManager.LastEditionDate = "Last edition date";
                    // Default and ReadyToBePublished begin with a space so they can follow a
                    // template name, e.g. "Standard (default)".
                    Messages.PowerPoint.TemplateManager.Default = " (default)";
                    Messages.PowerPoint.TemplateManager.ReadyToBePublished = " (Ready to be published)";
                    Messages.PowerPoint.TemplateManager.MoveUp = "Move up";
                    Messages.PowerPoint.TemplateManager.MoveDown = "Move down";
                    Messages.PowerPoint.TemplateManager.SetAsDefault = "Set as default";
                    Messages.PowerPoint.TemplateManager.EditJsonConfiguration = "Edit Json Configuration";
                    Messages.PowerPoint.TemplateManager.TemplateAlreadyBeingEdited = "Template is already being edited.";
                    // {0} is the presentation to close, in escaped quotes.
                    Messages.PowerPoint.TemplateManager.TemplateAlreadyBeingEditedDetails = "Please close presentation \"{0}\" and retry.";
                    Messages.PowerPoint.TemplateManager.DeleteTooltip = "Delete template";
                    Messages.PowerPoint.TemplateManager.ConfirmTemplateDeletionWindowTitle = "Delete template";
                    // {0} is the template name in quotes; "\n" puts the question on a second line.
                    Messages.PowerPoint.TemplateManager.ConfirmTemplateDeletionDetails = "You are about to delete template \"{0}\".\nAre you sure you wish to proceed?";
                    Messages.PowerPoint.TemplateManager.EditTooltip = "Edit the template's default presentation";
                    Messages.PowerPoint.TemplateManager.EditDefaultPresentations = "Edit default presentations";
                    Messages.PowerPoint.TemplateManager.RenameTemplateTitle = "Rename template";
                    Messages.PowerPoint.TemplateManager.AddDynamicTemplateFromFolderTooltip = "Add dynamic template from folder (integrators only)";
                    Messages.PowerPoint.TemplateManager.TemplateNameAlreadyExists = "A template with the same name already exists.";
                    Messages.PowerPoint.TemplateManager.CannotDeleteOpenTemplate = "Cannot delete template because it is open";
                    Messages.PowerPoint.TemplateManager.CannotRenameOpenTemplate = "Cannot rename template because it is open";
                    Messages.PowerPoint.TemplateManager.CannotMoveOpenTemplate = "Cannot move template because it is open";
                    Messages.PowerPoint.TemplateManager.CouldNotCreateTemplate = "Could not create template";
                    Messages.PowerPoint.TemplateManager.CouldNotReplaceTemplate = "Could not replace template";
                    Messages.PowerPoint.TemplateManager.CouldNotSaveTemplate = "Could not save template";
                    Messages.PowerPoint.TemplateManager.TooManyTemplatesError = "The template list is full.";
                    Messages.PowerPoint.TemplateManager.NoActivePresentationError = "There is no active presentation.";
                    Messages.PowerPoint.TemplateManager.ReplaceWithActivePresentation = "Replace with active presentation";
                    Messages.PowerPoint.TemplateManager.ReplaceWithActivePresentationTooltip = "Replace the template with the active presentation";
                    Messages.PowerPoint.TemplateManager.AddDynamicTemplate = "Add a Dynamic Template";
                    Messages.PowerPoint.TemplateManager.AddFromFolder = "Add From Folder";
                    Messages.PowerPoint.TemplateManager.CreateFromPresentation = "Create from presentation";
                    Messages.PowerPoint.TemplateManager.CreateFromPresentationTooltip = "Create a template from presentation";
                    Messages.PowerPoint.TemplateManager.DynamicTemplate = "Dynamic Template 🛠";
                    Messages.PowerPoint.TemplateManager.DynamicTemplateTooltip = "Add a dynamic template from current presentation or from a folder (integrators only)";
                    Messages.PowerPoint.TemplateManager.Cancel = "Cancel";
                    Messages.PowerPoint.TemplateManager.TemplateDescription = "Description";
                    Messages.PowerPoint.TemplateManager.TemplateConfigurationFile = "Configuration";
                    Messages.PowerPoint.TemplateManager.EditTemplateTooltip = "Edit template presentation";
                    // Joined with the char '\n', which C# turns into part of the resulting string,
                    // so each requirement is on its own line and starts with a placeholder, {0}
                    // then {1}.
                    Messages.PowerPoint.TemplateManager.MissingTemplateOrConfig = "Incorrect folder content:" + '\n' +
                                                                                  "To create a dynamic template, you need:" + '\n' +
                                                                                  "{0} at least one potx template;" + '\n' +
                                                                                  "{1} wizardConfiguration.json file.";
                    // Same layout with three requirement lines and placeholders {0}, {1} and {2},
                    // one per required file.
                    Messages.PowerPoint.TemplateManager.IncorrectFolderContent = "Incorrect folder content:" + '\n' +
                                                                                 "To create a dynamic template, you need:" + '\n' +
                                                                                 "{0} a png image to use as a thumbnail (thumbnail.png);" + '\n' +
                                                                                 "{1} at least one potx template;" + '\n' +
                                                                                 "{2} wizardConfiguration.json file.";
                    Messages.PowerPoint.TemplateManager.SetUpAgenda = "Set up Agenda";
                    Messages.PowerPoint.TemplateManager.PleaseSetUpAgenda = "Please set up an Agenda before creating a new template.";
                    Messages.PowerPoint.TemplateManager.PleaseRepairFooters = "The template could not be created. Please fix the error in your footers.";
                    Messages.PowerPoint.TemplateManager.CreateTemplate = "Create template";
                    Messages.PowerPoint.TemplateManager.NewTemplate = "New template";
                    Messages.PowerPoint.TemplateManager.TemplateDetails = "Template details";
                    Messages.PowerPoint.TemplateManager.RestoreLastVersion = "Restore last version";
                    Messages.PowerPoint.TemplateManager.RestoreLastPublishedVersion = "Restore last published version";
                    Messages.PowerPoint.TemplateManager.CannotRestoreOpenTemplate = "Cannot restore template because it is open";
                    Messages.PowerPoint.TemplateManager.GeneralTemplates = "General Templates";
                    Messages.PowerPoint.TemplateManager.EveryoneHasAccess = "Everyone in your organization has access to these templates.";
                    Messages.PowerPoint.TemplateManager.UsersNeedAccessToLibrary = "Templates only visible for users with access to the library: ";
                    // LibraryPathFormat and TemplateLocation each take a path or location in {0}
                    // after a colon.
                    Messages.PowerPoint.TemplateManager.LibraryPathFormat = "Library path: {0}";
                    Messages.PowerPoint.TemplateManager.MoveToOtherLocation = "Move to other location";
                    Messages.PowerPoint.TemplateManager.Move = "Move";
                    Messages.PowerPoint.TemplateManager.To = "To";
                    Messages.PowerPoint.TemplateManager.MoveTemplate = "Move template";
                    Messages.PowerPoint.TemplateManager.TemplateLocation = "Location: {0}";
                    Messages.PowerPoint.TemplateManager.SelectALocation = "Select a location";
                    Messages.PowerPoint.TemplateManager.NoTemplatesInLibrary = "There are no templates in this library.";
                    Messages.PowerPoint.TemplateManager.CreateOrMoveTemplate = "Create one from current presentation or move a template here from another library.";
                    // Four arguments: template, source, destination and reason. The string adds
                    // the final period after {3}, so a reason should come without one.
                    Messages.PowerPoint.TemplateManager.MoveFailed = "Could not move template \"{0}\" from location \"{1}\" to \"{2}\". {3}.";
                    Messages.PowerPoint.TemplateManager.CannotMoveDynamicTemplate = "Cannot move dynamic template.";
                    Messages.PowerPoint.TemplateManager.DiscoverHowToShareTemplates = "Discover how to share templates with specific user groups";
                    Messages.PowerPoint.TemplateManager.SelectATemplate = "Select a template";
                    Messages.PowerPoint.TemplateManager.MoveATemplateToALibrary = "Move a template to a library bound to user groups. Only the user groups that have access to this library will see the template.";
                    Messages.PowerPoint.TemplateManager.PublishChanges = "Publish";
                    Messages.PowerPoint.TemplateManager.PublishTooltipTitle = "Publish your changes";
                    Messages.PowerPoint.TemplateManager.PublishTooltip = "Publish your changes to everyone within your company. When other LorviLin users next restart Excel/Word/PowerPoint, changes will automatically be installed.";
                    Messages.PowerPoint.TemplateManager.PublishMyChanges = "Publish my changes";
                    Messages.PowerPoint.TemplateManager.MyChanges = "My changes";
                    Messages.PowerPoint.TemplateManager.SummarizeYourChanges = "Summarize your changes";
                    // Leading " - " lets it follow a template name to mark it deleted, e.g.
                    // "Standard - deleted".
                    Messages.PowerPoint.TemplateManager.Deleted = " - deleted";
                    Messages.PowerPoint.LockedSlides.SlideLocked = "This slide is locked.";
                    Messages.PowerPoint.LockedSlides.Unlock = "Unlock";
                    Messages.PowerPoint.LockedSlides.SlideLockedByAdmin = "This slide is locked by your administrator.";
                    Messages.PowerPoint.AiPane.AiPaneTitle = "AI Pane";
                    Messages.PowerPoint.AiPane.AiInput = "Input";
                    Messages.PowerPoint.AiPane.AiSuggestion = "AI Suggestion";
                    Messages.PowerPoint.AiPane.ApiKey = "API Key:";
                    Messages.PowerPoint.AiPane.DallEAndGpt4ApiKey = "Dall⸳E 3 And GPT 4 API Key:";
                    Messages.PowerPoint.AiPane.PictureHistory = "Picture History";
                    Messages.PowerPoint.AiPane.AiModelUrl = "AI Model URL:";
                    Messages.PowerPoint.AiPane.KeepKeySecret = "Please keep this key a secret!";
                    Messages.PowerPoint.AiPane.AiModel = "AI Model:";
                    Messages.PowerPoint.AiPane.GetInputFromSelection = "Get input from selection";
                    Messages.PowerPoint.AiPane.GetInputFromSelectionDescription = "Automatically fill the input field of the pane with the content you select.";
                    Messages.PowerPoint.AiPane.Generate = "Generate";
                    Messages.PowerPoint.AiPane.AiSuggestionHint = "The AI-generated content appears here";
                    Messages.PowerPoint.AiPane.PromptHint = "Write your own prompt here";
                    Messages.PowerPoint.AiPane.Generating = "Generating";
                    Messages.PowerPoint.AiPane.Copy = "Copy";
                    Messages.PowerPoint.AiPane.Regenerate = "Regenerate";
                    Messages.PowerPoint.AiPane.Gpt35TurboModelName = "gpt-35-turbo (recommended)";
                    Messages.PowerPoint.AiPane.DaVinci003ModelName = "text-davinci-003";
                    Messages.PowerPoint.AiPane.Gpt4ModelName = "gpt-4";
                    Messages.PowerPoint.AiPane.SelectAShape = "Please select a shape.";
                    Messages.PowerPoint.AiPane.SelectAShapeThatCanContainText = "Please select a shape that can contain text.";
                    // Embeds AiPaneTitle, assigned earlier in this branch, so it must stay below
                    // that assignment. With "AI Pane" it reads "Unauthorized access. Check your
                    // API key in the 'AI Pane' tab of the settings window."; English uses single
                    // quotes where French uses guillemets.
                    Messages.PowerPoint.AiPane.UnauthorizeApiKeyError = "Unauthorized access. Check your API key in the '" + Messages.PowerPoint.AiPane.AiPaneTitle + "' tab of the settings window.";
                    // The stored text ends with a period followed by a space, which is kept as is
                    // when the message is shown.
                    Messages.PowerPoint.AiPane.UnauthorizedOAuthGrantError = "Unauthorized access. Check access rights with your administrator. ";
                    // Ends the English branch. No default case follows, so unmatched codes leave
                    // the members untouched.
                    break;
            }
        }
    }
}
