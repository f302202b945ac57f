' Builds the tracking metadata for an inserted cross-reference: one entry joining the reference's
' format and the referenced object type as "format - type", exposed as the single-element
' IMetadata array.
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.CrossReferencing.Tracking
    Public Class CrossReferenceMetadata
        Implements IMetadata

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata

        Public Sub New(insertableCrossReference As IInsertableCrossReference, type As ReferencedObjectType)
            Dim metadataEntry = $"{insertableCrossReference.Format} - {type}"
            Me.Metadata = {metadataEntry}
        End Sub
    End Class
End Namespace
