' Treats a presentation as the root of a table-of-contents tree. It is both a tree-view item and a
' TOC item, holds the interop Presentation, and keeps dictionaries of sections, subsections with
' or without a divider slide, and slide items. Factory methods create these items for a slide
' index. BuildTocTree assembles the tree from a ShapeDAL and TOC items, and AddItem and RemoveItem
' edit it through a ShapeDAL. RetrieveTocOptions reads the options and SaveOptions writes them.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.TOCV3
Public Interface IPresentationAsTocItem
    Inherits Tools.UI.CustomTreeView.Item
    Inherits ITocItem
    ReadOnly Property tocOptions As TocContentOptions
    ReadOnly Property Sections As Dictionary(Of Integer, Section)
    ReadOnly Property SubSectionsWithDivider As Dictionary(Of Integer, SubSection)
    ReadOnly Property SubSectionsWithoutDivider As Dictionary(Of Integer, SubSection)
    ReadOnly Property SlideItems As Dictionary(Of Integer, SlideAsTocItem)
    Property Pres As Presentation
    ''' <summary>
    ''' With only a slide index, this creates a first-level subsection that has a divider, since the
    ''' defaults are level 1 and isWithoutDivider False.
    ''' </summary>
    Function NewSubSection(slideIndex As Integer,
                           Optional subSectionLevel As Integer = 1,
                           Optional isWithoutDivider As Boolean = False) As SubSection

    Function NewTocSlideItem(slideIndex As Integer, indexInTocSlidesList As Integer, sliID As Integer) As SlideAsTocItem
    Function NewSection(slideIndex As Integer) As Section
    Function NewSlideItem(slideIndex As Integer, sliID As Integer) As SlideAsTocItem

    ReadOnly Property TocItems As List(Of TocItem)

    Property LastTocContentString As String

    Function GetTocAlgorithm() As TOCalgorithm
    Sub BuildTocTree(customTocShapesDAL As ShapeDAL,
                            getTocItemsFromSlides As List(Of TocItem))
    Sub RetrieveTocOptions()
    Sub Dispose()
    ''' <summary>
    ''' The duplicate-subsection check runs unless the caller passes False.
    ''' </summary>
    Sub AddItem(shapeDAL As ShapeDAL, tocItem As TocItem, itemBefore As TocItem, Optional checkForDuplicateSubsections As Boolean = True)
    Sub RemoveItem(shapeDAL As ShapeDAL, tocItem As TocItem)
    Function GetTitleSlideWrapper(footerSourceShapeIds As List(Of String)) As PowerPoint.TOCV3.Objects.TitleSlide.ITitleSlideWrapper
    Function GetElementsOfType(itemtype As TocItem.TocItemType) As List(Of TocItem)
    Sub MarkForHardRefresh()
    Sub UnmarkForHardRefresh()
    Sub SaveOptions()
    Function RemindersMigrationWasDone() As Boolean
    Function ShouldContentSlideContainRemindersOrBreadcrumbs(slide As Slide) As Boolean
    Function IsTitleSlide(slide As Slide) As Boolean
End Interface
End Namespace
