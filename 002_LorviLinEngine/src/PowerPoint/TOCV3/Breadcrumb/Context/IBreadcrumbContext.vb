' Holds the data one breadcrumb pass works from. Sections visible from the current one come
' ordered and paired with an integer key, along with the slides of the current section or
' subsection, the text replacer, and a lookup of a slide's parent slide id.
Namespace PowerPoint.TOCV3.Breadcrumb.Context
Friend Interface IBreadcrumbContext
    ReadOnly Property OrderedSectionsOrSubsectionsVisibleFromCurrent As Linq.IOrderedEnumerable(Of KeyValuePair(Of Integer, PowerpointToolbox.TOCV3.Section))
    ReadOnly Property SlidesInCurrentSectionOrSubsection As List(Of PowerpointToolbox.TOCV3.SlideAsTocItem)
    ReadOnly Property BreadcrumbTextReplacer As BreadcrumbTextReplacers.IBreadcrumbTextReplacer
    Function GetParentSlideId(slideAsTocItem As PowerpointToolbox.TOCV3.SlideAsTocItem) As Integer
End Interface
End Namespace
