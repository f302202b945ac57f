' Packages a presentation as .pptx bytes, either read straight from a cached storage unit's
' content file or produced by saving a copy of a live presentation to a temporary file and reading
' it back. Both constructors label the result .pptx, whatever extension the cached file itself
' has.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.FileIO
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Publish.Documents
    Friend Class PowerPointContent
        Inherits PublishableContent

        Public Sub New(existingStorageUnit As ICachedStorageUnit)
            MyBase.New(System.IO.File.ReadAllBytes(existingStorageUnit.GetContentFile.FullName), ".pptx")
        End Sub

        Public Sub New(presentation As MsPowerPoint.Presentation)
            MyBase.New(GetDocumentBytes(presentation), ".pptx")
        End Sub

        Private Shared Function GetDocumentBytes(presentation As MsPowerPoint.Presentation) As Byte()
            Using temporaryFile = New TemporaryFile("")
                ' SaveCopyAs writes a copy and leaves the open presentation's own path unchanged;
                ' the bytes are read inside the Using block, before the temporary file object is
                ' disposed.
                presentation.SaveCopyAs(temporaryFile.Path,
                                        MsPowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentation,
                                        Microsoft.Office.Core.MsoTriState.msoTriStateMixed)
                Return System.IO.File.ReadAllBytes(temporaryFile.Path)
            End Using
        End Function
    End Class
End Namespace
