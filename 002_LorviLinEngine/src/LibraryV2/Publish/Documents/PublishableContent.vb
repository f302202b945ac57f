' Holds a document's raw bytes together with the dotted file extension they should be published
' under.
Namespace LibraryV2.Publish.Documents
    Friend Class PublishableContent
        Public ReadOnly Data() As Byte
        Public ReadOnly Extension As String

        Public Sub New(data() As Byte, extension As String)
            Me.Data = data
            Me.Extension = extension
        End Sub
    End Class
End Namespace
