' Keeps one editor for each storage unit, keyed by that unit's distant path.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels

Namespace LibraryV2.UI.Pane.ViewModels
    Friend Class EditorCache

        Private ReadOnly _cache As Dictionary(Of StructuredPath, IStorageUnitEditor)

        Public Sub New()
            _cache = New Dictionary(Of StructuredPath, IStorageUnitEditor)
        End Sub

        Public Function GetOrCreateEditorFor(itemViewModel As ItemViewModel) As IStorageUnitEditor
            Dim key = itemViewModel.CachedItem.CachedStorageUnit.DistantPath

            ' Only the first request for a path calls CreateEditor; any later item view model with
            ' the same path gets that cached editor.
            If Not _cache.ContainsKey(key) Then
                _cache(key) = itemViewModel.CreateEditor
            End If

            Return _cache(key)
        End Function
    End Class
End Namespace
