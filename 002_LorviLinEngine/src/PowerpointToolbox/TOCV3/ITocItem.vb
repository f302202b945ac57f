' A TOC node with read-only children and its own and its parent's section numbers, so the tree can
' be walked recursively.
Namespace PowerpointToolbox.TOCV3
Public Interface ITocItem
    ReadOnly Property Children As IReadOnlyList(Of ITocItem)
    ReadOnly Property SectionNumber As Integer
    ReadOnly Property ParentSectionNumber As Integer
End Interface
End Namespace
