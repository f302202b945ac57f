' Wraps the updated-slide count as a one-entry metadata array; for example, 3 gives
' "updatedLinkedSlidesCount: 3".
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Insert.Slides
    Friend Class LinkedSlideMetadata
        Implements IMetadata

        Sub New(ByVal updatedLinkedSlidesCount As Integer)
            Metadata = {$"updatedLinkedSlidesCount: {updatedLinkedSlidesCount}"}
        End Sub

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
    End Class
End Namespace
