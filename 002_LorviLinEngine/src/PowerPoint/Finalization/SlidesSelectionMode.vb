' Whether the selected slides or the full presentation is used.
Namespace PowerPoint.Finalization
    Public Enum SlidesSelectionMode
        SelectedSlides
        FullPresentation
    End Enum
End Namespace
