' Wraps the caller's dictionary of index updates without copying it; the field cannot be
' reassigned, but its entries can still change.
Namespace PowerPoint.Footnotes
    Public Class FootnoteUpdateResult
        Public ReadOnly IndexUpdates As Dictionary(Of Integer, Integer)

        Public Sub New(indexUpdates As Dictionary(Of Integer, Integer))
            Me.IndexUpdates = indexUpdates
        End Sub
    End Class
End Namespace
