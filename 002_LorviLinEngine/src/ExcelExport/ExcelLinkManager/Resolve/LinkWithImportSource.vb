' Pairs one exported link and its slide with a single import source. Both values are set once in
' the constructor and are exposed read-only.
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ImportExcel.Source

Namespace ExcelExport.ExcelLinkManager.Resolve

    Public Class LinkWithImportSource

        Public Sub New(link As LinkWithAssociatedSlide, importSource As IImportSource)
            _Link = link
            _ImportSource = importSource
        End Sub

        Public ReadOnly Property Link As LinkWithAssociatedSlide

        Public ReadOnly Property ImportSource As IImportSource

    End Class

End Namespace
