' Exposes the Word publisher as an IPublisher for publishing Word's active document, forwarding
' each interface member to the inherited WordPublisher.
#Region "Imports"
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.FilesEvents
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
#End Region '###
Namespace LibraryV2.Publish.WordPublisher.Document
    Friend Class DocumentPublisher
        Inherits WordPublisher
        Implements IPublisher

        Public Sub New(fileNameWithoutExtension As String, publishDirectoryPath As Common.Helpers.StructuredPath)
            MyBase.New(fileNameWithoutExtension, publishDirectoryPath)
        End Sub

        ''' <summary>
        ''' Shadows hides the inherited member so this one can carry the Implements clause while
        ''' returning the base result.
        ''' </summary>
        Public Shadows Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisher.IsOverrideUnNecessaryOrAuthorizedByUser
            Return MyBase.IsOverrideUnNecessaryOrAuthorizedByUser
        End Function

        Public Overloads Async Function PublishAsync() As Task(Of Storage.DistantUnits.IDistantStorageUnit) Implements IPublisher.PublishAsync
            Dim document = Engine.Word.Application.ActiveDocument
            ' Id and tags are Nothing here, unlike an editor replace, which supplies the existing
            ' item's values.
            Return Await Me.PublishDocumentAsync(document, Nothing, Nothing)
        End Function
    End Class
End Namespace
