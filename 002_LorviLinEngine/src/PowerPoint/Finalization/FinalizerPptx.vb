' Produces the PPTX form of a finalized presentation. The base step runs, with these overrides
' supplying a .pptx name and a plain save. The result keeps the PowerPoint application so the file
' can later be reopened there.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Tools

Namespace PowerPoint.Finalization
    Public Class FinalizerPptx
        Inherits FinalizerBase

        Public Sub New(originalPresentation As Presentation, options As FinalizeOptions, nameWithoutExtension As String, folderPath As String, application As Application)
            MyBase.New(originalPresentation, options, nameWithoutExtension, folderPath, application)
        End Sub

        Public Overrides Function FinalizePresentation() As IFinalizedPresentation
            FinalizePresentationBase()
            Return New FinalizedPresentationAsPptx(FinalFilePath, _finalNameWithoutExtension, ApplicationPpt)
        End Function

        Protected Overrides Function GenerateFileNameWithExtension(nameWithoutExtension As String) As String
            ' "Deck" becomes "Deck.pptx".
            Return String.Format("{0}.{1}", nameWithoutExtension, PresentationFileFormat.Pptx.ToString().ToLowerInvariant)
        End Function

        Protected Overrides Sub ExportFileToExpectedFormat(temporaryPresentation As Presentation)
            ' Any presentation already open from the target path is closed first, so SaveAs can
            ' write to that path.
            ToolsPpt.ClosePresentationIfOpened(FinalFilePath)
            temporaryPresentation.SaveAs(FinalFilePath)
        End Sub

    End Class
End Namespace
