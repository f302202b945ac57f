' Bundles an exported PDF and an exported PPTX of one presentation so they act as a single
' finalized result. Mailing sends both files in one message, and opening shows both. It only reads
' paths and names from the two wrapped objects, so both must be produced before it is built, as
' FinalizerBothFormats does.
Namespace PowerPoint.Finalization
    Public Class FinalizedPresentationAsBothFormats
        Implements IFinalizedPresentation

        Private ReadOnly _finalizedPresentationPDF As FinalizedPresentationAsPDF
        Private ReadOnly _finalizedPresentationPptx As FinalizedPresentationAsPptx

        Public Sub New(finalizedPresentationPdf As FinalizedPresentationAsPDF, finalizedPresentationPptx As FinalizedPresentationAsPptx)
            _finalizedPresentationPDF = finalizedPresentationPdf
            _finalizedPresentationPptx = finalizedPresentationPptx
        End Sub

        Public Function GetPDFFilePath() As String
            Return _finalizedPresentationPDF.FilePath
        End Function

        Public Function GetPptxFilePath() As String
            Return _finalizedPresentationPptx.FilePath
        End Function

        Public Sub SendAsMail() Implements IFinalizedPresentation.SendAsMail
            ' Attachments go in the order PDF, then PPTX. The subject comes from GetSubject.
            Tool.MailHelper.SendMailWithAttachment(GetSubject(), New List(Of String) From {_finalizedPresentationPDF.FilePath, _finalizedPresentationPptx.FilePath})
        End Sub

        Private Function GetSubject() As String
            ' When the names match, the subject is that one name: "Deck" and "Deck" give "Deck".
            ' Otherwise both are joined: "Deck" and "Deck v2" give "Deck - Deck v2".
            If (_finalizedPresentationPDF.FinalNameWithoutExtension = _finalizedPresentationPptx.FinalNameWithoutExtension) Then
                Return _finalizedPresentationPDF.FinalNameWithoutExtension
            End If

            Return String.Format("{0} - {1}", _finalizedPresentationPDF.FinalNameWithoutExtension, _finalizedPresentationPptx.FinalNameWithoutExtension)
        End Function

        Public Sub Open() Implements IFinalizedPresentation.Open
            _finalizedPresentationPptx.Open()
            _finalizedPresentationPDF.Open()
        End Sub
    End Class
End Namespace
