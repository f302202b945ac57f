Imports System.IO
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.StoredContent.Deserialization

    ''' <summary>
    ''' Takes a DirectoryInfo, so it reads a folder on disk, not a stream.
    ''' </summary>
    Public Interface IStoredContentDeserializer

        ''' <summary>
        ''' Will deserialize all stored items in the folder passed in parameter
        ''' </summary>
        Function Deserialize(folder As DirectoryInfo) As IStoredContent

    End Interface

End Namespace
