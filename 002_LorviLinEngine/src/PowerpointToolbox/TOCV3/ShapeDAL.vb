' Builds the table-of-contents content of a PowerPoint deck: the global agenda pages, the section
' divider slides and the subsection divider slides are each filled with stacked title shapes plus
' number shapes, slide-index shapes, optional lines and banners. Each refresh first initializes
' the shared CurrentPositions layout from the template shapes. It then pastes hidden copies of
' those templates onto a slide through AlgoShapesWrapper and calls FillSlideWithTocItems, which
' consumes the item list and hands back the items that did not fit. The agenda adds pages while
' items remain; dividers fall back to fewer items.
Imports Microsoft.Office.Core
Imports Pptns = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.PowerPoint.TOCV3.Objects
Imports LorviLin.Engine.PowerPoint.TOCV3.Algorithms.Base_Algo.Helpers
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Helper

Namespace PowerpointToolbox.TOCV3
''' <summary>
''' Every refresh method shares the one CurrentPositions value, so each of them re-initializes it
''' for its own slide type and template dictionary before any layout code reads a position or a
''' vertical gap.
''' </summary>
Public Class ShapeDAL
    ''' <summary>
    ''' Maps each template-shape key that the layout reads to the kind of shape it must be: the draw
    ''' area may be any shape, and every other key must hold text. The dictionary is built on first
    ''' read and cached in _necessaryTocShapes, so later reads return the same instance, and changes
    ''' made to it by a caller persist.
    ''' </summary>
    Public ReadOnly Property NecessaryTocShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
        Get
            If _necessaryTocShapes Is Nothing Then
                _necessaryTocShapes = New Dictionary(Of String, TocTemplateShape.TemplateShapeType) From {
                            {DefautAlgoNecessaryShapes.DrawArea, TocTemplateShape.TemplateShapeType.Any},
                            {DefautAlgoNecessaryShapes.SectionSlideIndex, TocTemplateShape.TemplateShapeType.TextContainer},
                            {DefautAlgoNecessaryShapes.SectionNum, TocTemplateShape.TemplateShapeType.TextContainer},
                            {DefautAlgoNecessaryShapes.SectionTitle, TocTemplateShape.TemplateShapeType.TextContainer},
                            {DefautAlgoNecessaryShapes.SlideIndex, TocTemplateShape.TemplateShapeType.TextContainer},
                            {DefautAlgoNecessaryShapes.SlideTitle, TocTemplateShape.TemplateShapeType.TextContainer},
                            {DefautAlgoNecessaryShapes.SubSectionSlideIndex, TocTemplateShape.TemplateShapeType.TextContainer},
                            {DefautAlgoNecessaryShapes.SubSectionNum, TocTemplateShape.TemplateShapeType.TextContainer},
                            {DefautAlgoNecessaryShapes.SubSectionTitle, TocTemplateShape.TemplateShapeType.TextContainer}}
            End If
            Return _necessaryTocShapes
        End Get
    End Property

    Private _necessaryTocShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)

    ''' <summary>
    ''' Divider slides require the same template shapes as the agenda unless a subclass overrides
    ''' these properties. Both return the cached dictionary of NecessaryTocShapes, not a copy.
    ''' </summary>
    Public Overridable ReadOnly Property NecessarySecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
        Get
            Return NecessaryTocShapes
        End Get
    End Property

    Public Overridable ReadOnly Property NecessarySubSecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
        Get
            Return NecessaryTocShapes
        End Get
    End Property

    Protected _NecessarySecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)
    Protected _NecessarySubSecDividerShapes As Dictionary(Of String, TocTemplateShape.TemplateShapeType)

    ''' <summary>
    ''' Positions is a structure, so it is kept as a field: Initialize and the rank helpers work on
    ''' this storage directly. If it were exposed through a property, Initialize would fill a
    ''' temporary copy and the stored layout values would stay at their defaults.
    ''' </summary>
    Protected CurrentPositions As Positions = New Positions()
    Protected PresentationAsTocItem As IPresentationAsTocItem

    ''' <summary>
    ''' Chooses which items appear on the global agenda. It is fixed in the constructor and is read
    ''' only by RefreshGlobalTocSlides.
    ''' </summary>
    Private ReadOnly _tocSlideItemsFilter As ITocItemFilter

    ''' <summary>
    ''' Shortcut to the COM presentation behind PresentationAsTocItem. It is read again on each
    ''' access, so it follows whatever Pres returns at that moment.
    ''' </summary>
    Protected ReadOnly Property Presentation As Pptns.Presentation
        Get
            Return PresentationAsTocItem.Pres
        End Get
    End Property

    Public Sub New(ByVal presentationAsTocItem As IPresentationAsTocItem)
        Me.PresentationAsTocItem = presentationAsTocItem

        _tocSlideItemsFilter = New AgendaSlideTocItemFilter
    End Sub

    ''' <summary>
    ''' Rebuilds the agenda pages. It keeps at most one existing agenda slide whose Index is 1,
    ''' deletes every other agenda slide, then fills pages until the filtered item list is empty.
    ''' When the content string is unchanged, a first page exists and forceUpdate is off, only the
    ''' slide-index numbers are rewritten. statusDisplay, when given, shows which page is being
    ''' filled.
    ''' </summary>
    Public Overridable Sub RefreshGlobalTocSlides(ByVal slideDAL As SlideDAL,
                                                  ByVal tocShapes As Dictionary(Of String, TocTemplateShape),
                                                  Optional ByVal forceUpdate As Boolean = False,
                                                  Optional ByVal displayWarningMessages As Boolean = True,
                                                  Optional ByVal statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing)
        ' Layout positions come from tocShapes with agenda spacing. This must run before any
        ' FillSlideWithTocItems call, because that method reads CurrentPositions throughout.
        CurrentPositions.Initialize(PresentationAsTocItem,
                                    tocShapes,
                                    Positions.TocSlideType.toc)

        Dim existingTocSlides = New List(Of Pptns.Slide)
        With Presentation.Slides
            Dim tocSlides As List(Of TocItem) = PresentationAsTocItem.
            GetElementsOfType(TocItem.TocItemType.TocSlide)
            ' With no agenda slide item, the method returns without touching the deck. A new first
            ' page is inserted further down only when agenda items exist but none of them has
            ' Index 1.
            If tocSlides.Count = 0 Then
                Return
            End If

            ' Index 1 marks the first agenda page. Without one, the unchanged-content shortcut
            ' below is not taken, so a missing first page forces a full rebuild.
            Dim firstTocSlideExists As Boolean = False
            For Each tocSlideItem As TocSlide In tocSlides
                If tocSlideItem.Index = 1 Then
                    firstTocSlideExists = True
                    Exit For
                End If
            Next


            ' The filtered items are handed to UpdateSlideItems before the content string is
            ' built, so the comparison below sees the list as that call leaves it.
            Dim items As List(Of TocItem) = _tocSlideItemsFilter.Apply(PresentationAsTocItem.TocItems,
                                                                       PresentationAsTocItem.tocOptions)
            ReminderShapesDAL.UpdateSlideItems(items,
                                               PresentationAsTocItem.Pres,
                                               PresentationAsTocItem.tocOptions.AllowDuplicateTitleSlides)

            Dim currentContentString As String = PresentationAsTocItem.tocOptions.ContentToString(items)
            'cas ou le contenu n'a pas changé 
            If currentContentString = PresentationAsTocItem.LastTocContentString AndAlso
               firstTocSlideExists AndAlso
               Not forceUpdate Then

                ' Nothing in the listed content changed, so the existing shapes stay. Only the
                ' SLIDEINDEX-tagged numbers on each agenda page are rewritten, so they follow the
                ' slides' current positions.
                For Each tocSlideItem As TocSlide In tocSlides
                    UpdateSlideIndexesInShapes(.Item(tocSlideItem.currentSlideIndex), PresentationAsTocItem.tocOptions)
                Next
            Else
                ' Stored before rebuilding, so a later call with the same content and an existing
                ' first page only renumbers.
                PresentationAsTocItem.LastTocContentString = currentContentString

                Dim warningMessageDisplayed = False

                Dim lastTocSlideItem As TocSlide = Nothing
                ' Keeps the first item with Index 1 and deletes every other agenda slide, both
                ' later pages and any further Index 1 slides. The several-agenda warning is shown
                ' at most once, when the second Index 1 slide is met. Example: items with indexes
                ' 1, 2, 1 keep the first, delete the second, then warn and delete the third.
                For Each toc As TocSlide In tocSlides
                    If toc.Index = 1 Then
                        If lastTocSlideItem Is Nothing Then
                            lastTocSlideItem = toc
                            existingTocSlides.Add(.Item(toc.currentSlideIndex))
                            Continue For
                        ElseIf displayWarningMessages AndAlso
                                Not warningMessageDisplayed Then
                            UserDialog.ShowMessageBox(Tools.WindowsAPI.ManagedWindow.OfCurrentProcessMainWindow, Messages.PowerPoint.Toc.TocSeveralTocSlidesFound, Messages.Instance.Common.TitleWarning, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            warningMessageDisplayed = True
                        End If
                    End If
                    ' The slide and its model item are removed together, so the item list and the
                    ' deck stay in step for the page insertions below.
                    .Item(toc.currentSlideIndex).Delete()
                    PresentationAsTocItem.RemoveItem(Me, toc)
                Next


                ' Page numbers passed to InsertGlobalTocSlide start at 1 for the first agenda page
                ' and grow by one for each added page.
                Dim pageNumber As Integer = 1

                Dim currentSlide As Pptns.Slide
                ' No first page survived, so one is inserted at slide position 2 as page 1. It is
                ' registered right after the first entry of TocItems, so the model order matches
                ' the deck.
                If lastTocSlideItem Is Nothing Then
                    currentSlide = slideDAL.InsertGlobalTocSlide(2, 1)
                    lastTocSlideItem = PresentationAsTocItem.NewTocSlideItem(currentSlide.SlideIndex, pageNumber, currentSlide.SlideID)
                    PresentationAsTocItem.AddItem(Me, lastTocSlideItem, PresentationAsTocItem.TocItems(0), True)

                Else
                    currentSlide = .Item(tocSlides(0).currentSlideIndex)
                End If


                ' An empty configured title leaves the first page's existing title as it is.
                Dim title As String = PresentationAsTocItem.tocOptions.TocSlidesOptions.SlideTitle
                If Not String.IsNullOrEmpty(title) Then
                    ReminderShapesDAL.SetSlideTitle(currentSlide, title)
                End If

                ' With nothing to list, the first page only has its old TOC shapes removed, and no
                ' page is added.
                If Not items.Any() Then
                    DeleteExistingTocShapes(currentSlide)

                Else
                    ' One wrapper serves all pages. The hidden template copies are pasted on the
                    ' first page only and read from there, while every page receives the real
                    ' shapes.
                    Dim algoShapesWrapper As AlgoShapesWrapper = New AlgoShapesWrapper(tocShapes)
                    algoShapesWrapper.InsertTemporaryShapesIfNotAlreadyDone(currentSlide)

                    ' Each pass fills one page. FillSlideWithTocItems empties items and puts back
                    ' only the items that overflowed, so the count drops by the number placed.
                    ' Example: 25 items with 18 fitting leave 7 and open page 2.
                    While items.Count <> 0
                        Dim lastItemsCount As Integer = items.Count

                        If statusDisplay IsNot Nothing Then statusDisplay.Details = Messages.PowerPoint.Toc.TableOfContentsSlide &
                            " " & pageNumber

                        ' Agenda pages pass Nothing as the current item, so no section is
                        ' highlighted and every inserted item counts as part of the current
                        ' section. Two-column splitting follows DisplayTOCOnTwocolumns.
                        FillSlideWithTocItems(currentSlide,
                                                   items,
                                                   algoShapesWrapper,
                                                   PresentationAsTocItem.tocOptions,
                                                   Nothing,
                                                   PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.DisplayTOCOnTwocolumns,
                                                   PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ForceDisplayTOCOnTwocolumns)

                        ' No item fit on the page, so a further page would not help either. The
                        ' loop stops instead of inserting pages forever, and the remaining items
                        ' are left off the agenda.
                        If (lastItemsCount = items.Count) Then
                            Log.Info(String.Format("Failed to display slide {0} on table of contents. Rest of items won't be displayed.", items(0).currentSlideIndex))

                            If displayWarningMessages Then
                                UserDialog.ShowMessageBox(Tools.WindowsAPI.ManagedWindow.OfCurrentProcessMainWindow,
                                                          String.Format(Messages.PowerPoint.Toc.NotEnoughSpaceToDisplayItemOnToc, items(0).currentSlideIndex),
                                                          Messages.Instance.Common.TitleWarning, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                            Exit While

                        ElseIf items.Count > 0 Then
                            ' The next page goes directly after the current one and gets the next
                            ' page number. Its item is chained after the previous agenda item, so
                            ' the pages stay contiguous and ordered in both deck and model.
                            pageNumber += 1
                            currentSlide = slideDAL.InsertGlobalTocSlide(currentSlide.SlideIndex + 1, pageNumber)
                            Dim nextTocSlideItem As TocSlide = PresentationAsTocItem.NewTocSlideItem(currentSlide.SlideIndex, pageNumber, currentSlide.SlideID)
                            PresentationAsTocItem.AddItem(Me, nextTocSlideItem, lastTocSlideItem, True)
                            lastTocSlideItem = nextTocSlideItem

                            ' Later pages get the title call without the empty-title check made
                            ' for the first page.
                            ReminderShapesDAL.SetSlideTitle(currentSlide, title)
                        End If
                    End While

                    ' Removes the hidden template copies from the first page. The wrapper is not
                    ' used afterwards, because its dictionary still lists the deleted copies and
                    ' it would not paste them again.
                    algoShapesWrapper.CleanTemporaryShapes()

                    ' Added pages shift every later slide, so the index numbers on all agenda
                    ' pages are rewritten. This is skipped when there is only one agenda page.
                    Dim slideNumerator As ISlideNumerator = New NativeSlideNumerator
                    UpdateSlideIndexesOnAgendaSlidesIfAdditionalOnesWereAdded(slideNumerator)
                End If
            End If
        End With

    End Sub

    Private Sub UpdateSlideIndexesOnAgendaSlidesIfAdditionalOnesWereAdded(ByVal slideNumerator As ISlideNumerator)
        Dim tocSlides As List(Of TocItem) = PresentationAsTocItem.
            GetElementsOfType(TocItem.TocItemType.TocSlide)

        If tocSlides.Count > 1 Then
            UpdateSlideIndexesOnSpecificTocItems(slideNumerator, tocSlides)
        End If
    End Sub

    ''' <summary>
    ''' Renumbers and relinks every agenda slide, section divider and subsection divider in one
    ''' pass, agenda slides first, using the given numerator for the index text.
    ''' </summary>
    Public Sub UpdateSlideIndexesAndHyperlinksOnAgendaAndDividerSlides(ByVal slideNumerator As ISlideNumerator)
        Dim tocSlides As List(Of TocItem) = PresentationAsTocItem.
            GetElementsOfType(TocItem.TocItemType.TocSlide)
        Dim sections As List(Of TocItem) = PresentationAsTocItem.
            GetElementsOfType(TocItem.TocItemType.Section)
        Dim subSections As List(Of TocItem) = PresentationAsTocItem.
            GetElementsOfType(TocItem.TocItemType.SubSection)

        Dim allTocItems = tocSlides.Concat(sections).Concat(subSections).ToList()

        UpdateSlideIndexesOnSpecificTocItems(slideNumerator, allTocItems)
        UpdateHyperlinksOnSpecificTocItems(allTocItems)
    End Sub

    ''' <summary>
    ''' Each item's slide is fetched by its current index at call time, so the items must still
    ''' correspond to slides present in the deck.
    ''' </summary>
    Private Sub UpdateSlideIndexesOnSpecificTocItems(ByVal slideNumerator As ISlideNumerator, ByVal tocItems As List(Of TocItem))
        With PresentationAsTocItem.Pres.Slides
            For Each toc As TocItem In tocItems
                UpdateSlideIndexesInShapes(.Item(toc.currentSlideIndex), PresentationAsTocItem.tocOptions, slideNumerator)
            Next
        End With
    End Sub

    Private Sub UpdateHyperlinksOnSpecificTocItems(ByVal tocItems As List(Of TocItem))
        With PresentationAsTocItem.Pres.Slides
            For Each toc As TocItem In tocItems
                HyperlinkInShapeHelper.TryUpdateHyperlinksInShapes(.Item(toc.currentSlideIndex), PresentationAsTocItem.tocOptions)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Fills every section divider with the items its SectionSlideOptions select around that
    ''' section, and highlights the section itself. A slide is rebuilt only when its content string
    ''' differs from the one stored on the section, or forceUpdate is set; otherwise only its index
    ''' numbers are rewritten. Items that do not fit are dropped with a warning instead of spilling
    ''' onto new slides.
    ''' </summary>
    Public Overridable Sub RefreshSectionDividers(ByVal sectionShapes As Dictionary(Of String, TocTemplateShape),
                                                  ByVal statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay,
                                                  Optional ByVal forceUpdate As Boolean = False,
                                                  Optional ByVal displayWarningMessages As Boolean = True)
        CurrentPositions.Initialize(PresentationAsTocItem,
                                    sectionShapes,
                                    Positions.TocSlideType.Section)
        With Presentation.Slides
            Dim sections As List(Of TocItem) = PresentationAsTocItem.
                GetElementsOfType(TocItem.TocItemType.Section)

            If sections.Count = 0 Then
                Return
            End If

            ' The hidden template copies are pasted onto the first divider that needs a rebuild.
            ' All later dividers in this loop reuse them.
            Dim algoShapesWrapper As AlgoShapesWrapper = New AlgoShapesWrapper(sectionShapes)

            For Each sec As Section In sections
                Dim currentSlide As Pptns.Slide = .Item(sec.currentSlideIndex)
                Dim items As List(Of TocItem) = PresentationAsTocItem.tocOptions.
                    SectionSlideOptions.ScreenItemsForDisplay(PresentationAsTocItem.TocItems,
                                                              sec,
                                                              PresentationAsTocItem.tocOptions)
                ReminderShapesDAL.UpdateSlideItems(items,
                                                   Presentation,
                                                   PresentationAsTocItem.tocOptions.AllowDuplicateTitleSlides)

                ' The divider title is reset on every divider, whether it is rebuilt or not.
                ReminderShapesDAL.SetSlideTitle(currentSlide,
                                                PresentationAsTocItem.tocOptions.SectionSlideOptions.SlideTitle)

                Dim currentContentString As String = PresentationAsTocItem.tocOptions.ContentToString(items)
                ' The comparison is per section: each Section keeps its own ContentString, unlike
                ' the single string stored for the whole agenda.
                If currentContentString = sec.ContentString AndAlso
                   Not forceUpdate Then
                    UpdateSlideIndexesInShapes(currentSlide, PresentationAsTocItem.tocOptions)
                Else
                    sec.ContentString = currentContentString

                    SetStatusDisplayDetailsToSection(statusDisplay, sec)
                    algoShapesWrapper.InsertTemporaryShapesIfNotAlreadyDone(currentSlide)

                    ' drawCurrentOnTwoColumns is True in this call, so overflow is first handled
                    ' by splitting the current section's items into two columns rather than
                    ' trimming them. The force flag still comes from the options.
                    FillSlideWithTocItems(currentSlide,
                                          items,
                                          algoShapesWrapper,
                                          PresentationAsTocItem.tocOptions,
                                          sec,
                                          True,
                                          PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ForceDisplayTOCOnTwocolumns)


                    ' Items are left over and the style lists other sections or subsections. Both
                    ' options are switched off on the shared tocOptions, the items are screened
                    ' again and the slide is refilled. The change stays on the options, so every
                    ' later divider in this loop also uses the reduced style.
                    If items.Count > 0 AndAlso
                            (PresentationAsTocItem.tocOptions.SectionSlideOptions.ContainsOtherSections OrElse
                             PresentationAsTocItem.tocOptions.SectionSlideOptions.ContainsOthersSubsection) Then

                        If displayWarningMessages Then
                            UserDialog.ShowMessageBox(Tools.WindowsAPI.ManagedWindow.OfCurrentProcessMainWindow,
                                                      Messages.PowerPoint.Toc.SectionSlideStyleChange,
                                                      Messages.Instance.Common.TitleWarning, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If

                        PresentationAsTocItem.tocOptions.SectionSlideOptions.ContainsOtherSections = False
                        PresentationAsTocItem.tocOptions.SectionSlideOptions.ContainsOthersSubsection = False

                        items = PresentationAsTocItem.tocOptions.SectionSlideOptions.ScreenItemsForDisplay(PresentationAsTocItem.TocItems,
                                                                                                           sec,
                                                                                                           PresentationAsTocItem.tocOptions)

                        SetStatusDisplayDetailsToSection(statusDisplay, sec)
                        FillSlideWithTocItems(currentSlide,
                                                items,
                                             algoShapesWrapper,
                                             PresentationAsTocItem.tocOptions,
                                             sec,
                                             True,
                                             PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ForceDisplayTOCOnTwocolumns)
                    End If

                    ' Whatever is still left after the possible second pass is not shown on this
                    ' divider. The warning names the section by its number and name.
                    If items.Count > 0 AndAlso displayWarningMessages Then
                        UserDialog.ShowMessageBox(Tools.WindowsAPI.ManagedWindow.OfCurrentProcessMainWindow,
                                                  "Section " & sec.SectionNumberString & " " & sec.Name & " : " & Messages.PowerPoint.Toc.TocTooManyItemsInSection,
                                                  Messages.Instance.Common.TitleWarning, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Next

            algoShapesWrapper.CleanTemporaryShapes()
        End With
    End Sub

    ''' <summary>
    ''' Shows the item's type, number and name when a status display is present. Both divider loops
    ''' use it.
    ''' </summary>
    Protected Shared Sub SetStatusDisplayDetailsToSection(ByVal statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay, ByVal section As Section)
        If statusDisplay IsNot Nothing Then statusDisplay.Details = CStr(section.TypeAndNumberAndName)
    End Sub

    ''' <summary>
    ''' Same flow as RefreshSectionDividers, applied to subsection dividers with
    ''' SubSectionSlideOptions and subsection spacing. The status text is not refreshed before the
    ''' second fill.
    ''' </summary>
    Public Overridable Sub RefreshSubSectionDividers(ByVal subSectionShapes As Dictionary(Of String, TocTemplateShape),
                                                     ByVal statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay,
                                                     Optional ByVal forceUpdate As Boolean = False,
                                                     Optional ByVal displayWarningMessages As Boolean = True)
        CurrentPositions.Initialize(PresentationAsTocItem,
                                    subSectionShapes,
                                    Positions.TocSlideType.Subsection)
        With Presentation.Slides
            Dim subsections As List(Of TocItem) = PresentationAsTocItem.GetElementsOfType(TocItem.TocItemType.SubSection)

            If subsections.Count = 0 Then
                Return
            End If

            Dim algoShapesWrapper As AlgoShapesWrapper = New AlgoShapesWrapper(subSectionShapes)

            For Each subsec As SubSection In subsections
                Dim currentSlide As Pptns.Slide = .Item(subsec.currentSlideIndex)
                Dim items As List(Of TocItem) = PresentationAsTocItem.tocOptions.
                    SubSectionSlideOptions.ScreenItemsForDisplay(PresentationAsTocItem.TocItems,
                                                                 subsec,
                                                                 PresentationAsTocItem.tocOptions)
                ReminderShapesDAL.UpdateSlideItems(items,
                                                   Presentation,
                                                   PresentationAsTocItem.tocOptions.AllowDuplicateTitleSlides)

                ReminderShapesDAL.SetSlideTitle(currentSlide,
                                                PresentationAsTocItem.tocOptions.SubSectionSlideOptions.SlideTitle)

                Dim currentContentString As String = PresentationAsTocItem.tocOptions.ContentToString(items)
                If currentContentString = subsec.ContentString AndAlso
                   Not forceUpdate Then
                    UpdateSlideIndexesInShapes(currentSlide, PresentationAsTocItem.tocOptions)
                Else
                    subsec.ContentString = currentContentString
                    SetStatusDisplayDetailsToSection(statusDisplay, subsec)

                    algoShapesWrapper.InsertTemporaryShapesIfNotAlreadyDone(currentSlide)

                    FillSlideWithTocItems(currentSlide,
                                          items,
                                          algoShapesWrapper,
                                          PresentationAsTocItem.tocOptions,
                                          subsec,
                                          True,
                                          PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ForceDisplayTOCOnTwocolumns)

                    ' Same fallback as for sections: if items remain and the style includes other
                    ' sections or subsections, both flags are cleared on the shared options and
                    ' the slide is refilled with the smaller list.
                    If items.Count > 0 AndAlso
                            (PresentationAsTocItem.tocOptions.SubSectionSlideOptions.ContainsOtherSections OrElse
                             PresentationAsTocItem.tocOptions.SubSectionSlideOptions.ContainsOtherSubsections) Then

                        If displayWarningMessages Then
                            UserDialog.ShowMessageBox(Tools.WindowsAPI.ManagedWindow.OfCurrentProcessMainWindow,
                                                      Messages.PowerPoint.Toc.SubSectionSlideStyleChange,
                                                      Messages.Instance.Common.TitleWarning, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If

                        PresentationAsTocItem.tocOptions.SubSectionSlideOptions.ContainsOtherSections = False
                        PresentationAsTocItem.tocOptions.SubSectionSlideOptions.ContainsOtherSubsections = False

                        items = PresentationAsTocItem.tocOptions.SubSectionSlideOptions.ScreenItemsForDisplay(PresentationAsTocItem.TocItems,
                                                                                                              subsec,
                                                                                                              PresentationAsTocItem.tocOptions)
                        FillSlideWithTocItems(currentSlide,
                                              items,
                                              algoShapesWrapper,
                                              PresentationAsTocItem.tocOptions,
                                              subsec,
                                              True,
                                              PresentationAsTocItem.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ForceDisplayTOCOnTwocolumns)
                    End If

                    If items.Count > 0 AndAlso displayWarningMessages Then
                        UserDialog.ShowMessageBox(Tools.WindowsAPI.ManagedWindow.OfCurrentProcessMainWindow,
                                                  "Subsection " & subsec.SectionNumber & " " & subsec.Name & " : " & Messages.PowerPoint.Toc.TocTooManyItemsInSection,
                                                  Messages.Instance.Common.TitleWarning, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            Next

            algoShapesWrapper.CleanTemporaryShapes()
        End With
    End Sub

    ''' <summary>
    ''' Lays out one TOC slide. Old TOC shapes are deleted and one title per item is stacked from
    ''' the draw-area top. Overflow is then resolved, either by moving trailing items back to
    ''' itemsToInsert or by a two-column split. Afterwards number, index, line and banner shapes are
    ''' added beside the remaining titles. On return itemsToInsert holds only the items that did not
    ''' fit, in listed order. A Nothing currentItem means an agenda page.
    ''' </summary>
    Protected Overridable Sub FillSlideWithTocItems(ByVal slide As Pptns.Slide,
                                         ByRef itemsToInsert As List(Of TocItem),
                                         ByVal algoShapesWrapper As AlgoShapesWrapper,
                                         ByVal options As TocContentOptions,
                                         ByVal currentItem As TocItem,
                                         ByVal drawCurrentOnTwoColumns As Boolean,
                                         ByVal forceTwoColumnDraw As Boolean)
        Dim currentSection As Section = Nothing
        Dim currentSubSection As SubSection = Nothing
        SetCurrentSectionAndSubSection(currentItem,
                                       currentSubSection,
                                       currentSection)

        ' Clearing first means a refill replaces the tagged shapes of the previous run instead of
        ' stacking new ones on top of them.
        DeleteExistingTocShapes(slide)


        ' default left column
        Dim sectionShapes As New Dictionary(Of TocItem, Pptns.Shape)
        Dim subSectionShapes As New Dictionary(Of TocItem, Pptns.Shape)
        Dim slideShapeTitles As New Dictionary(Of TocItem, Pptns.Shape)

        ' right column
        Dim rightSectionShapes As New Dictionary(Of TocItem, Pptns.Shape)
        Dim rightSubSectionShapes As New Dictionary(Of TocItem, Pptns.Shape)
        Dim rightSlideShapeTitles As New Dictionary(Of TocItem, Pptns.Shape)

        ' left column
        Dim leftSectionShapes As New Dictionary(Of TocItem, Pptns.Shape)
        Dim leftSubSectionShapes As New Dictionary(Of TocItem, Pptns.Shape)
        Dim leftSlideShapeTitles As New Dictionary(Of TocItem, Pptns.Shape)

        ' every inserted title shape, in insertion order
        Dim insertedShapes As New Dictionary(Of TocItem, Pptns.Shape)

        ' Collects the items pushed back to the caller. Either overflow strategy fills it, and
        ' UpdateItemsToInsert empties it into itemsToInsert.
        Dim itemsForNextTocSlide As New List(Of TocItem)

        ' Where we store shapes to insert
        Dim shapeToInsert As Pptns.Shape = Nothing

        Dim presentationShapes As Pptns.Shapes
        With slide
            presentationShapes = .Shapes

            Dim currentLeft As Double ' Used to manage the indent on titles of several levels
            Dim sectionShapeTemplate As Pptns.Shape = .Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 1, 1, 1, 1)
            Dim subSectionShapeTemplate As Pptns.Shape = .Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 1, 1, 1, 1)
            ' Title templates are the hidden pasted copies, so new titles take their shape type.
            ' Their height comes from the template dictionary instead.
            Dim slideShapeTemplate As Pptns.Shape = algoShapesWrapper.TemporaryShapes(DefautAlgoNecessaryShapes.SlideTitle)
            Dim sectionTitleShapeTemplate As Pptns.Shape = algoShapesWrapper.TemporaryShapes(DefautAlgoNecessaryShapes.SectionTitle)
            Dim subSectionTitleShapeTemplate As Pptns.Shape = algoShapesWrapper.TemporaryShapes(DefautAlgoNecessaryShapes.SubSectionTitle)

            ' Stacking starts at the draw-area top. BulkInsertEveryTitleShape advances this value
            ' to the measured bottom of each title it adds.
            Dim insertedShapeBottom As Double = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.DrawArea).Top

            Try
                ' Inserting Shapes
                BulkInsertEveryTitleShape(currentItem,
                                               .Shapes,
                                               algoShapesWrapper,
                                               itemsToInsert,
                                               shapeToInsert,
                                               insertedShapes,
                                               insertedShapeBottom,
                                               options,
                                               currentLeft,
                                               sectionTitleShapeTemplate,
                                               subSectionTitleShapeTemplate,
                                               slideShapeTemplate,
                                               sectionShapes,
                                               subSectionShapes,
                                               slideShapeTitles)

                ' Single precision matches the COM shape coordinates it is compared with below.
                Dim lastInsertedShapeBottom As Single = CSng(insertedShapeBottom)
                Dim drawAreaBottom As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.DrawArea).Bottom

                ' The layout needs rework only when the stack runs past the draw-area bottom, or
                ' when two columns are forced. Agenda pages without two-column display trim
                ' trailing items to the next page; otherwise the two-column split is tried.
                ' Example: a stack ending at 560 on a draw area ending at 500 triggers this.
                If lastInsertedShapeBottom > drawAreaBottom OrElse
                   forceTwoColumnDraw Then
                    If (Not drawCurrentOnTwoColumns) AndAlso (Not forceTwoColumnDraw) Then
                        itemsForNextTocSlide = GetItemsForNextTocSlide(lastInsertedShapeBottom,
                                                                       insertedShapes,
                                                                       drawAreaBottom,
                                                                       itemsForNextTocSlide)
                    Else
                        TryFillTwoColumns(insertedShapeBottom,
                                                   currentItem,
                                                   insertedShapes,
                                                   sectionShapes,
                                                   subSectionShapes,
                                                   slideShapeTitles,
                                                   lastInsertedShapeBottom,
                                                   drawAreaBottom,
                                                   forceTwoColumnDraw,
                                                   itemsForNextTocSlide,
                                                   rightSubSectionShapes,
                                                   leftSubSectionShapes,
                                                   rightSlideShapeTitles,
                                                   leftSlideShapeTitles,
                                                   rightSectionShapes,
                                                   leftSectionShapes)
                    End If


                End If

                ' if we add shapes in next toc slide we remove them from sectionShapes, subSectionShapes and slideShapeTitles
                UpdateItemsToInsert(itemsForNextTocSlide,
                                         itemsToInsert,
                                         insertedShapes,
                                         sectionShapes,
                                         subSectionShapes,
                                         slideShapeTitles)

                ' Overflowing titles are already deleted and unlisted at this point. The current
                ' section and subsection titles are therefore looked up only among shapes that
                ' stay on the slide, in whichever column holds them.
                Dim currentSectionTitleShape As Pptns.Shape = DetermineCurrentShape(currentSection,
                                                                                         sectionShapes,
                                                                                         rightSectionShapes,
                                                                                         leftSectionShapes)

                Dim currentSubSectionTitleShape As Pptns.Shape = DetermineCurrentShape(currentSubSection,
                                                                                            subSectionShapes,
                                                                                            rightSubSectionShapes,
                                                                                            leftSubSectionShapes)


                ' These receive the current item's number and index shapes through ByRef arguments
                ' below, for the banner and bold step at the end. They stay Nothing when the
                ' option is off or when the current item gets no such shape.
                Dim currentSectionNumberShape As Pptns.Shape = Nothing
                Dim currentSectionIndexShape As Pptns.Shape = Nothing

                Dim currentSubSectionNumberShape As Pptns.Shape = Nothing
                Dim currentSubSectionIndexShape As Pptns.Shape = Nothing


                ' We insert shapes having right or left column on two column layou
                If options.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSectionNums Then
                    ' Companion shapes are added only now, after the column moves and the overflow
                    ' removal, because they copy each title's final Top and, in the right column,
                    ' take a shifted Left.
                    InsertLeftAndRightSectionNumberShapes(
                                                       algoShapesWrapper,
                                                       sectionShapes,
                                                       leftSectionShapes,
                                                       rightSectionShapes,
                                                       presentationShapes,
                                                       options,
                                                       currentSection,
                                                       currentSectionNumberShape)
                End If

                If options.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSlideIndex Then
                    InsertLeftAndRightSectionSlideIndexShapes(
                                                           algoShapesWrapper,
                                                           sectionShapes,
                                                           leftSectionShapes,
                                                           rightSectionShapes,
                                                           presentationShapes,
                                                           options,
                                                           currentSection,
                                                           currentSectionIndexShape)
                End If

                ' insert a line below the sections
                If options.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.UseLineBelowSections Then
                    ' Lines use each title's final position and end either at the index shapes or
                    ' at the title's right edge.
                    InsertLineBelowLeftAndRightSections(
                                                        sectionShapes,
                                                        leftSectionShapes,
                                                        rightSectionShapes,
                                                        options,
                                                        algoShapesWrapper,
                                                        presentationShapes)
                End If

                If options.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSectionNums Then
                    ' Subsection numbers follow the ShowSectionNums switch too. The right-column
                    ' call also needs currentItem and the force flag to pick the same left
                    ' baseline the two-column pass used for titles.
                    InsertLeftAndRightSubSectionNumberShapes(
                                                        algoShapesWrapper,
                                                        subSectionShapes,
                                                        leftSubSectionShapes,
                                                        rightSubSectionShapes,
                                                        presentationShapes,
                                                        options,
                                                        currentSubSection,
                                                        currentSubSectionNumberShape,
                                                        currentItem,
                                                        forceTwoColumnDraw)
                End If
                If options.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSlideIndex Then
                    InsertLeftAndRightSubSectionSlideIndexShapes(
                                                          algoShapesWrapper,
                                                          leftSubSectionShapes,
                                                          rightSubSectionShapes,
                                                          subSectionShapes,
                                                          presentationShapes,
                                                          options,
                                                          currentSubSection,
                                                          currentSubSectionIndexShape)
                End If

                If options.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSlideIndex Then
                    ' Plain slide rows get index shapes but no numbers, and none of them is
                    ' tracked as current.
                    InsertLeftAndRightSlideIndexShapes(algoShapesWrapper,
                                                       slideShapeTitles,
                                                       leftSlideShapeTitles,
                                                       rightSlideShapeTitles,
                                                       presentationShapes,
                                                       options)
                End If

                ' Divider slides only: the banner and bold treatment is applied to the current
                ' item after all its companion shapes exist, because the banner spans from the
                ' number shape to the index shape.
                If currentItem IsNot Nothing Then
                    sectionShapeTemplate.SetShapesDefaultProperties()
                    subSectionShapeTemplate.SetShapesDefaultProperties()

                    If currentSubSection IsNot Nothing Then
                        CustomizeCurrentItemSubSectionDivider(currentSubSection,
                                                                   currentSubSectionNumberShape,
                                                                   currentSubSectionTitleShape,
                                                                   currentSubSectionIndexShape,
                                                                   options,
                                                                   currentSectionNumberShape,
                                                                   currentSectionTitleShape,
                                                                   False)
                    Else
                        CustomizeCurrentItemSectionDivider(currentItem,
                                                                currentSectionNumberShape,
                                                                currentSectionTitleShape,
                                                                currentSectionIndexShape, options, False)
                    End If
                End If
            Catch
                ' The exception is rethrown unchanged; the Finally block below still runs its
                ' cleanup first.
                Throw
            Finally
                sectionShapeTemplate.SetShapesDefaultProperties()
                subSectionShapeTemplate.SetShapesDefaultProperties()
                ' deleting template shapes 
                Try
                    sectionShapeTemplate.Delete()
                    subSectionShapeTemplate.Delete()
                Catch
                    ' Sometime the shape can not be deleted cause there is no real shape template.
                End Try

                'Clean variables
                sectionShapes.Clear()
                subSectionShapes.Clear()
                slideShapeTitles.Clear()

                leftSlideShapeTitles.Clear()
                leftSubSectionShapes.Clear()

                rightSlideShapeTitles.Clear()
                rightSubSectionShapes.Clear()

                insertedShapes.Clear()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Derives the highlighted section and subsection from the divider's item. A Section sets only
    ''' currentSection; a SubSection sets both, with its parent as the section; Nothing leaves both
    ''' Nothing. Slide-like item types are not expected as a divider's item and raise the
    ''' unexpected-behaviour error.
    ''' </summary>
    Private Shared Sub SetCurrentSectionAndSubSection(ByVal currentItem As TocItem,
                                                      ByRef currentSubSection As SubSection,
                                                      ByRef currentSection As Section)
        If currentItem IsNot Nothing Then
            Select Case currentItem.Type
                Case TocItem.TocItemType.Slide,
                     TocItem.TocItemType.TocSlide,
                     TocItem.TocItemType.TitleSlide,
                     TocItem.TocItemType.PresAsTocItem
                    Throw New ErrorMessageException(Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior)

                Case TocItem.TocItemType.Section
                    currentSection = currentItem
                Case TocItem.TocItemType.SubSection
                    currentSubSection = currentItem
                    currentSection = currentSubSection.ParentSection
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Deletes every shape on the slide that IsTocShape or IsOldTocShape recognizes. The candidates
    ''' come from a separate List, so deleting shapes does not disturb the iteration.
    ''' </summary>
    Protected Shared Sub DeleteExistingTocShapes(ByVal slide As Pptns.Slide)
        Dim tags As Pptns.Tags

        'Effacement des anciennes formes ajoutées par Lorvilin
        Dim shapeToDeleteList As List(Of Pptns.Shape) = slide.ShapeList()
        For Each shapeToDelete As Pptns.Shape In shapeToDeleteList
            tags = shapeToDelete.Tags

            ' The tag count only gates the test, which is made per shape. A shape with no tags is
            ' never examined, and Exit For stops right after the delete, so a deleted shape is not
            ' touched again.
            For t = 1 To tags.Count
                If IsTocShape(shapeToDelete) OrElse
                    IsOldTocShape(shapeToDelete) Then ' If this is a shape inserted by LorviLin
                    shapeToDelete.Delete()
                    Exit For
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Turns every entry of itemsToInsert into a title shape, top to bottom, emptying the list as
    ''' it goes. After each new shape the running bottom moves to that shape's measured bottom and
    ''' the item joins insertedShapes, whose order later drives the overflow handling. Nothing is
    ''' checked against the draw area here, so the stack may run below it.
    ''' </summary>
    Private Sub BulkInsertEveryTitleShape(ByVal currentItem As TocItem, ByVal currentSlideShapes As Pptns.Shapes, ByVal algoShapesWrapper As AlgoShapesWrapper, ByVal itemsToInsert As List(Of TocItem), ByVal shapeToInsert As Pptns.Shape, ByVal insertedShapes As Dictionary(Of TocItem, Pptns.Shape), ByRef previouslyInsertedShapeBottom As Double, ByRef options As TocContentOptions, ByVal currentLeft As Double, ByVal sectionShapeTemplate As Pptns.Shape, ByVal subSectionShapeTemplate As Pptns.Shape, ByVal slideShapeTemplate As Pptns.Shape, ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape), ByVal subSectionShapes As Dictionary(Of TocItem, Pptns.Shape), ByVal slideTitleShapes As Dictionary(Of TocItem, Pptns.Shape))
        While itemsToInsert.Count <> 0
            Dim itemToInsert As TocItem = itemsToInsert(0)

            Select Case itemToInsert.Type
                Case TocItem.TocItemType.Section
                    InsertSectionShapeInTocSlide(shapeToInsert,
                                                   sectionShapes,
                                                   itemToInsert,
                                                   insertedShapes,
                                                   sectionShapeTemplate,
                                                   currentSlideShapes,
                                                   previouslyInsertedShapeBottom,
                                                   algoShapesWrapper,
                                                   currentItem,
                                                   options)
                Case TocItem.TocItemType.SubSection
                    InsertSubSectionShapeInTocSlide(shapeToInsert,
                                                      currentLeft,
                                                      subSectionShapes,
                                                      itemToInsert,
                                                      insertedShapes,
                                                      currentSlideShapes,
                                                      previouslyInsertedShapeBottom,
                                                      algoShapesWrapper,
                                                      currentItem,
                                                      options,
                                                      subSectionShapeTemplate)
                Case TocItem.TocItemType.Slide
                    InsertSlideTitleShapeInTocSlide(shapeToInsert,
                                                      currentLeft,
                                                      slideTitleShapes,
                                                      itemToInsert,
                                                      insertedShapes,
                                                      currentSlideShapes,
                                                      previouslyInsertedShapeBottom,
                                                      algoShapesWrapper,
                                                      options,
                                                      slideShapeTemplate)
            End Select

            ' A slide row with an empty title, when empty titles are hidden, comes back as
            ' Nothing. It gets no shape, does not move the bottom, and is dropped from the list
            ' without being returned to the caller.
            If shapeToInsert IsNot Nothing Then
                ' GetShapeHeight counts text that spills below the frame, so the next title starts
                ' under the visible text. Example: top 100 and a measured height of 42 put the
                ' running bottom at 142.
                previouslyInsertedShapeBottom = shapeToInsert.Top +
                                                GetShapeHeight(shapeToInsert)

                insertedShapes.Add(itemToInsert, shapeToInsert)
            End If

            itemsToInsert.Remove(itemToInsert)
        End While
    End Sub

    'Insert Section Shape From Toc Item and Toc Slide
    Private Sub InsertSectionShapeInTocSlide(ByRef shapeToInsert As Pptns.Shape,
                                                  ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                                  ByVal itemToInsert As TocItem,
                                                  ByVal insertedShapes As Dictionary(Of TocItem, Pptns.Shape),
                                                  ByVal sectionShapeTemplate As Pptns.Shape,
                                                  ByVal currentSlideShapes As Pptns.Shapes,
                                                  ByVal previouslyInsertedShapeBottom As Double,
                                                  ByVal algoShapesWrapper As AlgoShapesWrapper,
                                                  ByVal currentItem As TocItem,
                                                  ByRef options As TocContentOptions)
        ' Sections are placed at the level-1 title left, and their width runs to the right edge of
        ' the title column.
        shapeToInsert = BuildShapeToInsert(insertedShapes,
                                           CurrentPositions.VerticalSpaceBeforeSection,
                                           sectionShapeTemplate,
                                           currentSlideShapes,
                                           CurrentPositions.LeftTitleLevel1,
                                           previouslyInsertedShapeBottom,
                                           CurrentPositions.LeftTitleLevel1,
                                           algoShapesWrapper,
                                           DefautAlgoNecessaryShapes.SectionTitle)
        ' A section counts as part of the current one when it is the current item, has the current
        ' item among its children, or when no item is current, as on agenda pages. Other sections
        ' are formatted as non-current and become trailing items in the two-column split.
        itemToInsert.IsPartOfCurrentSection = (Not (
                                                   Not (itemToInsert Is currentItem) AndAlso
                                                   Not CType(itemToInsert, Section).Children.Contains(currentItem)
                                               ) OrElse
                                               currentItem Is Nothing)

        FillSectionTitle(shapeToInsert,
                         CType(itemToInsert, Section),
                         Not itemToInsert.IsPartOfCurrentSection,
                         options)

        sectionShapes.Add(itemToInsert, shapeToInsert)

        ' With ForceBold the current section is bolded here, before the caller measures its
        ' height, so the stacking accounts for bold text. The banner waits for the final pass,
        ' because onlyPerformSizeOperations is True in this call.
        If itemToInsert Is currentItem Then
            CustomizeCurrentItemSectionDivider(currentItem,
                                                    Nothing,
                                                    shapeToInsert,
                                                    Nothing, options, True)
        End If
    End Sub

    Private Sub InsertSubSectionShapeInTocSlide(ByRef shapeToInsert As Pptns.Shape,
                                                     ByRef currentLeft As Double,
                                                     ByVal subSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                                     ByVal itemToInsert As TocItem,
                                                     ByVal insertedShapes As Dictionary(Of TocItem, Pptns.Shape),
                                                     ByVal currentSlideShapes As Pptns.Shapes,
                                                     ByVal previouslyInsertedShapeBottom As Double,
                                                     ByVal algoShapesWrapper As AlgoShapesWrapper,
                                                     ByVal currentItem As TocItem,
                                                     ByVal options As TocContentOptions,
                                                     ByVal subSectionShapeTemplate As Pptns.Shape)
        ' Subsection titles are indented by level, and currentLeft is ByRef so the same left sets
        ' the width in BuildShapeToInsert. Example: level 2 gives LeftTitleLevel2.
        currentLeft = CurrentPositions.GetSectionTitleLeftFromRank(itemToInsert.Level)
        shapeToInsert = BuildShapeToInsert(insertedShapes,
                                           CurrentPositions.VerticalSpaceBeforeSubSection,
                                           subSectionShapeTemplate,
                                           currentSlideShapes,
                                           CurrentPositions.GetSectionTitleLeftFromRank(itemToInsert.Level),
                                           previouslyInsertedShapeBottom,
                                           currentLeft,
                                           algoShapesWrapper,
                                           DefautAlgoNecessaryShapes.SubSectionTitle)
        ' A subsection is in the current section when it is the current item, when its parent is
        ' the current item, or when no item is current. On a subsection divider only the current
        ' subsection itself qualifies, because its siblings' parent is not the current item.
        itemToInsert.IsPartOfCurrentSection = (Not ((Not (itemToInsert Is currentItem)) AndAlso
                                               (Not CType(itemToInsert, SubSection).ParentSection Is currentItem)) OrElse
                                               currentItem Is Nothing)
        ' Subsections go through FillSectionTitle, which adds the BeforeSubSecTitle prefix for
        ' subsection items only.
        FillSectionTitle(shapeToInsert,
                         CType(itemToInsert, Section),
                         Not itemToInsert.IsPartOfCurrentSection,
                         options)
        subSectionShapes.Add(itemToInsert, shapeToInsert)
    End Sub

    'Insert rows for slide titles
    Private Sub InsertSlideTitleShapeInTocSlide(ByRef shapeToInsert As Pptns.Shape,
                                                     ByRef currentLeft As Double,
                                                     ByVal slideTitleShapes As Dictionary(Of TocItem, Pptns.Shape),
                                                     ByVal itemToInsert As TocItem,
                                                     ByVal insertedShapes As Dictionary(Of TocItem, Pptns.Shape),
                                                     ByVal currentSlideShapes As Pptns.Shapes,
                                                     ByVal previouslyInsertedShapeBottom As Double,
                                                     ByVal algoShapesWrapper As AlgoShapesWrapper,
                                                     ByVal options As TocContentOptions,
                                                     ByVal slideShapeTemplate As Pptns.Shape)
        ' A slide with an empty name still gets a row when ShowEmptySlideTitles is on, and
        ' FillSlideTitle then writes the default slide name.
        If Not String.IsNullOrEmpty(itemToInsert.Name) OrElse
           options.ShowEmptySlideTitles Then
            ' Rows at rank 1 or 2 align with level-1 titles; deeper rows use the slide-title left.
            currentLeft = CurrentPositions.GetSlideTitleLeftFromRank(itemToInsert.Level)
            shapeToInsert = BuildShapeToInsert(insertedShapes,
                                               CurrentPositions.VerticalSpaceBeforeSlide,
                                               slideShapeTemplate,
                                               currentSlideShapes,
                                               CurrentPositions.GetSlideTitleLeftFromRank(itemToInsert.Level),
                                               previouslyInsertedShapeBottom,
                                               currentLeft,
                                               algoShapesWrapper,
                                               DefautAlgoNecessaryShapes.SlideTitle)
            ' Slide rows are always treated as part of the current section. They are never faded,
            ' and in the two-column split they always belong to the current block.
            itemToInsert.IsPartOfCurrentSection = True
            FillSlideTitle(shapeToInsert, itemToInsert)
            slideTitleShapes.Add(itemToInsert, shapeToInsert)
        Else
            shapeToInsert = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Creates one title shape from a template at the given left, just below the previous title.
    ''' The gap is added only if this slide already has a title, so the first one sits exactly at
    ''' the draw-area top. Width is RightTitleShapes minus currentLeft; height comes from the
    ''' template dictionary. Example: bottom 130 and a gap of 8 give top 138, and left 120 with
    ''' RightTitleShapes 600 gives width 480.
    ''' </summary>
    Private Function BuildShapeToInsert(ByVal insertedShapes As Dictionary(Of TocItem, Pptns.Shape),
                                        ByVal defaultVerticalSpaceBeforeShape As Single,
                                        ByVal shapeTemplate As Pptns.Shape,
                                        ByVal presentationShapes As Pptns.Shapes,
                                        ByVal left As Single,
                                        ByVal previouslyInsertedShapeBottom As Double,
                                        ByRef currentLeft As Double,
                                        ByVal algoShapesWrapper As AlgoShapesWrapper,
                                        ByVal defaultAlgoNecessaryShape As String) As Pptns.Shape

        shapeTemplate.SetShapesDefaultProperties()

        ' Adding a margin between two shapes of the section on the top
        Dim verticalSpace As Single = If((insertedShapes.Any), defaultVerticalSpaceBeforeShape, 0)

        Return InsertShape(shapeTemplate,
                               presentationShapes,
                               left,
                               CType(previouslyInsertedShapeBottom, Single) + verticalSpace,
                               CType(CurrentPositions.RightTitleShapes - currentLeft, Single),
                               algoShapesWrapper.AlgoShapes(defaultAlgoNecessaryShape).Height)

    End Function

    ''' <summary>
    ''' Creates a shape of the same kind as the template: text boxes keep its text orientation, and
    ''' autoshapes keep its type and adjustment handles. Any other template type yields Nothing,
    ''' which AddShapeTypeTag tolerates. Only geometry, adjustments and the SHAPETYPE tag come from
    ''' the template here; the text is written later by the Fill methods.
    ''' </summary>
    Private Shared Function InsertShape(ByVal templateShape As Pptns.Shape,
                                         ByVal shapes As Pptns.Shapes,
                                         ByVal left As Single,
                                         ByVal top As Single,
                                         ByVal width As Single,
                                         ByVal height As Single) As Pptns.Shape
        Dim shape As Pptns.Shape = Nothing

        Select Case templateShape.Type
            Case MsoShapeType.msoTextBox
                Dim textFrame As Pptns.TextFrame = templateShape.TextFrame
                shape = shapes.AddTextbox(textFrame.Orientation, left, top, width, height)
                ' A plain rectangular text box needs no conversion. Any other outline is applied
                ' first, and then its adjustment handles are copied.
                If Not templateShape.AutoShapeType = MsoAutoShapeType.msoShapeRectangle Then
                    shape.AutoShapeType = templateShape.AutoShapeType
                    ApplyAdjustments(templateShape, shape)
                End If
            Case MsoShapeType.msoAutoShape
                shape = shapes.AddShape(templateShape.AutoShapeType, left, top, width, height)
                ApplyAdjustments(templateShape, shape)
        End Select

        AddShapeTypeTag(templateShape, shape)

        Return shape
    End Function

    ''' <summary>
    ''' Copies adjustment values by position, from 1 to the template's count, following the
    ''' one-based COM collection. The target must already have the template's autoshape type, so the
    ''' handles mean the same thing on both shapes.
    ''' </summary>
    Private Shared Sub ApplyAdjustments(
        ByVal templateShape As Pptns.Shape,
        ByVal shape As Pptns.Shape)
        Dim adjustmentCount As Integer = templateShape.Adjustments.Count
        For Adjust = 1 To adjustmentCount
            shape.Adjustments.Item(Adjust) = templateShape.Adjustments.Item(Adjust)
        Next
    End Sub

    ''' <summary>
    ''' Copies the template's SHAPETYPE tag to the new shape when both exist. An empty or absent tag
    ''' value adds nothing.
    ''' </summary>
    Private Shared Sub AddShapeTypeTag(
        ByVal templateShape As Pptns.Shape,
        ByVal shape As Pptns.Shape)
        Dim shapeType As String = templateShape.Tags.Item("SHAPETYPE")
        If (shape IsNot Nothing) AndAlso Not String.IsNullOrEmpty(shapeType) Then
            shape.Tags.Add("SHAPETYPE", shapeType)
        End If
    End Sub

    ''' <summary>
    ''' Trims the stack from the bottom. Walking insertedShapes backward, it moves each item to the
    ''' front of itemsForNextTocSlide and takes the bottom of the shape above as the new stack
    ''' bottom, until the stack ends inside the draw area. Example: bottoms 400, 480 and 540 against
    ''' a draw bottom of 500 move only the third item.
    ''' </summary>
    Private Shared Function GetItemsForNextTocSlide(ByVal lastInsertedShapeBottom As Single,
                                                    ByVal insertedShapes As Dictionary(Of TocItem, Pptns.Shape),
                                                    ByVal algoDrawAreaBottom As Single,
                                                    ByVal itemsForNextTocSlide As List(Of TocItem)) As List(Of TocItem)
        ' while lastInsertedShapeBottom > DrawAreaBottom we move items in next TOC slide
        Dim i As Integer = insertedShapes.Count - 1
        While lastInsertedShapeBottom > algoDrawAreaBottom AndAlso i >= 0
            Dim tempShape As Pptns.Shape = insertedShapes.Values(i - 1)
            If tempShape IsNot Nothing Then
                lastInsertedShapeBottom = tempShape.Top + GetShapeHeight(tempShape)
            End If
            itemsForNextTocSlide.Insert(0, insertedShapes.Keys(i))
            i -= 1
        End While

        Return itemsForNextTocSlide
    End Function

    ''' <summary>
    ''' Tries to keep every item on the slide by splitting the current section's block into two
    ''' columns. Items after currentItem are classified: members of the current section form the
    ''' block, and the rest are trailing items lifted to sit under it. The block fills the left
    ''' column up to a limit and continues in the right one; anything beyond goes to
    ''' itemsForNextTocSlide. With forceTwoColumnDraw every inserted item is in the block.
    ''' </summary>
    Private Sub TryFillTwoColumns(ByRef previouslyInsertedShapeBottom As Double,
                                  ByVal currentItem As TocItem,
                                  ByVal insertedShapes As Dictionary(Of TocItem, Pptns.Shape),
                                  ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                  ByVal subSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                  ByVal slideTitleShapes As Dictionary(Of TocItem, Pptns.Shape),
                                  ByVal lastInsertedShapeBottom As Single,
                                  ByVal algoDrawAreaBottom As Single,
                                  ByVal forceTwoColumnDraw As Boolean,
                                  ByVal itemsForNextTocSlide As List(Of TocItem),
                                  ByVal rightSubSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                  ByVal leftSubSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                  ByVal rightSlideShapes As Dictionary(Of TocItem, Pptns.Shape),
                                  ByVal leftSlideShapes As Dictionary(Of TocItem, Pptns.Shape),
                                  ByVal rightSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                  ByVal leftSectionShapes As Dictionary(Of TocItem, Pptns.Shape))
        Dim item As TocItem
        Dim itemsForTwoColumns As New List(Of TocItem)
        Dim itemsPartOfSection As New List(Of TocItem)
        Dim deltaTopLeftColumn As Single = 0F
        Dim offsetTopRightColumn As Single
        Dim availableHeightInRightColumn As Single

        ' Moving shapes to right column
        If forceTwoColumnDraw Then
            itemsPartOfSection.AddRange(insertedShapes.Keys)
        Else

            ' Walks back from the last title and stops at the current item, so the current title
            ' and everything above it stay in place. Each non-member resets deltaTopLeftColumn,
            ' which ends as the distance from the topmost trailing title to the stack bottom.
            ' Example: trailing titles starting at 420 with the stack ending at 480 give 60.
            For i As Integer = insertedShapes.Count - 1 To 0 Step -1
                item = insertedShapes.Keys(i)
                If item Is currentItem Then
                    Exit For
                End If

                If item.IsPartOfCurrentSection Then
                    itemsPartOfSection.Insert(0, item)
                Else
                    deltaTopLeftColumn = lastInsertedShapeBottom - insertedShapes(item).Top
                    itemsForTwoColumns.Insert(0, item)
                End If
            Next
        End If

        ' The gap that will precede the trailing block is reserved too, chosen by the type of its
        ' first item. Example: 60 plus a section gap of 12 reserves 72.
        If itemsForTwoColumns.Count > 0 Then
            Select Case itemsForTwoColumns(0).Type
                Case TocItem.TocItemType.Section
                    deltaTopLeftColumn += CurrentPositions.VerticalSpaceBeforeSection
                Case TocItem.TocItemType.SubSection
                    deltaTopLeftColumn += CurrentPositions.VerticalSpaceBeforeSubSection
                Case TocItem.TocItemType.Slide
                    deltaTopLeftColumn += CurrentPositions.VerticalSpaceBeforeSlide
            End Select
        End If

        ' The block may use the height from its first title's top down to the draw bottom, less
        ' the trailing reservation. Example: draw bottom 500, block top 200 and 72 reserved leave
        ' 228, so each column may end at 428. No block, or a negative result, sends the block and
        ' then the trailing items to the next slide.
        If itemsPartOfSection.Count > 0 Then
            offsetTopRightColumn = insertedShapes(itemsPartOfSection(0)).Top
            availableHeightInRightColumn = algoDrawAreaBottom - deltaTopLeftColumn - offsetTopRightColumn
        Else
            availableHeightInRightColumn = -1
        End If

        If availableHeightInRightColumn < 0 Then
            itemsForNextTocSlide.AddRange(itemsPartOfSection)
            itemsForNextTocSlide.AddRange(itemsForTwoColumns)
        Else
            ' Restacking starts at the block's top. The running bottom is the caller's ByRef
            ' value, so the caller sees where the last column ended.
            previouslyInsertedShapeBottom = offsetTopRightColumn
            Dim indexShape As Integer = 0
            Dim fillRightColumn As Boolean = False
            Dim bottomCurrentSection As Single = 0F
            Dim nextShapeShouldHaveBeenInserted As Boolean = False

            While indexShape <= itemsPartOfSection.Count - 1 AndAlso Not nextShapeShouldHaveBeenInserted
                ' Keeps the largest running bottom over both columns, gap included. The trailing
                ' items are later placed relative to it.
                bottomCurrentSection = Math.Max(bottomCurrentSection, previouslyInsertedShapeBottom)
                item = itemsPartOfSection(indexShape)

                Dim shapeToInsert As Pptns.Shape = insertedShapes(item)

                ' move on top
                shapeToInsert.Top = previouslyInsertedShapeBottom
                ' Left column: the title keeps its left, and its width is narrowed to end at
                ' RightForLeftTitleShapes, one index width before the left column's index shapes.
                If Not fillRightColumn Then

                    shapeToInsert.Width = CurrentPositions.RightForLeftTitleShapes - shapeToInsert.Left
                Else
                    ' Right column: the title keeps its indent relative to the left baseline and
                    ' moves to start at LeftRightColumn. Agenda pages and forced layouts measure
                    ' the indent from LeftNumLevel1; dividers measure it from the smaller of
                    ' LeftNumLevel2 and LeftTitleLevel1. Example: title left 120, baseline 80 and
                    ' LeftRightColumn 350 give 390.
                    If currentItem Is Nothing OrElse
                       forceTwoColumnDraw Then
                        shapeToInsert.Left = CurrentPositions.LeftRightColumn +
                                             (shapeToInsert.Left - CurrentPositions.LeftNumLevel1)
                    Else
                        shapeToInsert.Left = CurrentPositions.LeftRightColumn +
                                             (shapeToInsert.Left - Math.Min(CurrentPositions.LeftNumLevel2,
                                                                            CurrentPositions.LeftTitleLevel1))
                    End If
                    shapeToInsert.Width = CurrentPositions.RightTitleShapes - shapeToInsert.Left
                End If

                previouslyInsertedShapeBottom += GetShapeHeight(shapeToInsert)
                indexShape += 1

                ' The title ended past the column limit. In the left column the same item is
                ' retried at the top of the right column, since indexShape steps back. In the
                ' right column the loop stops, and this item and the rest overflow.
                If previouslyInsertedShapeBottom > availableHeightInRightColumn + offsetTopRightColumn Then
                    If fillRightColumn Then
                        nextShapeShouldHaveBeenInserted = True
                    Else
                        fillRightColumn = True
                        ' we set top to offsetTopRightColumn
                        previouslyInsertedShapeBottom = offsetTopRightColumn
                        indexShape -= 1
                    End If ' not fill right column
                Else

                    ' Only titles that fit are recorded, moving them from the main dictionary into
                    ' the left or right set, so their companion shapes use column positions.
                    Select Case item.Type
                        Case TocItem.TocItemType.SubSection
                            FillColumns(item,
                                        shapeToInsert,
                                        fillRightColumn,
                                        subSectionShapes,
                                        rightSubSectionShapes,
                                        leftSubSectionShapes)
                        Case TocItem.TocItemType.Slide
                            FillColumns(item,
                                         shapeToInsert,
                                         fillRightColumn,
                                         slideTitleShapes,
                                         rightSlideShapes,
                                         leftSlideShapes)
                        Case TocItem.TocItemType.Section
                            FillColumns(item,
                                   shapeToInsert,
                                   fillRightColumn,
                                   sectionShapes,
                                   rightSectionShapes,
                                   leftSectionShapes)
                    End Select

                    ' The gap before the next block item is added now, according to that item's
                    ' type, so the next limit test includes it.
                    If indexShape <= itemsPartOfSection.Count - 1 Then
                        Select Case itemsPartOfSection(indexShape).Type
                            Case TocItem.TocItemType.SubSection
                                previouslyInsertedShapeBottom += CurrentPositions.VerticalSpaceBeforeSubSection
                            Case TocItem.TocItemType.Slide
                                previouslyInsertedShapeBottom += CurrentPositions.VerticalSpaceBeforeSlide
                            Case TocItem.TocItemType.Section
                                previouslyInsertedShapeBottom += CurrentPositions.VerticalSpaceBeforeSection
                        End Select
                    End If

                End If

            End While
            ' indexShape was advanced past the item that failed, so it steps back to include that
            ' item among those sent to the next slide.
            If nextShapeShouldHaveBeenInserted Then
                indexShape -= 1
            End If

            For index As Integer = indexShape To itemsPartOfSection.Count - 1
                item = itemsPartOfSection(index)
                itemsForNextTocSlide.Add(item)
            Next

            ' The trailing titles all move up by the same amount, so the first sits one gap below
            ' bottomCurrentSection. They stay in the main dictionaries and keep single-column
            ' companion positions. Example: first trailing top 420, stack bottom 480, reservation
            ' 72 and bottomCurrentSection 330 give a shift of 78, to 342.
            For Each item In itemsForTwoColumns

                insertedShapes(item).Top -=
                    lastInsertedShapeBottom -
                    deltaTopLeftColumn -
                    bottomCurrentSection
            Next

            itemsForTwoColumns.Clear()
            itemsPartOfSection.Clear()


        End If
    End Sub

    ''' <summary>
    ''' Moves one placed title out of the main dictionary into the right set once the left column is
    ''' full, or into the left set otherwise. The item then sits in exactly one of the three sets.
    ''' </summary>
    Private Shared Sub FillColumns(ByVal item As TocItem,
                                    ByVal shapeToInsert As Pptns.Shape,
                                    ByVal firstColumnFull As Boolean,
                                    ByVal shapes As Dictionary(Of TocItem, Pptns.Shape),
                                    ByVal rightShapes As Dictionary(Of TocItem, Pptns.Shape),
                                    ByVal leftShapes As Dictionary(Of TocItem, Pptns.Shape))
        shapes.Remove(item)
        If firstColumnFull Then
            rightShapes.Add(item, shapeToInsert)
        Else
            leftShapes.Add(item, shapeToInsert)
        End If
    End Sub

    ''' <summary>
    ''' Deletes each overflowing item's shape, removes the item from every main dictionary that may
    ''' hold it, and appends it to itemsToInsert, which BulkInsertEveryTitleShape left empty. The
    ''' caller thus receives exactly the overflow, in order. Overflow items never reach the left or
    ''' right sets, so those sets need no cleanup here.
    ''' </summary>
    Private Shared Sub UpdateItemsToInsert(ByVal itemsForNextTocSlide As List(Of TocItem),
                                           ByVal itemsToInsert As List(Of TocItem),
                                           ByVal insertedShapes As Dictionary(Of TocItem, Pptns.Shape),
                                           ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                           ByVal subSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                           ByVal slideShapes As Dictionary(Of TocItem, Pptns.Shape))
        For Each item As TocItem In itemsForNextTocSlide
            insertedShapes(item).Delete()
            insertedShapes.Remove(item)
            sectionShapes.Remove(item)
            subSectionShapes.Remove(item)
            slideShapes.Remove(item)
            itemsToInsert.Add(item)
        Next

    End Sub

    ''' <summary>
    ''' Finds the title shape of the given section or subsection, matched by reference, in the main,
    ''' left and right sets. It returns Nothing when no section is given or when that title
    ''' overflowed to the caller.
    ''' </summary>
    Private Shared Function DetermineCurrentShape(ByVal currentSection As Section,
                                                  ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                                  ByVal rightSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                                  ByVal leftSectionShapes As Dictionary(Of TocItem, Pptns.Shape)) As Pptns.Shape
        Dim currentSectionTitleShape As Pptns.Shape = Nothing
        If currentSection IsNot Nothing Then
            SetCurrentSectionTitleShape(currentSectionTitleShape, currentSection, sectionShapes)
            SetCurrentSectionTitleShape(currentSectionTitleShape, currentSection, leftSectionShapes)
            SetCurrentSectionTitleShape(currentSectionTitleShape, currentSection, rightSectionShapes)

        End If
        Return currentSectionTitleShape
    End Function

    ''' <summary>
    ''' Stops at the first reference match. Because FillColumns moves titles between sets, at most
    ''' one of the three searches finds it.
    ''' </summary>
    Private Shared Sub SetCurrentSectionTitleShape(ByRef currentSectionTitleShape As Pptns.Shape, ByVal currentSection As Section, ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape))
        For i As Integer = 0 To sectionShapes.Count - 1
            Dim tempSec As TocItem = sectionShapes.Keys(i)
            If tempSec Is currentSection Then
                currentSectionTitleShape = sectionShapes(tempSec)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds number shapes for the section titles of all three sets, using the size and the hidden
    ''' copy of the SectionNum template. Main and left-column sections share the level-1 number
    ''' left, while right-column sections start at LeftRightColumn. currentSecNumberShape is set
    ''' when the current section's number is created.
    ''' </summary>
    Private Sub InsertLeftAndRightSectionNumberShapes(
        ByVal algoShapesWrapper As AlgoShapesWrapper,
        ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal leftSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal rightSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal options As TocContentOptions,
        ByVal currentSection As Section,
        ByRef currentSecNumberShape As Pptns.Shape)

        Dim sectionNumberWidth As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SectionNum).Width
        Dim sectionNumberHeight As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SectionNum).Height
        Dim sectionNumberShapeTemplate As Pptns.Shape = algoShapesWrapper.TemporaryShapes(DefautAlgoNecessaryShapes.SectionNum)

        sectionNumberShapeTemplate.SetShapesDefaultProperties()

        InsertSectionNumberShapes(currentSecNumberShape,
                                  sectionShapes,
                                  currentSlideShapes,
                                  sectionNumberShapeTemplate,
                                  CurrentPositions.LeftNumLevel1,
                                  sectionNumberWidth,
                                  sectionNumberHeight,
                                  options,
                                  currentSection)

        InsertSectionNumberShapes(currentSecNumberShape,
                                        leftSectionShapes,
                                        currentSlideShapes,
                                        sectionNumberShapeTemplate,
                                        CurrentPositions.LeftNumLevel1,
                                        sectionNumberWidth,
                                        sectionNumberHeight,
                                        options,
                                        currentSection)

        InsertSectionNumberShapes(currentSecNumberShape,
                                        rightSectionShapes,
                                        currentSlideShapes,
                                        sectionNumberShapeTemplate,
                                        CurrentPositions.LeftRightColumn,
                                        sectionNumberWidth,
                                        sectionNumberHeight,
                                        options,
                                        currentSection)
    End Sub

    ''' <summary>
    ''' Unnumbered sections get no number shape. Each number is top-aligned with its title and is
    ''' formatted as non-current whenever its title was.
    ''' </summary>
    Private Sub InsertSectionNumberShapes(
        ByRef currentSectionNumberShape As Pptns.Shape,
        ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal sectionShapeTemplate As Pptns.Shape,
        ByVal left As Single,
        ByVal width As Single,
        ByVal height As Single,
        ByVal options As TocContentOptions,
        ByVal currentSection As Section)

        For i As Integer = 0 To sectionShapes.Count - 1
            Dim tempSection As TocItem = sectionShapes.Keys(i)

            If CType(tempSection, Section).IsNumbered Then
                Dim shape As Pptns.Shape = InsertShape(sectionShapeTemplate,
                                                                 currentSlideShapes,
                                                                 left,
                                                                 sectionShapes(tempSection).Top,
                                                                 width,
                                                                 height)
                FillSectionNumber(shape,
                                     CType(tempSection, Section),
                                     Not tempSection.IsPartOfCurrentSection,
                                     options)
                If tempSection Is currentSection Then
                    currentSectionNumberShape = shape
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Index shapes for main and right-column titles sit at LeftSlideIndex, the right side of the
    ''' layout. Left-column index shapes sit at LeftForLeftSlideIndex, just before the middle.
    ''' </summary>
    Private Sub InsertLeftAndRightSectionSlideIndexShapes(
        ByVal algoShapesWrapper As AlgoShapesWrapper,
        ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal leftSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal rightSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal options As TocContentOptions,
        ByVal currentSection As Section,
        ByRef currentSectionIndexShape As Pptns.Shape)

        Dim sectionIndexWidth As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SectionSlideIndex).Width
        Dim sectionIndexHeight As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SectionSlideIndex).Height
        Dim sectionIndexShapeTemplate As Pptns.Shape = algoShapesWrapper.TemporaryShapes(DefautAlgoNecessaryShapes.SectionSlideIndex)

        sectionIndexShapeTemplate.SetShapesDefaultProperties()

        InsertSectionSlideIndexShapes(sectionShapes,
                                      sectionIndexShapeTemplate,
                                      currentSlideShapes,
                                      CurrentPositions.LeftSlideIndex,
                                      sectionIndexHeight,
                                      sectionIndexWidth,
                                      options, currentSection,
                                      currentSectionIndexShape)


        InsertSectionSlideIndexShapes(leftSectionShapes,
                                      sectionIndexShapeTemplate,
                                      currentSlideShapes,
                                      CurrentPositions.LeftForLeftSlideIndex,
                                      sectionIndexHeight,
                                      sectionIndexWidth,
                                      options, currentSection,
                                      currentSectionIndexShape)

        InsertSectionSlideIndexShapes(rightSectionShapes,
                                       sectionIndexShapeTemplate,
                                       currentSlideShapes,
                                       CurrentPositions.LeftSlideIndex,
                                       sectionIndexHeight,
                                       sectionIndexWidth,
                                       options, currentSection,
                                       currentSectionIndexShape)
    End Sub

    Private Sub InsertSectionSlideIndexShapes(
        ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal sectionShapeTemplate As Pptns.Shape,
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal leftSlideIndex As Single,
        ByVal height As Single,
        ByVal width As Single,
        ByVal options As TocContentOptions,
        ByVal currentSection As Section,
        ByRef currentSectionIndexShape As Pptns.Shape)

        For i As Integer = 0 To sectionShapes.Count - 1
            Dim tempSection As TocItem = sectionShapes.Keys(i)

            ' Index shapes are bottom-aligned with their title: the top is the title's bottom
            ' minus the index height. Example: title top 200 and height 40 with an index height of
            ' 20 give a top of 220.
            Dim shape As Pptns.Shape = InsertShape(sectionShapeTemplate,
                                                             currentSlideShapes,
                                                             leftSlideIndex,
                                                             sectionShapes(tempSection).Top +
                                                             sectionShapes(tempSection).Height - height,
                                                             width,
                                                             height)
            FillSlideIndex(shape,
                           tempSection,
                           Not tempSection.IsPartOfCurrentSection, options)

            If tempSection Is currentSection Then
                currentSectionIndexShape = shape
            End If
        Next
    End Sub

    Private Sub InsertLineBelowLeftAndRightSections(
        ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal leftSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal rightSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal options As TocContentOptions,
        ByVal algoShapesWrapper As AlgoShapesWrapper,
        ByVal currentSlideShapes As Pptns.Shapes
    )

        ' Main and left-column lines start at the level-1 number left; right-column lines start at
        ' LeftRightColumn and end at the right side index position.
        InsertLineBelowSections(sectionShapes,
                                options,
                                CurrentPositions.LeftNumLevel1,
                                algoShapesWrapper,
                                CurrentPositions.LeftSlideIndex,
                                currentSlideShapes)

        InsertLineBelowSections(leftSectionShapes,
                                options,
                                CurrentPositions.LeftNumLevel1,
                                algoShapesWrapper,
                                 CurrentPositions.LeftForLeftSlideIndex,
                                 currentSlideShapes)

        'for the right column
        InsertLineBelowSections(rightSectionShapes,
                                options,
                                CurrentPositions.LeftRightColumn,
                                algoShapesWrapper,
                                CurrentPositions.LeftSlideIndex,
                                currentSlideShapes)
    End Sub

    ''' <summary>
    ''' Draws a horizontal line under each section title at its measured bottom. With numbers shown,
    ''' the line starts at the number left and widens by the shift; with indexes shown, it ends at
    ''' the index shape's right edge. Example: title left 100, width 400 and number left 60 give 60
    ''' to 500; an index at 520 with width 40 then makes it end at 560.
    ''' </summary>
    Private Shared Sub InsertLineBelowSections(ByVal sectionShapes As Dictionary(Of TocItem, Pptns.Shape),
                                               ByVal options As TocContentOptions,
                                               ByVal leftIfShowSectionsNumbers As Single,
                                               ByVal algoShapesWrapper As AlgoShapesWrapper,
                                               ByVal leftSlideIndex As Single,
                                               currentSlideShapes As Pptns.Shapes)
        For i As Integer = 0 To sectionShapes.Count - 1
            Dim tempSection As TocItem = sectionShapes.Keys(i)

            Dim left As Single = sectionShapes(tempSection).Left
            Dim top As Single = sectionShapes(tempSection).Top +
                                GetShapeHeight(sectionShapes(tempSection))
            Dim width As Single = sectionShapes(tempSection).Width

            If options.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSectionNums Then
                left = leftIfShowSectionsNumbers
                width += sectionShapes(tempSection).Left - left
            End If
            Dim sectionIndexShapeWidth As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SectionSlideIndex).Width
            If options.CustomAlgoOptions.CustomBaseAlgoOptions.ShowSlideIndex Then
                width = (leftSlideIndex + sectionIndexShapeWidth - left)
            End If

            options.CustomAlgoOptions.CustomBaseAlgoOptions.Lines.LineBelowSection.Insert(currentSlideShapes,
                                                                                         left,
                                                                                         top,
                                                                                         left + width,
                                                                                         top)
        Next
    End Sub
    ''' <summary>
    ''' The right-column call passes isRightSubSection True plus currentItem and the force flag, so
    ''' each number is shifted by the same baseline the two-column pass used for titles. The main
    ''' and left calls keep the rank-based left.
    ''' </summary>
    Private Sub InsertLeftAndRightSubSectionNumberShapes(
        ByVal algoShapesWrapper As AlgoShapesWrapper,
        ByVal subSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal leftSubSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal rightSubSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal options As TocContentOptions,
        ByVal currentSubSection As SubSection,
        ByRef currentSubSectionNumber As Pptns.Shape,
        ByVal currentItem As TocItem,
        ByVal forceTwoColumnDraw As Boolean
    )

        Dim subSectionNumberWidth As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SubSectionNum).Width
        Dim subSectionNumberHeight As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SubSectionNum).Height
        Dim subSectionNumberShapeTemplate As Pptns.Shape = algoShapesWrapper.TemporaryShapes(DefautAlgoNecessaryShapes.SubSectionNum)

        subSectionNumberShapeTemplate.SetShapesDefaultProperties()

        InsertSubSectionNumberShapes(subSectionShapes,
                                     subSectionNumberShapeTemplate,
                                     currentSlideShapes,
                                     subSectionNumberWidth,
                                     subSectionNumberHeight,
                                     options,
                                     currentSubSection, currentSubSectionNumber, False)

        InsertSubSectionNumberShapes(leftSubSectionShapes,
                                     subSectionNumberShapeTemplate,
                                     currentSlideShapes,
                                     subSectionNumberWidth,
                                     subSectionNumberHeight,
                                     options,
                                     currentSubSection, currentSubSectionNumber, False)

        InsertSubSectionNumberShapes(rightSubSectionShapes,
                                           subSectionNumberShapeTemplate,
                                           currentSlideShapes,
                                           subSectionNumberWidth,
                                           subSectionNumberHeight,
                                           options,
                                           currentSubSection, currentSubSectionNumber, True, currentItem, forceTwoColumnDraw)


    End Sub

    Private Sub InsertSubSectionNumberShapes(
        ByVal subSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal subSectionShapeTemplate As Pptns.Shape,
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal width As Single,
        ByVal height As Single,
        ByVal options As TocContentOptions,
        ByVal currentSubSection As SubSection,
        ByRef currentSubSectionNumber As Pptns.Shape,
        ByVal isRightSubSection As Boolean,
        Optional ByVal currentItem As TocItem = Nothing,
        Optional ByVal forceTwoColumnDraw As Boolean = False
    )

        For i As Integer = 0 To subSectionShapes.Count - 1
            Dim tempSubSection As TocItem = subSectionShapes.Keys(i)
            Dim left As Single

            ' Right-column left is LeftRightColumn plus the rank-based number left minus the
            ' baseline. Example: LeftRightColumn 350, a level-2 number left of 80 and a
            ' LeftNumLevel1 baseline of 50 give 380.
            If isRightSubSection Then
                If currentItem Is Nothing OrElse
                       forceTwoColumnDraw Then
                    left = CurrentPositions.LeftRightColumn +
                           CurrentPositions.GetNumLeftFromRank(tempSubSection.Level) -
                           CurrentPositions.LeftNumLevel1
                Else
                    left = CurrentPositions.LeftRightColumn +
                           CurrentPositions.GetNumLeftFromRank(tempSubSection.Level) -
                           Math.Min(CurrentPositions.LeftNumLevel2,
                       CurrentPositions.LeftTitleLevel1)
                End If

            End If

            Dim shape As Pptns.Shape = InsertShape(subSectionShapeTemplate,
                                                               currentSlideShapes,
                                                               If(isRightSubSection,
                                                                  left,
                                                                  CurrentPositions.GetNumLeftFromRank(tempSubSection.Level)),
                                                               subSectionShapes(tempSubSection).Top,
                                                               width,
                                                               height)

            FillSectionNumber(shape,
                              CType(tempSubSection, Section),
                              Not tempSubSection.IsPartOfCurrentSection,
                              options)
            If tempSubSection Is currentSubSection Then
                currentSubSectionNumber = shape
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same placement rules as the section index shapes, using the subsection template's size and
    ''' its hidden copy.
    ''' </summary>
    Private Sub InsertLeftAndRightSubSectionSlideIndexShapes(
        ByVal algoShapesWrapper As AlgoShapesWrapper,
        ByVal leftSubSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal rightSubSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal subSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal options As TocContentOptions,
        ByVal currentSubSection As SubSection,
        ByRef currentSubSectionIndexShape As Pptns.Shape)

        Dim subSectionIndexWidth As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SubSectionSlideIndex).Width
        Dim subSectionIndexHeight As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SubSectionSlideIndex).Height
        Dim subSectionIndexShapeTemplate As Pptns.Shape = algoShapesWrapper.TemporaryShapes(DefautAlgoNecessaryShapes.SubSectionSlideIndex)

        subSectionIndexShapeTemplate.SetShapesDefaultProperties()

        InsertSubSectionSlideIndexShapes(subSectionShapes,
                                         subSectionIndexShapeTemplate,
                                         currentSlideShapes,
                                         CurrentPositions.LeftSlideIndex,
                                         subSectionIndexWidth,
                                         subSectionIndexHeight,
                                         options,
                                         currentSubSection, currentSubSectionIndexShape)

        InsertSubSectionSlideIndexShapes(leftSubSectionShapes,
                                         subSectionIndexShapeTemplate,
                                         currentSlideShapes,
                                         CurrentPositions.LeftForLeftSlideIndex,
                                         subSectionIndexWidth,
                                         subSectionIndexHeight,
                                         options,
                                         currentSubSection, currentSubSectionIndexShape)

        InsertSubSectionSlideIndexShapes(rightSubSectionShapes,
                                               subSectionIndexShapeTemplate,
                                               currentSlideShapes,
                                               CurrentPositions.LeftSlideIndex,
                                               subSectionIndexWidth,
                                               subSectionIndexHeight,
                                               options,
                                               currentSubSection, currentSubSectionIndexShape)
    End Sub

    Private Sub InsertSubSectionSlideIndexShapes(
        ByVal subSectionShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal subSectionShapeTemplate As Pptns.Shape,
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal left As Single,
        ByVal width As Single,
        ByVal height As Single,
        ByVal options As TocContentOptions,
        ByVal currentSubSection As SubSection,
        ByRef currentSubSectionIndexShape As Pptns.Shape)

        For i As Integer = 0 To subSectionShapes.Count - 1
            Dim tempSubSection As TocItem = subSectionShapes.Keys(i)
            ' Bottom-aligned with the subsection title in the same way as section indexes;
            ' currentSubSectionIndexShape is set when the current subsection's index is created.
            Dim shape As Pptns.Shape = InsertShape(subSectionShapeTemplate,
                                                                 currentSlideShapes,
                                                                 left,
                                                                 subSectionShapes(tempSubSection).Top +
                                                                 subSectionShapes(tempSubSection).Height - height,
                                                                 width,
                                                                 height)

            FillSlideIndex(shape,
                           tempSubSection,
                           Not tempSubSection.IsPartOfCurrentSection,
                           options)

            If tempSubSection Is currentSubSection Then
                currentSubSectionIndexShape = shape
            End If
        Next
    End Sub

    ''' <summary>
    ''' Slide-row index shapes use the SlideIndex template, with the same column anchors as the
    ''' section and subsection indexes.
    ''' </summary>
    Private Sub InsertLeftAndRightSlideIndexShapes(
        ByVal algoShapesWrapper As AlgoShapesWrapper,
        ByVal slideTitleShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal leftSlideShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal rightSlideShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal options As TocContentOptions)

        Dim slideIndexWidth As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SlideIndex).Width
        Dim slideIndexHeight As Single = algoShapesWrapper.AlgoShapes(DefautAlgoNecessaryShapes.SlideIndex).Height
        Dim slideIndexShapeTemplate As Pptns.Shape = algoShapesWrapper.TemporaryShapes(DefautAlgoNecessaryShapes.SlideIndex)

        slideIndexShapeTemplate.SetShapesDefaultProperties()

        InsertSlideIndexShapes(slideTitleShapes,
                               slideIndexShapeTemplate,
                               currentSlideShapes,
                               CurrentPositions.LeftSlideIndex,
                               slideIndexWidth,
                               slideIndexHeight,
                               options)

        InsertSlideIndexShapes(leftSlideShapes,
                               slideIndexShapeTemplate,
                               currentSlideShapes,
                               CurrentPositions.LeftForLeftSlideIndex,
                               slideIndexWidth,
                               slideIndexHeight,
                               options)

        InsertSlideIndexShapes(rightSlideShapes,
                               slideIndexShapeTemplate,
                               currentSlideShapes,
                               CurrentPositions.LeftSlideIndex,
                               slideIndexWidth,
                               slideIndexHeight,
                               options)

    End Sub

    ''' <summary>
    ''' Every slide row gets an index shape bottom-aligned with its title. None is tracked, because
    ''' slide rows are never the current item.
    ''' </summary>
    Private Sub InsertSlideIndexShapes(
        ByVal slideShapes As Dictionary(Of TocItem, Pptns.Shape),
        ByVal slideShapeTemplate As Pptns.Shape,
        ByVal currentSlideShapes As Pptns.Shapes,
        ByVal leftSlideIndex As Single,
        ByVal width As Single,
        ByVal height As Single,
        ByVal options As TocContentOptions)

        For i As Integer = 0 To slideShapes.Count - 1
            Dim tempSlide As TocItem = slideShapes.Keys(i)

            Dim shape As Pptns.Shape = InsertShape(slideShapeTemplate,
                                                             currentSlideShapes,
                                                             leftSlideIndex,
                                                             slideShapes(tempSlide).Top +
                                                             slideShapes(tempSlide).Height - height,
                                                             width,
                                                             height)

            FillSlideIndex(shape,
                           tempSlide,
                           Not tempSlide.IsPartOfCurrentSection,
                           options)
        Next
    End Sub

    ''' <summary>
    ''' On a subsection divider, optionally highlights the parent section first, then adds a banner
    ''' behind the current subsection row. A banner comes either from UseBanner together with
    ''' ApplyToSubSections, or from UseSubSecSpecificBanner alone, which also selects the subsection
    ''' colour. The parent call receives the subsection's index shape as its right edge.
    ''' </summary>
    Protected Sub CustomizeCurrentItemSubSectionDivider(
        ByVal currentItem As SubSection,
        ByVal numberShape As Pptns.Shape,
        ByVal titleShape As Pptns.Shape,
        ByVal slideIndexShape As Pptns.Shape,
        ByVal options As TocContentOptions,
        ByVal numParentSectionShape As Pptns.Shape,
        ByVal titleParentSectionShape As Pptns.Shape,
        ByVal onlyPerformSizeOperations As Boolean)
        With options.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat
            If .UseBanner AndAlso
               .ApplyToSectionsOnSubSectionDividers AndAlso
               titleParentSectionShape IsNot Nothing Then
                ' customize section dividers on subsection dividers
                CustomizeCurrentItemSectionDivider(currentItem.ParentSection,
                                                   numParentSectionShape,
                                                   titleParentSectionShape,
                                                   slideIndexShape, options,
                                                   onlyPerformSizeOperations)
            End If

            ' customize subsection dividers and subsection dividers on subsection dividers
            If (.UseBanner AndAlso .ApplyToSubSections OrElse
                .UseSubSecSpecificBanner) AndAlso
               Not onlyPerformSizeOperations Then
                ' The banner spans from the number shape's left, or the title's when there is no
                ' number, to the index shape's right, or the title's. It takes the title's top and
                ' height. Example: number left 60 and index right 560 give a banner 500 wide.
                Dim left, width As Single
                If numberShape IsNot Nothing Then
                    left = numberShape.Left
                Else
                    left = titleShape.Left
                End If

                If slideIndexShape IsNot Nothing Then
                    width = slideIndexShape.Right - left
                Else
                    width = titleShape.Right - left
                End If
                Dim shapes As Pptns.Shapes = titleShape.Parent.shapes
                Dim banner As Pptns.Shape = shapes.AddShape(
                    MsoAutoShapeType.msoShapeRectangle,
                    left, titleShape.Top, width, titleShape.Height)

                banner.Fill.Visible = True.ToMsoTriState()
                If .UseSubSecSpecificBanner Then
                    banner.Fill.ForeColor.RGB =
                        RGB(.SubSecBannerFillR,
                            .SubSecBannerFillG,
                            .SubSecBannerFillB)
                Else
                    banner.Fill.ForeColor.RGB = RGB(.BannerFillR, .BannerFillG, .BannerFillB)
                End If

                ' With no outline and sent to the back, the banner sits behind the row's text. The
                ' TOCSHAPE tag lets DeleteExistingTocShapes remove it on the next fill.
                banner.Line.Visible = False.ToMsoTriState()
                banner.SendToBack()

                Dim ItemTags As Pptns.Tags
                ItemTags = banner.Tags
                ItemTags.Add("TOCSHAPE", "A")
            End If

            ' customize font of cum num , num title and  slide index shape
            If .ForceBold Then
                numberShape.SetBold(True)
                titleShape.SetBold(True)
                slideIndexShape.SetBold(True)

            End If
        End With

    End Sub

    ''' <summary>
    ''' Adds the banner behind the current section row when UseBanner is on and this is not a
    ''' size-only call, and bolds the row with ForceBold. The bold step also runs during size-only
    ''' calls, so bold text is measured while the titles are stacked.
    ''' </summary>
    Protected Overridable Sub CustomizeCurrentItemSectionDivider(
        ByVal currentItem As TocItem,
        ByVal numberShape As Pptns.Shape,
        ByVal titleShape As Pptns.Shape,
        ByVal slideIndexShape As Pptns.Shape,
        ByVal options As TocContentOptions,
        ByVal onlyPerformSizeOperations As Boolean)

        If options.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.UseBanner AndAlso
           Not onlyPerformSizeOperations Then

            ' Same span rule as the subsection banner: from the number or title left to the index
            ' or title right, at the title's top and height.
            Dim left, width As Single
            If numberShape IsNot Nothing Then
                left = numberShape.Left
            Else
                left = titleShape.Left
            End If

            If slideIndexShape IsNot Nothing Then
                width = slideIndexShape.Right - left
            Else
                width = titleShape.Right - left
            End If
            Dim shapes As Pptns.Shapes = titleShape.Parent.shapes
            Dim banner As Pptns.Shape = shapes.AddShape(
                MsoAutoShapeType.msoShapeRectangle,
                left, titleShape.Top, width, titleShape.Height)

            banner.Fill.Visible = True.ToMsoTriState()
            With options.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat
                banner.Fill.ForeColor.RGB = RGB(.BannerFillR, .BannerFillG, .BannerFillB)
            End With
            banner.Line.Visible = False.ToMsoTriState()
            banner.SendToBack()

            Dim ItemTags As Pptns.Tags
            ItemTags = banner.Tags
            ItemTags.Add("TOCSHAPE", "A")
        End If

        If options.CustomAlgoOptions.CustomBaseAlgoOptions.currentItemFormat.ForceBold Then
            numberShape.SetBold(True)
            titleShape.SetBold(True)
            slideIndexShape.SetBold(True)
        End If
    End Sub

    ''' <summary>
    ''' The measured height includes text that extends past the frame: the larger of the text bottom
    ''' and the shape bottom, minus the top. Example: top 100, shape bottom 130, and text starting
    ''' at 102 with height 40 give 42 rather than 30.
    ''' </summary>
    Protected Shared Function GetShapeHeight(ByVal shape As Pptns.Shape) As Single
        Dim textFrame As Pptns.TextFrame = CType(shape.TextFrame, Pptns.TextFrame)
        Dim textRange As Pptns.TextRange = textFrame.TextRange
        Dim textBottom As Single = textRange.BoundTop + textRange.BoundHeight
        Dim shapeBottom As Single = shape.Bottom
        Dim shapeHeight As Single = Math.Max(textBottom, shapeBottom) - shape.Top
        Return shapeHeight
    End Function


    ''' <summary>
    ''' Rewrites every SLIDEINDEX-tagged shape on the slide with the current number of the slide
    ''' whose ID the tag holds, prefixed by BeforeSlideIndex. Shapes are found by tag, not by
    ''' position, so it works on any TOC or divider slide after slides have moved. Without a
    ''' numerator, PowerPoint's native numbering is used.
    ''' </summary>
    Public Sub UpdateSlideIndexesInShapes(ByVal sli As Pptns.Slide, ByVal options As TocContentOptions, Optional ByVal slideNumerator As ISlideNumerator = Nothing)
        If slideNumerator Is Nothing Then
            slideNumerator = New NativeSlideNumerator
        End If

        With sli
            Dim pres As Pptns.Presentation = .Parent
            Dim slides As Pptns.Slides = pres.Slides

            Dim shapeListSLI As List(Of Pptns.Shape) = .ShapeList
            Dim shapeList As List(Of Pptns.Shape) = ToolsPpt.GetShapeListFromTag(shapeListSLI, "SLIDEINDEX", Nothing)

            For Each slideIndexShape As Pptns.Shape In shapeList
                Dim Tx As Pptns.TextFrame
                Dim rngTemp As Pptns.TextRange

                Tx = slideIndexShape.TextFrame
                rngTemp = Tx.TextRange

                Dim slideId As String = slideIndexShape.Tags.Item("SLIDEINDEX")
                Try
                    Dim slide As Pptns.Slide = slides.FindBySlideID(slideId)

                    rngTemp.Text = options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSlideIndex & slideNumerator.GetSlideNumberAsString(slide)
                Catch
                    Dim controller = TocControllerProvider.GetActiveController(Me.Presentation)
                    Dim longSection = (From s In controller.Toc.Sections.Values Where s.SlideId = CInt(slideId)).FirstOrDefault
                    If longSection IsNot Nothing Then
                        Dim firstItem = CType(longSection.Children.FirstOrDefault, SubSection)
                        If firstItem IsNot Nothing Then
                            Dim otherSli = slides.FindBySlideID(firstItem.SlideId)
                            rngTemp.Text = options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSlideIndex & slideNumerator.GetSlideNumberAsString(otherSli)
                            Continue For
                        End If
                    End If
                    rngTemp.Text = ""
                End Try
            Next
        End With
    End Sub

    ''' <summary>
    ''' Writes the number text for a numbered section or subsection, links the shape to its slide
    ''' and fades it when it is not current. AutoSize off and no wrapping keep the box at the
    ''' template size. With ZeroBeforeSecNum, section numbers below 10 get a leading zero, so 7
    ''' becomes BeforeSecNum, then 07, then AfterSecNum. Subsection numbers never get the zero.
    ''' </summary>
    Protected Overridable Sub FillSectionNumber(
        ByVal shape As Pptns.Shape,
        ByVal section As Section,
        ByVal formatAsNonCurrentItem As Boolean,
        ByRef options As TocContentOptions)
        With shape
            Dim ItemTags As Pptns.Tags
            Dim tbxTemp3 As Pptns.TextFrame
            Dim rngTemp3 As Pptns.TextRange

            ItemTags = .Tags
            tbxTemp3 = .TextFrame
            rngTemp3 = tbxTemp3.TextRange

            tbxTemp3.AutoSize = Pptns.PpAutoSize.ppAutoSizeNone
            tbxTemp3.WordWrap = False.ToMsoTriState
            ' The TOCSHAPE tag is what IsTocShape looks for, so the next fill deletes this shape.
            ItemTags.Add("TOCSHAPE", "AA")
            If section.Type = TocItem.TocItemType.Section AndAlso
                    section.IsNumbered Then
                Dim sectionNumber As String = options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSecNum _
                                            & If(options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.ZeroBeforeSecNum AndAlso section.SectionNumber < 10, "0", "") _
                                            & section.SectionNumberString _
                                            & options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.AfterSecNum
                rngTemp3.SetRunText(sectionNumber)

            ElseIf section.Type = TocItem.TocItemType.SubSection AndAlso
                    section.IsNumbered Then
                Dim subsectionNumber As String = options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSubSecNum _
                                            & section.SectionNumberString _
                                            & options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.AfterSubSecNum
                rngTemp3.SetRunText(subsectionNumber)
            End If

            HyperlinkInShapeHelper.AddHyperlink(shape,
                                                section.SlideId,
                                                section.currentSlideIndex)

            With shape.Fill
                ' Non-current items: with no visible fill, only the font colour changes, either
                ' attenuated or set to the fixed colour. With a visible fill, attenuation gets
                ' both fill and font, while a fixed colour recolours only the fill. Not on an
                ' MsoTriState is bitwise: msoFalse (0) becomes -1, true, and msoTrue (-1) becomes
                ' 0, false.
                If formatAsNonCurrentItem Then
                    Dim fill As Pptns.ColorFormat = .ForeColor
                    Dim f As Pptns.Font = rngTemp3.Font
                    Dim fillVisible As MsoTriState = .Visible

                    With options.CustomAlgoOptions.CustomBaseAlgoOptions
                        If Not fillVisible Then
                            If Not .myColorOfNonCurrentItems.UseFixedColor Then
                                .nonCurrentItemAttenuation.FormatAsNonCurrentItem(Nothing, f.Color)
                            Else
                                f.Color.RGB = .myColorOfNonCurrentItems.toRGB
                            End If
                        Else
                            If Not .myColorOfNonCurrentItems.UseFixedColor Then
                                .nonCurrentItemAttenuation.FormatAsNonCurrentItem(fill, f.Color)
                            Else
                                fill.RGB = .myColorOfNonCurrentItems.toRGB
                            End If

                        End If
                    End With
                End If
            End With
        End With
    End Sub

    ''' <summary>
    ''' Writes the section or subsection name, prefixing subsections with BeforeSubSecTitle when
    ''' that is set, links the shape to the item's slide, and applies the same non-current colouring
    ''' rules as FillSectionNumber.
    ''' </summary>
    Protected Overridable Sub FillSectionTitle(
        ByVal shape As Pptns.Shape,
        ByVal section As Section,
        ByVal formatAsNonCurrentItem As Boolean,
        ByRef options As TocContentOptions)
        With shape
            Dim ItemTags As Pptns.Tags
            Dim tbxTemp3 As Pptns.TextFrame
            Dim rngTemp3 As Pptns.TextRange

            ItemTags = .Tags
            tbxTemp3 = .TextFrame
            rngTemp3 = tbxTemp3.TextRange

            ItemTags.Add("TOCSHAPE", "AA")
            ' The prefix below is added to the text already written here, so the name has to be
            ' set first.
            rngTemp3.Text = section.Name.ToString

            If section.Type = TocItem.TocItemType.SubSection AndAlso
               Not String.IsNullOrEmpty(options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSubSecTitle) Then
                'add prefix to subsection title only
                rngTemp3.Text = options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSubSecTitle & rngTemp3.Text
            End If

            HyperlinkInShapeHelper.AddHyperlink(shape,
                                                section.SlideId,
                                                section.currentSlideIndex)

            If formatAsNonCurrentItem Then
                With shape.Fill
                    Dim fill As Pptns.ColorFormat = .ForeColor
                    Dim f As Pptns.Font = rngTemp3.Font
                    Dim fillVisible As MsoTriState = .Visible

                    With options.CustomAlgoOptions.CustomBaseAlgoOptions
                        If Not fillVisible Then
                            If Not .myColorOfNonCurrentItems.UseFixedColor Then
                                .nonCurrentItemAttenuation.FormatAsNonCurrentItem(Nothing, f.Color)
                            Else
                                f.Color.RGB = options.CustomAlgoOptions.CustomBaseAlgoOptions.myColorOfNonCurrentItems.toRGB
                            End If
                        Else
                            If Not .myColorOfNonCurrentItems.UseFixedColor Then
                                .nonCurrentItemAttenuation.FormatAsNonCurrentItem(fill, f.Color)
                            Else
                                fill.RGB = .myColorOfNonCurrentItems.toRGB
                            End If

                        End If
                    End With
                End With

                ' BECAUSE OF text hyperlink
                ' should be no more hyperlink
                shape.Tags.Delete("SHAPETYPE")

            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes the target slide's native SlideNumber with its prefix and tags the shape with the
    ''' slide ID under both TOCSHAPE and SLIDEINDEX. The SLIDEINDEX tag is what
    ''' UpdateSlideIndexesInShapes later uses to renumber without a rebuild. The slide is found by
    ''' its current index, so the item's index must be up to date.
    ''' </summary>
    Protected Overridable Sub FillSlideIndex(
        ByVal shape As Pptns.Shape,
        ByVal item As TocItem,
        ByVal formatAsNonCurrentItem As Boolean,
        ByRef options As TocContentOptions)
        Dim slides As Pptns.Slides = Presentation.Slides

        With shape
            Dim ItemTags As Pptns.Tags
            Dim tbxTemp4 As Pptns.TextFrame
            Dim rngTemp4 As Pptns.TextRange

            ItemTags = .Tags
            tbxTemp4 = .TextFrame
            rngTemp4 = tbxTemp4.TextRange

            tbxTemp4.AutoSize = Pptns.PpAutoSize.ppAutoSizeNone
            tbxTemp4.WordWrap = False.ToMsoTriState

            ItemTags.Add("TOCSHAPE", item.SlideId)
            ItemTags.Add("SLIDEINDEX", item.SlideId)

            Dim s As Pptns.Slide = slides(item.currentSlideIndex)

            rngTemp4.Text = options.CustomAlgoOptions.CustomBaseAlgoOptions.Scripts.BeforeSlideIndex & s.SlideNumber.ToString

            HyperlinkInShapeHelper.AddHyperlink(shape,
                                                item.SlideId,
                                                item.currentSlideIndex)

            If formatAsNonCurrentItem Then
                With shape.Fill
                    Dim fill As Pptns.ColorFormat = .ForeColor
                    Dim f As Pptns.Font = rngTemp4.Font
                    Dim fillVisible As MsoTriState = .Visible

                    With options.CustomAlgoOptions.CustomBaseAlgoOptions
                        If Not fillVisible Then
                            If Not .myColorOfNonCurrentItems.UseFixedColor Then
                                .nonCurrentItemAttenuation.FormatAsNonCurrentItem(Nothing, f.Color)
                            Else
                                f.Color.RGB = .myColorOfNonCurrentItems.toRGB
                            End If
                        Else
                            If Not .myColorOfNonCurrentItems.UseFixedColor Then
                                .nonCurrentItemAttenuation.FormatAsNonCurrentItem(fill, f.Color)
                            Else
                                fill.RGB = .myColorOfNonCurrentItems.toRGB
                            End If

                        End If
                    End With
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes the slide name, or the localized default name when it is empty, tags the shape for
    ''' later deletion and links it to the slide. No non-current formatting is applied, matching the
    ''' rule that slide rows always count as current.
    ''' </summary>
    Protected Shared Sub FillSlideTitle(
        ByVal shape As Pptns.Shape,
        ByVal slide As SlideAsTocItem)
        With shape
            Dim ItemTags As Pptns.Tags
            Dim tbxTemp2 As Pptns.TextFrame
            Dim rngTemp2 As Pptns.TextRange

            ItemTags = .Tags
            tbxTemp2 = .TextFrame
            rngTemp2 = tbxTemp2.TextRange

            Dim slideName As String = slide.Name

            ItemTags.Add("TOCSHAPE", "A")

            If slideName = "" Then
                rngTemp2.Text = Messages.PowerPoint.Toc.DefautSlideName
            Else
                rngTemp2.Text = slideName
            End If

            HyperlinkInShapeHelper.AddHyperlink(shape,
                                                slide.SlideId,
                                                slide.currentSlideIndex)
        End With
    End Sub

    ''' <summary>
    ''' Recognizes shapes by the presence of any of these tag names. DeleteExistingTocShapes removes
    ''' such shapes together with the current ones.
    ''' </summary>
    Private Shared Function IsOldTocShape(ByVal sh As Pptns.Shape) As Boolean
        Return {
                  "SECTIONID",
                  "TAGNUM",
                  "TAGINDEX",
                  "SLIDEINDEXTAG",
                  "SLIDETITLETAG",
                  "LINE"}.Any(Function(tag) TagKeys.ShapesTags.IsFoundOnShape(sh, tag))
    End Function

    ''' <summary>
    ''' A shape counts when any of these tags has a non-blank value. The Fill methods and the
    ''' banners all add a TOCSHAPE tag to the shapes they create.
    ''' </summary>
    Public Shared Function IsTocShape(ByVal sh As Pptns.Shape) As Boolean

        Return {
                  "NAME",
                  "TOCSHAPE",
                  "SLIDEINDEX",
                  "NAME"}.Any(Function(tag) Not String.IsNullOrWhiteSpace(TagKeys.ShapesTags.GetTagOrNothing(sh, tag)))
    End Function

    ''' <summary>
    ''' Overridable hook for locating a slide's title shapes. The base version ignores tocOptions.
    ''' </summary>
    Public Overridable Function GetTitleShapes(ByVal tocOptions As TocContentOptions,
                                               ByVal slide As Pptns.Slide) As List(Of Pptns.Shape)
        Return slide.GetTitleShapes
    End Function

    ''' <summary>
    ''' Keys into the template dictionaries. Positions, AlgoShapesWrapper and FillSlideWithTocItems
    ''' read them with Item, so a key missing from tocShapes raises KeyNotFoundException when it is
    ''' first read.
    ''' </summary>
    Protected Structure DefautAlgoNecessaryShapes
        Public Const SectionNum As String = "SECTIONUM"
        Public Const SubSectionNum As String = "SUBSECTIONUM"
        Public Const SectionTitle As String = "SECTIONTITLE"
        Public Const SubSectionTitle As String = "SUBSECTIONTITLE"
        Public Const SlideTitle As String = "SLIDETITLE"
        Public Const SectionSlideIndex As String = "SECTIONINDEX"
        Public Const SubSectionSlideIndex As String = "SUBSECTIONINDEX"
        Public Const SlideIndex As String = "SLIDEINDEX"
        Public Const DrawArea As String = "DRAWAREA"
    End Structure

    ''' <summary>
    ''' Horizontal anchors and vertical gaps of the layout, in slide points, derived from the
    ''' template shapes. The fields from Middle onward define the two columns: the left column's
    ''' titles end at RightForLeftTitleShapes, and the right column starts at LeftRightColumn.
    ''' </summary>
    Public Structure Positions
        Public VerticalSpaceBeforeSection As Single
        Public VerticalSpaceBeforeSubSection As Single
        Public VerticalSpaceBeforeSlide As Single

        Public LeftTitleLevel1 As Single
        Public LeftTitleLevel2 As Single
        Public LeftTitleLevel3 As Single
        Public LeftSlideIndex As Single
        Public RightTitleShapes As Single
        Public LeftNumLevel1 As Single
        Public LeftNumLevel2 As Single
        Public LeftForLeftSlideIndex As Single
        ' position of left  title of subsection dividers and slide titles

        Public Middle As Single
        ' Middle of the drawarea
        Public LeftRightColumn As Single
        ' Left position of sections shape on right column
        Public RightForLeftTitleShapes As Single
        ''' <summary>
        ''' Set by Initialize. When false, the rank helpers cap deep levels at the level-2 number or
        ''' the level-3 title position.
        ''' </summary>
        Private _allowThreeLevelTOC As Boolean

        '' retunrs the position vales regarding new vertical spaces for the form of the integrator
        '' new vertical space are set to 0 by default when toc are generated for the first time
        Public Sub Initialize(ByRef toc As IPresentationAsTocItem,
                              ByVal tocShapes As Dictionary(Of String, TocTemplateShape),
                              ByVal slideType As TocSlideType)

            ' With manual spacing on, its values are used. Otherwise VerticalSpaces stays Nothing
            ' and InitializeFromAlgoShapes derives the gaps from the section number height, while
            ' the three stored sets are seeded with the same defaults if they are all zero. A
            ' section or subsection divider with its own spacing enabled overrides both cases.
            Dim spaces = toc.tocOptions.CustomAlgoOptions.CustomBaseAlgoOptions.ManVerticalSpacing

            Dim VerticalSpaces As TOCalgorithm.SpecificAlgoOptions.BaseAlgoOptions.VerticalSpacing = Nothing
            If spaces.UseManualSpacing Then
                VerticalSpaces = spaces.ManualSpacing
            Else
                InitializeManualVerticalSpacesForIntegratorForm(tocShapes, spaces.ManualSpacing)
                InitializeManualVerticalSpacesForIntegratorForm(tocShapes, spaces.ManualSpacingSubSections)
                InitializeManualVerticalSpacesForIntegratorForm(tocShapes, spaces.ManualSpacingSections)
            End If

            If slideType = TocSlideType.Section AndAlso spaces.UseSpecificSpacingForSecDivider Then
                VerticalSpaces = spaces.ManualSpacingSections

            ElseIf slideType = TocSlideType.Subsection AndAlso spaces.UseSpecificSpacingForSubSecDivider Then
                VerticalSpaces = spaces.ManualSpacingSubSections

            End If

            InitializeFromAlgoShapes(tocShapes, VerticalSpaces)

            ' This only clears the local reference; the options keep their spacing objects.
            spaces = Nothing

            _allowThreeLevelTOC = ThreeLevelTocHelper.IsThreeLevelTocAllowed(toc.tocOptions.CustomAlgoOptions)
        End Sub

        ''' <summary>
        ''' All horizontal anchors are the Left of the matching template shapes, and the title
        ''' column ends at the section title's right edge. The default gaps are 3, 2 and 1 units of
        ''' one fifth of the section number height: a height of 20 gives 12 before sections, 8
        ''' before subsections and 4 before slides.
        ''' </summary>
        Private Sub InitializeFromAlgoShapes(ByVal algoShapes As Dictionary(Of String, TocTemplateShape),
                                             Optional ByVal forcedVerticalSpaces As TOCalgorithm.SpecificAlgoOptions.BaseAlgoOptions.VerticalSpacing = Nothing)

            LeftSlideIndex = algoShapes.Item(DefautAlgoNecessaryShapes.SectionSlideIndex).Left

            LeftNumLevel1 = algoShapes.Item(DefautAlgoNecessaryShapes.SectionNum).Left
            LeftNumLevel2 = algoShapes.Item(DefautAlgoNecessaryShapes.SubSectionNum).Left

            LeftTitleLevel1 = algoShapes.Item(DefautAlgoNecessaryShapes.SectionTitle).Left
            LeftTitleLevel2 = algoShapes.Item(DefautAlgoNecessaryShapes.SubSectionTitle).Left
            LeftTitleLevel3 = algoShapes.Item(DefautAlgoNecessaryShapes.SlideTitle).Left

            RightTitleShapes = algoShapes.Item(DefautAlgoNecessaryShapes.SectionTitle).Width + LeftTitleLevel1

            Dim unit As Single = algoShapes.Item(DefautAlgoNecessaryShapes.SectionNum).Height / 5

            If forcedVerticalSpaces Is Nothing Then
                VerticalSpaceBeforeSection = unit * 3
                VerticalSpaceBeforeSubSection = unit * 2
                VerticalSpaceBeforeSlide = unit
            Else
                VerticalSpaceBeforeSection = forcedVerticalSpaces.SpaceBeforeSections
                VerticalSpaceBeforeSubSection = forcedVerticalSpaces.SpaceBeforeSubSections
                VerticalSpaceBeforeSlide = forcedVerticalSpaces.SpaceBeforeSlides
            End If

            ' In two columns
            Middle = (RightTitleShapes + Math.Min(LeftNumLevel2, LeftTitleLevel1)) / 2
            ' Middle lies halfway between the title column's right edge and its leftmost start.
            ' The left column's index sits 1.5 index widths before Middle, its titles end one
            ' index width earlier, and the right column starts 10 points past Middle. Example:
            ' right edge 600, left start 80 and index width 40 give Middle 340, left index 280,
            ' title end 240 and right column 350.
            LeftForLeftSlideIndex = (Middle - 1.5 * algoShapes.Item(DefautAlgoNecessaryShapes.SubSectionSlideIndex).Width)
            ' In two columns
            RightForLeftTitleShapes = LeftForLeftSlideIndex - algoShapes.Item(DefautAlgoNecessaryShapes.SubSectionSlideIndex).Width
            LeftRightColumn = Middle + 10
        End Sub

        ''' <summary>
        ''' Seeds a spacing set with the same 3, 2, 1 unit defaults, but only when all three values
        ''' are zero. Any non-zero value keeps the set exactly as it is.
        ''' </summary>
        Private Shared Sub InitializeManualVerticalSpacesForIntegratorForm(
            ByVal algoShapes As Dictionary(Of String, TocTemplateShape),
            ByRef newVerticalSpaces As TOCalgorithm.SpecificAlgoOptions.BaseAlgoOptions.VerticalSpacing)

            If newVerticalSpaces.SpaceBeforeSections = 0 AndAlso
               newVerticalSpaces.SpaceBeforeSlides = 0 AndAlso
               newVerticalSpaces.SpaceBeforeSubSections = 0 Then
                Dim unit As Single = algoShapes.Item(DefautAlgoNecessaryShapes.SectionNum).Height / 5

                newVerticalSpaces.SpaceBeforeSections = unit * 3
                newVerticalSpaces.SpaceBeforeSubSections = unit * 2
                newVerticalSpaces.SpaceBeforeSlides = unit
            End If
        End Sub

        ''' <summary>
        ''' Extends the level-1 to level-2 step linearly: rank 1 gives LeftNumLevel1, rank 2 gives
        ''' LeftNumLevel2, and rank 3 gives twice LeftNumLevel2 minus LeftNumLevel1. Example: 50 and
        ''' 80 give 110 for rank 3. Without three-level support, every rank above 1 uses
        ''' LeftNumLevel2.
        ''' </summary>
        Public Function GetNumLeftFromRank(rank As Integer) As Single
            If Not _allowThreeLevelTOC AndAlso rank > 1 Then
                Return LeftNumLevel2
            Else
                Return LeftNumLevel2 * (rank - 1) - LeftNumLevel1 * (rank - 2)
            End If
        End Function

        ''' <summary>
        ''' Rank 2 gives LeftTitleLevel2 and rank 3 gives LeftTitleLevel3; higher ranks continue the
        ''' same step, so 120 and 140 give 160 for rank 4. Without three-level support, every rank
        ''' above 2 stops at LeftTitleLevel3.
        ''' </summary>
        Public Function GetSectionTitleLeftFromRank(rank As Integer) As Single
            If rank = 1 Then
                'the left title of a section is the left position of the first levels shape
                Return LeftTitleLevel1
            Else
                If Not _allowThreeLevelTOC AndAlso rank > 2 Then
                    Return LeftTitleLevel3
                Else
                    'the left title of subsections titles is manually calculated 
                    Return LeftTitleLevel3 * (rank - 2) - LeftTitleLevel2 * (rank - 3)
                End If
            End If
        End Function

        ''' <summary>
        ''' Slide rows at rank 1 or 2 align with section titles, and deeper rows with the
        ''' slide-title template.
        ''' </summary>
        Public Function GetSlideTitleLeftFromRank(rank As Integer) As Single
            Select Case rank
                Case 1, 2
                    Return LeftTitleLevel1
            End Select
            Return LeftTitleLevel3
        End Function

        ''' <summary>
        ''' Tells Initialize which divider-specific spacing may apply; toc applies none.
        ''' </summary>
        Public Enum TocSlideType
            Section
            Subsection
            [toc]
        End Enum
    End Structure

    ''' <summary>
    ''' Pairs the template-shape dictionary with hidden pasted copies of each template. Layout reads
    ''' sizes from AlgoShapes and uses TemporaryShapes as templates for new shapes. The copies are
    ''' pasted once per wrapper, and CleanTemporaryShapes does not clear the dictionary, so a
    ''' wrapper that has pasted its copies never pastes again and each refresh creates its own
    ''' wrapper.
    ''' </summary>
    Public Class AlgoShapesWrapper
        Public ReadOnly AlgoShapes As Dictionary(Of String, TocTemplateShape)
        Public ReadOnly TemporaryShapes As Dictionary(Of String, Pptns.Shape)

        Public Sub New(ByVal shapes As Dictionary(Of String, TocTemplateShape))
            AlgoShapes = shapes
            TemporaryShapes = New Dictionary(Of String, Pptns.Shape)
        End Sub

        Public Sub InsertTemporaryShapesIfNotAlreadyDone(ByVal sli As Pptns.Slide)
            If TemporaryShapes.Count = 0 Then
                InsertTemporaryShapes(sli)
            End If
        End Sub

        Private Sub InsertTemporaryShapes(ByVal sli As Pptns.Slide)
            For Each shpTemplate As KeyValuePair(Of String, TocTemplateShape) In AlgoShapes
                Dim sh As Pptns.Shape

                ' Each copy is pasted onto the given slide and hidden, so it serves as a template
                ' without showing. The first slide that needs a rebuild hosts all the copies.
                sh = shpTemplate.Value.PasteShape(sli, False)
                sh.Visible = False.ToMsoTriState
                TemporaryShapes.Add(shpTemplate.Key, sh)
            Next
        End Sub

        ''' <summary>
        ''' Deletes every copy and ignores failures one shape at a time, so one failing copy does
        ''' not stop the rest.
        ''' </summary>
        Public Sub CleanTemporaryShapes()
            If TemporaryShapes.Count > 0 Then
                For Each shp In TemporaryShapes.Values
                    TryDelete(shp)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Marked as non-user code, so the debugger does not stop inside this swallowed delete.
        ''' </summary>
        <DebuggerNonUserCode>
        Private Shared Sub TryDelete(ByVal shape As Pptns.Shape)
            Try
                shape.Delete()
            Catch
            End Try
        End Sub
    End Class
End Class
End Namespace
