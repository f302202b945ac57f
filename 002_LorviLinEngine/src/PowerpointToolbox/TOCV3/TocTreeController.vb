' Drives a tree view of a PowerPoint presentation's table of contents and keeps the tree, the
' TocItem model and the actual slides in step as the user renames, inserts, deletes, reorders or
' toggles section flags. Each UI callback copies its arguments and runs a Do* worker through
' Engine.PowerPoint.InvokeWithEngine. Most workers change the presentation, then the TocItem
' model, then call ReloadTree, which also re-applies section numbers to the displayed names.
' Context menus come from two tables keyed by item type, and the presentation's
' tocOptions.SubSectionsHaveSlide picks which table applies. The 1-based currentSlideIndex on each
' TocItem links a tree node to its slide, so drag moves recompute every index from the reordered
' item list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.Options
Imports LorviLin.Engine.PowerpointToolbox.TOCV3.UI.Navigation
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.ExtensionMethods
Imports LorviLin.Engine.Tools.UI.CustomTreeView

Namespace PowerpointToolbox.TOCV3
''' <summary>
''' Specialises TreeViewController for TOC items: it overrides the base UI hooks (edit, delete,
''' drag, double click, context menu) and adds a TocItemProperties pane whose numbering and appendix
''' toggles write back to the presentation.
''' </summary>
Public Class TocTreeController
    Inherits TreeViewController

    ''' <summary>
    ''' Values are stored in MenuItem.Tag and read back through CInt in UI_ContextMenuClick. Insert
    ''' only tags submenu parents and has no case there, so clicking such a parent does nothing by
    ''' itself.
    ''' </summary>
    Private Enum TOCActionTypes
        Delete = 1
        InsertSection = 2
        InsertSubsectionBefore = 3
        InsertSubsectionAfter = 4
        Display = 5
        Rename = 6
        Insert = 7
    End Enum

    ''' <summary>
    ''' Menus used when subsections have their own divider slide. Each table is keyed by
    ''' TocItemType, and the constructor fills the same six types in both, so looking up any other
    ''' type would throw KeyNotFoundException.
    ''' </summary>
    Private ReadOnly _actionListWith As New Dictionary(Of TocItem.TocItemType, List(Of Controls.MenuItem))()
    ''' <summary>
    ''' Menus used when subsections have no slide of their own. Here a slide item offers "insert
    ''' subsection before", which attaches a subsection to that existing slide.
    ''' </summary>
    Private ReadOnly _actionListWithout As New Dictionary(Of TocItem.TocItemType, List(Of Controls.MenuItem))()
    Private ReadOnly _renameAction As MenuItem
    ''' <summary>
    ''' Single properties control, created once and added to the tree's properties pane. Its
    ''' SectionIsNumberedChange and SectionIsAppendixChange events drive the two On...Change
    ''' handlers below.
    ''' </summary>
    Private ReadOnly _tocItemProperties As New TocItemProperties

    ''' <summary>
    ''' Builds every menu item once and shares the instances between the two tables. Leaf items send
    ''' Click to tree.ContextMenuClick, with the action carried in Tag. The constructor then shows
    ''' the properties pane with no selection and subscribes to the selection and pane events.
    ''' </summary>
    Public Sub New(rootItem As Item, tree As Tools.UI.CustomTreeView.LorviLinTree)
        MyBase.New(rootItem, tree)
        ' Turns on dragging, which is then governed by UI_BeforeDrag, UI_DragOver and
        ' UI_AfterDrag.
        tree.CanDrag = True

        Dim delAction As New MenuItem() With {
                .Header = Language.Messages.PowerPoint.Toc.Actions.Delete,
                .Tag = TOCActionTypes.Delete,
                .Icon = New Image() With {
                    .Source = New BitmapImage(New Uri("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/DeleteIcon.png", UriKind.Absolute))}
            }
        ' One Delete item serves every type in both tables that allows deletion.
        AddHandler delAction.Click, AddressOf tree.ContextMenuClick

        _renameAction = New MenuItem() With {
        .Header = Language.Messages.PowerPoint.Toc.Actions.Rename,
        .Tag = TOCActionTypes.Rename,
        .Icon = New Image() With {
            .Source = New BitmapImage(New Uri("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/RenameIcon.png", UriKind.Absolute))}
        }
        AddHandler _renameAction.Click, AddressOf tree.ContextMenuClick

        ' Submenu for the "with slides" table. It offers a new section or a new subsection slide
        ' after the clicked item. Only the children get Click handlers; the parent just opens the
        ' submenu.
        Dim insertAction As New MenuItem() With {
            .Header = Language.Messages.Common2.Insert,
            .Tag = TOCActionTypes.Insert,
            .Icon = New Image() With {
                .Source = New BitmapImage(New Uri("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/InsertIcon.png", UriKind.Absolute))}
        }

        Dim InsertSectionAction = New MenuItem() With {
                        .Header = Language.Messages.PowerPoint.Toc.Section,
                        .Tag = TOCActionTypes.InsertSection,
                        .Icon = New Image() With {
                            .Source = New BitmapImage(New Uri("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/SectionIcon.png", UriKind.Absolute))}
                    }
        insertAction.Items.Add(InsertSectionAction)
        AddHandler InsertSectionAction.Click, AddressOf tree.ContextMenuClick

        Dim insertSubSectionAction = New MenuItem() With {
                        .Header = Language.Messages.PowerPoint.Toc.Actions.InsertSubsectionAfter,
                        .Tag = TOCActionTypes.InsertSubsectionAfter,
                        .Icon = New Image() With {
                            .Source =
                            New BitmapImage(
                                New Uri(
                                    "pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/SubSectionIcon.png",
                                    UriKind.Absolute))}
                    }
        insertAction.Items.Add(insertSubSectionAction)
        AddHandler insertSubSectionAction.Click, AddressOf tree.ContextMenuClick

        ' Section-only insert submenu, used by the "without slides" table for every type except
        ' Slide.
        Dim insertSectionOnlyAction As New MenuItem() With {
            .Header = Language.Messages.Common2.Insert,
            .Tag = TOCActionTypes.Insert,
            .Icon = New Image() With {
                .Source = New BitmapImage(New Uri("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/InsertIcon.png", UriKind.Absolute))}
        }

        Dim insertSectionOnlySectionAction = New MenuItem() With {
                        .Header = Language.Messages.PowerPoint.Toc.Section,
                        .Tag = TOCActionTypes.InsertSection,
                        .Icon = New Image() With {
                            .Source = New BitmapImage(New Uri("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/SectionIcon.png", UriKind.Absolute))}
                    }
        insertSectionOnlyAction.Items.Add(insertSectionOnlySectionAction)
        AddHandler insertSectionOnlySectionAction.Click, AddressOf tree.ContextMenuClick

        ' Submenu used only for Slide items in the "without slides" table. It adds "subsection
        ' before", which DoInsert turns into a subsection on the clicked slide with no new divider
        ' slide.
        Dim addAction As New MenuItem() With {
            .Header = Language.Messages.Common2.Insert,
            .Tag = TOCActionTypes.Insert,
            .Icon = New Image() With {
                .Source = New BitmapImage(New Uri("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/InsertIcon.png", UriKind.Absolute))}
        }

        Dim addSectionAction = New MenuItem() With {
                        .Header = Language.Messages.PowerPoint.Toc.Section,
                        .Tag = TOCActionTypes.InsertSection,
                        .Icon = New Image() With {
                            .Source = New BitmapImage(New Uri("pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/SectionIcon.png", UriKind.Absolute))}
                    }
        addAction.Items.Add(addSectionAction)
        AddHandler addSectionAction.Click, AddressOf tree.ContextMenuClick

        Dim insertSubsectionBegin = New MenuItem() With {
                        .Header = Language.Messages.PowerPoint.Toc.Actions.InsertSubsectionBefore,
                        .Tag = TOCActionTypes.InsertSubsectionBefore,
                        .Icon = New Image() With {
                            .Source =
                            New BitmapImage(
                                New Uri(
                                    "pack://application:,,,/Jalbera.LorviLin.Engine;component/Resources/SubSectionIcon.png",
                                    UriKind.Absolute))}
                    }
        addAction.Items.Add(insertSubsectionBegin)
        AddHandler insertSubsectionBegin.Click, AddressOf tree.ContextMenuClick

        ' In this mode title and TOC slides offer no Rename, and the presentation node offers only
        ' insertion of a section.
        _actionListWithout.Add(TocItem.TocItemType.PresAsTocItem, New List(Of MenuItem) From {insertSectionOnlyAction})
        _actionListWithout.Add(TocItem.TocItemType.Section, New List(Of MenuItem) From {_renameAction, delAction, insertSectionOnlyAction})
        _actionListWithout.Add(TocItem.TocItemType.Slide, New List(Of MenuItem) From {_renameAction, delAction, addAction})
        _actionListWithout.Add(TocItem.TocItemType.SubSection,
                               New List(Of MenuItem) From {_renameAction, delAction, insertSectionOnlyAction})
        _actionListWithout.Add(TocItem.TocItemType.TitleSlide,
                               New List(Of MenuItem) From {delAction, insertSectionOnlyAction})
        _actionListWithout.Add(TocItem.TocItemType.TocSlide,
                               New List(Of MenuItem) From {delAction, insertSectionOnlyAction})

        ' Same type coverage as the table above, but every insert goes through insertAction, so
        ' subsections can be created as their own slides.
        _actionListWith.Add(TocItem.TocItemType.PresAsTocItem, New List(Of MenuItem) From {insertAction})
        _actionListWith.Add(TocItem.TocItemType.Section, New List(Of MenuItem) From {_renameAction, delAction, insertAction})
        _actionListWith.Add(TocItem.TocItemType.Slide, New List(Of MenuItem) From {_renameAction, delAction, insertAction})
        _actionListWith.Add(TocItem.TocItemType.SubSection, New List(Of MenuItem) From {_renameAction, delAction, insertAction})
        _actionListWith.Add(TocItem.TocItemType.TitleSlide, New List(Of MenuItem) From {delAction, insertAction})
        _actionListWith.Add(TocItem.TocItemType.TocSlide, New List(Of MenuItem) From {delAction, insertAction})

        'Show properties pane with default info
        tree.DefautContextMenu = New List(Of MenuItem)
        ' The pane and its splitter are forced visible, so the properties control is on screen
        ' from the start.
        tree.PropertiesPane.Visibility = Visibility.Visible
        tree.Splitter.Visibility = Visibility.Visible

        _tocItemProperties.Visibility = Visibility.Visible

        ' Passing Nothing puts the pane into its no-selection state before any item is chosen.
        _tocItemProperties.UpdateItemProperties(Nothing)

        ' Selection changes and pane visibility changes both refresh the pane from the current
        ' selection.
        AddHandler tree.ItemSelected, AddressOf NewItemSelected
        AddHandler tree.PropertiesPaneVisibilityChanged, AddressOf NewItemSelected
        AddHandler _tocItemProperties.SectionIsNumberedChange, AddressOf OnSectionIsNumberedChange
        AddHandler _tocItemProperties.SectionIsAppendixChange, AddressOf OnSectionIsAppendixChange

        tree.PropertiesPane.Children.Add(_tocItemProperties)
    End Sub

    ''' <summary>
    ''' Assumes the selected tree entry is an ItemViewModel wrapping a TocItem; anything else makes
    ''' the CType calls throw InvalidCastException.
    ''' </summary>
    Private Sub NewItemSelected()
        If (Tree.TreeView.SelectedItem IsNot Nothing) Then
            Dim item As TocItem = CType(CType(Tree.TreeView.SelectedItem, ItemViewModel).Item, TocItem)
            _tocItemProperties.UpdateItemProperties(item)
        Else
            _tocItemProperties.UpdateItemProperties(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the flag is first stored on the section's slide, then on the model, and only
    ''' then is TOC content rebuilt, so the rebuild reads the new state. The item must be a Section,
    ''' otherwise the cast fails. currentSlideIndex is used as the 1-based index into Slides.
    ''' </summary>
    Private Sub OnSectionIsNumberedChange(ByRef item As TocItem, state As Boolean)
        Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
        Dim slides As Slides = controller.Toc.Pres.Slides

        'First store in Powerpoint
        controller.TocAlgo.CustomTocSlideDAL.StoreSectionNumberingStatus(slides(item.currentSlideIndex), state)

        'Then update the model
        CType(item, Section).IsNumbered = state

        'Update TOC content
        controller.BuildTocContent(True)

        'Update TOC tree
        UpdateSectionDisplayedName()
        ' Reloads without clearing and re-shows the same item, so the pane keeps showing the
        ' toggled section.
        LoadTocTree(item, False)
    End Sub

    ''' <summary>
    ''' Mirrors OnSectionIsNumberedChange for the appendix flag. It also swaps the section slide's
    ''' layout when an appendix layout is configured.
    ''' </summary>
    Private Sub OnSectionIsAppendixChange(ByRef item As TocItem, state As Boolean)
        Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
        Dim slides As Slides = controller.Toc.Pres.Slides
        Dim sectionSlide As Slide = slides(item.currentSlideIndex)

        'First store in Powerpoint
        controller.TocAlgo.CustomTocSlideDAL.StoreSectionAppendicesStatus(sectionSlide, state)

        'Then update the model
        CType(item, Section).IsAppendix = state

        'Then update the slide layout
        Dim usedLayouts As UsedLayouts = controller.UsedSlideLayouts
        ' Layouts change only if an appendix layout is set. Then state True applies AppendixLayout
        ' and False restores SectionLayout on the same slide. If no appendix layout is set, only
        ' the stored flag and the model change.
        If (usedLayouts.AppendixLayout.IsSet()) Then
            Dim layout As UsedLayouts.TocLayout = If(state, usedLayouts.AppendixLayout, usedLayouts.SectionLayout)
            Dim customLayout As CustomLayout = layout.GetLayoutFromPres(controller.Toc.Pres)
            usedLayouts.UpdateSlideLayout(sectionSlide, customLayout, item.currentSlideIndex)
        End If

        'Update TOC content
        controller.BuildTocContent(True)

        'Update TOC tree
        UpdateSectionDisplayedName()
        LoadTocTree(item, False)
    End Sub

    ''' <summary>
    ''' Shared tail of the property handlers: rebuild the tree, then point the pane back at the
    ''' edited item.
    ''' </summary>
    Private Sub LoadTocTree(item As TocItem, Optional clearItems As Boolean = False)
        ReloadTree(clearItems:=clearItems)
        _tocItemProperties.UpdateItemProperties(item)
    End Sub

    ''' <summary>
    ''' Called per view model to set its look and behaviour. Sections and the presentation node get
    ''' the background header, slides the plain style, and subsections a bordered, lighter style.
    ''' Types not listed keep the styles they already have.
    ''' </summary>
    Protected Overrides Sub InitializeViewModelProperties(ByRef sender As ItemViewModel)
        sender.MouseEffect = True
        Select Case CType(sender.Item, TocItem).Type
            Case Is = TocItem.TocItemType.Section, TocItem.TocItemType.PresAsTocItem
                sender.HeaderStyle = HeaderStyles.HeaderStyleBackground.ToString()
                sender.TextBlockStyle = TextBlockStyles.tbSeparator.ToString()
            Case Is = TocItem.TocItemType.Slide, TocItem.TocItemType.TocSlide, TocItem.TocItemType.TitleSlide
                sender.HeaderStyle = HeaderStyles.HeaderStyleNoBackground.ToString()
                sender.TextBlockStyle = TextBlockStyles.tbBaseStyle.ToString()
            Case Is = TocItem.TocItemType.SubSection
                sender.HeaderStyle = HeaderStyles.HeaderStyleNoBackgroundBorder.ToString()
                sender.TextBlockStyle = TextBlockStyles.tbSeparatorLight.ToString()
        End Select

        ' CanSuppress is False for any presentation item and for a SlideAsTocItem whose type is
        ' TitleSlide; every other item can be suppressed.
        sender.CanSuppress = Not TypeOf sender.Item Is IPresentationAsTocItem AndAlso (Not TypeOf sender.Item Is SlideAsTocItem OrElse CType(sender.Item, SlideAsTocItem).Type <> TocItem.TocItemType.TitleSlide)

        ' The root at level 0 gets no menu. Deeper items read SubSectionsHaveSlide from their
        ' level-1 presentation ancestor to choose between the two menu tables.
        If (sender.Level = 0) Then Exit Sub 'Is rootItem
        Dim parentPres As ItemViewModel = sender.ParentOfLevel1
        'Is a TocItem (section, slide, subsection, etc....)
        If (CType(parentPres.Item, IPresentationAsTocItem).tocOptions.SubSectionsHaveSlide) Then
            sender.ContextMenuList = _actionListWith(CType(sender.Item, TocItem).Type)
        Else
            sender.ContextMenuList = _actionListWithout(CType(sender.Item, TocItem).Type)
        End If
    End Sub

    ''' <summary>
    ''' Every reload, including those after drag, insert and delete, re-applies number prefixes,
    ''' because names shown after the base reload need the prefix added again.
    ''' </summary>
    Public Overrides Sub ReloadTree(Optional itemsStillInUse As List(Of Item) = Nothing, Optional clearItems As Boolean = False)
        MyBase.ReloadTree(itemsStillInUse, clearItems)
        UpdateSectionDisplayedName()
    End Sub

    ''' <summary>
    ''' Walks all tracked items. For a numbered Section or SubSection with SectionNumberString "2"
    ''' and Name "Results" it shows "2 Results"; unnumbered ones show the bare name. Items of type
    ''' SubSection are cast to Section here, so they must be Section instances.
    ''' </summary>
    Private Sub UpdateSectionDisplayedName()
        For Each item As TocItem In ItemList.Keys
            Select Case (item.Type)
                Case Is = TocItem.TocItemType.Section, Is = TocItem.TocItemType.SubSection
                    If (CType(item, Section).IsNumbered) Then
                        ItemList(item).DisplayedName = String.Concat(CType(item, Section).SectionNumberString, " ", item.Name)
                    Else
                        ItemList(item).DisplayedName = item.Name
                    End If
            End Select

        Next
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked item's Tag. Values with no case, such as Insert, are ignored.
    ''' </summary>
    Protected Overrides Sub UI_ContextMenuClick(ByRef action As Controls.MenuItem, ByRef sender As ItemViewModel)
        Select Case CType(CInt(action.Tag), TOCActionTypes)
            Case TOCActionTypes.Display
                Display(sender)
            Case TOCActionTypes.InsertSection, TOCActionTypes.InsertSubsectionBefore, TOCActionTypes.InsertSubsectionAfter
                Insert(sender, CType(CInt(action.Tag), TOCActionTypes))
            Case TOCActionTypes.Rename
                UI_BeforeEdit(sender)
            Case TOCActionTypes.Delete
                UI_OnDelete(sender)
        End Select
    End Sub

    ''' <summary>
    ''' The ByRef parameter is copied to a local because Visual Basic does not allow a lambda to
    ''' capture a ByRef parameter. The same pattern is used by every InvokeWithEngine wrapper below.
    ''' </summary>
    Private Sub Display(ByRef sender As ItemViewModel)
        Dim viewModel As ItemViewModel = sender
        Engine.PowerPoint.InvokeWithEngine(Sub() DoDisplay(viewModel), Nothing, Nothing, "InvokeWithEngine", Nothing)
    End Sub

    ''' <summary>
    ''' Brings the presentation's first window to Normal view and activates its second pane and then
    ''' the window. For items below the presentation level it also selects the item's slide. If the
    ''' presentation has no window, nothing happens.
    ''' </summary>
    Private Shared Sub DoDisplay(sender As ItemViewModel)
        Dim parentPres As ItemViewModel = sender.ParentOfLevel1
        Dim pres As Presentation = CType(parentPres.Item, IPresentationAsTocItem).Pres
        Dim windows As DocumentWindows = pres.Windows

        If windows.Count <= 0 Then Exit Sub
        pres.Windows(1).ViewType = PpViewType.ppViewNormal

        pres.Windows(1).Panes(2).Activate()
        pres.Windows(1).Activate()


        ' Level 1 is the presentation node, which has no slide of its own, so only the window is
        ' activated.
        If (sender.Level > 1) Then
            Dim index As Integer = CType(sender.Item, TocItem).currentSlideIndex
            Dim slides As Slides = pres.Slides
            Dim slide As Slide = slides(index)
            slide.Select()
        End If
    End Sub

    Private Sub Insert(ByRef sender As ItemViewModel, type As TOCActionTypes)
        Dim viewModel As ItemViewModel = sender
        Engine.PowerPoint.InvokeWithEngine(Sub() DoInsert(viewModel, type), Nothing, Nothing, "InvokeWithEngine", Nothing)
    End Sub

    ''' <summary>
    ''' Performs the chosen insertion, then reloads the tree and forces the slide pane to redraw.
    ''' The subsection-before case returns early after its message box, so it skips both steps.
    ''' </summary>
    Private Sub DoInsert(sender As ItemViewModel, type As TOCActionTypes)
        Dim parent As IPresentationAsTocItem = CType(sender.ParentOfLevel1.Item, IPresentationAsTocItem)
        Select Case type
            Case TOCActionTypes.InsertSection
                Dim insertionLocation As Integer = GetSectionLocation(sender)
                Engine.PowerPoint.TryInsertSection(insertionLocation, False)
            Case TOCActionTypes.InsertSubsectionBefore
                ' A subsection without a divider needs an existing slide to attach to, so any
                ' non-slide target is refused with a message.
                If TryCast(sender.Item, SlideAsTocItem) Is Nothing Then
                    UserDialog.ShowMsgBox(Language.Messages.PowerPoint.Toc.WrongItemSelectionForSubsection, MsgBoxStyle.MsgBoxSetForeground, LorviLin.Common.Language.Messages.Instance.Common.TitleActionImpossible)
                    Exit Sub
                End If
                Dim subsectionSlide As SlideAsTocItem = CType(sender.Item, SlideAsTocItem)
                Engine.PowerPoint.TryInsertSubSectionWithoutDivider(parent, subsectionSlide, False)
            Case TOCActionTypes.InsertSubsectionAfter
                Dim insertionLocation As Integer = GetSubsectionLocation(sender)
                ' The empty lambda means no extra work runs after the subsection slide is
                ' inserted.
                Engine.PowerPoint.TryInsertSubSectionSlide(True, Sub()
                                                                 End Sub, insertionLocation, False)
        End Select

        ReloadTree(Nothing, False)
        ToolsPpt.ForceSlidePaneRefresh(parent.Pres)
    End Sub

    ''' <summary>
    ''' Returns the 1-based slide position for a new section. The presentation node gives 1. A
    ''' section or subsection gives the next visible node's slide, for example 9, or Slides.Count +
    ''' 1 (21 for 20 slides) when nothing follows. Any other item gives its own index plus one, so
    ''' slide 7 gives 8.
    ''' </summary>
    Private Shared Function GetSectionLocation(sender As ItemViewModel) As Integer
        Dim insertionLocation As Integer

        If TypeOf sender.Item Is IPresentationAsTocItem Then
            'Click on the top level item
            insertionLocation = 1
            Log.Info(String.Format("TypeOf sender.Item Is PresAsTocItem, insertionLocation = {0}", insertionLocation), Nothing)
        ElseIf TypeOf sender.Item Is Section OrElse TypeOf sender.Item Is SubSection Then
            'Clicked on a section or a subsection
            If sender.NextVisibleNode IsNot Nothing Then
                'Insert before the next item
                insertionLocation = CType(sender.NextVisibleNode.Item, TocItem).currentSlideIndex
                Log.Info(String.Format("sender.NextVisibleNode IsNot nothing, insertionLocation = {0}", insertionLocation), Nothing)
            Else
                insertionLocation = CType(sender.ParentOfLevel1.Item, IPresentationAsTocItem).Pres.Slides.Count + 1
                Log.Info(String.Format("sender.NextVisibleNode Is nothing, insertionLocation = {0}", insertionLocation), Nothing)
            End If
        Else
            'Click on the middle level item
            Dim currentItemAsTocItem As TocItem = CType(sender.Item, TocItem)
            insertionLocation = currentItemAsTocItem.currentSlideIndex + 1
            Log.Info(String.Format("insert after the selected item, insertionLocation = {0}", insertionLocation), Nothing)
        End If

        Return insertionLocation
    End Function

    ''' <summary>
    ''' Same rules as GetSectionLocation, except that only a SubSection inserts before the next
    ''' visible node. A Section falls to the last branch, so a new subsection goes right after the
    ''' section's divider slide.
    ''' </summary>
    Private Shared Function GetSubsectionLocation(sender As ItemViewModel) As Integer
        Dim insertionLocation As Integer

        If TypeOf sender.Item Is IPresentationAsTocItem Then
            'Click on the top level item
            insertionLocation = 1
        ElseIf TypeOf sender.Item Is SubSection Then
            'Clicked on a Subsection
            If sender.NextVisibleNode IsNot Nothing Then
                'Insert before the next item
                insertionLocation = CType(sender.NextVisibleNode.Item, TocItem).currentSlideIndex
            Else
                insertionLocation = CType(sender.ParentOfLevel1.Item, IPresentationAsTocItem).Pres.Slides.Count + 1
            End If
        Else
            'Click on the middle level item
            Dim currentItemAsTocItem As TocItem = CType(sender.Item, TocItem)
            insertionLocation = currentItemAsTocItem.currentSlideIndex + 1
        End If

        Return insertionLocation
    End Function

    Protected Overrides Sub UI_BeforeEdit(ByRef sender As ItemViewModel)
        Dim viewModel As ItemViewModel = sender
        Engine.PowerPoint.InvokeWithEngine(Sub() DoBeforeEdit(viewModel), Nothing, Nothing, "InvokeWithEngine", Nothing)
    End Sub

    ''' <summary>
    ''' Prepares inline editing. Sections and subsections show their raw name without the number
    ''' prefix. A slide showing the placeholder default name starts from an empty box. Other types,
    ''' such as title and TOC slides, never enter edit mode here.
    ''' </summary>
    Private Shared Sub DoBeforeEdit(ByRef sender As ItemViewModel)
        Select Case CType(sender.Item, TocItem).Type
            Case Is = TocItem.TocItemType.Section, Is = TocItem.TocItemType.SubSection
                sender.DisplayedName = sender.Item.Name
                sender.IsEditing = True
            Case Is = TocItem.TocItemType.Slide
                Dim _slideName As String = sender.DisplayedName
                If _slideName = Language.Messages.PowerPoint.Toc.DefautSlideName Then
                    sender.DisplayedName = ""
                End If
                sender.IsEditing = True
        End Select
    End Sub

    Protected Overrides Sub UI_AfterEdit(ByRef sender As ItemViewModel)
        Dim viewModel As ItemViewModel = sender
        Engine.PowerPoint.InvokeWithEngine(Sub() DoAfterEdit(viewModel), Nothing, Nothing, "InvokeWithEngine", Nothing)
    End Sub

    ''' <summary>
    ''' Applies a finished rename. The name goes to the model first, then to the matching slide or
    ''' shapes, then to the view model, whose displayed name is fixed up for empty slides and number
    ''' prefixes.
    ''' </summary>
    Private Sub DoAfterEdit(sender As ItemViewModel)
        Dim newValue As String = sender.DisplayedName
        Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
        Dim currentItemAsTocItem As TocItem = CType(sender.Item, TocItem)
        Dim slides As Slides = controller.Toc.Pres.Slides

        ' Only slides may be given an empty name; any other type has its old name restored and
        ' nothing is written.
        If String.IsNullOrEmpty(newValue) AndAlso currentItemAsTocItem.Type <> TocItem.TocItemType.Slide Then
            sender.DisplayedName = sender.Item.Name
            Return
        End If

        currentItemAsTocItem.Name = newValue

        Dim slide As Slide = slides(currentItemAsTocItem.currentSlideIndex)
        Select Case currentItemAsTocItem.Type
            Case Is = TocItem.TocItemType.Section
                controller.UpdateSectionNameInDividerSlide(newValue, slide)
            Case Is = TocItem.TocItemType.SubSection
                ' A subsection with its own slide is renamed on that divider slide. Without one
                ' there is no slide text to change, so the TOC tree is rebuilt from shapes and the
                ' reminders and subsection markers are refreshed.
                If controller.Toc.tocOptions.SubSectionsHaveSlide Then
                    controller.UpdateSectionNameInDividerSlide(newValue, slide)
                Else
                    controller.Toc.BuildTocTree(controller.TocAlgo.CustomTocShapesDAL, controller.Toc.TocItems)
                    controller.UpdateRemindersAndSubSectionMarkers(False)
                End If
            Case Is = TocItem.TocItemType.Slide
                ReminderShapesDAL.SetSlideTitle(slide, newValue)
        End Select

        ' This plain name loses any number prefix, so sections and subsections re-run
        ' UpdateSectionDisplayedName just below.
        sender.DisplayedName = newValue

        HandleEmptyVMNames(sender)

        If currentItemAsTocItem.Type = TocItem.TocItemType.Section OrElse currentItemAsTocItem.Type = TocItem.TocItemType.SubSection Then
            UpdateSectionDisplayedName()
        End If

        ' Only the no-divider subsection case rebuilt the model tree above, so only it needs a
        ' full tree reload.
        If currentItemAsTocItem.Type = TocItem.TocItemType.SubSection AndAlso Not controller.Toc.tocOptions.SubSectionsHaveSlide Then
            ReloadTree(Nothing, False)
        End If
    End Sub

    Protected Overrides Sub UI_OnDelete(ByRef sender As ItemViewModel)
        Dim viewModel As ItemViewModel = sender
        Engine.PowerPoint.InvokeWithEngine(Sub() DoDelete(viewModel), Nothing, Nothing, "InvokeWithEngine", Nothing)
    End Sub

    ''' <summary>
    ''' Deletion is refused for level-1 presentation nodes. Any dialog result other than Cancel
    ''' continues with the deletion.
    ''' </summary>
    Private Sub DoDelete(sender As ItemViewModel)
        If sender.Level = 1 Then Exit Sub
        Dim confirmationDialogResult As Forms.DialogResult = CType(UserDialog.ShowMsgBox(Language.Messages.PowerPoint.Toc.ConfirmDeletion,
                                                                    MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                                                                    Language.Messages.PowerPoint.Toc.TitleConfirmDeletion), Forms.DialogResult)
        If confirmationDialogResult = Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        Dim presAsTocItem As IPresentationAsTocItem = CType(sender.ParentOfLevel1.Item, IPresentationAsTocItem)
        Dim itemToDelete As TocItem = CType(sender.Item, TocItem)

        DeleteItem(presAsTocItem, itemToDelete, TocControllerProvider.GetActiveController(Nothing))
        ReloadTree(Nothing, False)
    End Sub

    ''' <summary>
    ''' Friend and Shared so other code can delete an item with an explicit controller. The item is
    ''' first removed from the presentation model, then its slide is deleted. Subsections without
    ''' their own slide lose no slide; instead the markers are refreshed. A presentation item
    ''' matches no case and is left alone.
    ''' </summary>
    Friend Shared Sub DeleteItem(presAsTocItem As IPresentationAsTocItem, itemToDelete As TocItem, controller As TocController)
        Dim pres As Presentation = presAsTocItem.Pres
        Dim slides As Slides = pres.Slides
        Dim shapeDal As ShapeDAL = controller.TocAlgo.CustomTocShapesDAL

        Select Case itemToDelete.Type
            Case Is = TocItem.TocItemType.Section, Is = TocItem.TocItemType.Slide, Is = TocItem.TocItemType.TocSlide,
                Is = TocItem.TocItemType.TitleSlide
                presAsTocItem.RemoveItem(shapeDal, itemToDelete)
                slides(itemToDelete.currentSlideIndex).Delete()
            Case Is = TocItem.TocItemType.SubSection
                presAsTocItem.RemoveItem(shapeDal, itemToDelete)

                If presAsTocItem.tocOptions.SubSectionsHaveSlide Then
                    slides(itemToDelete.currentSlideIndex).Delete()
                Else
                    controller.UpdateRemindersAndSubSectionMarkers(False)
                End If
        End Select
    End Sub

    Public Overrides Sub ViewModelPropertiesInitFilter(ByRef sender As ItemViewModel)
        'Nothing for now...
    End Sub

    ''' <summary>
    ''' Only SlideAsTocItem view models are touched. An empty name shows the default placeholder in
    ''' the empty style, and a non-empty name goes back to the base style.
    ''' </summary>
    Protected Overrides Sub HandleEmptyVMNames(ByRef sender As ItemViewModel)
        Dim name As String = sender.Item.Name
        If name = "" AndAlso TypeOf sender.Item Is SlideAsTocItem Then
            sender.DisplayedName = Language.Messages.PowerPoint.Toc.DefautSlideName
            sender.TextBlockStyle = TextBlockStyles.tbStyleEmpty.ToString()
        ElseIf TypeOf sender.Item Is SlideAsTocItem Then
            sender.TextBlockStyle = TextBlockStyles.tbBaseStyle.ToString()
        End If
    End Sub

    ''' <summary>
    ''' DoAfterDrag reads Tree.Cursor to learn whether UI_DragOver rejected the drop, so the cursor
    ''' is reset to Arrow only after the call.
    ''' </summary>
    Protected Overrides Sub UI_AfterDrag(ByRef sourceIt As ItemViewModel, ByRef destIt As ItemViewModel)
        Dim sourceItem As ItemViewModel = sourceIt
        Dim destinationItem As ItemViewModel = destIt
        Engine.PowerPoint.InvokeWithEngine(Sub() DoAfterDrag(sourceItem, destinationItem), Nothing, Nothing, "InvokeWithEngine", Nothing)
        Tree.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' A rejected drop (No cursor) or a level-1 target does nothing. Dropping the item directly in
    ''' front of itself is a no-op. Otherwise the slides are moved while the old currentSlideIndex
    ''' values are still valid, and only then is the model list reordered and renumbered.
    ''' </summary>
    Private Sub DoAfterDrag(sourceItem As ItemViewModel, destinationItem As ItemViewModel)
        If Tree.Cursor Is Cursors.No Then Exit Sub
        If destinationItem.Level = 1 Then Exit Sub

        Dim itemThatWillBeLocatedAfter As ItemViewModel = GetItemThatWillBeLocatedAfter(destinationItem)
        If itemThatWillBeLocatedAfter?.Item Is sourceItem.Item Then
            Exit Sub
        End If

        Dim presentationItem As IPresentationAsTocItem = CType(sourceItem.ParentOfLevel1.Item, IPresentationAsTocItem)
        Dim sourceTocItem As TocItem = CType(sourceItem.Item, TocItem)

        MoveSlides(itemThatWillBeLocatedAfter, presentationItem, sourceTocItem)
        UpdateTocItemList(itemThatWillBeLocatedAfter, presentationItem, sourceTocItem)
        UpdateTocItemSlideIndexes(presentationItem)
        UpdateRemindersAndSubSectionMarkers(presentationItem)

        ReloadTree(Nothing, False)
        ToolsPpt.ForceSlidePaneRefresh(presentationItem.Pres)
    End Sub

    ''' <summary>
    ''' Markers are refreshed only when subsections have no slide of their own.
    ''' </summary>
    Private Shared Sub UpdateRemindersAndSubSectionMarkers(presentationItem As IPresentationAsTocItem)
        If Not presentationItem.tocOptions.SubSectionsHaveSlide Then
            Dim controller As TocController = TocControllerProvider.GetActiveController(Nothing)
            controller.UpdateRemindersAndSubSectionMarkers(False)
        End If
    End Sub

    ''' <summary>
    ''' Renumbers from list order. A subsection without its own slide does not advance the counter,
    ''' so it shares the next item's slide. For example, [Section, SubSection, Slide] gives indexes
    ''' 1, 2, 2; with divider slides they are 1, 2, 3.
    ''' </summary>
    Private Shared Sub UpdateTocItemSlideIndexes(presentationItem As IPresentationAsTocItem)
        Dim currentSlideIndex As Integer = 1
        For Each tocItem As TocItem In presentationItem.TocItems
            tocItem.currentSlideIndex = currentSlideIndex
            If tocItem.Type <> TocItem.TocItemType.SubSection OrElse presentationItem.tocOptions.SubSectionsHaveSlide Then
                currentSlideIndex += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes the source first, so IndexOf finds the anchor's position in the shortened list and
    ''' the source lands just before it. With no anchor, the source goes to the end. Its descendants
    ''' are then pulled in behind it and the presentation's tree is rebuilt from the list.
    ''' </summary>
    Private Sub UpdateTocItemList(itemThatWillBeLocatedAfter As ItemViewModel, presentationItem As IPresentationAsTocItem, sourceTocItem As TocItem)
        With presentationItem.TocItems
            .Remove(sourceTocItem)

            If itemThatWillBeLocatedAfter Is Nothing Then
                .Insert(.Count, sourceTocItem)
            Else
                .Insert(.IndexOf(CType(itemThatWillBeLocatedAfter.Item, TocItem)), sourceTocItem)
            End If

            MoveSubItems(sourceTocItem, presentationItem.TocItems)
            presentationItem.BuildTocTree(TocControllerProvider.GetActiveController(Nothing).TocAlgo.CustomTocShapesDAL, presentationItem.TocItems)
        End With
    End Sub

    ''' <summary>
    ''' Moves the source slide and its descendants' slides as one block before the anchor slide.
    ''' Example: slides {3, 4, 5} moved before slide 8 are all below 8, so the target drops to 8 - 3
    ''' = 5; after the move the block is 5–7 and the anchor is 8. The HashSet keeps each slide once
    ''' when items share an index.
    ''' </summary>
    Private Shared Sub MoveSlides(itemThatWillBeLocatedAfter As ItemViewModel, presentationItem As IPresentationAsTocItem, sourceTocItem As TocItem)
        Dim newSlideIndexOfSourceItem As Integer = GetNewSlideIndexOfSourceItem(itemThatWillBeLocatedAfter, presentationItem)
        Dim slideIndexesOfSourceItemAndChildren As HashSet(Of Integer) = GetSlideIndexesOfItemAndChildren(sourceTocItem)

        Dim slideIndexesOfChildrenAsArray(slideIndexesOfSourceItemAndChildren.Count - 1) As Integer
        slideIndexesOfSourceItemAndChildren.CopyTo(slideIndexesOfChildrenAsArray)

        Dim slideDeleteCount As Integer = 0
        For Each slideIndex As Integer In slideIndexesOfChildrenAsArray
            If slideIndex < newSlideIndexOfSourceItem Then
                slideDeleteCount += 1
            End If
        Next

        newSlideIndexOfSourceItem -= slideDeleteCount

        presentationItem.Pres.Slides.Range(slideIndexesOfChildrenAsArray).MoveTo(newSlideIndexOfSourceItem)
    End Sub

    ''' <summary>
    ''' With no anchor the target is Slides.Count + 1, meaning the end; MoveSlides then subtracts
    ''' the moved slides that sit before it.
    ''' </summary>
    Private Shared Function GetNewSlideIndexOfSourceItem(itemThatWillBeLocatedAfter As ItemViewModel, toc As IPresentationAsTocItem) As Integer
        Dim newSlideIndexOfSourceItem As Integer

        If itemThatWillBeLocatedAfter Is Nothing Then
            newSlideIndexOfSourceItem = toc.Pres.Slides.Count + 1
        Else
            Dim currentItemAsTocItem As TocItem = CType(itemThatWillBeLocatedAfter.Item, TocItem)
            newSlideIndexOfSourceItem = currentItemAsTocItem.currentSlideIndex
        End If

        Return newSlideIndexOfSourceItem
    End Function

    ''' <summary>
    ''' Returns the node that will follow the moved item. A "before" drop returns the target itself.
    ''' An "after" drop returns the next visible node, or Nothing when none exists or it is a
    ''' presentation node, meaning the end of the current presentation.
    ''' </summary>
    Private Shared Function GetItemThatWillBeLocatedAfter(destIt As ItemViewModel) As ItemViewModel
        Dim itemThatWillBeLocatedAtTheEnd As ItemViewModel

        If Not destIt.InsertBefore Then
            itemThatWillBeLocatedAtTheEnd = destIt.NextVisibleNode
            If itemThatWillBeLocatedAtTheEnd IsNot Nothing AndAlso itemThatWillBeLocatedAtTheEnd.Level = 1 Then
                itemThatWillBeLocatedAtTheEnd = Nothing
            End If
        Else
            itemThatWillBeLocatedAtTheEnd = destIt
        End If

        Return itemThatWillBeLocatedAtTheEnd
    End Function

    ''' <summary>
    ''' Re-inserts descendants depth first, each directly after the previously placed one. Because
    ''' previousItem is ByRef, a recursive call leaves it at the last descendant placed, so for P
    ''' with children A (child A1) and B the list reads P, A, A1, B. The caller's variable ends up
    ''' pointing at the last descendant.
    ''' </summary>
    Private Shared Sub MoveSubItems(ByRef previousItem As TocItem, ByVal tocItems As List(Of TocItem))
        With previousItem
            For Each child As TocItem In .Children
                tocItems.Remove(child)
                tocItems.Insert(tocItems.IndexOf(previousItem) + 1, child)
                previousItem = child
                MoveSubItems(previousItem, tocItems)
            Next
        End With
    End Sub

    Private Shared Function GetSlideIndexesOfItemAndChildren(tocItem As TocItem) As HashSet(Of Integer)
        Dim slideIndexes As New HashSet(Of Integer)
        AddSlideIndexesOfItemAndChildren(slideIndexes, tocItem)

        Return slideIndexes
    End Function

    ''' <summary>
    ''' Collects the item's own slide index and, recursively, those of all its descendants.
    ''' </summary>
    Private Shared Sub AddSlideIndexesOfItemAndChildren(slideIndexes As HashSet(Of Integer), tocItem As TocItem)
        slideIndexes.Add(tocItem.currentSlideIndex)

        For Each child As TocItem In tocItem.Children
            AddSlideIndexesOfItemAndChildren(slideIndexes, child)
        Next
    End Sub

    ''' <summary>
    ''' Only presentation-level items are stopped here; every other item type may start a drag.
    ''' </summary>
    Protected Overrides Sub UI_BeforeDrag(ByRef sender As ItemViewModel)
        'Prevent dragging for metadata and toc slide items
        If TypeOf sender.Item Is IPresentationAsTocItem Then
            Tree.IsDragging = False
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the hovered position is a valid drop. The verdict is left in Tree.Cursor (No
    ''' rejects, Hand accepts), and the InsertBefore/InsertAfter flags are set for
    ''' GetItemThatWillBeLocatedAfter. Checks run in order and the first rejection wins.
    ''' </summary>
    Protected Overrides Sub UI_DragOver(ByRef item As ItemViewModel, ByRef itemOver As ItemViewModel, after As Boolean)
        If itemOver Is Nothing Then
            'No items is hovered
            Tree.Cursor = Cursors.No
            Exit Sub
        End If

        If itemOver.Level = 1 Then
            'The top item has not been selected
            Tree.Cursor = Cursors.No
            Exit Sub
        End If
        itemOver.InsertAfter = after
        itemOver.InsertBefore = Not after

        If itemOver.Level > 1 Then
            ' Hovering over an expander toggle expands that node, so its children become drop
            ' targets.
            Dim src As UIElement = CType(Mouse.DirectlyOver, UIElement)
            'expand if not expanded
            Dim togglebutton As Primitives.ToggleButton = src.FindAncestor(Of Primitives.ToggleButton)(True)
            If togglebutton IsNot Nothing Then
                itemOver.IsExpanded = True
            End If
        End If

        ' Walks up from the hovered node: dropping onto the dragged item or any of its descendants
        ' is rejected.
        Dim parent As ItemViewModel = itemOver

        'Don't allow user to drag over the dragged item
        Do While parent IsNot Nothing
            If parent Is item Then
                Tree.Cursor = Cursors.No
                Exit Sub
            End If

            parent = parent.Parent
        Loop

        'Don't allow dragging over the next item from the after state
        If after AndAlso item Is itemOver.NextNode OrElse Not after AndAlso itemOver.PreviousNode Is item Then
            Tree.Cursor = Cursors.No
            Exit Sub
        End If

        ' Dropping after the last node of a presentation is accepted for every item type, before
        ' the type rules below.
        If after Then
            Dim following As ItemViewModel = itemOver.NextVisibleNode
            Dim followingIsSection As Boolean = False

            If following Is Nothing Then
                followingIsSection = True
            ElseIf following.Level = 1 Then
                followingIsSection = True
            End If

            If followingIsSection Then
                Tree.Cursor = Cursors.Hand
                Exit Sub
            End If
        End If

        ' Type rules: a section may only be dropped on a level-2 node, that is, directly under the
        ' presentation. A subsection may not go under a subsection whose SubSectionLevel is the
        ' same or deeper, so a level-2 subsection may sit under a level-1 one but not under
        ' another level-2 one. Slides have no extra limits.
        Select Case CType(item.Item, TocItem).Type
            Case Is = TocItem.TocItemType.Section
                If itemOver.Level > 2 Then
                    Tree.Cursor = Cursors.No
                    Exit Sub
                End If
            Case Is = TocItem.TocItemType.SubSection
                'dont allow a parent to be moved to a sublevel or a sub item inside a sub(sub)item
                Dim sub2 As SubSection = CType(item.Item, SubSection)
                Dim subparent As SubSection = TryCast(itemOver.Parent.Item, SubSection)

                If subparent IsNot Nothing AndAlso sub2.SubSectionLevel <= subparent.SubSectionLevel Then
                    Tree.Cursor = Cursors.No
                    Exit Sub
                End If
            Case Is = TocItem.TocItemType.Slide

            Case Is = TocItem.TocItemType.TocSlide

            Case Is = TocItem.TocItemType.TitleSlide

        End Select

        Tree.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Double-click shows the item in PowerPoint and also toggles expansion when the node has
    ''' children.
    ''' </summary>
    Protected Overrides Sub UI_DoubleClick(ByRef sender As ItemViewModel)
        Display(sender)

        If sender.CanExpand Then
            If sender.Children.Count > 0 Then sender.IsExpanded = Not sender.IsExpanded
        End If
    End Sub

    ''' <summary>
    ''' Hover events have no behaviour in this controller; these empty overrides only satisfy the
    ''' base class.
    ''' </summary>
    Protected Overrides Sub UI_MouseEnter(ByRef sender As ItemViewModel)
    End Sub

    Protected Overrides Sub UI_MouseLeave(ByRef sender As ItemViewModel)
    End Sub

    Protected Overrides Sub UI_TreeMouseEnter(sender As Object, e As MouseEventArgs)
    End Sub
End Class
End Namespace
