' Holds an item's tags as a set and offers set operations on them. Intersect and Except return new
' Tags, while Add and Remove change this instance and return it for chaining. FromString and
' ToString convert to and from ';'-separated text. Although the type is enumerable, the JsonObject
' attribute makes Newtonsoft.Json write it as an object with its Tags property rather than as an
' array.
Imports LorviLin.Common.Extensions

Namespace LibraryV2.Storage.StoredContent
    <Newtonsoft.Json.JsonObject>
    Public Class Tags
        Implements IEnumerable(Of Tag)

        Private Const Separator As Char = ";"c
        Public Property Tags As HashSet(Of Tag) = New HashSet(Of Tag)

        Public Sub New(ParamArray tags As Tag())
            Me.New(tags?.ToHashSet())
        End Sub

        ''' <summary>
        ''' Passing Nothing throws, including an explicit Nothing given to the ParamArray
        ''' constructor; New Tags() with no arguments gives an empty set.
        ''' </summary>
        Private Sub New(ByVal tags As HashSet(Of Tag))
            If tags Is Nothing Then Throw New ArgumentNullException(NameOf(tags))
            Me.Tags = tags
        End Sub

        Friend Shared Function FromString(ByVal [string] As String) As Tags
            If [String].IsNullOrEmpty([string]) Then Return New Tags()
            ' Each part becomes a tag, empty parts included: "a;;b" yields the tags "a", "" and
            ' "b".
            Dim parts = [string].Split(Separator)
            Return New Tags(parts.[Select](Function(tag) New Tag(tag)).ToArray())
        End Function

        Public Overrides Function ToString() As String
            If Tags Is Nothing Then
                Return Nothing
            End If

            Return String.Join(Separator, Tags)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If ReferenceEquals(Nothing, obj) Then Return False
            If ReferenceEquals(Me, obj) Then Return True
            If obj.[GetType]() IsNot [GetType]() Then Return False
            Dim other = DirectCast(obj, Tags)
            ' Equality is set equality, so order does not matter, and only instances of exactly
            ' the same type compare equal.
            Return Tags.SetEquals(other.Tags)
        End Function

        Public Overrides Function GetHashCode() As Integer
            If Tags Is Nothing Then
                Return 0
            End If

            Return Tags.GetHashCode()
        End Function

        Public Function Intersect(ByVal otherTags As Tags) As Tags
            Return New Tags(Tags.Intersect(otherTags.Tags).ToHashSet())
        End Function

        ''' <summary>
        ''' Example: before {a, b} and after {b, c} give added {c} and removed {a}, and neither
        ''' input is changed.
        ''' </summary>
        Public Shared Function ComputeChanges(ByVal tagsBefore As Tags, ByVal tagsAfter As Tags) As (TagsAdded As Tags, TagsRemoved As Tags)
            Dim tagsAdded = tagsAfter.Except(tagsBefore)
            Dim tagsRemoved = tagsBefore.Except(tagsAfter)
            Return (tagsAdded, tagsRemoved)
        End Function

        Public Function [Except](ByVal exceptions As Tags) As Tags
            Return New Tags(Tags.Except(exceptions.Tags).ToHashSet())
        End Function

        Public Function Any() As Boolean
            Return Tags.Any()
        End Function

        Public Function Contains(ByVal otherTags As Tags) As Boolean
            ' True when every tag of otherTags is in this set. With this set {a, b, c}, otherTags
            ' {a, c} intersects to {a, c} and matches, while {a, d} gives {a} and does not.
            Return otherTags.Intersect(Me).Equals(otherTags)
        End Function

        Public Function Add(ByVal tagsAdded As Tags) As Tags
            Tags.UnionWith(tagsAdded.Tags)
            Return Me
        End Function

        Public Function Remove(ByVal tagsAdded As Tags) As Tags
            Tags.ExceptWith(tagsAdded.Tags)
            Return Me
        End Function
        Public Function GetEnumerator() As IEnumerator(Of Tag) Implements IEnumerable(Of Tag).GetEnumerator
            Return Tags.GetEnumerator()
        End Function

        Private Function GetNonGenericEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
