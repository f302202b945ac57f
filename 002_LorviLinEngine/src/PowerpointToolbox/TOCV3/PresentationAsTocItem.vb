' Models a PowerPoint presentation as the root of a table-of-contents tree, and owns the flat,
' ordered list of TOC items that the tree is built from. Factory methods create sections,
' subsections and slide items, register them in ID-keyed dictionaries and return them so the
' caller can place them in the list. BuildTocTree, AddItem and RemoveItem edit the flat list, cut
' every parent link and child list, and let TocTreeBuilder rebuild the hierarchy. When subsections
' have no divider slide, empty and duplicate subsections are pruned and the tree is built once
' more. Options are read lazily from the presentation and written back by SaveOptions, and TocItem
' is the base class the tree nodes derive from.
Imports LorviLin.Engine.PowerPoint.TOCV3.Objects.TitleSlide
Imports LorviLin.Engine.Tools.UI

Namespace PowerpointToolbox.TOCV3

    Public NotInheritable Class PresentationAsTocItem
        Inherits TocItem
        Implements IPresentationAsTocItem

        ''' <summary>
        ''' Both counters start at 1 and only ever grow, so a new section or subsection never reuses
        ''' an ID; Dispose does not reset them.
        ''' </summary>
        Private _nextSectionID As Integer = 1
        Private _nextSubSectionID As Integer = 1
        ''' <summary>
        ''' Each registry uses Dictionary.Add, so registering a second item under an existing key
        ''' throws an ArgumentException.
        ''' </summary>
        Public ReadOnly Property Sections As New Dictionary(Of Integer, Section) Implements IPresentationAsTocItem.Sections
        Public ReadOnly Property SubSectionsWithDivider As New Dictionary(Of Integer, SubSection) Implements IPresentationAsTocItem.SubSectionsWithDivider
        Public ReadOnly Property SubSectionsWithoutDivider As New Dictionary(Of Integer, SubSection) Implements IPresentationAsTocItem.SubSectionsWithoutDivider
        Public ReadOnly Property SlideItems As New Dictionary(Of Integer, SlideAsTocItem) Implements IPresentationAsTocItem.SlideItems
        Public Property Pres As Microsoft.Office.Interop.PowerPoint.Presentation Implements IPresentationAsTocItem.Pres
        ''' <summary>
        ''' This is the flat list in presentation order that TocTreeBuilder turns into the tree.
        ''' BuildTocTree and SetTocItems store the caller's list by reference, so changes made here
        ''' also show up in that list.
        ''' </summary>
        Private _tocItems As List(Of TocItem) = New List(Of TocItem)
        Private _tocOptions As TocContentOptions

        Friend Sub RetrieveTocOptions()
            ' Options are only loaded when the presentation carries them, so _tocOptions can stay
            ' Nothing after this call.
            If TocContentOptions.AreOptionsAttachedPres(Pres) Then
                _tocOptions = TocContentOptions.GetFromPres(Pres)
            End If
        End Sub

        Private Sub IPresentationAsTocItem_RetrieveTocOptions() Implements IPresentationAsTocItem.RetrieveTocOptions
            RetrieveTocOptions()
        End Sub

        Public ReadOnly Property TocItems As List(Of TocItem) Implements IPresentationAsTocItem.TocItems
            Get
                Return _tocItems
            End Get
        End Property

        ''' <summary>
        ''' Loads the options lazily on first use. It can still return Nothing for a presentation
        ''' that has no options attached, which SetHardRefreshRequired checks for.
        ''' </summary>
        Public ReadOnly Property tocOptions As TocContentOptions Implements IPresentationAsTocItem.tocOptions
            Get
                If _tocOptions Is Nothing Then
                    RetrieveTocOptions()
                End If
                Return _tocOptions
            End Get
        End Property

        Public Property LastTocContentString As String Implements IPresentationAsTocItem.LastTocContentString

        Public Function GetTocAlgorithm() As TOCalgorithm Implements IPresentationAsTocItem.GetTocAlgorithm
            ' The algorithm UID is read from the presentation, and the algorithm is created bound
            ' to this root item.
            Dim uid = TOCalgorithm.GetAlgoUID(Pres)
            Return TOCAlgorithms.CreateAlgorithmFrom(uid, Me)
        End Function

        ''' <summary>
        ''' Creates the root node at level 0 with an empty child list. Options are left unloaded
        ''' until tocOptions is first read.
        ''' </summary>
        Friend Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            Children = New List(Of Tools.UI.CustomTreeView.Item)
            Type = TocItemType.PresAsTocItem
            Pres = presentation
            _tocOptions = Nothing
            Level = 0
            Name = presentation.Name
        End Sub

        'FACTORY OF TOCITEMS
        Public Function NewTocSlideItem(slideIndex As Integer, indexInTocSlidesList As Integer, sliID As Integer) As SlideAsTocItem Implements IPresentationAsTocItem.NewTocSlideItem
            ' The TOC slide is registered under its slide ID, so two slides with the same ID
            ' cannot both be registered.
            Dim newTocSliItem = New TocSlide(slideIndex, indexInTocSlidesList, sliID)
            SlideItems.Add(sliID, newTocSliItem)
            Return newTocSliItem
        End Function

        Public Function NewSection(slideIndex As Integer) As Section Implements IPresentationAsTocItem.NewSection
            ' Takes the current counter value as the UID and uses it as the dictionary key, then
            ' advances the counter. The first section gets 1, the second gets 2.
            Dim newSectionToc = New Section(_nextSectionID, slideIndex)
            Sections.Add(_nextSectionID, newSectionToc)
            _nextSectionID += 1
            Return newSectionToc
        End Function

        Public Function NewSubSection(slideIndex As Integer, Optional subSectionLevel As Integer = 1, Optional isWithoutDivider As Boolean = False) As SubSection Implements IPresentationAsTocItem.NewSubSection
            ' One counter is shared by both subsection dictionaries, so IDs are unique across
            ' them. For example, a divider subsection created as 1 followed by a divider-less one
            ' gets 2, not 1.
            Dim createdSubSection = New SubSection(_nextSubSectionID, slideIndex, subSectionLevel)
            If isWithoutDivider Then
                SubSectionsWithoutDivider.Add(_nextSubSectionID, createdSubSection)
            Else
                SubSectionsWithDivider.Add(_nextSubSectionID, createdSubSection)
            End If
            _nextSubSectionID += 1
            Return createdSubSection
        End Function

        Public Function NewSlideItem(slideIndex As Integer, sliID As Integer) As SlideAsTocItem Implements IPresentationAsTocItem.NewSlideItem
            Dim newOrdinarSli = New SlideAsTocItem(slideIndex, sliID)
            SlideItems.Add(sliID, newOrdinarSli)
            Return newOrdinarSli
        End Function

        ''' <summary>
        ''' Adopts the caller's list and builds the tree. Pruning needs the ParentSection links that
        ''' this first build sets, so pruning must come after it, and a second build runs only when
        ''' pruning removed something.
        ''' </summary>
        Public Sub BuildTocTree(shapeDAL As ShapeDAL, items As List(Of TocItem)) Implements IPresentationAsTocItem.BuildTocTree
            _tocItems = items

            BuildTocTree(shapeDAL)

            If Not tocOptions.SubSectionsHaveSlide Then
                Dim updateNeeded = False
                RemoveEmptySubSectionsFromTocItems(updateNeeded)
                RemoveDuplicateSubSectionsFromTocItems(updateNeeded)

                If updateNeeded Then
                    BuildTocTree(shapeDAL)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Every build starts from a cleared tree, so links left over from an earlier build never
        ''' leak into the new hierarchy.
        ''' </summary>
        Private Sub BuildTocTree(shapeDAL As ShapeDAL)
            ClearTocTree()
            Dim treeBuilder = New TocTreeBuilder(Me, shapeDAL)
            treeBuilder.BuildTocTreeFromTocItems()
        End Sub

        ''' <summary>
        ''' The tree is cleared while _tocItems still holds its items, because ClearTocTree walks
        ''' that list to cut parent links. Clearing TocItems afterwards also empties the list the
        ''' caller handed in.
        ''' </summary>
        Friend Sub Dispose()
            ClearTocTree()
            Pres = Nothing

            Sections.Clear()
            SubSectionsWithDivider.Clear()
            SubSectionsWithoutDivider.Clear()
            SlideItems.Clear()
            Children.Clear()
            TocItems.Clear()

            _tocOptions = Nothing
        End Sub

        Private Sub IPresentationAsTocItem_Dispose() Implements IPresentationAsTocItem.Dispose
            Dispose()
        End Sub

        ''' <summary>
        ''' Sections and subsections lose their children, and subsections and slides lose their
        ''' parent links. TocSlide and TitleSlide items are not matched by any case and keep their
        ''' links, and the root's own children are cleared last.
        ''' </summary>
        Private Sub ClearTocTree()
            For Each item In _tocItems
                Select Case item.Type
                    Case TocItemType.Section
                        item.Children.Clear()
                    Case TocItemType.SubSection
                        item.Children.Clear()
                        Dim asSubSec = CType(item, SubSection)
                        asSubSec.ParentSection = Nothing
                    Case TocItemType.Slide
                        Dim asSli = CType(item, SlideAsTocItem)
                        asSli.ParentSection = Nothing
                        asSli.ParentSubSection = Nothing
                End Select
            Next

            Children.Clear()
        End Sub

        ''' <summary>
        ''' Inserts right after itemBefore, or at the front when itemBefore is Nothing. The item is
        ''' added to the flat list only, so it must already be registered through one of the factory
        ''' methods.
        ''' </summary>
        Public Sub AddItem(shapeDAL As ShapeDAL, tocItem As TocItem, itemBefore As TocItem, Optional checkForDuplicateSubsections As Boolean = True) Implements IPresentationAsTocItem.AddItem
            If itemBefore Is Nothing Then
                _tocItems.Insert(0, tocItem)
            Else
                _tocItems.Insert(_tocItems.IndexOf(itemBefore) + 1, tocItem)
            End If
            BuildTocTree(shapeDAL)

            ' Pruning of empty and duplicate subsections happens only when the caller passes
            ' False.
            If Not checkForDuplicateSubsections Then
                Dim updateNeeded = False
                RemoveEmptySubSectionsFromTocItems(updateNeeded)
                RemoveDuplicateSubSectionsFromTocItems(updateNeeded)

                If updateNeeded Then
                    BuildTocTree(shapeDAL)
                End If
            End If

            If checkForDuplicateSubsections OrElse tocItem.Type <> TocItemType.SubSection Then
                ' IndexOf(itemBefore) + 2 is the first position after the new item. If itemBefore
                ' sits at index 3, the new item lands at 4 and the shift starts at 5. With
                ' itemBefore Nothing, IndexOf gives -1, so the shift starts at 1. Every later item
                ' moves one slide down.
                For i = _tocItems.IndexOf(itemBefore) + 2 To _tocItems.Count - 1
                    _tocItems(i).currentSlideIndex += 1
                Next
            End If
        End Sub

        Public Sub RemoveItem(shapeDAL As ShapeDAL, tocItem As TocItem) Implements IPresentationAsTocItem.RemoveItem
            ' The index is taken before removal. After removal, the items that followed the
            ' removed one start at this same index, which is where the shift below begins.
            Dim originalItemIndex = _tocItems.IndexOf(tocItem)

            ' The subsection-slide option decides which subsection dictionary the removed item is
            ' taken from, and whether pruning runs.
            Dim hasSubSectionsWithDivider = tocOptions.SubSectionsHaveSlide

            _tocItems.Remove(tocItem)

            Select Case tocItem.Type
                Case TocItemType.Section
                    Dim sec = CType(tocItem, Section)
                    Sections.Remove(sec.UID)
                Case TocItemType.SubSection
                    Dim sec = CType(tocItem, SubSection)
                    If hasSubSectionsWithDivider Then
                        SubSectionsWithDivider.Remove(sec.UID)
                    Else
                        SubSectionsWithoutDivider.Remove(sec.UID)
                    End If

                Case TocItemType.Slide, TocItemType.TocSlide, TocItemType.TitleSlide
                    Dim sliAsTocItem = CType(tocItem, SlideAsTocItem)
                    SlideItems.Remove(sliAsTocItem.SlideId)
            End Select
            BuildTocTree(shapeDAL)

            If Not hasSubSectionsWithDivider Then
                Dim updateNeeded = False
                RemoveEmptySubSectionsFromTocItems(updateNeeded)
                RemoveDuplicateSubSectionsFromTocItems(updateNeeded)

                If updateNeeded Then
                    BuildTocTree(shapeDAL)
                End If
            End If

            If hasSubSectionsWithDivider OrElse tocItem.Type <> TocItemType.SubSection Then
                ' Removing the item at index 2 of six moves the former items 3 to 5 to indices 2
                ' to 4, and each of them moves one slide up. When the removed item is a subsection
                ' without a divider slide, it occupied no slide, so nothing is shifted.
                For i = originalItemIndex To _tocItems.Count - 1
                    _tocItems(i).currentSlideIndex -= 1
                Next
            End If
        End Sub

        ''' <summary>
        ''' The count is taken over every Slide-type item in the presentation, not only the slides
        ''' under one subsection. So subsections without dividers are collected only when the
        ''' presentation has no Slide items at all.
        ''' </summary>
        Private Sub RemoveEmptySubSectionsFromTocItems(ByRef updateNeeded As Boolean)
            Dim subSectionsToRemove = New List(Of SubSection)

            For Each subSectionItem In SubSectionsWithoutDivider.Values
                Dim slidesOfSubSec = GetElementsOfType(TocItemType.Slide)

                If slidesOfSubSec.Count = 0 Then
                    subSectionsToRemove.Add(subSectionItem)
                End If
            Next

            ' Removal happens after the loop, because changing SubSectionsWithoutDivider while
            ' enumerating its Values would throw.
            If subSectionsToRemove.Count > 0 Then
                updateNeeded = True

                For Each subSectionToRemove In subSectionsToRemove
                    SubSectionsWithoutDivider.Remove(subSectionToRemove.SlideId)
                    TocItems.Remove(subSectionToRemove)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Walks the list backwards and pairs each subsection with the next subsection after it.
        ''' Items of other types may sit between the two.
        ''' </summary>
        Private Sub RemoveDuplicateSubSectionsFromTocItems(ByRef updateNeeded As Boolean)
            Dim previousSubSection As SubSection = Nothing
            Dim currentSubSection As SubSection

            ' Removing only the later item of a pair leaves index i valid. For three same-named
            ' subsections A1, A2, A3 under one section, A3 is removed first, then A2, and only A1
            ' remains.
            For i = _tocItems.Count - 1 To 1 Step -1
                If _tocItems(i).Type = TocItemType.SubSection Then
                    currentSubSection = previousSubSection

                    previousSubSection = CType(_tocItems(i), SubSection)

                    ' A pair counts as a duplicate only when the names match and both belong to
                    ' the same section object, as set by the last tree build.
                    If (Not (currentSubSection Is Nothing)) AndAlso
                        previousSubSection.Name = currentSubSection.Name AndAlso
                        previousSubSection.ParentSection Is currentSubSection.ParentSection Then

                        _tocItems.Remove(currentSubSection)
                        SubSectionsWithoutDivider.Remove(currentSubSection.SlideId)
                        updateNeeded = True
                    End If
                End If
            Next
        End Sub

        Public Function GetElementsOfType(itemtype As TocItemType) As List(Of TocItem) Implements IPresentationAsTocItem.GetElementsOfType
            ' Filters the current flat list on every call and returns a new list, in presentation
            ' order.
            Return TocItems.Where(Function(item) item.Type = itemtype).ToList()
        End Function

        Public Function GetTitleSlideWrapper(footerSourceShapeIds As List(Of String)) As ITitleSlideWrapper Implements IPresentationAsTocItem.GetTitleSlideWrapper
            ' A new shape linker is built for each call, using an OpenXml clipboard retriever, and
            ' TitleSlideHelper then builds the wrapper.
            Dim shapeLinker As New LayoutToContentSlideShapeLinker(Me, New PowerPoint.Helpers.OpenXml.OpenXmlClipboardRetriever)
            Return TitleSlideHelper.GetTitleSlideWrapper(footerSourceShapeIds, Me, shapeLinker)
        End Function

        Public Function IsTitleSlide(slide As Microsoft.Office.Interop.PowerPoint.Slide) As Boolean Implements IPresentationAsTocItem.IsTitleSlide
            ' Without attached options, no slide counts as a title slide. With options, the footer
            ' source shapes of the presentation's active controller are passed to the check.
            If Not TocContentOptions.AreOptionsAttachedPres(Pres) Then
                Return False
            Else
                Dim controller = TocControllerProvider.GetActiveController(Pres)
                Dim footerSourceShapeIds = controller.CurrentFooterWrapper.GetFooterSourceShapeIds
                Return TitleSlideHelper.IsTitleSlide(slide, Me, footerSourceShapeIds)
            End If
        End Function

        Public Sub MarkForHardRefresh() Implements IPresentationAsTocItem.MarkForHardRefresh
            SetHardRefreshRequired(True)
        End Sub

        Public Sub UnmarkForHardRefresh() Implements IPresentationAsTocItem.UnmarkForHardRefresh
            SetHardRefreshRequired(False)
        End Sub

        Private Sub SetHardRefreshRequired(value As Boolean)
            ' Returns early when there are no options or the flag already has the requested value,
            ' so the options are saved only when the flag actually changes.
            If tocOptions Is Nothing OrElse tocOptions.HardRefreshRequired = value Then
                Return
            End If

            tocOptions.HardRefreshRequired = value
            SaveOptions()

            If value Then
                Global.LorviLin.Common.Logging.Log.Info($"Presentation {Pres.Name} was marked for hard refresh.")
            End If
        End Sub

        Public Sub SaveOptions() Implements IPresentationAsTocItem.SaveOptions
            tocOptions.SaveOnPres(Pres)
        End Sub

        Public Function RemindersMigrationWasDone() As Boolean Implements IPresentationAsTocItem.RemindersMigrationWasDone
            ' The migration counts as done as soon as any migration version has been recorded.
            Return tocOptions.ActiveReminders.MigrationVersion IsNot Nothing
        End Function

        Public Function ShouldContentSlideContainRemindersOrBreadcrumbs(slide As Microsoft.Office.Interop.PowerPoint.Slide) As Boolean Implements IPresentationAsTocItem.ShouldContentSlideContainRemindersOrBreadcrumbs
            ' Returns True only when the slide's layout options allow breadcrumbs or reminders and
            ' the slide is not based on the title slide layout.
            Return Not PowerpointToolbox.SlideOptions.SlideLayoutOptionHelper.GetOptions(slide).NoBreadcrumbNorReminder AndAlso
                   Not TitleSlideHelper.IsTitleSlideBasedOnLayout(slide, tocOptions.UsedSlideLayouts.TitleSliLayout)
        End Function

        ''' <summary>
        ''' Replaces the flat list without rebuilding the tree, so the caller must call BuildTocTree
        ''' before relying on parent links.
        ''' </summary>
        Public Sub SetTocItems(items As List(Of TocItem))
            _tocItems = items
        End Sub
    End Class

    ''' <summary>
    ''' The base class for every TOC node. It also exposes the node to the custom tree view, which
    ''' is read-only here: the thumbnail and picture setters throw.
    ''' </summary>
    Public MustInherit Class TocItem
        Implements Tools.UI.CustomTreeView.Item, ITocItem

        ''' <summary>
        ''' This is the slide position the item is linked to. AddItem and RemoveItem shift it by one
        ''' for the items that follow the change.
        ''' </summary>
        Public currentSlideIndex As Integer

        Public Overridable ReadOnly Property SectionNumber As Integer Implements ITocItem.SectionNumber
            Get
                ' Classes that override this property always return a value
                ' This base class implementation is only provided so that the 'get' accessor is not abstract
                Return 0
            End Get
        End Property

        Public Overridable ReadOnly Property ParentSectionNumber As Integer Implements ITocItem.ParentSectionNumber
            Get
                ' Classes that override this property always return a value
                ' This base class implementation is only provided so that the 'get' accessor is not abstract
                Return 0
            End Get
        End Property

        Public Property SlideId As Integer Implements Tools.UI.CustomTreeView.Item.SlideId

        ''' <summary>
        ''' Nesting depth in the tree; the presentation root uses 0.
        ''' </summary>
        Public Level As Integer

        Public Property Name As String Implements Tools.UI.CustomTreeView.Item.Name

        Public Overridable Property Children As List(Of Tools.UI.CustomTreeView.Item) Implements Tools.UI.CustomTreeView.Item.Children

        Public IsPartOfCurrentSection As Boolean

        Public Enum TocItemType
            ' These values must be ordered to reflect the Powerpoint layout
            Section = 1
            SubSection = 2
            Slide = 3
            TocSlide = 4
            TitleSlide = 5
            PresAsTocItem = 6
        End Enum

        Private ReadOnly Property ITocItem_Children As IReadOnlyList(Of ITocItem) Implements ITocItem.Children
            Get
                ' Keeps only the children that are TocItem instances and copies them into a new
                ' list each time the property is read.
                Return Me.Children.OfType(Of TocItem).ToList()
            End Get
        End Property

        Public Property Thumbnail As String Implements Tools.UI.CustomTreeView.Item.Thumbnail
            Get
                Return ""
            End Get
            Set(value As String)
                ' Setting a thumbnail is not supported on TOC items, and the getter always returns
                ' an empty string.
                Throw New NotSupportedException()
            End Set
        End Property

        Public Property Picture As String Implements Tools.UI.CustomTreeView.Item.Picture
            Get
                Return ""
            End Get
            Set(value As String)
                Throw New NotSupportedException()
            End Set
        End Property

        ''' <summary>
        ''' The base implementation returns an empty string, and subclasses may override it.
        ''' </summary>
        Public Overridable ReadOnly Property UID As String Implements Tools.UI.CustomTreeView.Item.UID
            Get
                Return ""
            End Get
        End Property

        Public Property Type As TocItemType

    End Class

End Namespace
