' Reports the cross reference that can be inserted, whether insertion is possible and a selection
' exists, the referenced object type, and a change event.
Namespace PowerPoint.CrossReferencing.Common.Interfaces
    Public Interface ICrossReferenceProvider
        Event CrossReferenceChanged()

        ReadOnly Property IsInsertable As Boolean
        ReadOnly Property HasSelection As Boolean
        ReadOnly Property InsertableCrossReference As IInsertableCrossReference
        ReadOnly Property ReferencedObjectType As ReferencedObjectType
    End Interface
End Namespace
