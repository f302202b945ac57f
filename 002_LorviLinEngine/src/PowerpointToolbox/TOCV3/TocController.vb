' Maintains the table of contents of one PowerPoint presentation. It inserts TOC, section and
' subsection divider slides, or marker shapes when subsections have no slides, and regenerates the
' TOC, reminders, footers and breadcrumbs through refresh sequences and single operations built by
' injected factories. All of this works on one shared TOC model plus the algorithm, TOC shapes and
' footer wrapper held in fields; a hard refresh or a template repair replaces them, and each later
' operation context picks up the new instances. Most entry points first call
' RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary, which reapplies the reference
' template when options or TOC data are missing and otherwise only reassigns layouts. They then
' change slides through the algorithm's DAL objects and finish with a refresh.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TOCV3
Imports LorviLin.Engine.PowerPoint.TOCV3.Operations
Imports LorviLin.Engine.PowerPoint.TOCV3.Refresh
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' Singleton holding TOC information for a presentation
    ''' </summary>
    Public Class TocController
#Region "Attributes"
        ''' <summary>
        ''' TOC model of the presentation, read and changed by every method here; its tocOptions can
        ''' be Nothing until options are retrieved from the presentation or restored from the
        ''' template.
        ''' </summary>
        Friend Toc As IPresentationAsTocItem
        ''' <summary>
        ''' Resolved only on first access through ReferenceTemplate, so a missing template surfaces
        ''' there as an error rather than in the constructor.
        ''' </summary>
        Private _lazyReferenceTemplate As Lazy(Of Template)

        ''' <summary>
        ''' Algorithm to generate the TOC from the generation settings (e.g. balanced TOC, use sections, use subsections...)
        ''' - declared as a variable because when we use refresh toc,ToCAlgo might be different
        ''' </summary>
        Private _tocAlgo As TOCalgorithm

        ''' <summary>
        ''' Replaced by a new instance on every hard refresh and in Reset, after the old one has
        ''' unloaded its shapes; a reference taken earlier through CurrentTocShapes keeps pointing
        ''' at the old instance.
        ''' </summary>
        Private _currentTocShapes As TocShapes
        ''' <summary>
        ''' Built from the presentation in the constructor and rebuilt in Reset, so it follows the
        ''' presentation after a template repair.
        ''' </summary>
        Private _footerWrapper As FooterWrapper

        ''' <summary>
        ''' Passed into every operation context and also used directly by MigrateRemindersIfNeeded.
        ''' </summary>
        Private _remindersMigrator As RemindersMigrator
        ''' <summary>
        ''' Builds the multi-step sequences run by RefreshToc and by the minimal preview refresh.
        ''' </summary>
        Private _refreshSequenceFactory As IRefreshSequenceFactory
        ''' <summary>
        ''' Builds the single operations run by ExecuteSingleOperation, such as breadcrumb, footer,
        ''' reminder and divider updates.
        ''' </summary>
        Private _operationFactory As IAgendaOperationFactory

#End Region

#Region "Properties"
        Friend ReadOnly Property ReferenceTemplate As Template
            Get
                ' Lazy caches whatever the loader returned, so a Nothing result is not retried and
                ' throws the same error on every access.
                Dim result = _lazyReferenceTemplate.Value
                If result Is Nothing Then
                    Throw New ErrorMessageException(Language.Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior)
                End If

                Return result
            End Get
        End Property

        Friend ReadOnly Property TocAlgo As TOCalgorithm
            Get
                Return _tocAlgo
            End Get
        End Property

        Friend ReadOnly Property CurrentTocShapes As TocShapes
            Get
                Return _currentTocShapes
            End Get
        End Property

        Friend ReadOnly Property CurrentFooterWrapper As FooterWrapper
            Get
                Return _footerWrapper
            End Get
        End Property

        Public ReadOnly Property UsedSlideLayouts As UsedLayouts
            Get
                ' Null-conditional, so this is Nothing while no options are loaded;
                ' EnsureTocLayoutsAreFound and LogWarningIfTitleLayoutAlsoUsedAsTOCLayout
                ' dereference it and must run only after options exist.
                Return Toc.tocOptions?.UsedSlideLayouts
            End Get
        End Property

        ''' <summary>
        ''' Set to True only for the duration of PerformMinimalTocRefreshWithoutDoEvents and then
        ''' restored; no member of this class reads it.
        ''' </summary>
        Public Property TemporarilyIgnoreDoEvents As Boolean
#End Region

        ''' <summary>
        ''' Stores the injected collaborators as given; the footer wrapper is the only one built
        ''' here, from the presentation and a toaster displayer resolved from the Ninject kernel.
        ''' </summary>
        Friend Sub New(presentationAsTocItem As IPresentationAsTocItem, template As Lazy(Of Template), ByVal algorithm As TOCalgorithm, tocShapes As TocShapes, ByVal remindersMigrator As RemindersMigrator, ByVal refreshSequenceFactory As IRefreshSequenceFactory, ByVal operationFactory As IAgendaOperationFactory)
            _lazyReferenceTemplate = template
            _tocAlgo = algorithm
            Toc = presentationAsTocItem
            _currentTocShapes = tocShapes
            _remindersMigrator = remindersMigrator
            _refreshSequenceFactory = refreshSequenceFactory
            _operationFactory = operationFactory
            _footerWrapper = BuildFooterWrapperFromPresentation(presentationAsTocItem.Pres, NinjectHelpers.NinjectKernel.Get(Of IToasterDisplayer))
        End Sub

        ''' <summary>
        ''' Shared, so that the constructor and Reset build the wrapper the same way.
        ''' </summary>
        Friend Shared Function BuildFooterWrapperFromPresentation(presentation As Presentation, toasterDisplayer As IToasterDisplayer) As FooterWrapper
            Return FooterWrapper.BuildFromPres(presentation, toasterDisplayer)
        End Function

