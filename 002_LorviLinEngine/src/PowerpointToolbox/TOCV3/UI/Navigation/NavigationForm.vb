' Shows the table-of-contents navigation tree in a PowerPoint task pane, with one top-level node
' per open presentation and only the active one expandable. A single shared instance builds the
' pane in ShowLib, which must run before any event-driven refresh because those use the pane
' wrapper and the tree controller it creates. While the pane is visible, PowerPoint window,
' selection, save, close and new-presentation events are attached; they rebuild the root list,
' rename or drop presentation nodes, and re-select the node of the active slide. Change detection
' relies on the stored active presentation and a snapshot of its slide IDs.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Diagnostics.CodeAnalysis
Imports System.Linq
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Engine.PowerpointToolbox.UI
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.CustomTreeView
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Point = System.Drawing.Point
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

#End Region


Namespace PowerpointToolbox.TOCV3.UI.Navigation
    <SuppressMessage("Microsoft.Naming", "CA1726")>
    <Global.System.Reflection.Obfuscation(Feature:="default", ApplyToMembers:=False, Exclude:=True)>
    Class NavigationForm
        Inherits WPFHostForm

        ''' <summary>
        ''' Created lazily by GetInstance on first call and never reset in this class.
        ''' </summary>
        Private Shared _instance As NavigationForm

#Region "Private Properties"
        Protected WithEvents MyCustomTaskPaneCollection As CustomTaskPaneCollectionWrapper

        Private ReadOnly Property TaskPaneTitle As String

        ''' <summary>
        ''' Created in ShowLib together with the root item; HideTaskPane can dispose it and set it
        ''' to Nothing, after which ShowLib builds a new one.
        ''' </summary>
        Private _tocTreeController As TocTreeController
        ''' <summary>
        ''' Invisible root whose children are cast to PresentationAsTocItem throughout, so only
        ''' presentation items may be added to it.
        ''' </summary>
        Private _rootItem As TocItem

        ''' <summary>
        ''' Last presentation handled by RefreshRootNodes; a non-forced refresh for the same
        ''' presentation returns early, and clearing it to Nothing makes the next refresh rebuild.
        ''' </summary>
        Private _activePres As Presentation
        ''' <summary>
        ''' Slide IDs of the presentation last checked by PresSlideListChanged, in slide order; an
        ''' empty list means the next check reports a change.
        ''' </summary>
        Private _activePresSlideIdList As List(Of Integer)

#Region "Events handlers"

        ' Events handlers for PowerPoint
        Protected ReadOnly ActivePresChangeHandler As New EApplication_WindowActivateEventHandler(AddressOf ActivePresChange)
        ''' <summary>
        ''' These delegates are kept in fields so that CustomPaneVisiblityChange can remove the
        ''' exact instances it added.
        ''' </summary>
        Protected ReadOnly PresCloseHandler As New EApplication_PresentationCloseEventHandler(AddressOf PresClose)
        Protected ReadOnly SelectionChangeHandler As New EApplication_WindowSelectionChangeEventHandler(AddressOf WindowSelectionChange)
        Protected ReadOnly PresSaveHandler As New EApplication_PresentationSaveEventHandler(AddressOf PresSave)

        ''' <summary>
        ''' The target method takes no parameters and is bound through a relaxed delegate.
        ''' </summary>
        Protected ReadOnly MouseEnterEventHandler As New MouseEventHandler(AddressOf GiveFocusAndRefreshOnMouseEnterIfNecessary)
        ''' <summary>
        ''' A newly created presentation is handled like a window activation.
        ''' </summary>
        Protected ReadOnly AfterNewPresHandler As New EApplication_AfterNewPresentationEventHandler(AddressOf ActivePresChange)

        ''' <summary>
        ''' Set when a selection change arrives; consumed by the next mouse entry into the pane.
        ''' </summary>
        Private _refreshNecessaryOnMouseEnter As Boolean

#End Region
#End Region




        Public Shared Function GetInstance() As NavigationForm
            If _instance Is Nothing Then
                _instance = New NavigationForm()
            End If

            Return _instance
        End Function


