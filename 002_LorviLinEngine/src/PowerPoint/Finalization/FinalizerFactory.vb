' Holds everything a finalizer needs and builds the one that matches the requested file format.
' The two names are kept apart: the PDF finalizer gets the second name and the PPTX finalizer the
' first, so the two outputs can carry different file names.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.PDF
Imports LorviLin.Engine.Tools

Namespace PowerPoint.Finalization
    Public Class FinalizerFactory
        Private ReadOnly _originalPresentation As Presentation
        Private ReadOnly _options As FinalizeOptions
        Private ReadOnly _firstFileFirstNameWithoutExtension As String
        Private ReadOnly _secondFileFirstNameWithoutExtension As String
        Private ReadOnly _folderPath As String
        Private ReadOnly _pdfMerger As IPdfMerger
        Private ReadOnly _application As Application

        Public Sub New(originalPresentation As Presentation, options As FinalizeOptions, firstNameWithoutExtension As String, secondNameWithoutExtension As String, folderPath As String, pdfMerger As IPdfMerger, application As Application)
            _originalPresentation = originalPresentation
            _options = options
            _firstFileFirstNameWithoutExtension = firstNameWithoutExtension
            _secondFileFirstNameWithoutExtension = secondNameWithoutExtension
            _folderPath = folderPath
            _pdfMerger = pdfMerger
            _application = application
        End Sub

        ''' <summary>
        ''' pdfPaths matters only to the PDF finalizer, which appends those files to its export. The
        ''' PPTX finalizer never receives it.
        ''' </summary>
        Public Function Build(fileFormat As PresentationFileFormat, pdfPaths As List(Of String)) As IFinalizer
            Select Case fileFormat
                Case PresentationFileFormat.Pdf
                    Return New FinalizerPdf(_originalPresentation, _options, _secondFileFirstNameWithoutExtension, _folderPath, _pdfMerger, _application, pdfPaths)
                Case PresentationFileFormat.Pptx
                    Return New FinalizerPptx(_originalPresentation, _options, _firstFileFirstNameWithoutExtension, _folderPath, _application)
                Case PresentationFileFormat.BothFormats
                    ' The recursion reuses the two cases above, so each half gets the same
                    ' presentation, options, folder and PDF list it would get if built alone.
                    Return New FinalizerBothFormats(Build(PresentationFileFormat.Pdf, pdfPaths), Build(PresentationFileFormat.Pptx, pdfPaths))
                Case Else
                    ' Any other value ends here, including an undefined integer cast to the enum.
                    Throw New ComponentModel.InvalidEnumArgumentException("FileFormat")
            End Select
        End Function

    End Class


End Namespace
