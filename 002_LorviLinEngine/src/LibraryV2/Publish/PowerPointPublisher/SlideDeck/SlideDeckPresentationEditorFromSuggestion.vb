' Edits a slide deck using a suggestion presentation supplied at construction. That presentation
' is both the source and the provider of all the slides to add, whatever application is passed in.
' The check that the source is a LorviLin template is skipped.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    Friend Class SlideDeckPresentationEditorFromSuggestion
        Inherits SlideDeckPresentationEditor

        Private ReadOnly _suggestionPresentation As Presentation

        Public Sub New(fileName As String, publishFolderPath As StructuredPath, suggestionPresentation As Presentation, subsectionMarkersRemover As ISubsectionMarkersRemover)
            MyBase.New(fileName, publishFolderPath, subsectionMarkersRemover)

            _suggestionPresentation = suggestionPresentation
        End Sub


        Protected Overrides Function GetSlidesToBeAdded(application As Application) As SlideRange
            ' Range() with no argument returns every slide of the suggestion presentation.
            Return _suggestionPresentation.Slides.Range()
        End Function

        Protected Overrides Function GetSourcePresentation(application As Application) As Presentation
            Return _suggestionPresentation
        End Function

        Protected Overrides Sub CheckIfSourcePresentationNotLorviLinTemplate()
            'Do NOTHING
        End Sub
    End Class
End Namespace
