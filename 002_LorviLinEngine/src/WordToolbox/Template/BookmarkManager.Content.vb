Namespace WordToolbox.Template
    ''' <summary>
    ''' The part of BookmarkManager that reads, writes, hides and removes what a bookmark holds.
    ''' Writing a bookmark's text makes Word drop the bookmark, so it is set again on the new text.
    ''' </summary>
    Partial Public Class BookmarkManager

        Public Function GetBookmarkContent(bookmarkId As String) As MsWord.Range
            Return bookmarks.Item(bookmarkId).Range
        End Function

        ''' <summary>
        ''' 1 when the document holds the bookmark, else 0 (bookmark names are unique).
        ''' </summary>
        Public Function GetBookmarkCount(bookmarkId As String) As Integer
            Return If(bookmarks.Exists(bookmarkId), 1, 0)
        End Function

        Public Sub SetBookmarkContent(bookmarkId As String, text As String)
            Dim range = GetBookmarkContent(bookmarkId)
            range.Text = text
            bookmarks.Add(bookmarkId, range)
        End Sub

        ''' <summary>
        ''' Moves the content of range into the bookmark, at position characters from its start,
        ''' and stretches the bookmark over it.
        ''' </summary>
        Public Sub AppendBeforeBookmarkContent(bookmarkId As String, range As MsWord.Range, position As Integer)
            Dim originalText = range.Text
            range.Cut()
            Dim bookmarkRange = GetBookmarkContent(bookmarkId)
            Dim start = bookmarkRange.Start
            Dim destination = document.Range(start + position, start + position)
            PasteWithoutTrailingOrLeadingSpaces(destination, originalText)
            bookmarks.Add(bookmarkId, document.Range(start, Math.Max(bookmarkRange.End, start + position + originalText.Length)))
        End Sub

        ''' <summary>
        ''' Removes the bookmark, and its text too when deleteContent is set.
        ''' </summary>
        Public Sub RemoveBookmark(bookmarkId As String, deleteContent As Boolean)
            If Not VerifyBookmarkExistence(bookmarkId) Then Return
            Dim bookmark = bookmarks.Item(bookmarkId)
            If deleteContent Then bookmark.Range.Text = ""
            bookmark.Delete()
        End Sub

        Public Sub SelectBookmark(bookmarkId As String)
            bookmarks.Item(bookmarkId).Select()
        End Sub

        Private Sub HideBookmarkContent(bookmarkId As String, hide As Boolean)
            GetBookmarkContent(bookmarkId).Font.Hidden = If(hide, -1, 0)
        End Sub

        Public Function VerifyBookmarkContentVisibility(bookmarkId As String) As Boolean
            Return GetBookmarkContent(bookmarkId).Font.Hidden = 0
        End Function

        ''' <summary>
        ''' False when an AutoDoc bookmark around this one has its content hidden.
        ''' </summary>
        Public Function CheckParentVisible(bookmarkId As String) As Boolean
            Dim range = GetBookmarkContent(bookmarkId)
            For Each parent As MsWord.Bookmark In bookmarks
                If parent.Name <> bookmarkId AndAlso IsAutodocBookmark(parent.Name) AndAlso
                   parent.Start <= range.Start AndAlso parent.End >= range.End AndAlso
                   Not (parent.Start = range.Start AndAlso parent.End = range.End) AndAlso
                   Not VerifyBookmarkContentVisibility(parent.Name) Then
                    Return False
                End If
            Next
            Return True
        End Function
    End Class
End Namespace
