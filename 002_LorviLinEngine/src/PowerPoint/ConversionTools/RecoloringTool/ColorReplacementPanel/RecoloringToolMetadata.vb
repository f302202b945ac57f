' Builds the four-string stats payload attached to a recoloring run: the number of recolored items
' plus which of fill, outline or font replacement was performed. The constructor is private, so
' instances come only from the three factory functions, each of which sets exactly one flag to
' True.
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel
    Public Class RecoloringToolMetadata
        Implements IMetadata

        Private Sub New(recoloredItemsCount As Integer, replaceFillColors As Boolean, replaceOutlineColors As Boolean, replaceFontColors As Boolean)
            ' For example ReplacedFonts(3) yields "recoloredItemsCount: 3", "replaceFillColors:
            ' False", "replaceOutlineColors: False", "replaceFontColors: True".
            Metadata = {
                $"recoloredItemsCount: {recoloredItemsCount}",
                $"replaceFillColors: {replaceFillColors}",
                $"replaceOutlineColors: {replaceOutlineColors}",
                $"replaceFontColors: {replaceFontColors}"
            }
        End Sub

        Public Shared Function ReplacedFills(recoloredItemsCount As Integer) As RecoloringToolMetadata
            Return New RecoloringToolMetadata(recoloredItemsCount, True, False, False)
        End Function

        Public Shared Function ReplacedOutlines(recoloredItemsCount As Integer) As RecoloringToolMetadata
            Return New RecoloringToolMetadata(recoloredItemsCount, False, True, False)
        End Function

        Public Shared Function ReplacedFonts(recoloredItemsCount As Integer) As RecoloringToolMetadata
            Return New RecoloringToolMetadata(recoloredItemsCount, False, False, True)
        End Function

        Public ReadOnly Property Metadata As String() Implements IMetadata.Metadata
    End Class
End Namespace