#Region "Shared Function called by the ribbon"

        ''' <summary>
        ''' The pane wrapper and the hosted tree are built only on the first call; later calls reuse
        ''' them and only refresh. The controller is created before the forced refresh because
        ''' CollapseOtherPresentations reads its tree.
        ''' </summary>
        Public Function ShowLib(customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper
            ' Generate the Task Pane (as described here : http://msdn.microsoft.com/en-us/library/dd605301(v=office.12).aspx )
            If MyCustomTaskPaneCollection Is Nothing Then
                'Add an UserControl that will be associated to the CustomTaskPane
                Dim treeView As New CustomTreeView.LorviLinTree(False)
                WPFHost.Child = treeView

                MyCustomTaskPaneCollection = New CustomTaskPaneCollectionWrapper(Engine.PowerPoint.Application, customPanes, Me, TaskPaneTitle)
                ' Width is given in DPI-independent units, 300 here.
                MyCustomTaskPaneCollection.SetDpiIndependentWidth(300)

                ' ReSharper disable once AccessToModifiedClosure
                AddHandler MyCustomTaskPaneCollection.VisibilityChanged, Sub(a) Me.CustomPaneVisiblityChange()
            End If

            If _tocTreeController Is Nothing Then
                _rootItem = New Section(0, 0)
                ' The cast holds because the hosted control is the LorviLinTree set as
                ' WPFHost.Child above.
                _tocTreeController = New TocTreeController(_rootItem, DirectCast(MyCustomTaskPaneCollection.HostedWpfControl, CustomTreeView.LorviLinTree))
            End If

            RefreshRootNodes(forceRefresh:=True)
            RefreshCurrentPresentationNode()

            ' Shown only after the tree has content.
            MyCustomTaskPaneCollection.Visible = True

            Return MyCustomTaskPaneCollection
        End Function

        ''' <summary>
        ''' With clearController the tree controller is disposed, so ReloadTocTree becomes a no-op
        ''' until ShowLib runs again. Clearing _activePres forces the next refresh to rebuild.
        ''' </summary>
        Friend Sub HideTaskPane(Optional clearController As Boolean = False)
            If MyCustomTaskPaneCollection Is Nothing Then Return

            MyCustomTaskPaneCollection.Visible = False

            If clearController AndAlso _tocTreeController IsNot Nothing Then
                _tocTreeController.Dispose()
                _tocTreeController = Nothing
            End If

            _activePres = Nothing
        End Sub
#End Region


#Region "Refresh Taskpane"

#Region "Refresh whole TOC"

#Region "React to Slides' related changes in the active presentation"

        ''' <summary>
        ''' Ignored while the pane is hidden, so hidden panes do no work on window switches.
        ''' </summary>
        Private Sub ActivePresChange()
            'Refresh taskpane if a presentation becomes the Active one by clicking or any other action (insert slides from other presentation...)
            If MyCustomTaskPaneCollection.Visible Then RefreshRootNodes(forceRefresh:=False)
        End Sub

        Private Sub RefreshRootNodes(forceRefresh As Boolean)
            If MyCustomTaskPaneCollection Is Nothing Then Return

            ' With no active presentation the tree is emptied rather than left showing stale
            ' nodes.
            If Engine.PowerPoint.Application.ActivePresentation Is Nothing Then
                _rootItem.Children.Clear()
                ReloadTocTree()
                _activePres = Nothing

                Return
            End If

            If Not forceRefresh AndAlso Engine.PowerPoint.Application.ActivePresentation Is _activePres Then
                Return
            End If

            _activePres = Engine.PowerPoint.Application.ActivePresentation


            ' While the engine is running, a non-forced refresh only records the new active
            ' presentation; because _activePres is already updated, a later non-forced call for
            ' that presentation returns at the earlier check.
            If Engine.Instance.IsRunning AndAlso Not forceRefresh Then
                Return
            End If

            TryUpdateItemsAndReloadTree()
            CollapseOtherPresentations(Engine.PowerPoint.Application.ActivePresentation)

            RemoveMissingPresentations()

            ' Emptying the snapshot makes the next PresSlideListChanged return True, so the next
            ' RefreshCurrentPresentationNode rebuilds the content.
            _activePresSlideIdList.Clear()
        End Sub

        ''' <summary>
        ''' Adds the active presentation's TOC item only if it is not already a root child, building
        ''' its content first. Any exception is swallowed, leaving the tree unchanged.
        ''' </summary>
        Private Sub TryUpdateItemsAndReloadTree()
            Try
                Dim ctrl = TocControllerProvider.GetActiveController(Nothing)
                Dim presItem = ctrl.Toc
                If Not _rootItem.Children.Contains(presItem) Then
                    ctrl.BuildTocContent(PresSlideListChanged(ctrl.Toc.Pres))
                    _rootItem.Children.Add(presItem)
                    ReloadTocTree()
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Every presentation node other than the active one is made non-expandable; the active one
        ''' is made expandable and opened.
        ''' </summary>
        Private Sub CollapseOtherPresentations(activePresentation As Presentation)
            For Each item In _tocTreeController.Tree.RootNode.Children
                If DirectCast(item.Item, PresentationAsTocItem).Pres IsNot activePresentation Then
                    item.CanExpand = False
                Else
                    item.CanExpand = True
                    item.IsExpanded = True
                End If
            Next
        End Sub

        ''' <summary>
        ''' A presentation with no open window counts as gone. Only the root item list changes here;
        ''' the tree view reflects it on the next ReloadTocTree.
        ''' </summary>
        Private Sub RemoveMissingPresentations()
            Dim missingItems = _rootItem.Children.Cast(Of PresentationAsTocItem).Where(Function(it) it.Pres Is Nothing OrElse it.Pres.Windows.Count = 0).ToList()
            For Each item As PresentationAsTocItem In missingItems
                _rootItem.Children.Remove(item)
            Next
        End Sub

        ''' <summary>
        ''' After a save the file name can change, as with Save As; both the item name and the
        ''' displayed node name are updated without reloading the tree.
        ''' </summary>
        Private Sub PresSave(pres As Presentation)
            For Each presItem In _tocTreeController.Tree.RootNode.Children
                Dim item As PresentationAsTocItem = DirectCast(presItem.Item, PresentationAsTocItem)
                If item.Pres Is pres AndAlso item.Name <> pres.Name Then
                    item.Name = pres.Name
                    presItem.DisplayedName = item.Name
                End If
            Next
        End Sub

        ''' <summary>
        ''' Loops over tree nodes while removing from the root item list, which is a separate
        ''' collection, then reloads once.
        ''' </summary>
        Private Sub PresClose(pres As Presentation)
            For Each item In _tocTreeController.Tree.RootNode.Children
                If DirectCast(item.Item, PresentationAsTocItem).Pres Is pres Then
                    _rootItem.Children.Remove(item.Item)
                End If
            Next

            ReloadTocTree()
        End Sub

        ''' <summary>
        ''' All PowerPoint and mouse handlers are attached only while the pane is visible and
        ''' detached when it hides.
        ''' </summary>
        Private Sub CustomPaneVisiblityChange()
            If MyCustomTaskPaneCollection Is Nothing Then Return

            If MyCustomTaskPaneCollection.Visible Then

                AddHandler Engine.PowerPoint.Application.WindowActivate, ActivePresChangeHandler

                AddHandler MyCustomTaskPaneCollection.HostedWpfControl.MouseEnter, MouseEnterEventHandler
                AddHandler Engine.PowerPoint.Application.WindowSelectionChange, SelectionChangeHandler

                AddHandler Engine.PowerPoint.Application.PresentationClose, PresCloseHandler
                AddHandler Engine.PowerPoint.Application.PresentationSave, PresSaveHandler

                AddHandler Engine.PowerPoint.Application.AfterNewPresentation, AfterNewPresHandler
            Else
                RemoveHandler Engine.PowerPoint.Application.WindowActivate, ActivePresChangeHandler

                RemoveHandler MyCustomTaskPaneCollection.HostedWpfControl.MouseEnter, MouseEnterEventHandler
                RemoveHandler Engine.PowerPoint.Application.WindowSelectionChange, SelectionChangeHandler

                RemoveHandler Engine.PowerPoint.Application.PresentationClose, PresCloseHandler
                RemoveHandler Engine.PowerPoint.Application.PresentationSave, PresSaveHandler

                RemoveHandler Engine.PowerPoint.Application.AfterNewPresentation, AfterNewPresHandler
            End If
        End Sub

