Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.Word.Document
    ''' <summary>
    ''' Turns a whole Word document into the stored item that stands for it in the library, with
    ''' its text for the search, its page count and a thumbnail.
    ''' </summary>
    Friend Class StoredDocumentFactory
        Private ReadOnly _thumbnailCreator As IThumbnailCreator

        Public Sub New(thumbnailCreator As IThumbnailCreator)
            _thumbnailCreator = thumbnailCreator
        End Sub

        ''' <summary>
        ''' Without an id, the item gets a new one; without tags, none. Republishing passes the
        ''' id and tags of the item replaced, so it keeps them.
        ''' </summary>
        Public Function Build(document As MsWord.Document, name As String, id As String, tags As Tags) As IStoredDocument
            Return New StoredDocument(If(id, Guid.NewGuid.ToString()), name, document.Content.Text, Environment.UserName, Date.Now.ToUniversalTime(),
                                      Guid.NewGuid.ToString(), _thumbnailCreator.CreateThumbnail(document),
                                      document.ComputeStatistics(MsWord.WdStatistic.wdStatisticPages), If(tags, New Tags()))
        End Function
    End Class
End Namespace
