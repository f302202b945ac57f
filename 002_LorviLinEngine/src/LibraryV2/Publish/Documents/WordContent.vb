' Builds publishable Word content by reading a file fully into memory, either from a temporary
' template copy, whose own extension is kept, or from a cached storage unit's content file with
' that file's extension. The bytes are taken as stored on disk, with no conversion.
Imports LorviLin.Engine.Tools.TemporaryDocument

Namespace LibraryV2.Publish.Documents
    Friend Class WordContent
        Inherits PublishableContent

        Private Sub New(file As System.IO.FileInfo, extension As String)
            MyBase.New(System.IO.File.ReadAllBytes(file.FullName), extension)
        End Sub

        Public Shared Function FromTemplateCopy(template As TemporaryDocumentTemplateCopy) As WordContent
            Return New WordContent(template.File, template.FileExtension)
        End Function

        Public Sub New(cachedStorageUnit As LibraryV2.Storage.LocalCache.ICachedStorageUnit)
            MyBase.New(System.IO.File.ReadAllBytes(cachedStorageUnit.GetContentFile.FullName), cachedStorageUnit.GetContentFile.Extension)
        End Sub

    End Class
End Namespace
