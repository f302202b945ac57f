' Supplies the root TOC item and whether subsections have their own slide.
Namespace PowerpointToolbox.TOCV3
Public Interface ITocProvider
    ReadOnly Property Toc As ITocItem
    ReadOnly Property SubsectionsHaveSlide As Boolean
End Interface
End Namespace
