' Inventory that lists the slides which can be referenced.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces

Namespace PowerPoint.CrossReferencing.Update
    Public Interface ISlidesInventory
        ReadOnly Property ReferenceableSlides As IEnumerable(Of IReferenceableSlide)
    End Interface
End Namespace
