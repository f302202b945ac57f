' Produces the PDF form of a finalized presentation. FinalizePresentation runs the shared base
' step from FinalizerBase, then appends any extra PDFs to the exported file. The overrides give
' the base class the .pdf file name and the export step. Export works on a temporary presentation:
' if slides are locked, they are unlocked in a saved copy first. LorviLin hyperlinks are then
' pointed at their own slides unless Excel export is being deleted. The presentation that was
' exported is closed without saving.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.Tools.PDF
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Finalization
    Public Class FinalizerPdf
        Inherits FinalizerBase

        Private ReadOnly _pdfMerger As IPdfMerger
        Private ReadOnly _pdfsToAdd As IList(Of String)

        Public Sub New(originalPresentation As Presentation, options As FinalizeOptions, nameWithoutExtension As String, folderPath As String, pdfMerger As IPdfMerger, application As Application, pdfsToAdd As IList(Of String))
            MyBase.New(originalPresentation, options, nameWithoutExtension, folderPath, application)
            _pdfMerger = pdfMerger
            _pdfsToAdd = pdfsToAdd
        End Sub

        Public Overrides Function FinalizePresentation() As IFinalizedPresentation
            FinalizePresentationBase()
            ' This must follow the base step, because the merge reads the exported file at
            ' FinalFilePath.
            MergePdfsIfNeeded(_pdfsToAdd)

            Return New FinalizedPresentationAsPDF(FinalFilePath, _finalNameWithoutExtension)
        End Function

        Private Sub MergePdfsIfNeeded(pdfsToAdd As IList(Of String))
            ' With no extra PDFs, the exported file is left as it is.
            If Not pdfsToAdd.Any() Then
                Return
            End If

            ' The exported file leads and the extras follow in list order. For example, Deck.pdf
            ' with {a.pdf, b.pdf} merges Deck.pdf, a.pdf and b.pdf, and the result is written back
            ' over Deck.pdf.
            Dim pdfMergerParams = FinalFilePath.Yield.Concat(pdfsToAdd).ToList()
            _pdfMerger.Merge(pdfMergerParams, FinalFilePath)
        End Sub

        Protected Overrides Function GenerateFileNameWithExtension(nameWithoutExtension As String) As String
            ' The extension is the enum name in lower case, so "Deck" becomes "Deck.pdf".
            Return String.Format("{0}.{1}", nameWithoutExtension, PresentationFileFormat.Pdf.ToString().ToLowerInvariant)
        End Function

        Protected Overrides Sub ExportFileToExpectedFormat(temporaryPresentation As Presentation)
            PrepareAndExportPdfFile(temporaryPresentation)
        End Sub

        Private Sub PrepareAndExportPdfFile(temporaryPresentation As Presentation)
            Dim presentation = temporaryPresentation

            ' Locked slides are unlocked in a copy saved to a temporary file, which leaves the
            ' presentation passed in unchanged. The copy is then reopened without a window and
            ' used for the export.
            If SlideLocker.HasLockedSlides(temporaryPresentation.Slides) Then
                Dim fpath = Common.Config.FileSystem.CreateTempFileInfo("").FullName

                temporaryPresentation.SaveCopyAs(fpath)

                OpenXmlSlidesLocker.SetLockedSlidesState(fpath, False)

                presentation = ApplicationPpt.Presentations.Open(fpath, MsoTriState.msoFalse, MsoTriState.msoFalse, False.ToMsoTriState())
            End If

            AdjustExcelTextLinksForPdfExport(presentation)
            ExportToPdf(presentation)
            ' This closes whichever presentation was exported: the one passed in, or the reopened
            ' unlocked copy.
            presentation.CloseWithoutSaving()
        End Sub

        Private Sub ExportToPdf(presentation As Presentation)
            ' If FinalFilePath is open elsewhere, the export is refused before anything is
            ' written, with a user message naming the file.
            If (CommonTools.IsFileOpened(FinalFilePath)) Then
                Throw New ErrorMessageException(String.Format(Language.Messages.FinalizeWindow.DocumentIsOpened, Path.GetFileName(FinalFilePath)))
            End If

            ' Every slide is exported at print quality, with no slide frames and with hidden
            ' slides left out.
            presentation.ExportAsFixedFormat(FinalFilePath, PpFixedFormatType.ppFixedFormatTypePDF, PpFixedFormatIntent.ppFixedFormatIntentPrint, MsoTriState.msoFalse, PpPrintHandoutOrder.ppPrintHandoutVerticalFirst, PpPrintOutputType.ppPrintOutputSlides, MsoTriState.msoFalse, Nothing, PpPrintRangeType.ppPrintAll, "", False, True, True, True, False, Missing.Value)
        End Sub

        ''' <summary>
        ''' Skipped when ShouldDeleteExcelExport is set. Otherwise, each LorviLin link is pointed at
        ''' its own slide, e.g. "256,3,slide" for SlideID 256 at index 3.
        ''' </summary>
        Private Sub AdjustExcelTextLinksForPdfExport(presentation As Presentation)
            If Me.Options.ShouldDeleteExcelExport Then
                Return
            End If
            For Each slide As Slide In presentation.Slides
                For Each hyperlink As Hyperlink In slide.ValidHyperlinks()
                    If hyperlink.IsLorviLinLink() Then
                        hyperlink.SubAddress = String.Format("{0},{1},slide", slide.SlideID, slide.SlideIndex)
                    End If
                Next
            Next
        End Sub
    End Class
End Namespace
