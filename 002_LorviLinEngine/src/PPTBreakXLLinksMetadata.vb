' Supplies tracking metadata as one string stating how many links were broken.
Imports LorviLin.Stats.Tracking

Public Class PPTBreakXLLinksMetadata
    Implements IMetadata

    Public ReadOnly Property Metadata() As String() Implements IMetadata.Metadata
    Sub New(numberOfBrokenLinks As Integer)
        Metadata = {String.Format("Broken links: {0}", numberOfBrokenLinks)}
    End Sub
End Class
