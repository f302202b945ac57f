' Publishes PowerPoint content as Open XML presentations in archives whose extension defaults to
' .pptlib, and lets subclasses cut a presentation copy down to chosen slides.
Imports Microsoft.Office.Interop

Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish.Publisher

Namespace LibraryV2.Publish.PowerPointPublisher
    Friend Class PowerPointPublisher : Inherits ApplicationSpecificPublisher
        Public Const PresentationFormat As MsPowerPoint.PpSaveAsFileType = MsPowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentation
        Public Const ArchiveExtension As String = ".pptlib"

        Public Sub New(fileNameWithoutExtension As String, publishFolderPath As StructuredPath)
            MyClass.New(fileNameWithoutExtension, ArchiveExtension, publishFolderPath)
        End Sub

        Public Sub New(fileNameWithoutExtension As String, fileExtension As String, publishFolderPath As StructuredPath)
            MyBase.New(fileNameWithoutExtension, fileExtension, publishFolderPath)
        End Sub


        ''' <summary>
        ''' Indices are 1-based and each delete shifts later slides down, so idx follows the
        ''' shrinking collection while i counts original positions. Example: slides A–D, keep {2,4}:
        ''' i=1 deletes A; i=2 keeps B, idx=2; i=3 deletes C; i=4 keeps D.
        ''' </summary>
        Protected Shared Sub RemoveAllSlidesExcept(slideIndices As List(Of Integer), sourceCopy As MsPowerPoint.Presentation)
            Dim idx = 1
            For i = 1 To sourceCopy.Slides.Count
                If slideIndices.Contains(i) Then
                    idx += 1
                    Continue For
                End If

                Dim slide = sourceCopy.Slides(idx)
                slide.Delete()
            Next
        End Sub
    End Class
End Namespace
