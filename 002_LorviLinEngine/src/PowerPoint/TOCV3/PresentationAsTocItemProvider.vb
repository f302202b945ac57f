' Resolves the TOC item for a presentation. It prefers the one held by an existing TOC controller,
' so callers share that controller's state, and otherwise builds a new PresentationAsTocItem
' around the presentation.
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports Presentation = Microsoft.Office.Interop.PowerPoint.Presentation

Namespace PowerPoint.TOCV3

    Public Class PresentationAsTocItemProvider
        Implements IPresentationAsTocItemProvider

        Public Function GetPresentationAsTocItem(presentation As Presentation) _
            As IPresentationAsTocItem Implements IPresentationAsTocItemProvider.GetPresentationAsTocItem

            Dim controller = TocControllerProvider.GetExistingControllerOrNothing(presentation)

            ' When there is no controller, a new item is built on each call; nothing is cached in
            ' this class.
            Return If(controller IsNot Nothing,
                controller.Toc,
                CreatePresentationAsTocItem(presentation))
        End Function

        Public Function CreatePresentationAsTocItem(presentation As Presentation) _
            As IPresentationAsTocItem Implements IPresentationAsTocItemProvider.CreatePresentationAsTocItem

            Return New PresentationAsTocItem(presentation)
        End Function
    End Class
End Namespace
