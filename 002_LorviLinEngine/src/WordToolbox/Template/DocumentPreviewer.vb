' Drives a preview copy of a Word document for one auto-fill option set. On construction, the
' choice bookmarks are hidden unless the set was reopened. For an option, the fill content is
' computed: custom text, the option name, or the parsed range of the selected choice. That content
' is then written into each occurrence bookmark, with the first occurrence handled last. When a
' write yields a range, options whose occurrence bookmarks are nested in it are refilled, or their
' choices hidden. All edits go through one BookmarkManager over the same document.
Imports LorviLin.Engine.WordToolbox.Template
Imports Word = Microsoft.Office.Interop.Word

Namespace WordToolbox.Template

Public Class DocumentPreviewer

    Private ReadOnly _previewDocument As MsWord.Document
    Private ReadOnly _previewBookmarkManager As BookmarkManager
    Private ReadOnly _AutoFillOptionSet As AutoFillOptionSet
    Private ReadOnly _AutoFillOptions As List(Of AutoFillOption)


    ''' <summary>
    ''' The bookmark manager must exist before SetupOptions runs, because hiding goes through it.
    ''' </summary>
    Public Sub New(previewDocument As MsWord.Document, AutoFillOptionSet As AutoFillOptionSet)
        _previewDocument = previewDocument
        _AutoFillOptions = AutoFillOptionSet.AutoFillOptions
        _AutoFillOptionSet = AutoFillOptionSet

        _previewBookmarkManager = New BookmarkManager(previewDocument)
        SetupOptions()
    End Sub

    ''' <summary>
    ''' After selecting, Selection.Move with Word's default unit and count collapses the selection
    ''' and moves the caret forward.
    ''' </summary>
    Public Sub NavigateToOption(AutoFillOption As AutoFillOption)
        SelectFirstOccurrence(AutoFillOption)
        _previewDocument.Application.Selection().Move()
    End Sub

    ''' <summary>
    ''' The option's own id names its main (first) occurrence bookmark. If that content is hidden,
    ''' only the caret is placed at its start instead of selecting invisible text.
    ''' </summary>
    Public Sub SelectFirstOccurrence(AutoFillOption As AutoFillOption)
        Dim firstBkmkRange = _previewBookmarkManager.GetBookmarkContent(BookmarkManager.GetBookmarkIdFrom(AutoFillOption.Id))

        If firstBkmkRange.Font.Hidden Then
            _previewDocument.Range(firstBkmkRange.Start, firstBkmkRange.Start).Select()
        Else
            _previewBookmarkManager.SelectBookmark(BookmarkManager.GetBookmarkIdFrom(AutoFillOption.Id))
        End If
    End Sub

    Private Sub HideChoiceRange(AutoFillOption As AutoFillOption)

        AutoFillOption.Choices.ForEach(Sub(c)
                                               _previewBookmarkManager.HideBookmarkContent(BookmarkManager.GetBookmarkIdFrom(c.Id))
                                           End Sub)
    End Sub

    ''' <summary>
    ''' For a reopened set, the hidden state already stored in the document is kept as it is.
    ''' </summary>
    Private Sub SetupOptions()
        _AutoFillOptions.ForEach(Sub(o)
                                     If Not _AutoFillOptionSet.IsReopened Then
                                         HideChoiceRange(o)
                                     End If
                                 End Sub)
    End Sub

    ''' <summary>
    ''' Occurrence ids A, B, C are processed as B, C, A. The copies into the other occurrences are
    ''' made before the main bookmark, whose processing hides all choices and re-shows only the
    ''' selected one. An option with no occurrence ids makes First throw.
    ''' </summary>
    Public Sub UpdateOccurrences(autoFillOption As AutoFillOption)
        Dim contentToFill = GetContentToFill(autoFillOption)

        Dim occurrencesThenMainSelectedOption = New List(Of String)(autoFillOption.OccurrenceIds.Skip(1))
        occurrencesThenMainSelectedOption.Add(autoFillOption.OccurrenceIds.First)

        For Each occurenceId In occurrencesThenMainSelectedOption
            Dim occurrenceBookmarkId = BookmarkManager.GetBookmarkIdFrom(occurenceId)

            Dim updatedRange = UpdateOccurrenceContent(contentToFill, occurrenceBookmarkId, autoFillOption)

            If updatedRange IsNot Nothing Then
                UpdateEmbeddedOptions(updatedRange)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns a String (custom text, or the option name for an unanswered Bool), a parsed choice
    ''' Range, or Nothing (Bool answered false, or another option type). Choice bookmarks that are
    ''' hidden are unhidden first so their ranges can be read. Their ids are remembered and those
    ''' bookmarks are hidden again afterwards.
    ''' </summary>
    Private Function GetContentToFill(autoFillOption As AutoFillOption) As Object

        Dim content As Object
        If autoFillOption.Type = AutoFillOptionType.Text Then

            content = autoFillOption.CustomText
        Else
            Dim visibleBkmk As New List(Of String)
            autoFillOption.Choices.ForEach(Sub(c)
                                               Dim bookmarkId = BookmarkManager.GetBookmarkIdFrom(c.Id)
                                               If Not _previewBookmarkManager.VerifyBookmarkContentVisibility(bookmarkId) Then

                                                   _previewBookmarkManager.UnhideBookmarkContent(bookmarkId)
                                                   visibleBkmk.Add(bookmarkId)
                                               End If
                                           End Sub)
            If autoFillOption.Type = AutoFillOptionType.Bool Then
                If autoFillOption.SelectedBoolean IsNot Nothing Then
                    If autoFillOption.SelectedBoolean.Value Then
                        Dim choiceRange = _previewBookmarkManager.GetBookmarkContent(BookmarkManager.GetBookmarkIdFrom(autoFillOption.Choices.First.Id))
                        choiceRange = OptionInterpreter.ParseChoiceRange(choiceRange)
                        content = choiceRange
                    Else
                        content = Nothing
                    End If
                Else
                    content = autoFillOption.Name
                End If
            ElseIf autoFillOption.Type = AutoFillOptionType.SingleChoice Then
                Dim selectedChoice = autoFillOption.SelectedChoices.Single
                ' The selected choice is matched to the option's choices by name, and its stored
                ' id is overwritten with the matched id. Single throws unless exactly one choice
                ' is selected, and a name with no match leaves Find returning Nothing, which
                ' throws on .Id.
                selectedChoice.Id = autoFillOption.Choices.Find(Function(o) o.Name = selectedChoice.Name).Id
                Dim choiceRange = _previewBookmarkManager.GetBookmarkContent(BookmarkManager.GetBookmarkIdFrom(selectedChoice.Id))
                choiceRange = OptionInterpreter.ParseChoiceRange(choiceRange)
                content = choiceRange
            Else
                Return Nothing
            End If

            autoFillOption.Choices.ForEach(Sub(c)
                                               If visibleBkmk.Contains(BookmarkManager.GetBookmarkIdFrom(c.Id)) Then
                                                   _previewBookmarkManager.HideBookmarkContent(BookmarkManager.GetBookmarkIdFrom(c.Id))
                                               End If
                                           End Sub)
        End If
        Return content
    End Function

    ''' <summary>
    ''' Returns the range to scan for nested options, or Nothing when there is none. Occurrences
    ''' whose parent is not visible are left untouched.
    ''' </summary>
    Private Function UpdateOccurrenceContent(contentToFill As Object, occurrenceBookmarkId As String, autoFillOption As AutoFillOption) As MsWord.Range

        If Not _previewBookmarkManager.CheckParentVisible(occurrenceBookmarkId) Then
            Return Nothing
        End If

        ' No content (a Bool answered false) hides the occurrence and every choice of the option.
        If contentToFill Is Nothing Then
            _previewBookmarkManager.HideBookmarkContent(occurrenceBookmarkId)
            autoFillOption.Choices.ForEach(Sub(c)
                                               _previewBookmarkManager.HideBookmarkContent(BookmarkManager.GetBookmarkIdFrom(c.Id))
                                           End Sub)
            Return Nothing
        End If

        If contentToFill.GetType = GetType(String) Then
            Dim name = CType(contentToFill, String)

            ' For a Bool, the main occurrence keeps its own text and only the first choice is
            ' hidden. Other occurrences receive the string.
            If autoFillOption.Type = AutoFillOptionType.Bool Then
                _previewBookmarkManager.UnhideBookmarkContent(occurrenceBookmarkId)

                If occurrenceBookmarkId = BookmarkManager.GetBookmarkIdFrom(autoFillOption.Id) Then
                    _previewBookmarkManager.HideBookmarkContent(BookmarkManager.GetBookmarkIdFrom(autoFillOption.Choices.First.Id))
                Else
                    _previewBookmarkManager.SetBookmarkContent(occurrenceBookmarkId, name)
                End If
            Else
                ' Empty custom text falls back to the option name, so an occurrence never becomes
                ' empty.
                If name = "" Then
                    name = autoFillOption.Name
                End If

                _previewBookmarkManager.SetBookmarkContent(occurrenceBookmarkId, name)
            End If

            Return Nothing
        Else
            Dim selectedChoiceRange As MsWord.Range = CType(contentToFill, MsWord.Range)

            ' On the main occurrence, everything is hidden, then the selected choice is shown. If
            ' parsing narrowed it, for example "<Yes|Oui>" to "Oui", the whole choice is hidden
            ' again and only the inner part stays visible.
            If occurrenceBookmarkId = BookmarkManager.GetBookmarkIdFrom(autoFillOption.Id) Then
                _previewBookmarkManager.HideBookmarkContent(occurrenceBookmarkId)
                autoFillOption.Choices.ForEach(Sub(c)
                                                   _previewBookmarkManager.HideBookmarkContent(BookmarkManager.GetBookmarkIdFrom(c.Id))
                                               End Sub)

                selectedChoiceRange.Font.Hidden = False
                Dim choiceRange = OptionInterpreter.ParseChoiceRange(selectedChoiceRange)
                If Not choiceRange Is selectedChoiceRange Then
                    selectedChoiceRange.Font.Hidden = True
                    choiceRange.Font.Hidden = False
                End If
                Return selectedChoiceRange 'For options.
            End If

            ' A Nothing Text is treated as a hidden source. It is unhidden just long enough to
            ' copy, and the Finally block restores hiding even if the write throws.
            Dim hidRange = selectedChoiceRange.Text Is Nothing
            Try
                If hidRange Then
                    selectedChoiceRange.Font.Hidden = False
                End If
                _previewBookmarkManager.SetBookmarkContent(occurrenceBookmarkId, contentToFill)
            Finally
                If hidRange Then
                    selectedChoiceRange.Font.Hidden = True
                End If
            End Try
            Return _previewBookmarkManager.GetBookmarkContent(occurrenceBookmarkId)
        End If
    End Function

    ''' <summary>
    ''' This goes one level deep: each nested bookmark is mapped back to its option by occurrence
    ''' id, and bookmarks that map to no option are skipped. A completed option has its content
    ''' recomputed and rewritten, and the returned range is not scanned again. An incomplete option
    ''' has its choices hidden only when the nested bookmark is its main occurrence.
    ''' </summary>
    Private Sub UpdateEmbeddedOptions(updatedRange As MsWord.Range)
        Dim embeddedBookmarks = _previewBookmarkManager.GetEmbeddedBookmarksInRange(updatedRange)

        For Each bookmarkName In embeddedBookmarks

            Dim EmbeddedOption = _AutoFillOptionSet.GetOptionFromOccurrence(BookmarkManager.GetRawIdFrom(bookmarkName))

            If EmbeddedOption IsNot Nothing Then
                If EmbeddedOption.IsCompleted Then
                    Dim contentToFill = GetContentToFill(EmbeddedOption)
                    'update main range content with original value
                    UpdateOccurrenceContent(contentToFill, bookmarkName, EmbeddedOption)
                Else
                    If bookmarkName = BookmarkManager.GetBookmarkIdFrom(EmbeddedOption.Id) Then
                        EmbeddedOption.Choices.ForEach(Sub(c)
                                                           _previewBookmarkManager.HideBookmarkContent(BookmarkManager.GetBookmarkIdFrom(c.Id))
                                                       End Sub)
                    End If
                End If
            End If
        Next
    End Sub

End Class
End Namespace
