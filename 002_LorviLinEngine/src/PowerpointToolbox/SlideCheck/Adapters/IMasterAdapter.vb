' Wraps a slide master: its shapes, its custom layouts, and the font styles used in its main
' placeholder.
Namespace PowerpointToolbox.SlideCheck.Adapters
    Public Interface IMasterAdapter
        ReadOnly Property Shapes As List(Of IShapeAdapter)
        ReadOnly Property CustomLayouts As List(Of ICustomLayoutAdapter)
        Function GetFontsUsedInMainPlaceholder() As IEnumerable(Of LorviLin.Common.Style.FontStyle)
    End Interface
End Namespace
