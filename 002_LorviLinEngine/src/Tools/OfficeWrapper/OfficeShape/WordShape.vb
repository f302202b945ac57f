' Base for Word shapes that keep their key-value tags as a JSON object serialised into the shape's
' alternative text, so tags are stored in the document itself. Each read parses the text afresh
' and each write parses, updates and re-serialises the whole dictionary.
Imports Newtonsoft.Json
Imports LorviLin.Common.Extensions

Namespace Tools.OfficeWrapper.OfficeShape
    Public MustInherit Class WordShape
        Inherits BaseShape

        Protected Sub New()
        End Sub

        Public Overrides Function CreateThumbnail() As String
            ' Thumbnails are not produced for Word shapes; the empty string is the result for
            ' every subclass that does not override this.
            Return String.Empty
        End Function

        Default Public Overrides Property Tags(key As String) As String
            Get
                Dim tagsJson As Dictionary(Of String, String) = GetAllTags()
                Return tagsJson.GetValueOrDefault(key, Nothing)
            End Get
            Set(value As String)
                Dim tagsJson As Dictionary(Of String, String) = GetAllTags()
                tagsJson(key) = value
                ' Writing replaces the entire alternative text; if it held plain caption text that
                ' was not JSON, the parse gave an empty dictionary and that text is lost, leaving
                ' only the new key.
                AlternativeText = JsonConvert.SerializeObject(tagsJson)
            End Set
        End Property

        Private Function GetAllTags() As Dictionary(Of String, String)
            Dim tagsJson As Dictionary(Of String, String)
            Try
                tagsJson = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(AlternativeText)
                ' A text that deserialises to Nothing, such as the JSON literal null, is pushed
                ' into the same catch path as invalid JSON so both yield an empty dictionary.
                If tagsJson Is Nothing Then
                    Throw New Exception()
                End If
            Catch
                tagsJson = New Dictionary(Of String, String)
            End Try
            Return tagsJson
        End Function

        Public MustOverride Sub ScrollIntoView(window As Microsoft.Office.Interop.Word.Window)

        Protected MustOverride Property AlternativeText As String

        Public MustOverride Overloads Function ReplaceWith(imagePath As String, document As Microsoft.Office.Interop.Word.Document) As WordShape
    End Class
End Namespace
