' Builds stored-range records from a Word selection, giving each one fresh identifiers, a
' thumbnail and a unique bookmark name. The text is the range text with the slash found at each
' shape position replaced by a space. The name is built from the first five words of that text.
' Both public Build overloads end in the private Build, and text and name extraction log an error
' and fall back instead of throwing.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document

Namespace LibraryV2.Storage.Word.Range

Friend Class StoredRangeFactory
    Private ReadOnly Property ThumbnailCreator As IThumbnailCreator

    Public Sub New(thumbnailCreator As IThumbnailCreator)
        Me.ThumbnailCreator = thumbnailCreator
    End Sub

    Public Function Build(selection As Selection) As IStoredRange
        Dim text As String = TryGetText(selection.Range)
        ' The name is derived from the cleaned text, so a text fallback also feeds into the name.
        Dim name As String = TryGetName(text)
        Dim lastEditor As String = Environment.UserName
        Dim lastModificationDate As Date = Date.Now.ToUniversalTime()

        Return Build(selection, name, text, lastEditor, lastModificationDate)
    End Function

    ''' <summary>
    ''' For callers that already know the name and edit metadata; only the text is recomputed here.
    ''' </summary>
    Public Function Build(selection As Selection, name As String, lastEditor As String, lastModificationDate As DateTime) As IStoredRange
        Dim text As String = TryGetText(selection.Range)
        Return Build(selection, name, text, lastEditor, lastModificationDate)
    End Function

    Private Shared Function TryGetText(range As Microsoft.Office.Interop.Word.Range) As String
        Try
            Return GetText(range)
        Catch ex As Exception
            Log.Error("Couldn't build a valid Text for the stored range, use fallback value instead", Nothing)
        End Try

        ' The fallback ignores shape positions and blanks every slash in the text, including
        ' slashes that are real text.
        Return range.Text.Replace("/"c, " "c)
    End Function

    Private Shared Function GetText(range As Microsoft.Office.Interop.Word.Range) As String
        Dim shapeIndices As List(Of Integer) = GetShapeIndices(range)
        Dim text As String = RemoveForwardSlashesThatRepresentShapesInLineWithText(shapeIndices, range.Text)
        Return text
    End Function

    Private Shared Function GetShapeIndices(range As Microsoft.Office.Interop.Word.Range) As List(Of Integer)
        ' Shape positions are made relative to the range start so they can index into range.Text.
        ' For example, a shape at document position 120 in a range starting at 100 gives index 20.
        Dim start As Integer = range.Start

        Dim shapeIndices As New List(Of Integer)

        'Shapes
        For Each shape As MsWord.Shape In range.ShapeRange
            Dim shapeRange As Microsoft.Office.Interop.Word.Range = shape.Anchor
            Dim shapeStart As Integer = shapeRange.Start - start

            shapeIndices.Add(shapeStart)
        Next

        'Inline Shapes
        For Each inlineShape As InlineShape In range.InlineShapes
            Dim shapeRange As Microsoft.Office.Interop.Word.Range = inlineShape.Range
            Dim shapeStart As Integer = shapeRange.Start - start

            shapeIndices.Add(shapeStart)
        Next

        Return shapeIndices
    End Function

    Private Shared Function RemoveForwardSlashesThatRepresentShapesInLineWithText(shapeIndices As List(Of Integer), text As String) As String
        ' Sorting is needed because floating shapes and inline shapes are collected in two
        ' separate passes.
        shapeIndices = shapeIndices.OrderBy(Function(i) i).ToList()
        Dim deltaIndex As Integer = 0
        For Each shapeIndex As Integer In shapeIndices
            Dim textIndex As Integer = shapeIndex - deltaIndex

            Dim s As Char = text(textIndex)

            ' A character other than a slash means the text runs one shorter than the positions,
            ' so deltaIndex grows. With shapes at 3 and 8 and no slash at 3, the second check
            ' reads index 7.
            If s <> "/"c Then
                deltaIndex += 1
            Else
                ' Replacing instead of removing keeps the text length unchanged, so later indexes
                ' stay aligned.
                text = text.Remove(textIndex, 1).Insert(textIndex, " ")
            End If
        Next

        Return text
    End Function

    Private Shared Function TryGetName(text As String) As String
        Try
            Return GetName(text)
        Catch ex As Exception
            Log.Error("Couldn't build a valid name for the stored range, use fallback value instead", Nothing)
        End Try

        ' An empty name is the fallback.
        Return ""
    End Function

    Private Shared Function GetName(ByVal text As String) As String
        ' An empty separator array splits on whitespace, and RemoveEmptyEntries drops runs of
        ' blanks.
        Dim words() As String = text.Split(New String() {}, StringSplitOptions.RemoveEmptyEntries)

        Dim firstFiveWords As IEnumerable(Of String) = words.Take(5)
        ' Every word is followed by one space, so an uncut name keeps a trailing space.
        Dim name As String = firstFiveWords.Aggregate("", Function(current, word) $"{current}{word} ")

        ' A name over 70 characters is cut to 70 and gets an ellipsis. Otherwise the ellipsis is
        ' added only when there are more than five words, so seven short words give the first five
        ' plus "...".
        If name.Length > 70 Then
            name = name.Substring(0, 70)
            name += "..."
            Return name
        Else

            If words.Count() > 5 Then
                name += "..."
                Return name
            Else
                Return name
            End If
        End If
    End Function


    Private Function Build(selection As Selection, name As String, text As String, lastEditor As String, lastModificationDate As Date) As IStoredRange
        Dim storageId As String = Guid.NewGuid().ToString()
        Dim publishedRangeId As String = Guid.NewGuid().ToString()
        Dim thumbnailContent As Byte() = ThumbnailCreator.CreateThumbnail(selection)
        Dim bookmarkName As String = GetBookmarkName()
        ' Every new stored range starts with no tags.
        Dim tags As Tags = New Tags(New Tag() {})
        Dim storedRange As IStoredRange = New StoredRange(storageId, name, text, lastEditor, lastModificationDate, publishedRangeId, thumbnailContent, bookmarkName, tags)

        Return storedRange
    End Function

    Private Shared Function GetBookmarkName() As String
        ' The "Ups" prefix makes the name start with a letter. Replacing the Guid's hyphens leaves
        ' only letters, digits and underscores, which Word bookmark names allow.
        Dim bookmarkName As String = $"Ups{Guid.NewGuid()}"
        bookmarkName = bookmarkName.Replace(" ", "_")
        bookmarkName = bookmarkName.Replace("-", "_")

        Return bookmarkName
    End Function

End Class
End Namespace