#End Region

#Region "React to change in Slides selection"
        Private Sub GiveFocusAndRefreshOnMouseEnterIfNecessary()
            'This remove the "ghost selection" by displaying it in grey
            MyCustomTaskPaneCollection.HostedWpfControl.Focus()

            'Refresh the Taskpane if shape selection has changed since taskpane was hidden
            If _refreshNecessaryOnMouseEnter Then
                ' Cleared before refreshing so an exception below does not cause a retry on every
                ' mouse entry.
                _refreshNecessaryOnMouseEnter = False
                Try
                    RefreshCurrentPresentationNode()
                    SelectActiveSlideNode()
                Catch ex As Exception
                    Log.Error("Refreshing navigation form failed", ex)
                End Try
                ' Re-attached after the Try so selection tracking resumes even when the refresh
                ' failed; WindowSelectionChange had detached it.
                AddHandler Engine.PowerPoint.Application.WindowSelectionChange, SelectionChangeHandler
            End If
        End Sub
#End Region

#End Region

#Region "Refresh active presentation"


        ''' <summary>
        ''' The OrElse short-circuits: divider names are only compared when the slide list is
        ''' unchanged, and PresSlideListChanged always updates the snapshot as a side effect.
        ''' </summary>
        Private Sub RefreshCurrentPresentationNode()
            Dim ctrl = TocControllerProvider.GetActiveController(Nothing)
            ctrl.BuildTocContent(PresSlideListChanged(ctrl.Toc.Pres) OrElse NameChangedInDivider(ctrl))

            ' Only the root, the presentation items and their TOC items are passed to the reload,
            ' not the whole item graph.
            Dim itemAndChildren = New List(Of Item) From {_rootItem}
            itemAndChildren.AddRange(_rootItem.Children)

            For Each presItem As TocItem In _rootItem.Children
                Dim presAsTocItem = DirectCast(presItem, PresentationAsTocItem)

                'Ajout des diviseurs à refresh
                itemAndChildren.AddRange(presAsTocItem.TocItems)
            Next

            ReloadTocTree(itemAndChildren)
        End Sub

