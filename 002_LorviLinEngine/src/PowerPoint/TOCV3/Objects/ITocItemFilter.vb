' Filters TOC items by a TocContentOptions value and returns the result as a List.
Namespace PowerPoint.TOCV3.Objects
Friend Interface ITocItemFilter
    Function Apply(tocItemList As IEnumerable(Of PowerpointToolbox.TOCV3.TocItem), tocContentOption As PowerpointToolbox.TOCV3.TocContentOptions) As List(Of PowerpointToolbox.TOCV3.TocItem)
End Interface
End Namespace
