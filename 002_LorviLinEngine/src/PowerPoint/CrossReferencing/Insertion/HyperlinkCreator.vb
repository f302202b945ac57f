Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.CrossReferencing.Insertion
    ''' <summary>
    ''' Writes a cross-reference as a hyperlink on its text: the SubAddress leads to the slide,
    ''' the ScreenTip keeps the slide's Guid and the format. The text starts with an invisible
    ''' left-to-right mark, by which a link whose target is lost is still known as a
    ''' cross-reference.
    ''' </summary>
    Public NotInheritable Class HyperlinkCreator
        Public Const CrossReferenceMark As Char = ChrW(&H200E)

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Replaces the text range with the cross-reference. On Update the range is an existing
        ''' cross-reference, whose old link is removed first.
        ''' </summary>
        Public Shared Function Create(textRange As TextRange, crossReference As IInsertableCrossReference, mode As HyperlinkCreationMode) As TextRange
            Dim slide = crossReference.ReferenceableSlide
            Return WriteLink(textRange, crossReference.Text,
                             SubAddressHelper.Create(slide.SlideID, slide.SlideNumber, slide.Name),
                             ScreenTipHelper.Create(slide.Guid, crossReference.Format),
                             mode = HyperlinkCreationMode.Update)
        End Function

        ''' <summary>
        ''' Replaces the cross-reference's text with the marker; the link keeps no target Guid and
        ''' so becomes a void cross-reference.
        ''' </summary>
        Public Shared Function CreateInvalid(textRange As TextRange, marker As String) As TextRange
            Dim subAddress = textRange.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.SubAddress
            Return WriteLink(textRange, marker, subAddress, Messages.CrossReferencing.InvalidReference, True)
        End Function

        Private Shared Function WriteLink(textRange As TextRange, text As String, subAddress As String, screenTip As String, removeOldLink As Boolean) As TextRange
            If removeOldLink Then textRange.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.Delete()
            Dim linkText = CrossReferenceMark & text
            textRange.Text = linkText
            Dim linkRange = textRange.Characters(1, linkText.Length)
            Dim hyperlink = linkRange.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink
            hyperlink.SubAddress = subAddress
            hyperlink.ScreenTip = screenTip
            hyperlink.TextToDisplay = linkText
            Return linkRange
        End Function
    End Class
End Namespace
