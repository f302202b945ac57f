' Maps raw option and choice ids to Word bookmark names by wrapping them in a fixed prefix and
' suffix, and recognizes and unwraps such names. An instance wraps one document and its bookmark
' collection, and adds, checks and inspects bookmarks there. Hiding and unhiding are routed to a
' two-argument overload with a flag. Nested bookmarks inside a range can be listed, and a new
' occurrence range is checked against existing choice bookmarks, with the choice-syntax tests done
' by OptionInterpreter.
Imports LorviLin.Common.Logging
Imports Word = Microsoft.Office.Interop.Word

Namespace WordToolbox.Template
Partial Public Class BookmarkManager

    ''' <summary>
    ''' Both markers are "BM", so raw id "x1" becomes bookmark name "BMx1BM".
    ''' </summary>
    Private Const SYMBOL_BOOKMARK_STARTSWITH As String = "BM"
    Private Const SYMBOL_BOOKMARK_ENDSWITH As String = "BM"
    Private ReadOnly document As MsWord.Document
    Private ReadOnly bookmarks As MsWord.Bookmarks

    Public Sub New(document As MsWord.Document)
        Me.document = document
        bookmarks = document.Bookmarks
    End Sub

    Public Shared Function GetBookmarkIdFrom(rawId As String) As String
        Dim argument As String = SYMBOL_BOOKMARK_STARTSWITH & rawId & SYMBOL_BOOKMARK_ENDSWITH
        Return argument
    End Function

    Public Shared Function IsAutodocBookmark(rawId As String) As Boolean
        ' A name counts as wrapped only if it is longer than both markers together and carries
        ' both. For example, "BMBM" (4 characters) fails and "BMx1BM" passes. Separately, any
        ' 40-character name starting with the prefix is accepted whether or not it ends with the
        ' suffix.
        Dim checkIfNewAutoDoc As Boolean = rawId.Length > SYMBOL_BOOKMARK_STARTSWITH.Length + SYMBOL_BOOKMARK_ENDSWITH.Length AndAlso rawId.StartsWith(SYMBOL_BOOKMARK_STARTSWITH) AndAlso rawId.EndsWith(SYMBOL_BOOKMARK_ENDSWITH)
        Return checkIfNewAutoDoc OrElse (rawId.Length = 40 AndAlso rawId.StartsWith(SYMBOL_BOOKMARK_STARTSWITH))
    End Function

    Public Shared Function GetRawIdFrom(bookmarkId As String) As String
        Dim bkmkLength As Integer = bookmarkId.Length
        ' Drops two characters from each end, so "BMx1BM" gives "x1". A name shorter than four
        ' characters makes the Substring length negative and throws.
        Return bookmarkId.Substring(SYMBOL_BOOKMARK_STARTSWITH.Length, bkmkLength - SYMBOL_BOOKMARK_STARTSWITH.Length - SYMBOL_BOOKMARK_ENDSWITH.Length)
    End Function

    Public Shared Function FilterBookmarks(bookmarks As MsWord.Bookmarks) As List(Of MsWord.Bookmark)
        Dim bookmarksList = New List(Of MsWord.Bookmark)

        For Each bookmark As MsWord.Bookmark In bookmarks
            ' Only the prefix and suffix are tested here, with no length rule, so "BMBM" is kept
            ' although IsAutodocBookmark rejects it.
            If bookmark.Name.StartsWith(SYMBOL_BOOKMARK_STARTSWITH) AndAlso bookmark.Name.EndsWith(SYMBOL_BOOKMARK_ENDSWITH) Then bookmarksList.Add(bookmark)
        Next

        Return bookmarksList
    End Function

    Public Sub CreateBookmark(bookmarkId As String, range As MsWord.Range)
        ' Checking first turns a duplicate id into an ArgumentException instead of letting Word
        ' redefine the existing bookmark at the new range.
        If bookmarks.Exists(bookmarkId) Then
            Throw New ArgumentException("This bookmark id already exists.")
        End If

        bookmarks.Add(bookmarkId, range)
    End Sub

    Public Function VerifyBookmarkExistence(bookmarkId As String) As Boolean
        If bookmarks.Exists(bookmarkId) Then

            Return True
        Else
            ' A missing bookmark is only logged at info level and reported as False; callers
            ' decide whether that is an error.
            Log.Info("bookmark not found for id: " & bookmarkId)

            Return False
        End If
    End Function

    ''' <summary>
    ''' Relies on destinationRange covering the pasted text after Paste. If Word padded the paste
    ''' with one space on each side, both spaces are removed. For example, "abc" pasted as " abc "
    ''' (5 = 3 + 2): deleting the first character shifts the text left, so the trailing space then
    ''' sits at Start + 3.
    ''' </summary>
    Private Sub PasteWithoutTrailingOrLeadingSpaces(destinationRange As MsWord.Range, originalText As String)
        destinationRange.Paste()

        Dim pastedText = destinationRange.Text

        Dim originalTextLength = originalText.Length

        If pastedText.Length = originalTextLength + 2 AndAlso pastedText.StartsWith(" ") AndAlso pastedText.EndsWith(" ") Then
            document.Range(destinationRange.Start, destinationRange.Start + 1).Text = Nothing
            document.Range(destinationRange.Start + originalTextLength, destinationRange.Start + originalTextLength + 1).Text = Nothing
        End If
    End Sub

    Public Sub HideBookmarkContent(bookmarkId As String)

        HideBookmarkContent(bookmarkId, True)
    End Sub

    Public Sub UnhideBookmarkContent(bookmarkId As String)

        HideBookmarkContent(bookmarkId, False)
    End Sub

    Public Function GetEmbeddedBookmarksInRange(range As MsWord.Range) As List(Of String)

        Dim embeddedBookmarks = New List(Of String)
        ' range.Bookmarks can include bookmarks that only overlap the range, so each one is tested
        ' for full containment. The bookmark that exactly matches the range is excluded. For a
        ' range of 10–50, a bookmark at 12–20 is kept, while 10–50 and 5–20 are not.
        For Each bkmk As MsWord.Bookmark In range.Bookmarks
            Dim bookmarkStartVerified = bkmk.Start >= range.Start
            Dim bookmarkEndVerified = bkmk.End <= range.End
            Dim bookmarkStartAndEndVerified = bkmk.Start = range.Start AndAlso bkmk.End = range.End
            If bookmarkStartVerified AndAlso bookmarkEndVerified AndAlso Not bookmarkStartAndEndVerified Then
                embeddedBookmarks.Add(bkmk.Name)
            End If
        Next
        Return embeddedBookmarks
    End Function

    ''' <summary>
    ''' Only wrapped bookmarks touching the range are considered. Each must be a "&lt;...&gt;"
    ''' choice, and the range must fit after its "|" and before its end. A range touching no such
    ''' bookmark is valid.
    ''' </summary>
    Public Function NewOccurrenceRangeIsValidWithinTheBookmarks(range As MsWord.Range) As Boolean
        For Each autoDocBkmk As MsWord.Bookmark In range.Bookmarks

            If Not IsAutodocBookmark(autoDocBkmk.Name) Then Continue For
            If Not OptionInterpreter.CheckIfRangeIsChoice(autoDocBkmk.Range) Then Return False
            If Not OptionInterpreter.ChoiceRangeCanReceiveRange(autoDocBkmk.Range, range) Then Return False
        Next

        Return True
    End Function

End Class
End Namespace