#Region "Toc update methods"
#Region "insert/delete slides"

        Friend Sub InsertGlobalTocSlide(slideIndex As Integer, Optional shouldRefreshToc As Boolean = True)
            RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()

            ' Captured before any insertion so the refresh below can tell whether this call
            ' created the first TOC slide.
            Dim hadTocSlidesAlready = _tocAlgo.CustomTocSlideDAL.GlobalTocSlideExists()

            If Not hadTocSlidesAlready Then
                'the slide must be inserted here so that other updates do not assume there are no items=> if (refreshtoc=true...)
                _tocAlgo.CustomTocSlideDAL.InsertGlobalTocSlide(slideIndex, 1)
            End If

            If shouldRefreshToc Then
                ' forceUpdate is True only when the slide was just created, which gives
                ' RecreateDividers scope unless a hard refresh is pending; preparation is skipped
                ' because it already ran above.
                RefreshToc(Not hadTocSlidesAlready, False)
            End If

            Dim tocSlides = Toc.GetElementsOfType(TocItem.TocItemType.TocSlide)
            Dim tocSlide As TocItem
            ' Only the TOC slide whose Index is 1 gets the selection; if none matches, the current
            ' selection is left unchanged.
            For Each tocSlide In tocSlides
                If CType(tocSlide, TocSlide).Index = 1 Then
                    'restore focus
                    Toc.Pres.Slides(tocSlide.currentSlideIndex).Select()
                    Exit For
                End If
            Next
        End Sub

        Friend Sub InsertSectionSlide(slideIndex As Integer, sectionName As String,
                                      Optional sectionIsNumbered As Boolean = True,
                                      Optional sectionIsAppendix As Boolean = False,
                                      Optional shouldRefreshToc As Boolean = True)
            Log.Info("Inserting new section : prepare presentation")
            RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()

            Log.Info("Inserting new section : create section object")
            ' The section model is created before the slide so that its UID can be written into
            ' the new divider slide.
            Dim newSection As Section = Toc.NewSection(slideIndex)
            Log.Info("Inserting new section : create new slide")

            _tocAlgo.CustomTocSlideDAL.InsertSectionSlide(slideIndex, newSection.UID, sectionName, sectionIsNumbered, sectionIsAppendix)

            ' Divider visibility is adjusted for the new section immediately, so this also happens
            ' when shouldRefreshToc is False.
            Dim updateDviders As New UpdateDividersVisibility(Toc)
            updateDviders.ExecuteOnSection(newSection)

            If shouldRefreshToc Then
                Log.Info("Inserting new section : update toc")
                RefreshToc(False, False)
            End If

            Log.Info("Inserting new section : select slide")
            Toc.Pres.Slides(slideIndex).Select()
        End Sub

        ''' <summary>
        ''' Unlike InsertSectionSlide, this does not prepare the presentation first, so options and
        ''' shapes must already be loaded.
        ''' </summary>
        Public Sub InsertSubSectionSlide(slideIndex As Integer,
                                         name As String,
                                         level As Integer,
                                         shouldRefreshToc As Boolean)
            Dim subSection = Toc.NewSubSection(slideIndex, level, False)
            _tocAlgo.CustomTocSlideDAL.InsertSubSectionSlide(slideIndex, subSection.UID, name, level)
            If shouldRefreshToc Then
                RefreshToc(False, False)
            End If
            Toc.Pres.Slides(slideIndex).Select()
        End Sub
#End Region

