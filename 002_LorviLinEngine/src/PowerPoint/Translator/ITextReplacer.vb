' Replaces text asynchronously in a list of selected shapes or slides.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Translator
    Public Interface ITextReplacer

        Function AsyncReplaceIn(selectedShapesOrSlides As IList(Of Shape)) As Task

    End Interface
End Namespace
