' Handles the choice syntax written in templates, where a choice is text wrapped in "<" and ">",
' optionally with "|" separating its name from its content. It builds and recognizes that syntax
' and extracts the content part. It also walks bookmarks in position order to find where an
' option's run of consecutive choices ends. Bookmark names are unwrapped through BookmarkManager,
' and ownership is checked with AutoFillOptionSet.
Imports LorviLin.Engine.WordToolbox
Imports Word = Microsoft.Office.Interop.Word
Namespace WordToolbox.Template
Public Class OptionInterpreter

    Private Const SYMBOL_BEGIN_CHOICE As String = "<"
    Private Const SYMBOL_END_CHOICE As String = ">"
    Private Const _symbolChoiceContentSeparator As String = "|"

    ''' <summary>
    ''' All bookmarks of the whole document are taken, not only those in the range, keyed by start
    ''' position. Two bookmarks starting at the same position make SortedList.Add throw.
    ''' </summary>
    Public Shared Function GetSortedBookmarks(range As MsWord.Range) As SortedList(Of Integer, MsWord.Bookmark)
        Dim bookmarks = range.Document.Bookmarks
        Dim sortedBookmarks As SortedList(Of Integer, MsWord.Bookmark) = New SortedList(Of Integer, MsWord.Bookmark)
        For Each bookmark As MsWord.Bookmark In bookmarks
            Dim bookmarkRange As MsWord.Range = bookmark.Range
            sortedBookmarks.Add(bookmarkRange.Start, bookmark)
        Next
        Return sortedBookmarks
    End Function

    Public Shared Function GetNextBookmarkRangeOfOption(optionId As String, bookmarkRange As MsWord.Range, sortedBookmarks As SortedList(Of Integer, MsWord.Bookmark)) As MsWord.Range
        ' Takes the first bookmark, in position order, that starts strictly after the given
        ' range's start and belongs to the option. When none matches, FirstOrDefault yields a pair
        ' whose Value is Nothing, hence the null-conditional access.
        Dim nextChoice As MsWord.Range = sortedBookmarks.FirstOrDefault(Function(kvp) NextBookmark(kvp, optionId, bookmarkRange)).Value?.Range

        If nextChoice Is Nothing Then
            Return Nothing
        End If

        Return nextChoice
    End Function

    Private Shared Function NextBookmark(kvp As KeyValuePair(Of Integer, MsWord.Bookmark), optionId As String, bookmarkRange As MsWord.Range) As Boolean
        ' Every bookmark name is unwrapped here, so any name shorter than four characters throws.
        Dim bookmarkId As String = BookmarkManager.GetRawIdFrom(kvp.Value.Name)
        Return kvp.Key > bookmarkRange.Start AndAlso AutoFillOptionSet.VerifyChoiceBelongsToOption(optionId, bookmarkId)
    End Function

    ''' <summary>
    ''' Strips the outer symbols and keeps the text after the first "|". For example,
    ''' "&lt;Yes|Oui&gt;" gives "Oui" and "&lt;Yes&gt;" gives "Yes". Text lacking either symbol
    ''' comes back as the same Range object, which callers detect with Is.
    ''' </summary>
    Public Shared Function ParseChoiceRange(contentRange As MsWord.Range) As MsWord.Range
        Dim range As MsWord.Range

        If (contentRange.Text IsNot Nothing AndAlso contentRange.Text.Contains(SYMBOL_BEGIN_CHOICE) AndAlso contentRange.Text.Contains(SYMBOL_END_CHOICE)) Then

            Dim doc As MsWord.Document = contentRange.Document
            range = doc.Range(contentRange.Start + 1, contentRange.End - 1)

            Dim indexSeparator As Integer = range.Text.IndexOf(_symbolChoiceContentSeparator)

            If indexSeparator <> -1 Then
                range.SetRange(range.Start + indexSeparator + 1, range.End)
            End If

        Else
            range = contentRange
        End If

        Return range
    End Function

    Public Shared Function FormatChoiceText(choiceName As String, withContent As Boolean) As String
        If withContent Then
            ' With content, the result is "<Name|>", leaving an empty content slot after the
            ' separator.
            Return SYMBOL_BEGIN_CHOICE & choiceName & _symbolChoiceContentSeparator & SYMBOL_END_CHOICE
        End If
        Return SYMBOL_BEGIN_CHOICE & choiceName & SYMBOL_END_CHOICE
    End Function

    ''' <summary>
    ''' Starting from the option range, this hops to each next bookmark of the same option while it
    ''' is still a choice. The result is a collapsed range at the end of the last one, where a new
    ''' choice can be inserted.
    ''' </summary>
    Public Shared Function FindNextChoiceRangeOfOption(optionId As String, optionRange As MsWord.Range) As MsWord.Range
        Dim parentChoiceRange As MsWord.Range = optionRange

        Dim sortedBookmarks = GetSortedBookmarks(optionRange)

        Dim nextBookmarkRange As MsWord.Range = GetNextBookmarkRangeOfOption(optionId, parentChoiceRange, sortedBookmarks)

        While nextBookmarkRange IsNot Nothing AndAlso CheckIfRangeIsChoice(nextBookmarkRange)
            parentChoiceRange = nextBookmarkRange
            nextBookmarkRange = GetNextBookmarkRangeOfOption(optionId, parentChoiceRange, sortedBookmarks)
        End While

        'pour eviter d'obtenir des sous ranges de la range
        Return parentChoiceRange.Document.Range(parentChoiceRange.End, parentChoiceRange.End)

    End Function

    Public Shared Function CheckIfRangeIsChoice(range As MsWord.Range) As Boolean
        Return range.Text.StartsWith(SYMBOL_BEGIN_CHOICE) AndAlso range.Text.EndsWith(SYMBOL_END_CHOICE)
    End Function

    ''' <summary>
    ''' Find runs on a duplicate so that choiceRange itself is not moved. A successful search turns
    ''' the duplicate into the found "|". For a choice at 100–110 with "|" at 104, a range of
    ''' 106–108 is accepted, but one starting at 104 or ending at 110 is not. A choice without "|"
    ''' accepts nothing.
    ''' </summary>
    Public Shared Function ChoiceRangeCanReceiveRange(choiceRange As MsWord.Range, range As MsWord.Range) As Boolean

        Dim tempChoiceRange = choiceRange.Duplicate

        With tempChoiceRange.Find
            .ClearFormatting()

            If .Execute("|") = False Then
                Return False
            End If
        End With

        Return range.Start > tempChoiceRange.Start AndAlso range.End < choiceRange.End

    End Function

End Class
End Namespace
