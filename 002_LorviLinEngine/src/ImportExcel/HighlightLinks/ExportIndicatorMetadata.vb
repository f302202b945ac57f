' Packs the number of highlighted links into a single-entry metadata array for stats tracking, as
' the text "nbHighlightedLinks: N".
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.HighlightLinks
    Public Class ExportIndicatorMetadata : Implements IMetadata
        Private ReadOnly _nbHighlightedLinks As Integer

        Public Sub New(nbHighlightedLinks As Integer)
            _nbHighlightedLinks = nbHighlightedLinks
        End Sub

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
            Get
                Return {$"nbHighlightedLinks: {_nbHighlightedLinks}"}
            End Get
        End Property
    End Class
End Namespace