#Region "PowerPoint panel"

        ''' <summary>
        ''' Makes an existing content slide the start of a subsection without adding a divider. A
        ''' marker shape is ensured on the slide, a SubSection sharing the slide's id and parent
        ''' section is inserted into the TOC list next to the item before the slide item, and then
        ''' reminders and the TOC are refreshed.
        ''' </summary>
        Friend Sub InsertSubSectionWithoutDivider(presentationTocItem As IPresentationAsTocItem, slideItem As SlideAsTocItem, properties As (name As String, level As Integer))

            Dim slides = presentationTocItem.Pres.Slides
            Dim slide = slides(slideItem.currentSlideIndex)
            ' Runs before the model is touched, so a marker that cannot be created throws before
            ' any TOC item is added.
            EnsureReminderShapeExists(slide, properties.level)

            Dim subSection = Toc.NewSubSection(slideItem.currentSlideIndex, properties.level, True)
            subSection.Name = properties.name
            subSection.SlideId = slideItem.SlideId
            subSection.ParentSection = slideItem.ParentSection

            ' This is the position in the TOC item list, not the slide number; for example, a
            ' slide item at position 3 makes the item at position 2 the anchor passed to AddItem.
            Dim slideIndex = presentationTocItem.TocItems.IndexOf(slideItem)
            If slideIndex = 0 Then
                'slide is first in toc slide list => subsection is added at beginning of list
                presentationTocItem.AddItem(TocAlgo.CustomTocShapesDAL, subSection, Nothing, presentationTocItem.tocOptions.SubSectionsHaveSlide)
            Else
                presentationTocItem.AddItem(TocAlgo.CustomTocShapesDAL, subSection, presentationTocItem.TocItems(slideIndex - 1), presentationTocItem.tocOptions.SubSectionsHaveSlide)
            End If


            ' Spreads section names with UpdatedContent scope, so the new subsection name reaches
            ' reminders before the TOC itself is refreshed.
            UpdateRemindersAndSubSectionMarkers(False)


            ' needForPresPrepare is False, so the refresh uses the options already loaded; the
            ' forceUpdate argument is True, which gives RecreateDividers scope unless a hard
            ' refresh is pending.
            RefreshToc(False, True)
        End Sub

        ''' <summary>
        ''' Inserts a marker only when none is present and then reads it back; a marker still
        ''' missing after insertion is logged as fatal and raised as the generic TOC error message.
        ''' </summary>
        Private Shared Sub EnsureReminderShapeExists(slide As Slide, subSectionLevel As Integer)
            Dim currentSubSectionShape = ReminderHelper.GetSubSectionReminderShape(slide)
            If currentSubSectionShape Is Nothing Then
                ReminderShapesDAL.InsertSubSectionMarker(slide, subSectionLevel)
                currentSubSectionShape = ReminderHelper.GetSubSectionReminderShape(slide)
                If currentSubSectionShape Is Nothing Then
                    Log.Fatal("Could not insert section because the subsection storage shape was missing")
                    Throw New ErrorMessageException(Language.Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Behaviour depends on SubSectionsHaveSlide. With dividers, a new divider slide is
        ''' inserted at slideIndex. Without them, the existing slide at slideIndex gets a marker
        ''' shape whose text is set to the name; an existing marker is reused, so a second call on
        ''' the same slide renames the subsection instead of adding another.
        ''' </summary>
        Friend Sub StartSubSection(slideIndex As Integer, name As String, subSectionLevel As Integer)

            'the subsection here really is a subsection
            If Toc.tocOptions.SubSectionsHaveSlide Then
                Dim newSubSection = Toc.NewSubSection(slideIndex, subSectionLevel, False)
                _tocAlgo.CustomTocSlideDAL.InsertSubSectionSlide(slideIndex, newSubSection.UID, name, subSectionLevel)
            Else
                Dim slides = Toc.Pres.Slides
                Dim slideOwner = slides(slideIndex)
                ' The slide type is resolved through the algorithm's slide DAL and checked against
                ' the TOC model, so a divider is rejected even when no marker shape is on it yet.
                Dim slideTypeInPres As SlideDAL.SlideType = _tocAlgo.CustomTocSlideDAL.GetSlideType(slideOwner, Toc)
                Select Case slideTypeInPres
                    Case SlideDAL.SlideType.SectionDivider, SlideDAL.SlideType.SubSectionDivider,
                         SlideDAL.SlideType.TocSlide 'a subsection cannot start on these slides
                        Log.Error("User tried to make a subsection start on a slide of type " & slideTypeInPres.ToString())
                        Throw New ErrorMessageException(Language.Messages.PowerPoint.Toc.SubSectionCannotStartOnDevider)
                End Select

                ' Same insert-then-reread check as EnsureReminderShapeExists, kept inline because
                ' the shape is needed afterwards to write the name.
                Dim newSubSectionShape As Shape = ReminderHelper.GetSubSectionReminderShape(slideOwner)
                If newSubSectionShape Is Nothing Then
                    ReminderShapesDAL.InsertSubSectionMarker(slideOwner, subSectionLevel)
                    newSubSectionShape = ReminderHelper.GetSubSectionReminderShape(slideOwner)
                    If newSubSectionShape Is Nothing Then
                        Log.Fatal("Could not insert section because the subsection storage shape was missing")
                        Throw New ErrorMessageException(Language.Messages.PowerPoint.Toc.TocSystemUnexpectedBehavior)
                    End If
                End If
                newSubSectionShape.SetText(name)
            End If
        End Sub

#End Region

#Region "refresh"

        Friend Sub RefreshToc(Optional forceUpdate As Boolean = False, Optional needForPresPrepare As Boolean = True,
                              Optional displayWarningMessages As Boolean = True, Optional showWaitWindow As Boolean = False)
            Try
                If needForPresPrepare Then RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()
                ' A hard-refresh flag in the options discards the cached shapes before the
                ' sequence is built; it also forces RecreateEverything scope.
                Dim hardRefresh As Boolean = Toc.tocOptions.HardRefreshRequired
                If hardRefresh Then
                    ResetTocShapes()
                End If

                ' Derived after the shape reset, so a hard refresh runs the full recreation
                ' against the fresh TocShapes instance.
                Dim scope As RefreshScopes = GetRefreshScope(hardRefresh, forceUpdate)
                Dim refreshSequence = GetRefreshSequence(displayWarningMessages, scope, showWaitWindow)
                refreshSequence.Execute()
            Catch ex As ClipboardAPI.ClipboardInvalidDataException
                Dim title As String = Language.Messages.PowerPoint.Toc.Refresh.RefreshError
                Dim message As String = Language.Messages.PowerPoint.Toc.Refresh.ClipboardUnavailable
                ' The action passed to the dialog is an empty lambda, so choosing it runs no code.
                Dim errorViewModel As New ErrorWithActionAndContactSupportViewModel(title, message,
                                                                                    Sub()
                                                                                    End Sub,
                                                                                    Language.Messages.Common2.Ok)
                Dim errorDialog As New ErrorWindow(errorViewModel)
                errorDialog.SaferShowDialogWithOwner()
            End Try
        End Sub

        ''' <summary>
        ''' Each call builds a new context from the current field values, so a refresh after Reset
        ''' or ResetTocShapes sees the new algorithm, shapes and footer wrapper.
        ''' </summary>
        Private Function GetRefreshSequence(displayWarningMessages As Boolean, scope As RefreshScopes, Optional showWaitWindow As Boolean = False) As IRefreshSequence
            Dim operationContext = GetOperationContext(displayWarningMessages, scope)
            Dim refreshSequence = _refreshSequenceFactory.CreateSequence(operationContext, showWaitWindow)
            Return refreshSequence
        End Function

        ''' <summary>
        ''' The previous flag value is saved and restored in Finally, so a failing refresh, or a
        ''' call made while the flag is already True, leaves it as it was found.
        ''' </summary>
        Friend Sub PerformMinimalTocRefreshWithoutDoEvents()
            Dim currentSetting As Boolean
            Try
                currentSetting = TemporarilyIgnoreDoEvents
                TemporarilyIgnoreDoEvents = True
                PerformMinimalTocRefreshBasedOnSettings()
            Finally
                TemporarilyIgnoreDoEvents = currentSetting
            End Try
        End Sub

        Private Sub PerformMinimalTocRefreshBasedOnSettings()
            ' Preview scope with warnings off and no wait window; no presentation preparation is
            ' done first.
            Dim refreshSequence = GetRefreshSequence(False, RefreshScopes.Preview)
            refreshSequence.Execute()
        End Sub

        ''' <summary>
        ''' Precedence is hard refresh, then forceUpdate: (True, any) gives RecreateEverything,
        ''' (False, True) gives RecreateDividers and (False, False) gives UpdatedContent.
        ''' </summary>
        Private Shared Function GetRefreshScope(hardRefreshRequired As Boolean, forceUpdate As Boolean) As RefreshScopes
            If hardRefreshRequired Then
                Return RefreshScopes.RecreateEverything
            ElseIf forceUpdate Then
                Return RefreshScopes.RecreateDividers
            Else
                Return RefreshScopes.UpdatedContent
            End If
        End Function

        Private Function GetOperationContext(displayWarningMessages As Boolean, refreshScope As RefreshScopes) As IOperationContext
            ' Passes Me so operations can call back into this controller; UsedSlideLayouts is
            ' Nothing here if options are not loaded.
            Return New OperationContext(Toc, _tocAlgo, CurrentTocShapes, CurrentFooterWrapper, displayWarningMessages, _remindersMigrator, refreshScope, UsedSlideLayouts, Me)
        End Function

        Public Sub UpdateBreadcrumb()
            ' Shows warning messages, whereas the agenda tree refresh below runs with warnings
            ' off.
            ExecuteSingleOperation(OperationTypes.RefreshBreadcrumb, RefreshScopes.UpdatedContent, True)
        End Sub

        Public Sub RefreshAgendaTree()
            ExecuteSingleOperation(OperationTypes.RefreshAgendaTree, RefreshScopes.UpdatedContent, False)
        End Sub

        ''' <summary>
        ''' Runs one operation built by the factory against a fresh context, handing it a
        ''' ThreadDispatcher that wraps the engine's main-thread dispatcher; the second Execute
        ''' argument is Nothing.
        ''' </summary>
        Private Sub ExecuteSingleOperation(operationType As OperationTypes, refreshScope As RefreshScopes, displayWarningMessages As Boolean)
            Dim operationContext = GetOperationContext(displayWarningMessages, refreshScope)
            Dim operation = _operationFactory.Create(operationType, operationContext)
            Dim threadDispatcher As New ThreadDispatcher(Engine.PowerPoint.MainThreadDispatcher)
            operation.Execute(threadDispatcher, Nothing)
        End Sub

        Friend Sub UpdateRemindersAndSubSectionMarkers(Optional force As Boolean = False)
            ' Hard refresh is passed as False, so force only switches between RecreateDividers and
            ' UpdatedContent.
            Dim scope As RefreshScopes = GetRefreshScope(False, force)
            ExecuteSingleOperation(OperationTypes.SpreadSectionNames, scope, True)
        End Sub

        Public Sub UpdateFooters(displayWarningMessages As Boolean)
            ' Unlike the breadcrumb and agenda tree updates, footers are refreshed only after the
            ' presentation has been prepared.
            RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()
            ExecuteSingleOperation(OperationTypes.RefreshFooters, RefreshScopes.UpdatedContent, displayWarningMessages)
        End Sub

        ''' <summary>
        ''' Updates the section name in the shape and in the DividerSlide.tag if it exists
        ''' (use only when the section slide is renamed manually)
        ''' </summary>
        ''' <param name="newName"></param>
        ''' <param name="currentSlide"></param>
        Public Sub UpdateSectionNameInDividerSlide(newName As String, currentSlide As Slide)
            ' The tag is written first and unconditionally, so it is updated even when no title
            ' shape is changed below.
            SlideDAL.WriteSectionNameInDividerTag(currentSlide, newName)
            'If the presentation supports dragging a slide, then there is a risk that
            ' the divider slide title and name will differ. In that case we try to find a title shape.
            If Not TOCAlgorithms.PresentationSupportsInDividerRename(Toc.Pres) Then
                Return
            End If

            'We need to try to find the title on the slide and change the title:
            Dim tocShapeCollection = TocAlgo.CustomTocShapesDAL.GetTitleShapes(Toc.tocOptions, currentSlide)
            ' SingleOrDefault gives Nothing for zero matching shapes, in which case only the tag
            ' was updated; more than one matching title shape makes it throw.
            Dim tocShape As Shape = tocShapeCollection.SingleOrDefault()
            If tocShape Is Nothing Then Return

            tocShape.SetText(newName)
        End Sub
#End Region

#Region "table manipulations"
        'This method uses cached TOC content if present to not perform unnecessary work
        Friend Sub BuildTocContent(Optional updateItems As Boolean = True)
            RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()
            'when we have pres backup, we don't need to this the updateItems part
            If updateItems Then Toc.BuildTocTree(_tocAlgo.CustomTocShapesDAL, _tocAlgo.CustomTocSlideDAL.GetTocItemsFromSlides(Toc))

            ' Runs whether or not the tree was rebuilt, so with updateItems False the existing
            ' TocItems are used as they are.
            ReminderShapesDAL.UpdateSlideItems(Toc.TocItems, Toc.Pres, True)
        End Sub
#End Region

#Region "removing sections"
        ''' <summary>
        ''' Acts only when subsections have divider slides. A section item directly followed by a
        ''' subsection whose ParentSection is that same item counts as redundant; its divider slide
        ''' is deleted and the item removed from the list.
        ''' </summary>
        Friend Sub RemoveRedundantSections(Optional refreshPageNumbers As Boolean = True)
            RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()
            If Toc.tocOptions Is Nothing OrElse Not Toc.tocOptions.SubSectionsHaveSlide Then Exit Sub
            ' Deletion is processed from last slide to first
            Toc.BuildTocTree(_tocAlgo.CustomTocShapesDAL, _tocAlgo.CustomTocSlideDAL.GetTocItemsFromSlides(Toc))
            Dim slides As Slides = Toc.Pres.Slides
            'for redundant section, delete the first section slide
            Dim item As TocItem
            ' Starts at the second-to-last item so i + 1 is always a valid index, and goes
            ' backward so a removal at i never shifts the items still to visit; with 5 items, i
            ' runs 3, 2, 1, 0.
            For i = Toc.TocItems.Count - 2 To 0 Step -1
                item = Toc.TocItems(i)
                If item.Type = TocItem.TocItemType.Section And Toc.TocItems(i + 1).Type = TocItem.TocItemType.SubSection Then

                    Dim dererence = CType(Toc.TocItems(i + 1), SubSection).ParentSection
                    If dererence Is item Then
                        'this is a redundant Section

                        slides(item.currentSlideIndex).Delete()
                        ' Removed only after its slide was deleted by the currentSlideIndex it
                        ' still held.
                        Toc.TocItems.Remove(item)
                    End If
                End If
            Next
            'Refresh page numbers after deleting sections
            If refreshPageNumbers Then
                For Each item In Toc.TocItems
                    Select Case item.Type
                        Case TocItem.TocItemType.Section,
                            TocItem.TocItemType.TocSlide
                            ' Slides are looked up by SlideId because the deletions above shifted
                            ' slide indexes; only section and TOC slide items get their page
                            ' numbers rewritten.
                            _tocAlgo.CustomTocShapesDAL.UpdateSlideIndexesInShapes(slides.FindBySlideID(item.SlideId),
                                                                                   Toc.tocOptions, Nothing)
                    End Select
                Next
            End If
        End Sub
#End Region

#Region "Model object management"
        ''' <summary>
        ''' The old shapes are unloaded before the replacement is built from the current _tocAlgo,
        ''' so Reset must assign the new algorithm before calling this.
        ''' </summary>
        Private Sub ResetTocShapes()
            _currentTocShapes.UnloadShapes()
            _currentTocShapes = New TocShapes(_tocAlgo, Toc)
        End Sub

        ''' <summary>
        ''' Takes one of two paths: a full repair from the reference template when options or TOC
        ''' data are missing, or else only a check that each recorded layout still exists, with
        ''' layouts reassigned if not.
        ''' </summary>
        Friend Sub RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()
            Log.Info("Preparing pres for Toc use : start")
            'If someone deleted the used layouts in the template, the toc column won't be present

            If IsTemplateReloadNecessary() Then
                Log.Info("Preparing pres for Toc use : reloading data from the template was necessary")
                RepairPresentationFromTemplate()
            Else
                EnsureTocLayoutsAreFound()
            End If

            Log.Info("Preparing pres for Toc use : success")
        End Sub


        ''' <summary>
        ''' True when no options are loaded, or when the current shapes object finds no TOC data in
        ''' the presentation; the shapes check is skipped once options are known to be missing.
        ''' </summary>
        Friend Function IsTemplateReloadNecessary() As Boolean
            Dim result As Boolean = False
            If Toc.tocOptions Is Nothing Then
                result = True
            End If

            If Not result Then result = Not _currentTocShapes.IsTocDataFoundInPres()

            Return result
        End Function

        ''' <summary>
        ''' Checks the title, TOC, section and subsection layouts in every call and the appendix
        ''' layout only when it is set; any missing one is reassigned and saved.
        ''' </summary>
        Private Sub EnsureTocLayoutsAreFound()
            EnsureLayoutFoundInPresentation(UsedSlideLayouts.TitleSliLayout, "title slides")
            EnsureLayoutFoundInPresentation(UsedSlideLayouts.TocSlidesLayout, "toc slides")
            EnsureLayoutFoundInPresentation(UsedSlideLayouts.SectionLayout, "section dividers")
            EnsureLayoutFoundInPresentation(UsedSlideLayouts.SubsectionLayout, "subsection dividers")
            If Toc.tocOptions.UsedSlideLayouts.AppendixLayout.IsSet() Then
                EnsureLayoutFoundInPresentation(Toc.tocOptions.UsedSlideLayouts.AppendixLayout, "appendix dividers")
            End If

            LogWarningIfTitleLayoutAlsoUsedAsTOCLayout()
        End Sub

        Private Sub LogWarningIfTitleLayoutAlsoUsedAsTOCLayout()
            Dim match = New List(Of String)()
            ' Select Case stops at the first matching case, so at most one of the TOC, section and
            ' subsection names is recorded; the appendix layout is compared separately below.
            Select Case UsedSlideLayouts.TitleSliLayout.LayoutName
                Case UsedSlideLayouts.TocSlidesLayout.LayoutName
                    match.Add("Toc slide layout")
                Case UsedSlideLayouts.SectionLayout.LayoutName
                    match.Add("Section layout")
                Case UsedSlideLayouts.SubsectionLayout.LayoutName
                    match.Add("Subsection layout")
            End Select

            If Toc.tocOptions.UsedSlideLayouts.AppendixLayout.IsSet() AndAlso
                   (UsedSlideLayouts.TitleSliLayout.LayoutName = UsedSlideLayouts.AppendixLayout.LayoutName) Then

                match.Add("Appendix layout")
            End If

            ' Only logs a warning; no layout is changed when names coincide.
            If match.Count = 0 Then Return

            Dim matchstring = String.Join(", ", match)
            Log.Warning($"{UsedSlideLayouts.TitleSliLayout.LayoutName} is used in Title slide layout and {matchstring}")
        End Sub

        ''' <summary>
        ''' Fallback order: keep the layout if it is found; otherwise, when its design exists, take
        ''' the first layout of that design without a content placeholder; otherwise take the first
        ''' design available.
        ''' </summary>
        Private Sub EnsureLayoutFoundInPresentation([layout] As UsedLayouts.TocLayout, layoutUsage As String)
            If [layout].IsFoundInPres(Toc.Pres) Then Exit Sub

            Log.Info($"Recorded layout for {layoutUsage} is not found")
            If Not [layout].IsDesignFoundInPres(Toc.Pres) Then
                Log.Info($"Recorded design for {layoutUsage} is not found either, use first design available")
                [layout].AssignFirstDesignFound(Toc.Pres)
            Else
                Log.Info($"Recorded design (for {layoutUsage}) is found, use first layout available in this design")
                Dim design = [layout].GetDesignFromPres(Toc.Pres)
                [layout].AssignFirstLayoutWithoutContentPlaceholder(design)
            End If
            ' Reached only after a reassignment, because a found layout exits at the top, so
            ' options are saved only when they changed.
            Toc.SaveOptions()
        End Sub

        Friend Sub DeleteAllReminders()
            RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()
            ' The tree is rebuilt from the slides first, so the deletion operation sees the
            ' current presentation.
            Toc.BuildTocTree(_tocAlgo.CustomTocShapesDAL, _tocAlgo.CustomTocSlideDAL.GetTocItemsFromSlides(Toc))

            InnerDeleteAllReminders()
        End Sub

        ''' <summary>
        ''' Does no preparation or tree rebuild, which lets RepairPresentationFromTemplate call it
        ''' while options may still be missing.
        ''' </summary>
        Friend Sub InnerDeleteAllReminders()
            ExecuteSingleOperation(OperationTypes.DeleteContentSlideReminders, RefreshScopes.UpdatedContent, True)
        End Sub

        ''' <summary>
        ''' Order matters: reminders are deleted while the old content is still present, the
        ''' template's agenda content is pasted in, and Reset then reloads the options and rebuilds
        ''' the algorithm, shapes and footer wrapper from the repaired presentation.
        ''' </summary>
        Friend Sub RepairPresentationFromTemplate()
            InnerDeleteAllReminders()
            ApplyTemplateToPresentation(ReferenceTemplate)
            Reset()
        End Sub

        Friend Sub Reset()
            ' Options are read first because the layout check, the algorithm and the new shapes
            ' all depend on them.
            Toc.RetrieveTocOptions()
            EnsureTocLayoutsAreFound()
            _tocAlgo = Toc.GetTocAlgorithm()
            ResetTocShapes()

            'this is only called when fixing the template, so we probably don't need to relaod the content controls
            _footerWrapper = BuildFooterWrapperFromPresentation(Toc.Pres, NinjectHelpers.NinjectKernel.Get(Of IToasterDisplayer))
        End Sub

        Private Sub ApplyTemplateToPresentation(template As Template)
            ' Path and short name come from the ReferenceTemplate property, which throws if the
            ' template could not be loaded.
            Dim templatePath As String = ReferenceTemplate.TemplatePath
            Dim templateBaseName As String = ReferenceTemplate.ShortName

            Dim helper As New PresentationHelper(Engine.PowerPoint.Application)
            ' Copies the agenda content from the template file into the TOC's presentation; the
            ' presentation is then tagged with the template.
            Dim derefence = New AgendaCopier(templatePath, templateBaseName, helper, NinjectHelpers.NinjectKernel.Get(Of IToasterDisplayer)())
            derefence.PasteTo(Toc)
            template.TagPresentation(Toc.Pres)
            Log.Info($"Apply template {templateBaseName} to presentation {Toc.Pres.Name}: success")
        End Sub

        ''' <summary>
        ''' Reminders are spread first, then dividers are inserted for every subsection or
        ''' unexpected dividers are removed, and the integrator setting is written last; when
        ''' updateIntegratorSetting is False, both steps use RecreateDividers scope instead of
        ''' UpdatedContent.
        ''' </summary>
        Friend Sub UpdateSubSectionDividersVisibility(subSectionsHaveSlide As Boolean, updateIntegratorSetting As Boolean)
            Log.Info("Changing subsectionHaveSlides Option")
            UpdateRemindersAndSubSectionMarkers(Not updateIntegratorSetting)
            If subSectionsHaveSlide Then
                InsertAllSubsectionSlides()
            Else
                Dim scope As RefreshScopes = GetRefreshScope(False, Not updateIntegratorSetting)
                ExecuteSingleOperation(OperationTypes.RemoveUnexpectedSubsectionDividers, scope, True)
            End If

            If updateIntegratorSetting Then
                Toc.tocOptions.SubSectionsCanHaveSlide = subSectionsHaveSlide
            End If
        End Sub

        Friend Sub InsertAllSubsectionSlides()
            Dim subsectionTocItems = Toc.GetElementsOfType(TocItem.TocItemType.SubSection)
            ' Walks backward so that inserting a divider slide does not shift the slide indexes of
            ' the subsections still to process; indexes come from the model as it stands, without
            ' preparation.
            For i = (subsectionTocItems.Count - 1) To 0 Step -1
                Dim currentSlide = Toc.Pres.Slides(subsectionTocItems(i).currentSlideIndex)
                _tocAlgo.CustomTocSlideDAL.InsertSubSectionSlide(currentSlide.SlideIndex, CType(subsectionTocItems(i), SubSection).UID, CType(subsectionTocItems(i), SubSection).Name, CType(subsectionTocItems(i), SubSection).SubSectionLevel)
            Next
        End Sub

#End Region

#Region "fix for old versions"
        'This method is called for old backward compatibility files
        Friend Sub ApplyTocLayoutsToExistingSlides()
            ' Reapplies the stored layouts to existing section, appendix (only when set),
            ' subsection and global TOC slides after rebuilding the tree from the slides.
            RetrieveOptionsAndTocShapesFromPresAndReinsertIfNecessary()
            Toc.BuildTocTree(_tocAlgo.CustomTocShapesDAL, _tocAlgo.CustomTocSlideDAL.GetTocItemsFromSlides(Toc))
            Toc.tocOptions.UsedSlideLayouts.UpdateSectionSlidesLayouts(Toc, False)
            If Toc.tocOptions.UsedSlideLayouts.AppendixLayout.IsSet() Then
                Toc.tocOptions.UsedSlideLayouts.UpdateAppendixSlidesLayouts(Toc)
            End If
            Toc.tocOptions.UsedSlideLayouts.UpDateSubSectionSlidesLayouts(Toc)
            Toc.tocOptions.UsedSlideLayouts.UpDateGlobalTocSlidesLayouts(Toc)
        End Sub

#End Region

        Friend Sub DoEvents()
            Engine.Instance.DoEvents(False)
        End Sub


#End Region

#Region "Default settings"
        Friend Sub Dispose()
            ' Shapes are unloaded before the model is disposed.
            _currentTocShapes.UnloadShapes()
            Toc.Dispose()
        End Sub

        Public Function SubSectionsHaveSlide() As Boolean
            Return Toc.tocOptions.SubSectionsHaveSlide
        End Function

        Public Function GetDefaultTocOptions() As TocContentOptions
            Dim result As TocContentOptions = Nothing
            Dim helper As New PresentationHelper(Engine.PowerPoint.Application)
            ' result is assigned only inside the callback, so the return value is whatever
            ' GetFromPres produced while the template was open read-only.
            helper.WithOpenedReadOnlyPresentation(ReferenceTemplate.TemplatePath,
                                                  Sub(pres As Presentation)
                                                      result = TocContentOptions.GetFromPres(pres)
                                                  End Sub)

            Return result
        End Function
#End Region


        Public Function IsValid() As Boolean
            Try
                ' The OrElse True makes the result True whenever the presentation name can be
                ' read; False is returned only when an exception is thrown.
                Return Toc.Pres.Name.Contains("") OrElse True
            Catch
                Return False
            End Try
        End Function


        Public Sub MigrateRemindersIfNeeded()
            ' Uses the reminder shapes of the current shapes object, which after a hard refresh or
            ' Reset is the new instance.
            _remindersMigrator.MigrateRemindersIfNeeded(CurrentTocShapes.ReminderShapes)
        End Sub
    End Class
End Namespace
