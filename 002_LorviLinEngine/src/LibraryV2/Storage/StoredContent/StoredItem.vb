Imports System.IO
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Stats.Tracking
Namespace LibraryV2.Storage.StoredContent

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public MustInherit Class StoredItem
        Implements IStoredItem

        ''' <summary>
        ''' Used when an item is created empty and then filled, so Tags starts as an empty set
        ''' rather than Nothing.
        ''' </summary>
        Protected Sub New()

            Me.Tags = New Tags()
        End Sub

        Protected Sub New(ByVal id As String, ByVal name As String, ByVal text As String, ByVal lastEditor As String, ByVal lastModificationDate As Date, ByVal thumbnailFileNameWithoutExtension As String, ByVal thumbnail As Byte(), ByVal tags As Tags)
            Me.Id = id
            Me.Name = name
            Me.Text = text
            Me.LastEditor = lastEditor
            Me.LastModificationDate = lastModificationDate
            Me.ThumbnailFileNameWithoutExtension = thumbnailFileNameWithoutExtension
            Me.Thumbnail = thumbnail
            ' A Nothing tags argument is replaced by an empty set, keeping Tags non-null for
            ' callers.
            Me.Tags = If(tags, New Tags())
        End Sub

        Public MustOverride ReadOnly Property TrackingActionForInsert As LorviLinActions Implements IStoredItem.TrackingActionForInsert

        Public Property Id As String Implements IStoredItem.Id
        Private _name As String

        Public Property Name As String Implements IStoredItem.Name
            Get
                ' An empty or Nothing name is shown as the default item title, while the setter
                ' stores the value exactly as given.
                Return If(String.IsNullOrEmpty(_name), Messages.LibraryV2.UI.ItemDefaultTitle, _name)
            End Get
            Set
                _name = Value
            End Set
        End Property

        Public Property NameEvenIfEmpty As String Implements IStoredItem.NameEvenIfEmpty
            Get
                ' Shares _name with Name but returns the raw value, which may be Nothing or empty.
                Return _name
            End Get
            Set
                _name = Value
            End Set
        End Property

        Public Overridable Property Text As String Implements IStoredItem.Text

        Public Property LastEditor As String Implements IStoredItem.LastEditor

        Public Property LastModificationDate As Date Implements IStoredItem.LastModificationDate

        Public Property ThumbnailFileNameWithoutExtension As String

        <Newtonsoft.Json.JsonIgnore>
        Public Property ThumbnailFullName As String Implements IStoredItem.ThumbnailFullName

        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property ThumbnailFileName As String Implements IStoredItem.ThumbnailFileName
            Get
                Return String.Concat(ThumbnailFileNameWithoutExtension, ".png")
            End Get
        End Property

        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property HasThumbnail As Boolean Implements IStoredItem.HasThumbnail
            Get
                ' Only Nothing means there is no thumbnail; an empty string counts as present and
                ' resolves to the file name ".png".
                Return ThumbnailFileNameWithoutExtension IsNot Nothing
            End Get
        End Property

        Public Property Tags As Tags Implements IStoredItem.Tags

        Private _thumbnail As Byte()

        <Newtonsoft.Json.JsonIgnore>
        Public Property Thumbnail As Byte() Implements IStoredItem.Thumbnail
            Get
                ' Loads only on the first read and only when a file name is known. A failed load
                ' leaves _thumbnail as Nothing, so each later read tries the file again and logs
                ' again. ThumbnailFullName must be set by then, because the FileInfo is built
                ' before the Try and rejects Nothing.
                If _thumbnail Is Nothing AndAlso HasThumbnail Then
                    _thumbnail = TryGetThumbnail(ThumbnailFullName)
                End If
                Return _thumbnail
            End Get
            Set
                ' Assigning Nothing clears the cached bytes, so the next read reloads them from
                ' the file.
                _thumbnail = Value
            End Set
        End Property

        Private Shared Function TryGetThumbnail(ByVal thumbnailFullName As String) As Byte()
            Dim fileInfo = New FileInfo(thumbnailFullName)
            Try
                Return GetDataFromFile(fileInfo)
            Catch ex As Exception
                Log.Error($"cannot load thumbnail {fileInfo.FullName}", ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Copies the whole file into memory and returns its bytes; errors from opening or reading
        ''' reach the caller.
        ''' </summary>
        Public Shared Function GetDataFromFile(ByVal filePath As FileInfo) As Byte()
            Using ms = New MemoryStream()
                Using fs As FileStream = filePath.Open(FileMode.Open)
                    fs.CopyTo(ms)
                    Return ms.ToArray()
                End Using
            End Using
        End Function

    End Class

End Namespace
