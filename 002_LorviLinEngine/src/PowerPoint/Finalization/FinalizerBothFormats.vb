' Composes two finalizers into one. The PDF finalizer runs first, then the PPTX one, and their two
' results are paired in a FinalizedPresentationAsBothFormats.
Namespace PowerPoint.Finalization
    Public Class FinalizerBothFormats
        Implements IFinalizer

        Private ReadOnly _finalizerPdf As IFinalizer
        Private ReadOnly _finalizerPptx As IFinalizer

        Public Sub New(finalizerPdf As IFinalizer, finalizerPptx As IFinalizer)
            _finalizerPdf = finalizerPdf
            _finalizerPptx = finalizerPptx
        End Sub

        Public Function FinalizePresentation() As IFinalizedPresentation Implements IFinalizer.FinalizePresentation
            Dim finalizedPresentationPDF = _finalizerPdf.FinalizePresentation()
            Dim finalizedPresentationPptx = _finalizerPptx.FinalizePresentation()
            ' If an inner finalizer returns some other IFinalizedPresentation type, TryCast yields
            ' Nothing for it instead of throwing.
            Return New FinalizedPresentationAsBothFormats(TryCast(finalizedPresentationPDF, FinalizedPresentationAsPDF), TryCast(finalizedPresentationPptx, FinalizedPresentationAsPptx))
        End Function
    End Class
End Namespace
