' Builds one custom layout for table-of-contents slides and for section and sub-section divider
' slides in a PowerPoint deck. It does this by overriding hooks of ShapeDAL, the base class. The
' divider refresh methods walk the deck's sections or sub-sections in turn. Each one rebuilds a
' divider slide only when its content string has changed or an update is forced. It pastes the
' title template shapes and writes a navigation bar of section names along the bottom.
' FillSlideWithTocItems stacks title textboxes down the draw area through
' BulkInsertEveryTitleShape and its three insert helpers, then trims or splits the overflow into a
' second column and adds index boxes. Throughout, PowerPoint's default-shape formatting is swapped
' to template shapes and restored from throwaway 1x1 shapes afterwards.
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.TOCalgorithm.SpecificAlgoOptions
Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Engine.Tools.Extensions
Imports PPt = Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office.Core
Imports System.Math

Namespace PowerpointToolbox.TOCV3.CustomAlgo

    ''' <summary>
    ''' A ShapeDAL variant that reads its spacing and column positions from the inherited
    ''' CurrentPositions, and keeps PowerPoint shapes keyed by TocItem in dictionaries while it lays
    ''' out a slide.
    ''' </summary>
    Public Class PrivanexShapeDAL
        Inherits ShapeDAL

        ''' <summary>
        ''' Both refresh methods index the template dictionary with exactly these two keys, so each
        ''' divider template must supply a SECTIONTITLE shape of any type and a SUBSECTIONTITLE
        ''' shape that can hold text.
        ''' </summary>
        Public Overrides ReadOnly Property NecessarySecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
            Get
                ' The dictionary is built on first read and cached in the inherited backing field,
                ' so later reads return the same instance.
                If _NecessarySecDividerShapes Is Nothing Then
                    _NecessarySecDividerShapes = New Dictionary(Of String, TocTemplateShape.TemplateShapeType) _
                    From {
                        {"SECTIONTITLE", TocTemplateShape.TemplateShapeType.Any},
                        {"SUBSECTIONTITLE", TocTemplateShape.TemplateShapeType.TextContainer}
                    }
                End If
                Return _NecessarySecDividerShapes
            End Get
        End Property
        ''' <summary>
        ''' Holds the same two keys as the section divider list, because sub-section dividers paste
        ''' and fill the same pair of shapes.
        ''' </summary>
        Public Overrides ReadOnly Property NecessarySubSecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
            Get
                If _NecessarySubSecDividerShapes Is Nothing Then
                    _NecessarySubSecDividerShapes = New Dictionary(Of String, TocTemplateShape.TemplateShapeType) _
                    From {
                        {"SECTIONTITLE", TocTemplateShape.TemplateShapeType.Any},
                        {"SUBSECTIONTITLE", TocTemplateShape.TemplateShapeType.TextContainer}
                    }
                End If
                Return _NecessarySubSecDividerShapes
            End Get
        End Property


        ''' <summary>
        ''' Passes the presentation wrapper to the base class, which exposes it through Presentation
        ''' and PresentationAsTocItem.
        ''' </summary>
        Public Sub New(presentationAsTocItem As IPresentationAsTocItem)
            MyBase.New(presentationAsTocItem)
        End Sub


        ''' <summary>
        ''' Rebuilds each section divider slide: it computes the items the slide should list and
        ''' compares their string form with the one saved on the section. Only when the string
        ''' differs, or forceUpdate is True, are the TOC shapes replaced; otherwise only the slide
        ''' indexes in the existing shapes are refreshed.
        ''' </summary>
        Public Overrides Sub RefreshSectionDividers(
                sectionShapes As Dictionary(Of String, TocTemplateShape),
                statusDisplay As IStatusDisplay,
                Optional forceUpdate As Boolean = False,
                Optional displayWarningMessages As Boolean = True)

            Dim pptSlides = Presentation.Slides
            ' Every Section element becomes one divider slide, addressed through its
            ' currentSlideIndex in the Slides collection.
            Dim sections = PresentationAsTocItem.GetElementsOfType(TocItem.TocItemType.Section)

            ' With no sections there is no divider to refresh, so the Slides lookup and option
            ' reads below are skipped.
            If sections.Count = 0 Then
                Exit Sub
            End If

            Dim currentSectionItemsToInsert As List(Of TocItem)
            For Each section As Section In sections
                ' The section slide options filter the whole item tree down to what this section's
                ' divider displays, and the filter depends on the section passed in.
                currentSectionItemsToInsert = PresentationAsTocItem.tocOptions.SectionSlideOptions.ScreenItemsForDisplay(PresentationAsTocItem.TocItems, section, PresentationAsTocItem.tocOptions)
                ' Runs before the comparison below, so the listed items are brought up to date
                ' even when the slide itself is left untouched.
                ReminderShapesDAL.UpdateSlideItems(currentSectionItemsToInsert, Presentation, PresentationAsTocItem.tocOptions.AllowDuplicateTitleSlides)
                ReminderShapesDAL.SetSlideTitle(pptSlides(section.currentSlideIndex), PresentationAsTocItem.tocOptions.SectionSlideOptions.SlideTitle)
                ' The content string is the change detector, for example two divider refreshes
                ' with the same sub-section names give equal strings and skip the rebuild.
                Dim contentString = PresentationAsTocItem.tocOptions.ContentToString(currentSectionItemsToInsert)
                ' Unchanged content only needs its slide indexes corrected, since slides may have
                ' moved while titles stayed the same.
                If contentString = section.contentString AndAlso Not forceUpdate Then

                    UpdateSlideIndexesInShapes(pptSlides(section.currentSlideIndex), PresentationAsTocItem.tocOptions, Nothing)

                Else

                    ' Old TOC shapes are removed before the templates are pasted again, otherwise
                    ' each refresh would stack a new copy on the slide.
                    DeleteExistingTocShapes(pptSlides(section.currentSlideIndex))

                    ' Storing the new string here makes the next refresh with identical content
                    ' take the cheap branch above.
                    section.contentString = contentString

                    'Jira 2031: Update LorviLin status display in slides tree at toc update
                    SetStatusDisplayDetailsToSection(statusDisplay, section)

                    Dim slide = pptSlides(section.currentSlideIndex)
                    ' Both keys must be present in sectionShapes (see NecessarySecDividerShapes),
                    ' or the dictionary lookup throws KeyNotFoundException.
                    Dim sectionTitleShape = sectionShapes("SECTIONTITLE").PasteShape(slide, True)
                    Dim subSectionTitleShape = sectionShapes("SUBSECTIONTITLE").PasteShape(slide, True)

                    ' The navigation bar is drawn from the same filtered item list, with this
                    ' section framed as the current one.
                    FillNavigationBar(slide, currentSectionItemsToInsert, section)

                    'on rempli
                    With sectionTitleShape.TextFrame.TextRange
                        ' The section title shape shows only the section's own name.
                        .Text = section.Name

                        ' The nested With targets the sub-section shape's text while the outer
                        ' range stays the section title.
                        With subSectionTitleShape.TextFrame.TextRange
                            .Text = ""
                            ' Only SubSection items are written; sections and slides in the list
                            ' are skipped, so for items Section, SubA, Slide, SubB the text
                            ' becomes "SubA", a line break, then "SubB".
                            For Each item In currentSectionItemsToInsert
                                Select Case item.Type
                                    Case TocItem.TocItemType.SubSection
                                        ' A line break goes in only between names, so the first
                                        ' name starts the text with no empty leading line.
                                        If Not .Text = "" Then
                                            .Text += Environment.NewLine
                                        End If
                                        .Text += item.Name
                                End Select
                            Next
                        End With
                    End With
                End If
            Next

        End Sub

        ''' <summary>
        ''' Same change-detection and rebuild flow as RefreshSectionDividers, applied to each
        ''' sub-section divider. After rebuilding, the paragraph of the sub-section being refreshed
        ''' is made bold so it stands out among its siblings.
        ''' </summary>
        Public Overrides Sub RefreshSubSectionDividers(
                subSectionShapes As Dictionary(Of String, TocTemplateShape),
                statusDisplay As IStatusDisplay,
                Optional forceUpdate As Boolean = False,
                Optional displayWarningMessages As Boolean = True)
            Dim pptSlides = Presentation.Slides
            Dim subSections = PresentationAsTocItem.GetElementsOfType(TocItem.TocItemType.SubSection)
            If subSections.Count = 0 Then
                Exit Sub
            End If

            Dim currentItemsToInsert As List(Of TocItem)
            ' Each SubSection element owns one divider slide, reached through currentSlideIndex.
            For Each subSection As SubSection In subSections
                currentItemsToInsert = PresentationAsTocItem.tocOptions.SubSectionSlideOptions.ScreenItemsForDisplay(PresentationAsTocItem.TocItems, subSection, PresentationAsTocItem.tocOptions)
                ReminderShapesDAL.UpdateSlideItems(currentItemsToInsert, Presentation, PresentationAsTocItem.tocOptions.AllowDuplicateTitleSlides)
                ' The slide title comes from the sub-section slide options, not the section ones.
                ReminderShapesDAL.SetSlideTitle(pptSlides(subSection.currentSlideIndex), PresentationAsTocItem.tocOptions.SubSectionSlideOptions.SlideTitle)
                Dim contentString = PresentationAsTocItem.tocOptions.ContentToString(currentItemsToInsert)
                ' Unchanged content keeps the existing shapes and only refreshes their slide
                ' indexes, then moves to the next sub-section.
                If contentString = subSection.contentString AndAlso Not forceUpdate Then
                    UpdateSlideIndexesInShapes(pptSlides(subSection.currentSlideIndex), PresentationAsTocItem.tocOptions, Nothing)
                    Continue For
                End If
                ' Existing TOC shapes go first so the re-pasted templates do not pile up on
                ' repeated refreshes.
                DeleteExistingTocShapes(pptSlides(subSection.currentSlideIndex))
                subSection.contentString = contentString

                'Jira 2031: Update LorviLin status display in slides tree at toc update
                SetStatusDisplayDetailsToSection(statusDisplay, subSection)

                ' On affiche l'index, titres des items qui seront insérés suivant le type
                Dim slide = pptSlides(subSection.currentSlideIndex)
                ' Reads the same two template keys that NecessarySubSecDividerShapes requires.
                Dim sectionTitleShape = subSectionShapes("SECTIONTITLE").PasteShape(slide, True)
                Dim subSectionTitleShape = subSectionShapes("SUBSECTIONTITLE").PasteShape(slide, True)


                ' The navigation bar frames a box only when a section item in the list is the item
                ' passed as current here.
                FillNavigationBar(slide, currentItemsToInsert, subSection)

                'on rempli
                With sectionTitleShape.TextFrame.TextRange
                    ' A sub-section without a parent section leaves the section title shape blank
                    ' instead of failing on Nothing.
                    If subSection.ParentSection Is Nothing Then
                        .Text = ""
                    Else
                        .Text = subSection.ParentSection.Name
                    End If
                    ' Writes one paragraph per SubSection item in list order; the bolding pass
                    ' below counts paragraphs on that basis.
                    With subSectionTitleShape.TextFrame.TextRange

                        .Text = ""
                        For Each item In currentItemsToInsert
                            Select Case item.Type
                                Case TocItem.TocItemType.SubSection
                                    If Not .Text = "" Then
                                        .Text += Environment.NewLine
                                    End If
                                    .Text += item.Name
                            End Select
                        Next
                    End With
                End With
                ' Mise en Gras le titre de la sous-section courante
                With subSectionTitleShape.TextFrame.TextRange
                    ' Paragraph numbers in PowerPoint text ranges start at 1, and this counter
                    ' advances only on SubSection items to stay in step with the paragraphs
                    ' written above.
                    Dim iParagraph = 1
                    ' Walking the same list in the same order makes paragraph n match the n-th
                    ' SubSection item, for example SubA, SubB with SubB current gives paragraph 1
                    ' plain and paragraph 2 bold.
                    For Each item In currentItemsToInsert
                        Select Case item.Type
                            Case TocItem.TocItemType.SubSection
                                ' The match is by reference, so only the exact SubSection object
                                ' being refreshed is bolded.
                                If item Is subSection Then
                                    ' Mettre en gras
                                    .Paragraphs(iParagraph, -1).Font.Bold = True
                                Else
                                    .Paragraphs(iParagraph, -1).Font.Bold = False
                                End If
                                ' Non-SubSection items do not move the counter because they
                                ' produced no paragraph.
                                iParagraph = iParagraph + 1
                        End Select
                    Next
                End With

            Next
        End Sub

        ''' <summary>
        ''' Lays out one TOC slide. It inserts a title shape for every pending item, removes or
        ''' reflows what runs past the bottom of DRAWAREA, adds index boxes, then highlights the
        ''' current item. Items that could not be placed are appended back to itemsToInsert, so on
        ''' return that list holds exactly the items still to be placed.
        ''' </summary>
        Protected Overrides Sub FillSlideWithTocItems(
                slide As PPt.Slide,
                ByRef itemsToInsert As List(Of TocItem),
                algoShapes As AlgoShapesWrapper,
                options As TocContentOptions,
                currentItem As TocItem,
                drawCurrentOnTwoColumns As Boolean,
                forceTwoColumnDraw As Boolean)

            ' Slide = la slide
            ' itemsToInsert = ce qu'il reste à insérer
            ' algoTemporaryShapes = shapes templates de l'algo

            CurrentPositions.VerticalSpaceBeforeSection /= 2
            ' The section spacing is halved in place on CurrentPositions, and the sub-section
            ' spacing becomes half of the new value. For example 20 becomes 10 and 5; the insert
            ' helpers read these fields.
            CurrentPositions.VerticalSpaceBeforeSubSection = CurrentPositions.VerticalSpaceBeforeSection / 2

            ' Both stay Nothing when currentItem is Nothing, which the highlight step below uses
            ' to skip highlighting.
            Dim currentSection As Section = Nothing
            Dim currentSubSection As SubSection = Nothing
            ' Throws for slide-type current items, so only a section, a sub-section or Nothing
            ' passes through.
            SetCurrentSectionAndSubSection(currentItem, currentSubSection, currentSection)

            ' Clears earlier TOC shapes so the new layout does not overlap a previous one.
            DeleteExistingTocShapes(slide)
            ' The insertedXxx maps hold shapes of the current block in the single-column layout;
            ' the two-column split moves entries out of them into the nonCurrent maps.
            Dim insertedSectionShapes As New Dictionary(Of TocItem, PPt.Shape)
            ' nonCurrentXxx maps hold shapes kept in the left column by the two-column split, and
            ' the 2NDCOLUMN maps hold those moved to the right column.
            Dim nonCurrentSectionShapes As New Dictionary(Of TocItem, PPt.Shape)
            Dim nonCurrentSectionShapes2NDCOLUMN As New Dictionary(Of TocItem, PPt.Shape)
            Dim insertedSubSectionShapes As New Dictionary(Of TocItem, PPt.Shape)
            Dim nonCurrentSubSectionShapes As New Dictionary(Of TocItem, PPt.Shape)
            Dim nonCurrentSubSectionShapes2NDCOLUMN As New Dictionary(Of TocItem, PPt.Shape)
            Dim insertedSlideTitleShapes As New Dictionary(Of TocItem, PPt.Shape)
            Dim nonCurrentSlideTitleShapes As New Dictionary(Of TocItem, PPt.Shape)
            Dim nonCurrentSlideTitleShapes2NDCOLUMN As New Dictionary(Of TocItem, PPt.Shape)
            ' Every inserted shape in insertion order; the overflow code reads it by position from
            ' the end to find the last items drawn.
            Dim allInsertedShapes As New Dictionary(Of TocItem, PPt.Shape)
            ' Items whose shapes are deleted at the end and handed back to itemsToInsert.
            Dim itemsToCutOff As New List(Of TocItem)
            Dim shapeToInsert As PPt.Shape = Nothing

            Dim currentSlideShapes = slide.Shapes
            With currentSlideShapes
                ' These two 1x1 shapes take the default formatting as it stands on entry. Calling
                ' SetShapesDefaultProperties on them later restores that formatting after the
                ' template shapes have overridden it.
                Dim tempRect = .AddShape(Office.MsoAutoShapeType.msoShapeRectangle, 1, 1, 1, 1)
                Dim tempTextbox = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 1, 1, 1, 1)

                Dim sectionTemplateShape As PPt.Shape
                Dim subSectionTemplateShape As PPt.Shape
                Dim slideTemplateShape As PPt.Shape

                ' TemporaryShapes provide the formatting that new textboxes inherit, while
                ' AlgoShapes provide the sizes and the DRAWAREA bounds.
                sectionTemplateShape = algoShapes.TemporaryShapes("SECTIONTITLE")
                subSectionTemplateShape = algoShapes.TemporaryShapes("SUBSECTIONTITLE")
                slideTemplateShape = algoShapes.TemporaryShapes("SLIDETITLE")

                ' Recadrage de la bounding box sur la haut de la place disponible pour l'algo
                Dim currentTop As Double = algoShapes.AlgoShapes("DRAWAREA").Top

                ' The Try ensures the temporary shapes are deleted and the default formatting
                ' restored even if layout fails midway.
                Try

                    ' Insère la ligne qui entoure le no de section et le titre de la section
                    ' Insère le no de l'item et son titre et met à jour la variable "currentTop
                    currentTop =
                        BulkInsertEveryTitleShape _
                            (currentItem, currentSlideShapes, algoShapes, itemsToInsert, currentTop, allInsertedShapes,
                             sectionTemplateShape,
                             shapeToInsert, options, insertedSectionShapes, subSectionTemplateShape,
                             insertedSubSectionShapes,
                             slideTemplateShape, insertedSlideTitleShapes)
                    ' Kept as the full stack height before any trimming, because currentTop is
                    ' reused below.
                    Dim bottomOfInsertedShapes As Single = currentTop
                    ' When the stacked shapes end above DRAWAREA's bottom edge, nothing is trimmed
                    ' and every inserted item stays.
                    If bottomOfInsertedShapes > algoShapes.AlgoShapes("DRAWAREA").Bottom Then
                        ' Single-column mode trims from the tail; two-column mode reflows the
                        ' current section's items into two columns.
                        If drawCurrentOnTwoColumns = False Then
                            Dim ItemIndex As Integer = allInsertedShapes.Count - 1
                            Dim lastItem As TocItem
                            ' Drops items from the end until the top of the last dropped shape
                            ' fits. For example, with bottom 500 and last shapes at tops 460 and
                            ' 490 ending at 520, only the 490 item is cut, since 490 is within
                            ' 500.
                            Do While currentTop > algoShapes.AlgoShapes("DRAWAREA").Bottom
                                lastItem = allInsertedShapes.Keys(ItemIndex)
                                currentTop = allInsertedShapes(lastItem).Top
                                itemsToCutOff.Insert(0, lastItem)
                                ItemIndex -= 1
                            Loop
                        Else
                            ' On affiche en 2 colonnes
                            ' Mais on coupe en 2 par rapport à la limite de ce qui peut être affiché sur le DRAWAREA
                            ' On sépare données des sections et données de sous-section
                            ' On a le rapport de la taille restante
                            ' On récupère le top De la section courante
                            ' Hauteur totale de l'affichage dans l'algo
                            ' On calcule la hauteur en partant du bas
                            ' On inverse pour avoir les items en partant du bas
                            ' On supprime tous les items plus bas que l'item courant 
                            Dim sectionItemsToCutBeforeAtLeft As New List(Of TocItem)
                            ' Items after the current one that belong to its section, kept in
                            ' original order by inserting at position 0 while walking backwards.
                            Dim sectionItemsToDrawAfterLeft As New List(Of TocItem)
                            Dim currentColumnUsedHeight As Single = 0
                            ' Walks backwards from the last shape and stops at the current item,
                            ' so only items drawn after it are considered for reflow.
                            For ItemIndex = allInsertedShapes.Count - 1 To 0 Step -1
                                Dim toDrawAtLeft = allInsertedShapes.Keys(ItemIndex)
                                ' Reaching the current item ends the scan, so it and everything
                                ' before it keep their position.
                                If toDrawAtLeft Is currentItem Then
                                    ' on arrête le calcul, on a la hauteur utilisable pour TOUS les tocItems
                                    Exit For
                                End If
                                ' Current-section items go to the reflow list; items outside the
                                ' section are grouped to be shifted up later.
                                If toDrawAtLeft.IsPartOfCurrentSection Then
                                    sectionItemsToDrawAfterLeft.Insert(0, toDrawAtLeft)
                                Else
                                    ' Overwritten at each non-section item, so it ends as the
                                    ' distance from the topmost of them to the old stack bottom.
                                    currentColumnUsedHeight = bottomOfInsertedShapes - allInsertedShapes(toDrawAtLeft).Top
                                    sectionItemsToCutBeforeAtLeft.Insert(0, toDrawAtLeft)
                                End If
                            Next
                            ' Adds the gap that preceded the first non-section block, so the shift
                            ' later keeps that spacing.
                            If sectionItemsToCutBeforeAtLeft.Count > 0 Then
                                Select Case sectionItemsToCutBeforeAtLeft(0).Type
                                    Case TocItem.TocItemType.Section
                                        currentColumnUsedHeight += CurrentPositions.VerticalSpaceBeforeSection
                                    Case TocItem.TocItemType.SubSection
                                        currentColumnUsedHeight += CurrentPositions.VerticalSpaceBeforeSubSection
                                    Case TocItem.TocItemType.Slide
                                        currentColumnUsedHeight += CurrentPositions.VerticalSpaceBeforeSlide
                                End Select
                            End If
                            Dim topFirstItemToCut As Single
                            Dim availableHeight As Single
                            ' The first current-section item after the current one anchors the top
                            ' of both columns.
                            If sectionItemsToDrawAfterLeft.Count > 0 Then
                                topFirstItemToCut = allInsertedShapes(sectionItemsToDrawAfterLeft(0)).Top
                                'Hauteur à retrancher : hauteur utilisée de la colonne de gauche + top du premier item
                                availableHeight = algoShapes.AlgoShapes("DRAWAREA").Bottom - _
                                                        currentColumnUsedHeight - _
                                                        topFirstItemToCut
                            Else
                                ' A negative height marks that there is nothing to reflow, which
                                ' sends every trailing item to the cut list.
                                availableHeight = -1
                            End If
                            'Ok calcul fait : sectionItemsToCutBeforeAtLeft fait partie du bloc de gauche
                            ' Les items suivants vont dans la seconde colonne
                            ' On calcule les hauteurs possibles
                            If availableHeight < 0 Then
                                ' Pas assez de place sur la seconde colonne. Tout est rejeté.
                                itemsToCutOff.AddRange(sectionItemsToDrawAfterLeft)
                                ' Both groups are cut, so the slide ends at the current item and
                                ' the rest returns to itemsToInsert.
                                itemsToCutOff.AddRange(sectionItemsToCutBeforeAtLeft)
                            Else
                                ' Reflow starts at the anchor top in the left column. Each shape
                                ' is moved, measured and spaced in turn until it crosses anchor
                                ' top plus availableHeight.
                                currentTop = topFirstItemToCut
                                ' Tracks the highest top used in either column, which later
                                ' decides where the trailing non-section items are moved to.
                                Dim maxTopInSecondColumn As Single = 0
                                Dim passedToSeconColumn As Boolean = False
                                Dim stopParsingList As Boolean = False
                                Dim subStopIndex As Integer = 0
                                ' Ends when every reflow item is placed or when the right column
                                ' overflows.
                                While subStopIndex <= sectionItemsToDrawAfterLeft.Count - 1 AndAlso Not stopParsingList
                                    maxTopInSecondColumn = Max(maxTopInSecondColumn, currentTop)
                                    Dim currentTocItem = sectionItemsToDrawAfterLeft(subStopIndex)
                                    ' Reuses the existing shape and only moves or resizes it, so
                                    ' its text and formatting stay as inserted.
                                    shapeToInsert = allInsertedShapes(currentTocItem)
                                    shapeToInsert.Top = currentTop
                                    If Not passedToSeconColumn Then
                                        ' In the left column the shape keeps its left edge and is
                                        ' narrowed to end at RightForLeftTitleShapes.
                                        shapeToInsert.Width = CurrentPositions.RightForLeftTitleShapes - shapeToInsert.Left
                                    Else
                                        'Place le shape en colonne de droite
                                        If currentItem Is Nothing Then
                                            ' Moves the shape to the right column while keeping
                                            ' its indent relative to the level base. For example,
                                            ' left 100 with base 80 and LeftRightColumn 400 gives
                                            ' 420.
                                            shapeToInsert.Left = CurrentPositions.LeftRightColumn + (shapeToInsert.Left - CurrentPositions.LeftNumLevel1)
                                        Else
                                            shapeToInsert.Left = CurrentPositions.LeftRightColumn + (shapeToInsert.Left - Min(CurrentPositions.LeftNumLevel2, CurrentPositions.LeftTitleLevel1))
                                        End If

                                        shapeToInsert.Width = CurrentPositions.RightTitleShapes - shapeToInsert.Left
                                    End If
                                    ' Advances by the shape's height; the spacing before the next
                                    ' item is added further down only when the shape fits.
                                    currentTop += ShapeDAL.GetShapeHeight(shapeToInsert)
                                    subStopIndex += 1
                                    ' Crossing the limit in the left column restarts at the anchor
                                    ' top in the right column. Crossing it in the right column
                                    ' stops the reflow.
                                    If currentTop > topFirstItemToCut + availableHeight Then
                                        If Not passedToSeconColumn Then
                                            'On change de colonne
                                            passedToSeconColumn = True
                                            currentTop = topFirstItemToCut
                                            ' Steps back one so the item that overflowed the left
                                            ' column is placed again at the top of the right
                                            ' column.
                                            subStopIndex -= 1
                                        Else
                                            ' Tout est trop haut ... on arrête le calcul
                                            stopParsingList = True
                                        End If
                                    Else
                                        ' Déplacer dans deux groupes d'items (sectionItemsToCutBeforeAtLeft et sectionItemsToCutAfterLeft)
                                        Select Case currentTocItem.Type
                                            ' Moves a fitted shape out of the inserted maps into
                                            ' the left or right column map, which controls which
                                            ' index position it gets.
                                            Case TocItem.TocItemType.SubSection
                                                insertedSubSectionShapes.Remove(currentTocItem)
                                                If passedToSeconColumn Then
                                                    nonCurrentSubSectionShapes2NDCOLUMN.Add(currentTocItem, shapeToInsert)
                                                Else
                                                    nonCurrentSubSectionShapes.Add(currentTocItem, shapeToInsert)
                                                End If
                                            Case TocItem.TocItemType.Slide
                                                insertedSlideTitleShapes.Remove(currentTocItem)
                                                If passedToSeconColumn Then
                                                    nonCurrentSlideTitleShapes2NDCOLUMN.Add(currentTocItem, shapeToInsert)
                                                Else
                                                    nonCurrentSlideTitleShapes.Add(currentTocItem, shapeToInsert)
                                                End If
                                            Case TocItem.TocItemType.Section
                                                insertedSectionShapes.Remove(currentTocItem)
                                                If passedToSeconColumn Then
                                                    nonCurrentSectionShapes2NDCOLUMN.Add(currentTocItem, shapeToInsert)
                                                Else
                                                    nonCurrentSectionShapes.Add(currentTocItem, shapeToInsert)
                                                End If
                                        End Select
                                        'Ajoute de l'espace après le dernier
                                        If subStopIndex <= sectionItemsToDrawAfterLeft.Count - 1 Then
                                            ' The gap depends on the type of the next item,
                                            ' matching the spacing used during insertion.
                                            Select Case sectionItemsToDrawAfterLeft(subStopIndex).Type
                                                Case TocItem.TocItemType.SubSection
                                                    currentTop += CurrentPositions.VerticalSpaceBeforeSubSection
                                                Case TocItem.TocItemType.Slide
                                                    currentTop += CurrentPositions.VerticalSpaceBeforeSlide
                                                Case TocItem.TocItemType.Section
                                                    currentTop += CurrentPositions.VerticalSpaceBeforeSection
                                            End Select

                                        End If
                                    End If
                                End While
                                ' After a right-column overflow the index has moved past the
                                ' overflowing item; stepping back includes it in the cut range.
                                If stopParsingList Then
                                    subStopIndex -= 1  ' posé via un IF ... c'est l'autre qui a la poisse cette fois
                                End If
                                ' Everything from the stop index onwards did not fit and is cut.
                                For d = subStopIndex To sectionItemsToDrawAfterLeft.Count - 1
                                    Dim currentTocItem = sectionItemsToDrawAfterLeft(d)
                                    itemsToCutOff.Add(currentTocItem)
                                Next
                                ' Je dois ajouter l'espacement
                                ' C'est un traitement en deux temps. D'abbord le premier passage avec 
                                For Each currentTocItem In sectionItemsToCutBeforeAtLeft
                                    ' Shifts the trailing non-section items up by one amount,
                                    ' keeping their relative gaps. For example, stack bottom 600,
                                    ' first such item at 450 with spacing 10 (used height 160) and
                                    ' max top 300 shift by 140, so that item moves to 310.
                                    allInsertedShapes(currentTocItem).Top -= (bottomOfInsertedShapes - currentColumnUsedHeight - maxTopInSecondColumn)
                                Next
                                sectionItemsToCutBeforeAtLeft.Clear()
                                sectionItemsToDrawAfterLeft.Clear()

                            End If
                        End If
                    End If
                    ' Each cut item's shape is deleted and removed from every map, so the index
                    ' loops below never see it.
                    For Each currentTocItem In itemsToCutOff
                        allInsertedShapes(currentTocItem).Delete()
                        allInsertedShapes.Remove(currentTocItem)
                        insertedSectionShapes.Remove(currentTocItem)
                        insertedSubSectionShapes.Remove(currentTocItem)
                        insertedSlideTitleShapes.Remove(currentTocItem)
                        ' Putting the item back in itemsToInsert leaves it pending for whoever
                        ' calls this method.
                        itemsToInsert.Add(currentTocItem)
                    Next

                    ' -->
                    ' Affichage des index

                    Dim sectionIndexShape2NC As PPt.Shape = Nothing
                    ' Filled only by the index loops below and then passed to the highlight
                    ' helpers.
                    Dim sectionIndexShape As PPt.Shape = Nothing
                    Dim SecSlideIndexShape As PPt.Shape = Nothing
                    Dim subSectionIndexShape2NC As PPt.Shape = Nothing
                    Dim subSectionIndexShape As PPt.Shape = Nothing
                    Dim subSectionIndexShapeNC As PPt.Shape = Nothing

                    ' Index boxes are drawn only when the custom algorithm options ask for slide
                    ' indexes.
                    If options.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSlideIndex Then

                        Dim indexTemplateShape As PPt.Shape
                        Dim shapeIndexWidth As Single
                        Dim shapeIndexHeight As Single

                        ' Sections

                        indexTemplateShape = algoShapes.TemporaryShapes("SECTIONINDEX")
                        ' Index boxes take their size from the SECTIONINDEX area and are
                        ' bottom-aligned with the title shape they label.
                        shapeIndexWidth = algoShapes.AlgoShapes("SECTIONINDEX").Width
                        shapeIndexHeight = algoShapes.AlgoShapes("SECTIONINDEX").Height
                        ' New textboxes from here on inherit the section index template's
                        ' formatting.
                        indexTemplateShape.SetShapesDefaultProperties()

                        ' Sections still in the single-column block get an index at LeftSlideIndex
                        ' plus an underline rule.
                        For ItemIndex = 0 To insertedSectionShapes.Count - 1

                            Dim indexedItem = insertedSectionShapes.Keys(ItemIndex)

                            shapeToInsert =
                                .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                            CurrentPositions.LeftSlideIndex,
                                            PptShapeExtensions.Bottom(insertedSectionShapes(indexedItem)) - shapeIndexHeight,
                                            shapeIndexWidth, shapeIndexHeight)
                            ' The last argument tells FillSlideIndex to format the index as
                            ' non-current when the item lies outside the current section.
                            FillSlideIndex(shapeToInsert, indexedItem, indexedItem.IsPartOfCurrentSection = False, options)

                            ' SI la section est la section courante, modifie le trait plus bas
                            If indexedItem Is currentSection Then
                                sectionIndexShape2NC = insertedSectionShapes(indexedItem)
                                SecSlideIndexShape = shapeToInsert
                            End If

                            ' A fixed horizontal rule from x 90 to 660 along the title's bottom
                            ' edge, in a weight of 1.5 points.
                            shapeToInsert =
                                .AddLine(90, PptShapeExtensions.Bottom(insertedSectionShapes(indexedItem)), 660, PptShapeExtensions.Bottom(insertedSectionShapes(indexedItem)))
                            With shapeToInsert.Line
                                .Weight = 1.5
                                .ForeColor.RGB = RGB(171, 63, 87)
                            End With
                            ' Tagged with the same TOCSHAPE key and value as the title shapes.
                            shapeToInsert.Tags.Add("TOCSHAPE", "AA")

                        Next

                        ' Sections left in the left column by the split use LeftForLeftSlideIndex
                        ' and get no rule.
                        For ItemIndex = 0 To nonCurrentSectionShapes.Count - 1

                            Dim indexedItem = nonCurrentSectionShapes.Keys(ItemIndex)

                            ' Left-column items use the left-column index position so the index
                            ' sits beside the narrowed title.
                            shapeToInsert = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                        CurrentPositions.LeftForLeftSlideIndex,
                                                        PptShapeExtensions.Bottom(nonCurrentSectionShapes(indexedItem)) - shapeIndexHeight, shapeIndexWidth,
                                                        shapeIndexHeight)
                            FillSlideIndex(shapeToInsert, indexedItem, indexedItem.IsPartOfCurrentSection = False, options)

                            ' SI la section est la section courante, modifie le trait plus bas
                            If indexedItem Is currentSection Then
                                sectionIndexShape2NC = nonCurrentSectionShapes(indexedItem)
                                SecSlideIndexShape = shapeToInsert
                            End If

                        Next

                        ' Right-column sections use LeftSlideIndex, like single-column items.
                        For ItemIndex = 0 To nonCurrentSectionShapes2NDCOLUMN.Count - 1

                            Dim indexedItem = nonCurrentSectionShapes2NDCOLUMN.Keys(ItemIndex)

                            shapeToInsert = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                        CurrentPositions.LeftSlideIndex,
                                                        PptShapeExtensions.Bottom(nonCurrentSectionShapes2NDCOLUMN(indexedItem)) - shapeIndexHeight, shapeIndexWidth,
                                                        shapeIndexHeight)
                            FillSlideIndex(shapeToInsert, indexedItem, indexedItem.IsPartOfCurrentSection = False, options)

                            ' SI la section est la section courante, modifie le trait plus bas
                            If indexedItem Is currentSection Then
                                sectionIndexShape2NC = nonCurrentSectionShapes2NDCOLUMN(indexedItem)
                                SecSlideIndexShape = shapeToInsert
                            End If

                        Next

                        'Sous sections

                        indexTemplateShape = algoShapes.TemporaryShapes("SUBSECTIONINDEX")
                        ' Sub-section index boxes switch to the SUBSECTIONINDEX size and
                        ' formatting.
                        shapeIndexWidth = algoShapes.AlgoShapes("SUBSECTIONINDEX").Width
                        shapeIndexHeight = algoShapes.AlgoShapes("SUBSECTIONINDEX").Height
                        indexTemplateShape.SetShapesDefaultProperties()

                        ' The current sub-section's index box and title shape are recorded when
                        ' found, for the highlight step.
                        For ItemIndex = 0 To nonCurrentSubSectionShapes.Count - 1

                            Dim indexedItem = nonCurrentSubSectionShapes.Keys(ItemIndex)

                            shapeToInsert = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                        CurrentPositions.LeftForLeftSlideIndex,
                                                        PptShapeExtensions.Bottom(nonCurrentSubSectionShapes(indexedItem)) - shapeIndexHeight, shapeIndexWidth,
                                                        shapeIndexHeight)
                            FillSlideIndex(shapeToInsert, indexedItem, indexedItem.IsPartOfCurrentSection = False, options)


                            ' SI la SOUS-section est la sous-section courante, modifie le trait plus bas
                            If indexedItem Is currentSubSection Then
                                subSectionIndexShapeNC = shapeToInsert
                                subSectionIndexShape2NC = nonCurrentSubSectionShapes(indexedItem)
                            End If

                        Next

                        ' The bottom is computed from Top plus Height, which gives the same
                        ' alignment as the Bottom helper used elsewhere.
                        For ItemIndex = 0 To nonCurrentSubSectionShapes2NDCOLUMN.Count - 1

                            Dim indexedItem = nonCurrentSubSectionShapes2NDCOLUMN.Keys(ItemIndex)

                            shapeToInsert = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                        CurrentPositions.LeftSlideIndex,
                                                        nonCurrentSubSectionShapes2NDCOLUMN(indexedItem).Top +
                                                        nonCurrentSubSectionShapes2NDCOLUMN(indexedItem).Height - shapeIndexHeight,
                                                        shapeIndexWidth, shapeIndexHeight)
                            FillSlideIndex(shapeToInsert, indexedItem, indexedItem.IsPartOfCurrentSection = False, options)

                            ' SI la SOUS-section est la sous-section courante, modifie le trait plus bas
                            If indexedItem Is currentSubSection Then
                                subSectionIndexShapeNC = shapeToInsert
                                subSectionIndexShape2NC = nonCurrentSubSectionShapes2NDCOLUMN(indexedItem)
                            End If

                        Next

                        ' Sous-sections courante

                        For ItemIndex = 0 To insertedSubSectionShapes.Count - 1

                            ' Sub-sections still in the single-column block, positioned at
                            ' LeftSlideIndex.
                            Dim indexedItem = insertedSubSectionShapes.Keys(ItemIndex)

                            shapeToInsert = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                        CurrentPositions.LeftSlideIndex,
                                                        insertedSubSectionShapes(indexedItem).Top + insertedSubSectionShapes(indexedItem).Height -
                                                        shapeIndexHeight, shapeIndexWidth, shapeIndexHeight)
                            FillSlideIndex(shapeToInsert, indexedItem, indexedItem.IsPartOfCurrentSection = False, options)

                            ' SI la SOUS-section est la sous-section courante, modifie le trait plus bas
                            If indexedItem Is currentSubSection Then
                                subSectionIndexShapeNC = shapeToInsert
                                subSectionIndexShape2NC = insertedSubSectionShapes(indexedItem)
                            End If

                        Next

                        'Porte sur les slides

                        shapeIndexWidth = algoShapes.AlgoShapes("SLIDEINDEX").Width
                        ' Only the size changes to SLIDEINDEX; the formatting reapplied comes from
                        ' the sub-section index template still held in indexTemplateShape.
                        shapeIndexHeight = algoShapes.AlgoShapes("SLIDEINDEX").Height
                        indexTemplateShape.SetShapesDefaultProperties()

                        ' Slide items get index boxes but are never recorded for highlighting.
                        For ItemIndex = 0 To insertedSlideTitleShapes.Count - 1

                            Dim indexedItem = insertedSlideTitleShapes.Keys(ItemIndex)

                            shapeToInsert = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                        CurrentPositions.LeftSlideIndex,
                                                        PptShapeExtensions.Bottom(insertedSlideTitleShapes(indexedItem)) - shapeIndexHeight, shapeIndexWidth,
                                                        shapeIndexHeight)
                            FillSlideIndex(shapeToInsert, indexedItem, indexedItem.IsPartOfCurrentSection = False, options)

                        Next

                        ' Left-column slide items use the left-column index position.
                        For ItemIndex = 0 To nonCurrentSlideTitleShapes.Count - 1
                            Dim indexedItem = nonCurrentSlideTitleShapes.Keys(ItemIndex)

                            shapeToInsert = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                        CurrentPositions.LeftForLeftSlideIndex,
                                                        PptShapeExtensions.Bottom(nonCurrentSlideTitleShapes(indexedItem)) - shapeIndexHeight, shapeIndexWidth,
                                                        shapeIndexHeight)
                            FillSlideIndex(shapeToInsert, indexedItem, indexedItem.IsPartOfCurrentSection = False, options)
                        Next

                        ' Right-column slide items use LeftSlideIndex.
                        For ItemIndex = 0 To nonCurrentSlideTitleShapes2NDCOLUMN.Count - 1
                            Dim indexedItem = nonCurrentSlideTitleShapes2NDCOLUMN.Keys(ItemIndex)

                            shapeToInsert = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                        CurrentPositions.LeftSlideIndex,
                                                        PptShapeExtensions.Bottom(nonCurrentSlideTitleShapes2NDCOLUMN(indexedItem)) - shapeIndexHeight,
                                                        shapeIndexWidth, shapeIndexHeight)
                            FillSlideIndex(shapeToInsert, indexedItem, indexedItem.IsPartOfCurrentSection = False, options)
                        Next
                    End If

                    ' <--


                    'On trace la surbrillance sur courante

                    If Not currentItem Is Nothing Then
                        ' Resets default formatting before the highlight helpers add shapes, so
                        ' they do not inherit index formatting.
                        tempRect.SetShapesDefaultProperties()

                        tempTextbox.SetShapesDefaultProperties()


                        ' A current sub-section takes the sub-section highlight; otherwise the
                        ' current item is a section, since slide types were rejected earlier.
                        If Not currentSubSection Is Nothing Then
                            ' On ressort le shape index de la sous-section courante si auncun 
                            CustomizeCurrentItemSubSectionDivider(currentSubSection, subSectionIndexShape, subSectionIndexShape2NC, subSectionIndexShapeNC, options, sectionIndexShape, sectionIndexShape2NC, False)
                        Else
                            ' The last argument is False in both highlight calls.
                            CustomizeCurrentItemSectionDivider(currentItem, sectionIndexShape, sectionIndexShape2NC, SecSlideIndexShape, options, False)
                        End If
                    End If
                Catch
                    ' Rethrows unchanged; the Catch exists only so the Finally cleanup runs on the
                    ' way out.
                    Throw
                Finally
                    ' Restoring the defaults from the two shapes captured on entry keeps
                    ' formatting from leaking into shapes added later on any slide.
                    tempRect.SetShapesDefaultProperties()
                    tempTextbox.SetShapesDefaultProperties()
                    ' The temporary shapes are only carriers of formatting and must not remain on
                    ' the slide.
                    tempRect.Delete()
                    tempTextbox.Delete()

                    ' Clearing the maps drops only the references; the shapes stay on the slide.
                    insertedSectionShapes.Clear()
                    insertedSubSectionShapes.Clear()
                    insertedSlideTitleShapes.Clear()
                    nonCurrentSlideTitleShapes.Clear()
                    nonCurrentSubSectionShapes.Clear()
                    nonCurrentSlideTitleShapes2NDCOLUMN.Clear()
                    nonCurrentSubSectionShapes2NDCOLUMN.Clear()
                    allInsertedShapes.Clear()
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Consumes itemsToInsert from the front until it is empty, adding one title textbox per
        ''' item. Each type-specific helper adds the spacing for that type, places the textbox at
        ''' the running bottom and records it in its type map. The new bottom is returned and also
        ''' written back through the ByRef argument.
        ''' </summary>
        Private Function BulkInsertEveryTitleShape(currentItem As TocItem,
                                                   currentSlideShapes As PPt.Shapes,
                                                   algoShapesWrapper As AlgoShapesWrapper,
                                                   itemsToInsert As List(Of TocItem),
                                                   ByRef previouslyInsertedShapeBottom As Double,
                                                   insertedShapes As Dictionary(Of TocItem, PPt.Shape),
                                                   sectionShapeTemplate As PPt.Shape,
                                                   shapeToInsert As PPt.Shape,
                                                   ByRef options As TocContentOptions,
                                                   sectionShapes As Dictionary(Of TocItem, PPt.Shape),
                                                   subSectionShapeTemplate As PPt.Shape,
                                                   subSectionShapes As Dictionary(Of TocItem, PPt.Shape),
                                                   slideShapeTemplate As PPt.Shape,
                                                   slideTitleShapes As Dictionary(Of TocItem, PPt.Shape)) As Double
            ' The loop relies on removing the head item each pass; without that removal it would
            ' never end.
            While itemsToInsert.Count <> 0 ' Le nom "whitelist" correspond davantage
                ' la liste de ce qu'on peut
                ' afficher, où dans notre cas
                ' aussi cela sert de liste de
                ' ce qu'il reste à afficher.

                Dim currentItemToInsert = itemsToInsert(0)

                ' Only Section, SubSection and Slide items produce a shape; other types leave
                ' shapeToInsert as it was.
                Select Case currentItemToInsert.Type

                    Case TocItem.TocItemType.Section
                        InsertSectionShapeInTocSlide2(shapeToInsert, sectionShapes, currentItemToInsert, insertedShapes, sectionShapeTemplate, currentSlideShapes, previouslyInsertedShapeBottom, algoShapesWrapper, currentItem, options)

                    Case TocItem.TocItemType.SubSection
                        InsertSubSectionShapeInTocSlide(shapeToInsert, subSectionShapes, currentItemToInsert, insertedShapes, currentSlideShapes, previouslyInsertedShapeBottom, algoShapesWrapper, currentItem, options, subSectionShapeTemplate)

                    Case TocItem.TocItemType.Slide

                        InsertSlideTitleShapeInTocSlide(shapeToInsert, slideTitleShapes, currentItemToInsert, insertedShapes, currentSlideShapes, previouslyInsertedShapeBottom, algoShapesWrapper, options, slideShapeTemplate)

                End Select


                With shapeToInsert
                    ' The running bottom grows by the shape's height, so the next item starts
                    ' directly below after its spacing.
                    previouslyInsertedShapeBottom += GetShapeHeight(shapeToInsert)
                End With
                ' Insertion order in this map is what the overflow code walks backwards through.
                insertedShapes.Add(currentItemToInsert, shapeToInsert)

                ' Removes the item that was just placed; Remove drops the first equal entry, which
                ' here is the head.
                itemsToInsert.Remove(currentItemToInsert)
            End While

            ' Same value as the ByRef parameter; returned so the caller can assign it directly.
            Return previouslyInsertedShapeBottom
        End Function


        ''' <summary>
        ''' Adds one section title textbox spanning from LeftTitleLevel1 to RightTitleShapes at the
        ''' running bottom, then marks whether the section belongs to the current block.
        ''' </summary>
        Private Sub InsertSectionShapeInTocSlide2(ByRef shapeToInsert As PPt.Shape, sectionShapes As Dictionary(Of TocItem, PPt.Shape), itemToInsert As TocItem, insertedShapes As Dictionary(Of TocItem, PPt.Shape), sectionShapeTemplate As PPt.Shape, currentSlideShapes As PPt.Shapes, ByRef previouslyInsertedShapeBottom As Double, algoShapes As AlgoShapesWrapper, currentItem As TocItem, ByRef options As TocContentOptions)
            ' Convert.ToInt32(True) is 1, so the spacing is added before every shape except the
            ' first. For example, spacing 10 gives tops 0, h1 + 10, and so on.
            previouslyInsertedShapeBottom += CurrentPositions.VerticalSpaceBeforeSection * Convert.ToInt32(insertedShapes.Count <> 0)
            ' The new textbox inherits the section template's formatting, size aside.
            sectionShapeTemplate.SetShapesDefaultProperties()
            shapeToInsert = currentSlideShapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                          CurrentPositions.LeftTitleLevel1, previouslyInsertedShapeBottom,
                                                          CurrentPositions.RightTitleShapes - CurrentPositions.LeftTitleLevel1,
                                                          algoShapes.AlgoShapes("SECTIONTITLE").Height)
            ' A section counts as current when it is the current item, when it contains the
            ' current item as a child, or when there is no current item at all.
            itemToInsert.IsPartOfCurrentSection = itemToInsert Is currentItem OrElse CType(itemToInsert, Section).Children.Contains(currentItem) OrElse currentItem Is Nothing
            FillSectionTitle(shapeToInsert, CType(itemToInsert, Section), itemToInsert.IsPartOfCurrentSection = False, options)
            sectionShapes.Add(itemToInsert, shapeToInsert)
        End Sub

        ''' <summary>
        ''' Adds one sub-section title textbox indented by its level, then marks whether it belongs
        ''' to the current block.
        ''' </summary>
        Private Sub InsertSubSectionShapeInTocSlide(ByRef shapeToInsert As PPt.Shape, subSectionShapes As Dictionary(Of TocItem, PPt.Shape), itemToInsert As TocItem, insertedShapes As Dictionary(Of TocItem, PPt.Shape), currentSlideShapes As PPt.Shapes, ByRef previouslyInsertedShapeBottom As Double, algoShapes As AlgoShapesWrapper, currentItem As TocItem, ByRef options As TocContentOptions, subSectionShapeTemplate As PPt.Shape)
            ' Sub-section spacing uses the halved value set at the start of FillSlideWithTocItems.
            previouslyInsertedShapeBottom += CurrentPositions.VerticalSpaceBeforeSubSection * Convert.ToInt32(insertedShapes.Count <> 0)
            subSectionShapeTemplate.SetShapesDefaultProperties()
            ' The left edge comes from the item's level, so deeper sub-sections start further
            ' right and are narrower.
            Dim subSectionTitleLeft = CurrentPositions.GetSectionTitleLeftFromRank(itemToInsert.Level)
            shapeToInsert = currentSlideShapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                              subSectionTitleLeft, previouslyInsertedShapeBottom,
                                                          CurrentPositions.RightTitleShapes - subSectionTitleLeft,
                                                          algoShapes.AlgoShapes("SUBSECTIONTITLE").Height)
            ' A sub-section counts as current when it is the current item, when its parent is the
            ' current item, or when there is no current item. A sibling of the current sub-section
            ' therefore counts as non-current.
            itemToInsert.IsPartOfCurrentSection = (itemToInsert Is currentItem OrElse CType(itemToInsert, SubSection).ParentSection Is currentItem OrElse currentItem Is Nothing)
            FillSectionTitle(shapeToInsert, CType(itemToInsert, Section), itemToInsert.IsPartOfCurrentSection = False, options)
            subSectionShapes.Add(itemToInsert, shapeToInsert)
        End Sub

        ''' <summary>
        ''' Adds one slide title textbox indented by level. Slide titles are always treated as part
        ''' of the current block.
        ''' </summary>
        Private Sub InsertSlideTitleShapeInTocSlide(
                ByRef shapeToInsert As PPt.Shape,
                slideTitleShapes As Dictionary(Of TocItem, PPt.Shape),
                itemToInsert As TocItem,
                insertedShapes As Dictionary(Of TocItem, PPt.Shape),
                currentSlideShapes As PPt.Shapes,
                ByRef previouslyInsertedShapeBottom As Double,
                algoShapes As AlgoShapesWrapper,
                options As TocContentOptions,
                slideShapeTemplate As PPt.Shape)

            'Affiche le titre si non vide ou
            If String.IsNullOrEmpty(itemToInsert.Name) AndAlso Not options.ShowEmptySlideTitles Then
                Exit Sub
            End If


            ' The vertical gap is only added once an item will actually be drawn, so a skipped
            ' empty title adds no space.
            previouslyInsertedShapeBottom += CurrentPositions.VerticalSpaceBeforeSlide * Convert.ToInt32(insertedShapes.Count <> 0)

            slideShapeTemplate.SetShapesDefaultProperties()
            ' The left edge depends on the slide's level within the tree.
            Dim slideTitleLeft = CurrentPositions.GetSlideTitleLeftFromRank(itemToInsert.Level)
            shapeToInsert = currentSlideShapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal,
                                                          slideTitleLeft, previouslyInsertedShapeBottom,
                                                          CurrentPositions.RightTitleShapes - slideTitleLeft,
                                                          algoShapes.AlgoShapes("SLIDETITLE").Height)

            ' Slide items are never dimmed as non-current, and the two-column reflow treats them
            ' as current-section items.
            itemToInsert.IsPartOfCurrentSection = True
            FillSlideTitle(shapeToInsert, CType(itemToInsert, SlideAsTocItem))
            slideTitleShapes.Add(itemToInsert, shapeToInsert)
        End Sub


        ''' <summary>
        ''' Derives the current section and sub-section from the current item. A sub-section also
        ''' sets its parent as the current section, and slide-like types raise an error.
        ''' </summary>
        Private Shared Sub SetCurrentSectionAndSubSection(currentItem As TocItem, ByRef currentSubSection As SubSection, ByRef currentSection As Section)
            If currentItem IsNot Nothing Then
                Select Case currentItem.Type
                    ' These types cannot be the current item of a TOC slide, so reaching here
                    ' signals an unexpected state.
                    Case TocItem.TocItemType.Slide, TocItem.TocItemType.TocSlide, TocItem.TocItemType.TitleSlide, TocItem.TocItemType.PresAsTocItem
                        Throw New ErrorMessageException(Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior)
                    Case TocItem.TocItemType.Section
                        currentSection = currentItem
                    Case TocItem.TocItemType.SubSection
                        ' The sub-section's parent becomes the current section, which may be
                        ' Nothing when the sub-section has no parent.
                        currentSubSection = currentItem
                        currentSection = currentSubSection.ParentSection
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Writes a section or sub-section title into a shape and tags it as a TOC shape.
        ''' Non-current items are dimmed either by attenuation or with a fixed colour from the
        ''' custom options.
        ''' </summary>
        Protected Overrides Sub FillSectionTitle(
                shape As PPt.Shape,
                section As Section,
                formatAsNonCurrentItem As Boolean,
                ByRef options As TocContentOptions)

            ' Selon qu'un item appartient à une section courante ou non, la mise en forme n'est pas la même.
            With shape
                ' The tag marks the shape as TOC-generated alongside the other shapes tagged the
                ' same way.
                .Tags.Add("TOCSHAPE", "AA")
                With .TextFrame.TextRange
                    ' Section titles are upper-cased; sub-section titles keep their case.
                    If section.Type = TocItem.TocItemType.Section Then
                        .Text = section.Name.ToString.ToUpper
                    Else
                        .Text = section.Name.ToString
                    End If
                    ' Sub-sections get the configured prefix script in front of their title when
                    ' it is not empty.
                    If section.Type = TocItem.TocItemType.SubSection AndAlso
                        Not String.IsNullOrEmpty(options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSubSecTitle) Then
                        .Text = options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSubSecTitle & .Text
                    End If
                    ' Dimming applies only to items outside the current block.
                    If formatAsNonCurrentItem Then
                        Dim shapeFillFormat = shape.Fill
                        Dim shapeLineFormat = shapeFillFormat.ForeColor
                        Dim textRangeFont = .Font
                        Dim textColor = textRangeFont.Color
                        With options.CustomAlgoOptions.CustomBaseAlgoOptions
                            ' With no visible fill only the text colour can show the dimmed state.
                            ' With a visible fill the fill colour is passed to the attenuation, or
                            ' the fill is recoloured when a fixed colour is set.
                            If shapeFillFormat.Visible = Office.MsoTriState.msoFalse Then
                                If Not .myColorOfNonCurrentItems.UseFixedColor Then
                                    .nonCurrentItemAttenuation.FormatAsNonCurrentItem(Nothing, textColor)
                                Else
                                    textColor.RGB = .myColorOfNonCurrentItems.toRGB()
                                End If
                            Else
                                ' In the visible-fill branch the fixed colour goes to the fill
                                ' colour and the text colour is left unchanged.
                                If Not .myColorOfNonCurrentItems.UseFixedColor Then
                                    .nonCurrentItemAttenuation.FormatAsNonCurrentItem(shapeLineFormat, textColor)
                                Else
                                    shapeLineFormat.RGB = .myColorOfNonCurrentItems.toRGB()
                                End If
                            End If
                        End With
                    End If
                End With
            End With
        End Sub

        ''' <summary>
        ''' Draws a strip of section names along the bottom of the slide, built from the right edge
        ''' at 720 leftwards to 186. Each name links to its section's slide, and the current section
        ''' is framed.
        ''' </summary>
        Private Shared Sub FillNavigationBar(slide As PPt.Slide, itemsToInsert As List(Of TocItem), currentItem As TocItem)
            ' On va ajouter une autre zone de texte rectangulaire pour avoir
            ' pour remplacer la rectangle vide par une bordure intérieure part

            ' Ajout d'une rectangle pour remplacer le rectangle vide par une bordure intérieure plaine
            With slide.Shapes
                ' Captures the default formatting on entry so it can be restored once the
                ' navigation styling has been used.
                Dim tempRectangle = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 1, 1, 1, 1)

                ' Ajout jira 2160 : Rendre visible les liens hypertexte au chargement de la présentation
                Dim rectShape = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 186, 517, 534, 22)

                ' The text and the formatting below exist only to style a shape that is then made
                ' the default and deleted.
                Dim txtRangeNavBar = rectShape.TextFrame.TextRange
                txtRangeNavBar.Text = "ee" ' Make sure the shape doesn't auto-fit out of existence. That is,
                ' make sure the shape has two paragraphs. With shapes of max-2
                ' char width, 1 paragraph shapes seem to wont to autofit
                ' themselves to vertical null size.
                With rectShape.TextFrame
                    ' Margins, no word wrap and shape-to-fit autosize make each later box size
                    ' itself to its one line of text.
                    .MarginLeft = 8.5
                    .MarginRight = 8.5
                    .MarginTop = 3
                    .MarginBottom = 4
                    ' With the shape sized to its text, the width read after filling a box is what
                    ' moves the right edge along.
                    .AutoSize = PPt.PpAutoSize.ppAutoSizeShapeToFitText
                    .WordWrap = Office.MsoTriState.msoFalse
                    .VerticalAnchor = Office.MsoVerticalAnchor.msoAnchorMiddle
                    .HorizontalAnchor = Office.MsoHorizontalAnchor.msoAnchorCenter
                End With
                With txtRangeNavBar
                    .Font.Color.RGB = RGB(153, 85, 90)
                    .Font.Size = 11
                    .Font.Name = "Calibri"
                    .ParagraphFormat.Alignment = PPt.PpParagraphAlignment.ppAlignRight
                End With

                ' Every textbox added after this inherits the navigation styling; the carrier
                ' shape is then deleted.
                rectShape.SetShapesDefaultProperties()
                rectShape.Delete()

                'Obtention de la bonne liste
                'Affichage des no d'index + titre seulement dans le cas common

                Dim itemBand = itemsToInsert.Count - 1
                ' The right limit starts at 720 and decreases by each box's width. For example,
                ' boxes 120 and 150 wide bring it to 600 and then 450.
                Dim rightOfTitle As Single = 720
                ' Walks the items from last to first and stops once the strip passes x 186 or the
                ' items run out.
                While itemBand >= 0 AndAlso rightOfTitle >= 186
                    If itemsToInsert(itemBand).Type = TocItem.TocItemType.Section Then
                        ' Only Section items get a box; sub-sections and slides are skipped but
                        ' still consume a loop step.
                        rectShape = .AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 186, 517, rightOfTitle - 186, 22)
                        'Ajout jira 2160 : Numéro d'item du navbar comme attribut
                        rectShape.Tags.Add("TOCSHAPE", "A")
                        With rectShape.TextFrame.TextRange
                            ' The hyperlink added below points the box at the section's slide by
                            ' its SlideId and current index.
                            .Text = itemsToInsert(itemBand).Name ' Nom de la section courante insérée
                            With itemsToInsert(itemBand)
                                'Jira 2160 : Pouvoir cliquer sur un item de la NavBar pour changer la slide courante
                                LorviLin.Engine.PowerPoint.TOCV3.Algorithms.Base_Algo.Helpers.HyperlinkInShapeHelper.AddHyperlink(rectShape, .SlideId, .currentSlideIndex)
                            End With
                            ' Compared by reference; the framed box marks the item passed as
                            ' current.
                            If itemsToInsert(itemBand) Is currentItem Then
                                ' Encadre la section courante
                                With rectShape
                                    .Line.Style = Office.MsoLineStyle.msoLineSingle
                                    .Line.Weight = 2.0F
                                    .Line.ForeColor.RGB = RGB(155, 56, 78)
                                End With
                            End If
                        End With

                        ' Décale pour insérer le prochain "numéro" juste avant le trait
                        rightOfTitle -= rectShape.Width

                    End If
                    itemBand -= 1
                End While
                ' A box that pushed the right limit below 186 did not fit and is removed.
                If rightOfTitle < 186 Then
                    ' La dernière shape ajoutée dépasse à gauche : on la supprime
                    rectShape.Delete()
                End If
                ' Restores the defaults captured on entry and deletes the carrier, so later shapes
                ' no longer inherit the navigation styling.
                tempRectangle.SetShapesDefaultProperties()
                tempRectangle.Delete()
            End With
        End Sub


    End Class
End Namespace