#End Region

#Region "Methods related to taskpane refresh"

        'Select the active node in taskpane
        Private Sub SelectActiveSlideNode()
            ' Errors are logged and leave the current selection as it is.
            Try
                Dim selPres = Engine.PowerPoint.Application.ActivePresentation

                'Get active Slides
                Dim oSlis As SlideRange = ToolsPpt.GetActiveSlidesOrNothing(Engine.PowerPoint.Application)

                If oSlis IsNot Nothing Then
                    ' With several slides selected, the last one in the range decides; for a range
                    ' of 2 slides, Item(2) gives the active index.
                    Dim activeSlideIndex = oSlis.Item(oSlis.Count).SlideIndex

                    For Each key In _tocTreeController.ItemList.Keys
                        Dim tocItem = DirectCast(key, TocItem)
                        Dim node = _tocTreeController.ItemList(key)

                        'Select nodes edited by the user that are children of the presentation node in which the active slide resides
                        If node.Level > 1 AndAlso DirectCast(node.ParentOfLevel1.Item, PresentationAsTocItem).Pres Is selPres Then
                            If tocItem.currentSlideIndex = activeSlideIndex Then
                                node.IsSelected = True
                            Else
                                node.IsSelected = False
                            End If
                        Else
                            node.IsSelected = False
                        End If
                    Next
                End If
            Catch ex As Exception
                Log.Error("Error while trying to pre-select item in selection pane", ex)
            End Try
        End Sub

        'Functions to refresh taskpane
        Private Sub WindowSelectionChange()
            ' The handler detaches itself, so further selection changes are ignored until
            ' GiveFocusAndRefreshOnMouseEnterIfNecessary re-attaches it.
            _refreshNecessaryOnMouseEnter = True
            'When the slide selection changes (ex : alt+click)
            'The refresh is not triggered because it somehow "blocks" the WindowsSelectionChange sub
            'We flag a boolean to identify when refresh is necessary and force the refresh on the taskpane MouseEnter event
            RemoveHandler Engine.PowerPoint.Application.WindowSelectionChange, SelectionChangeHandler
            ' MouseEnter will not fire when the pointer is already over the pane, so the refresh
            ' runs at once.
            If MyCustomTaskPaneCollection.HostedWpfControl.IsMouseOver Then
                GiveFocusAndRefreshOnMouseEnterIfNecessary()
            End If

        End Sub


        ''' <summary>
        ''' Compares slide IDs in order, so reordering counts as a change: saved [256, 257] against
        ''' current [257, 256] returns True, identical lists return False, and an empty saved list
        ''' always returns True.
        ''' </summary>
        Private Function PresSlideListChanged(pres As Presentation) As Boolean
            Dim objectvisiIdList As New List(Of Integer)
            For Each slide As Slide In pres.Slides
                objectvisiIdList.Add(slide.SlideID)
            Next

            Dim savedActivePresSlideIdList As New List(Of Integer)(_activePresSlideIdList)
            _activePresSlideIdList = objectvisiIdList
            'Null if first use, to update
            If savedActivePresSlideIdList.Any() Then
                Return Not savedActivePresSlideIdList.SequenceEqual(_activePresSlideIdList)
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns True on the first slide whose title text differs from its NAME tag. With no
        ''' title shape the text is Nothing, which VB string comparison treats as equal to an empty
        ''' tag.
        ''' </summary>
        Private Shared Function NameChangedInDivider(tocController As TocController) As Boolean
            Dim selPres = tocController.Toc.Pres

            ' Presentations that do not support in-divider renaming never report a change.
            If Not TOCAlgorithms.PresentationSupportsInDividerRename(selPres) Then Return False

            For Each selSlide As Slide In selPres.Slides
                Dim title = tocController.TocAlgo.CustomTocShapesDAL.GetTitleShapes(tocController.Toc.tocOptions, selSlide)?.SingleOrDefault()?.Text()
                If title <> selSlide.Tags("NAME") Then Return True
            Next

            Return False
        End Function

#End Region

#Region "Methods that react to event from TreeView through TreeViewController"
        ''' <summary>
        ''' Safe to call before ShowLib or after the controller is cleared, since the call is
        ''' skipped when there is no controller.
        ''' </summary>
        Public Sub ReloadTocTree(Optional items As List(Of Item) = Nothing)
            _tocTreeController?.ReloadTree(items, False)
        End Sub

#End Region

#End Region

    End Class
End Namespace
