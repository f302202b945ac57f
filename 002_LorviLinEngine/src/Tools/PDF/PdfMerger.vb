Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Namespace Tools.PDF
''' <summary>
''' Merges PDF files page by page with PDFsharp. Each file is read into memory before the result
''' is written, so the destination may be one of the files merged.
''' </summary>
Public Class PdfMerger
  Implements IPdfMerger

  Public Sub Merge(pdfsPathToMerge As IEnumerable(Of String), destinationPath As String) Implements IPdfMerger.Merge
    Using merged As New PdfDocument()
      For Each pdfPath As String In pdfsPathToMerge
        Using pdf As PdfDocument = PdfReader.Open(New MemoryStream(File.ReadAllBytes(pdfPath)), PdfDocumentOpenMode.Import)
          For Each page As PdfPage In pdf.Pages
            merged.AddPage(page)
          Next
        End Using
      Next
      merged.Save(destinationPath)
    End Using
  End Sub

End Class
End Namespace
