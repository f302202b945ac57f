' Wraps a Word range for the smart checker and answers questions about its text. It reads and
' replaces the text, tests the neighbouring characters, checks the range's position in the
' paragraph or document, and builds a short context string around it. Each search method runs
' Word's Find over a duplicate of the range and returns every hit as a new wrapper. The searches
' share ExecuteWithoutLoop, which remembers the previous hit's start so Find cannot return the
' same spot forever. Wrappers are ordered by start position, which lets FindAllAssociations put
' start and end markers into sorted sets and pair them in document order.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.CharacterManipulation
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging

Namespace WordToolbox.SmartCheck

    Public Class WordRangeWrapper
        Implements IComparable(Of WordRangeWrapper)

        ''' <summary>
        ''' Target length of a context string; half of it is the budget for the trailing part in
        ''' ReduceText, and GetContext splits the leftover between the two sides.
        ''' </summary>
        Private Const MaxContextLength As Integer = 30
        ''' <summary>
        ''' Sentinel for the previous hit's start; range starts are never negative, so the first
        ''' successful Execute can never look like a repeat.
        ''' </summary>
        Private Const ExecuteWithoutLoopStartValue As Integer = -100 ' Random value

        Private ReadOnly _rng As MsWord.Range

        ''' <summary>
        ''' Shared by every CompareTo call; it orders wrappers by Start only.
        ''' </summary>
        Private Shared ReadOnly DefaultComparer As New WordWrapperComparer()

        ''' <summary>
        ''' Reads maxChars + 1 characters before or after the range, then trims back to a whitespace
        ''' so that a word cut by the limit is dropped.
        ''' </summary>
        Private Function GetWordsAround(maxChars As Integer, getWordsBefore As Boolean) As String
            Dim newRng As MsWord.Range = _rng.Duplicate
            If getWordsBefore Then
                newRng.Collapse(MsWord.WdCollapseDirection.wdCollapseStart)
                ' Example: with maxChars 10 and preceding text "a long sentence", the 11
                ' characters read are "ng sentence"; the first whitespace is at index 2, so "
                ' sentence" is returned with its leading space.
                newRng.MoveStart(MsWord.WdUnits.wdCharacter, -maxChars - 1)
                Dim txt As String = newRng.Text
                If txt Is Nothing Then
                    Return ""
                Else
                    ' Without any whitespace, the last maxChars characters are kept, or all of
                    ' them if there are fewer.
                    Dim idx As Integer = txt.IndexOfAny(ConstCharacters.WhitespaceChars)
                    If idx = -1 Then
                        ' No needs to delete anything
                        Return txt.Substring(txt.Length - Math.Min(maxChars, txt.Length), Math.Min(maxChars, txt.Length))
                    Else
                        Return txt.Substring(idx, txt.Length - idx)
                    End If
                End If
            Else
                newRng.Collapse(MsWord.WdCollapseDirection.wdCollapseEnd)
                ' Mirror case: extends past the end and cuts at the last whitespace, so the result
                ' ends before a partial word; with no whitespace the first maxChars characters are
                ' kept.
                newRng.MoveEnd(MsWord.WdUnits.wdCharacter, maxChars + 1)
                Dim txt As String = newRng.Text
                If txt Is Nothing Then
                    Return ""
                Else
                    Dim idx As Integer = txt.LastIndexOfAny(ConstCharacters.WhitespaceChars)
                    If idx = -1 Then
                        ' No needs to delete anything
                        Return txt.Substring(0, Math.Min(maxChars, txt.Length))
                    Else
                        Return txt.Substring(0, Math.Min(idx, txt.Length))
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Shortens text longer than MaxContextLength to "beginning...end". Whole trailing words
        ''' are taken while they fit in 15 characters, then whole leading words fill what is left of
        ''' 30. Example: a long text ending in " quick fox" keeps " quick fox" (10 characters) as
        ''' its end if the word before it would push past 15, and the start gets up to 20 characters
        ''' of whole words.
        ''' </summary>
        Private Shared Function ReduceText(input As String) As String
            ' Other whitespace characters from ConstCharacters become spaces first, so the split
            ' below treats them as word gaps and the result stays on one line.
            Dim text As String = CleanEndOfLineCharacters(input)

            Dim words As String() = text.Split(" ")

            Dim currentIndex As Integer = words.Length - 1
            Dim textEnd As String = ""

            While (" " & words(currentIndex) & textEnd).Length <= 0.5 * MaxContextLength
                textEnd = " " & words(currentIndex) & textEnd
                currentIndex = currentIndex - 1
            End While

            ' No trailing word fit in half the budget (for example a single long last word), so
            ' the last 16 characters are used instead, cutting inside the word.
            If (textEnd.Length <= 1) Then
                textEnd = text.Substring(text.Length - 1 - 0.5 * MaxContextLength)
            End If

            currentIndex = 0
            Dim textBegin As String = ""

            While (textBegin & words(currentIndex) & " ").Length <= MaxContextLength - textEnd.Length
                textBegin = textBegin & words(currentIndex) & " "
                currentIndex = currentIndex + 1
            End While

            ' Same fallback for the beginning: the first characters up to the remaining budget are
            ' taken, even mid-word.
            If (textBegin.Length <= 1) Then
                textBegin = text.Substring(0, MaxContextLength - textEnd.Length)
            End If

            Return textBegin & "..." & textEnd
        End Function

        Private Shared Function CleanEndOfLineCharacters(str As String) As String
            Dim result As String = str
            For Each c In ConstCharacters.WhitespaceExceptSpaceAndNonBreakingSpace
                result = result.Replace(c, " ")
            Next
            Return result
        End Function

        ''' <summary>
        ''' Any failure while setting the text is rethrown as an ErrorMessageException that carries
        ''' the protected-content message and the original exception.
        ''' </summary>
        Friend Property Text As String
            Get
                Return _rng.Text
            End Get
            Set
                Try
                    _rng.Text = Value
                Catch ex As Exception
                    Throw New ErrorMessageException(Messages.Instance.Word.ContentIsProtected, ex)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' False for a range that does not span exactly one paragraph; otherwise true when the
        ''' range starts before the end of that paragraph's first word.
        ''' </summary>
        Friend ReadOnly Property IsInFirstWordOfParagraph As Boolean
            Get
                If _rng.Paragraphs.Count <> 1 Then
                    Return False
                End If
                Return IsInFirstWord(_rng)
            End Get
        End Property

        Private Function IsInFirstWord(rng As MsWord.Range) As Boolean
            Return rng.Paragraphs(1).Range.Words(1).End > rng.Start
        End Function

        ''' <summary>
        ''' Keeps the given range object itself; callers here pass a Duplicate or a freshly built
        ''' range, so later moves of a search range do not shift the wrapper.
        ''' </summary>
        Friend Sub New(ByRef rng As MsWord.Range)
            _rng = rng
        End Sub

        Friend Sub Focus()
            _rng.Select()
        End Sub

        Private ReadOnly Property Start As Integer
            Get
                Return _rng.Start
            End Get
        End Property

        Private ReadOnly Property [End] As Integer
            Get
                Return _rng.End
            End Get
        End Property

        Public ReadOnly Property HasFields As Boolean
            Get
                'Fields in Word are treated as 1 char, range.Characters.count will still count them as 1,
                'That's why we search for them
                If _rng.Fields.Count > 0 Then
                    Return True
                End If

                ' Only the first paragraph is scanned; the check succeeds when this range lies
                ' inside the result of one of its fields.
                Dim paragraph As MsWord.Paragraph = _rng.Paragraphs(1)
                Dim paraFields As MsWord.Fields = paragraph.Range.Fields

                If paraFields.Count > 0 Then
                    For Each fld As MsWord.Field In paraFields
                        Dim rangeField As MsWord.Range = fld.Result
                        If _rng.InRange(rangeField) Then
                            Return True
                        End If
                    Next
                End If

                Return False
            End Get
        End Property

        Friend ReadOnly Property NumberOfWords As Integer
            Get
                ' A Words collection of Nothing counts as zero words.
                If IsNothing(_rng.Words) Then
                    Return 0
                Else
                    Return _rng.Words.Count
                End If
            End Get
        End Property

        Public Function IsAtBeginningOfDocument() As Boolean
            Return _rng.Start = 0
        End Function

        Public Function IsAtEndOfDocument() As Boolean
            ' Document.Range() with no arguments covers the main text story, so the check is
            ' against the end of the main text.
            Return (_rng.End = _rng.Document.Range().End)
        End Function

        ''' <summary>
        ''' Temporarily widens the range one character to the left to read that character, then
        ''' shrinks it back; at the story start MoveStart moves 0, which gives False.
        ''' </summary>
        Public Function CharBeforeEquals(c As Char) As Boolean
            If _rng.MoveStart(MsWord.WdUnits.wdCharacter, -1) Then
                Dim b As Boolean = (c = _rng.Characters(1).Text)
                _rng.MoveStart(MsWord.WdUnits.wdCharacter, 1)
                Return b
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Same trick on the right: after widening, the last character is the one following the
        ''' range, and the end is restored before returning.
        ''' </summary>
        Public Function CharAfterEquals(c As Char) As Boolean
            If _rng.MoveEnd(MsWord.WdUnits.wdCharacter, 1) Then
                Dim b As Boolean = (c = _rng.Characters(_rng.Characters.Count).Text)
                _rng.MoveEnd(MsWord.WdUnits.wdCharacter, -1)
                Return b
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Grows the range by leftExpand characters before it and rightExpand after it; negative
        ''' values shrink it instead.
        ''' </summary>
        Friend Sub Enlarge(leftExpand As Integer, rightExpand As Integer)
            _rng.MoveStart(MsWord.WdUnits.wdCharacter, leftExpand * -1)
            _rng.MoveEnd(MsWord.WdUnits.wdCharacter, rightExpand)
        End Sub

        ''' <summary>
        ''' Collects every match inside this range, each as its own wrapper; the loop ends when Find
        ''' fails, throws, or ExecuteWithoutLoop sees the same start twice.
        ''' </summary>
        Friend Function FindAll(match As String, Optional matchWildcards As Boolean = False) As List(Of WordRangeWrapper)
            Dim result As New List(Of WordRangeWrapper)
            ' Find moves testRange onto each hit, so the search works on a copy and leaves _rng
            ' untouched.
            Dim testRange As MsWord.Range = _rng.Duplicate
            Dim rangeStart As Integer = ExecuteWithoutLoopStartValue
            While ExecuteFind(testRange, match, matchWildcards, rangeStart)
                Dim dupRng As MsWord.Range = testRange.Duplicate
                result.Add(New WordRangeWrapper(dupRng))
            End While
            Return result
        End Function

        ''' <summary>
        ''' Pairs each start marker with the next end marker in document order and returns the span
        ''' from start to end as one wrapper; unpaired markers are returned alone. Example: starts
        ''' at 10 and 50 with ends at 30 and 70 give the spans 10–30 and 50–70. Starts at 10 and 20
        ''' with one end at 30 return 10 alone, and 20 pairs with 30.
        ''' </summary>
        Friend Function FindAllAssociations(startMatches As List(Of String), endMatches As List(Of String)) As List(Of WordRangeWrapper)
            Dim startWrappers As List(Of List(Of WordRangeWrapper)) = startMatches _
                .Select(Function(match As String) FindAll(match)).ToList
            Dim endWrappers As List(Of List(Of WordRangeWrapper)) = endMatches _
                .Select(Function(match As String) FindAll(match)).ToList

            ' Sorted by Start through CompareTo; hits that share a start, even from different
            ' patterns, count as equal, so only one of them is kept.
            Dim startSortedSet As New SortedSet(Of WordRangeWrapper)
            Dim endSortedSet As New SortedSet(Of WordRangeWrapper)

            For Each startWrapper In startWrappers
                For Each wr In startWrapper
                    startSortedSet.Add(wr)
                Next
            Next
            For Each endWrapper In endWrappers
                For Each wr In endWrapper
                    endSortedSet.Add(wr)
                Next
            Next

            Dim result As New List(Of WordRangeWrapper)

            ' With no starts or no ends nothing is paired, and every marker found goes to the
            ' leftovers below.
            Dim endLoop As Boolean = startSortedSet.Count = 0 OrElse endSortedSet.Count = 0

            Dim startWr As WordRangeWrapper = Nothing
            Dim endWr As WordRangeWrapper = Nothing

            If Not endLoop Then
                startWr = startSortedSet(0)
                endWr = endSortedSet(0)
            End If

            While Not endLoop
                ' An end that comes before the current start has no start to pair with.
                If startWr.Start > endWr.Start Then
                    ' startWr does not have a header
                    result.Add(endWr)
                    endSortedSet.Remove(endWr)
                    If endSortedSet.Count = 0 Then
                        endLoop = True
                    Else
                        endWr = endSortedSet(0)
                    End If
                Else
                    ' startWr has an header
                    ' if
                    '   - startWr is the last item of the startSortedSet
                    ' or
                    '   - the end of startWr is before the beginning of endWr
                    ' then startWr is associated to endWr
                    If startSortedSet.Count = 1 OrElse startSortedSet(1).Start > endWr.Start Then
                        ' A new range from the start marker's start to the end marker's end covers
                        ' the text between them.
                        Dim m As MsWord.Range = _rng.Document.Range(startWr.Start, endWr.End)

                        result.Add(New WordRangeWrapper(m))
                        endSortedSet.Remove(endWr)
                        startSortedSet.Remove(startWr)
                        If endSortedSet.Count = 0 Then
                            endLoop = True
                        Else
                            endWr = endSortedSet(0)
                        End If
                        If startSortedSet.Count = 0 Then
                            endLoop = True
                        Else
                            startWr = startSortedSet(0)
                        End If
                    Else
                        ' the firstEndWr is a end of another startWr than startWr
                        result.Add(startWr)
                        startSortedSet.Remove(startWr)
                        If startSortedSet.Count = 0 Then
                            endLoop = True
                        Else
                            startWr = startSortedSet(0)
                        End If
                    End If
                End If
            End While

            ' Markers left after the loop are appended unpaired, starts before ends, so the whole
            ' result is not in document order.
            For i As Integer = 0 To startSortedSet.Count - 1
                result.Add(startSortedSet(i))
            Next
            For i As Integer = 0 To endSortedSet.Count - 1
                result.Add(endSortedSet(i))
            Next

            Return result
        End Function

        ''' <summary>
        ''' Finds numbers written with one separator (comma, period, space or non-breaking space)
        ''' between digit groups, for example "1 234,5", and returns each one as a wrapper.
        ''' </summary>
        Friend Function FindFormattedNumbers() As List(Of WordRangeWrapper)
            Dim wrappers As New List(Of WordRangeWrapper)
            ' Characters that count as number separators when checking what sits beside a
            ' single-separator hit.
            Dim acceptedCharsInBetween As New List(Of Char) From {","c, "."c, " "c, ChrW(&HA0)}
            Log.Info("Find all numbers, start.")

            Dim patterns(2) As String
            ' In Word wildcards, < and > anchor to word edges, [0-9]@ is one or more digits, and
            ' [., ^s]{1} is one separator, where ^s is the non-breaking space. Patterns 1 and 2
            ' require groups of exactly three digits between separators.
            patterns(0) = "<([0-9]@[., ^s]{1}[0-9]@)>"
            patterns(1) = "<([0-9]@[., ^s]{1}[0-9]{3}[., ^s]{1}[0-9]@)>"
            patterns(2) = "<([0-9]@[., ^s]{1}[0-9]{3}[., ^s]{1}[0-9]{3}[., ^s]{1}[0-9]@)>"

            ' Search in the reverse order, otherwise the first pattern will also find numbers with both patterns
            For i As Integer = 2 To 0 Step -1
                Dim pattern As String = patterns(i)
                Dim testRange As MsWord.Range = _rng.Duplicate
                Dim wordFind As MsWord.Find = testRange.Find
                With wordFind
                    .ClearFormatting()
                    .ClearAllFuzzyOptions()
                    .ClearHitHighlight()

                    .Forward = True
                    .Wrap = MsWord.WdFindWrap.wdFindStop

                    .Text = pattern
                    .MatchWildcards = True

                    Dim rangeStart As Integer = ExecuteWithoutLoopStartValue
                    ' A hit whose Text is Nothing also ends the search for this pattern.
                    While ExecuteWithoutLoop(wordFind, testRange, rangeStart) AndAlso testRange.Text IsNot Nothing
                        For Each wr As WordRangeWrapper In wrappers
                            ' InRange is true when this hit lies inside a number already found, so
                            ' pieces of a longer number are skipped; the GoTo jumps to EndLoop and
                            ' searching continues.
                            If testRange.InRange(wr._rng) Then
                                GoTo EndLoop
                            End If
                        Next

                        ' Single-separator hits get one more check: a digit plus separator just
                        ' before or just after the hit means it belongs to a longer chain, so it
                        ' is dropped. Example: "22.3" preceded by "1." is skipped.
                        If i = 0 Then
                            Dim testMoveEndAndStart As MsWord.Range = testRange.Duplicate

                            ' After this, Characters(1) is the character two before the hit and
                            ' Characters(2) is the one just before it.
                            Dim moved As Integer = testMoveEndAndStart.MoveStart(MsWord.WdUnits.wdCharacter, -2)
                            If moved <> 0 Then
                                Dim betweenIsNumber As Boolean = Char.IsDigit(testMoveEndAndStart.Characters(1).Text) AndAlso acceptedCharsInBetween.Contains(testMoveEndAndStart.Characters(2).Text)
                                If betweenIsNumber Then
                                    GoTo EndLoop
                                End If
                            End If

                            ' The same copy is also extended two characters past the end, so its
                            ' last character and the one before it are the two that follow the
                            ' hit.
                            moved = testMoveEndAndStart.MoveEnd(MsWord.WdUnits.wdCharacter, 2)
                            If moved <> 0 Then
                                Dim charNumber As Integer = testMoveEndAndStart.Characters.Count
                                Dim betweenIsNumber As Boolean = Char.IsDigit(testMoveEndAndStart.Characters(charNumber).Text) AndAlso acceptedCharsInBetween.Contains(testMoveEndAndStart.Characters(charNumber - 1).Text)
                                If betweenIsNumber Then
                                    GoTo EndLoop
                                End If
                            End If
                        End If

                        ' Duplicate is needed because testRange keeps moving with the next
                        ' Execute.
                        wrappers.Add(New WordRangeWrapper(testRange.Duplicate))
EndLoop:
                    End While
                End With
            Next
            Log.Info("Find all numbers, end.")
            Return wrappers
        End Function

        ''' <summary>
        ''' Returns each highlighted run in this range as a wrapper; Find has no text set, so it
        ''' matches on highlight formatting alone.
        ''' </summary>
        Friend Function FindHighlightedText() As List(Of WordRangeWrapper)
            Dim result As New List(Of WordRangeWrapper)
            Dim testRange As MsWord.Range = _rng.Duplicate
            Dim wordFind As MsWord.Find = testRange.Find
            With wordFind
                .ClearAllFuzzyOptions()
                .ClearHitHighlight()
                .ClearFormatting()

                ' -1 is True for a COM boolean, so Find asks for any highlight.
                .Highlight = -1 'New version of Word (2011) doesn't recognize Word.WdColor.wdColorAutomatic as a value for highlited color, in previous version (2003) true was returned in this case.
                .Wrap = MsWord.WdFindWrap.wdFindStop
                .Forward = True

                Dim rangeStart As Integer = ExecuteWithoutLoopStartValue
                While ExecuteWithoutLoop(wordFind, testRange, rangeStart)
                    Dim dupRng As MsWord.Range = testRange.Duplicate()
                    result.Add(New WordRangeWrapper(dupRng))
                End While
                ' Clears the highlight criterion from the Find object once the loop ends.
                .ClearFormatting()
            End With
            Return result
        End Function

        Friend Function GetContext() As String
            Return GetContext(Text)
        End Function

        ''' <summary>
        ''' Builds a display string for this range's text or for a replacement text. Text up to 30
        ''' characters gets whole words from each side of the range, sized to share the remaining
        ''' budget. Longer text is shortened with ReduceText and no neighbours are read. Example: a
        ''' 10-character text gives diff 10, so 11 characters are read on each side and trimmed to
        ''' whitespace.
        ''' </summary>
        Friend Function GetContext(newText As String) As String
            Dim result As String
            Dim textLength As Integer = If(String.IsNullOrEmpty(newText), 0, newText.Length)

            If textLength <= MaxContextLength Then
                ' CInt rounds halves to even: a 5-character text leaves 25, and 12.5 becomes 12.
                Dim diff = CInt((MaxContextLength - textLength) / 2)
                result = GetWordsAround(diff, True) & newText & GetWordsAround(diff, False)
                result = CleanEndOfLineCharacters(result)
            Else
                result = ReduceText(newText)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Replaces the first nb characters, clamped to the range length, with str through a
        ''' separate document range; _rng itself is not moved here.
        ''' </summary>
        Friend Sub ReplaceAtStart(nb As Integer, str As String)
            nb = Math.Min(nb, [End] - Start)
            _rng.Document.Range(Start, Start + nb).Text = str
        End Sub

        ''' <summary>
        ''' Replaces the last nb characters (clamped the same way) with str, then pushes _rng's end
        ''' forward by str.Length.
        ''' </summary>
        Friend Sub ReplaceAtTheEnd(nb As Integer, str As String)
            nb = Math.Min(nb, [End] - Start)
            _rng.Document.Range([End] - nb, [End]).Text = str
            _rng.End += str.Length
        End Sub


        ''' <summary>
        ''' Sets up Find for plain or wildcard text on the given range and runs one step; any error
        ''' is reported as no match, which ends FindAll's loop.
        ''' </summary>
        Private Shared Function ExecuteFind(range As MsWord.Range, match As String, matchWildcards As Boolean, ByRef rangeStart As Integer) As Boolean
            Try
                Dim wordFind As MsWord.Find = range.Find
                With wordFind
                    .ClearFormatting()
                    .Text = match
                    .Forward = True
                    .Wrap = MsWord.WdFindWrap.wdFindStop
                    .MatchWildcards = matchWildcards
                    Return ExecuteWithoutLoop(wordFind, range, rangeStart)
                End With
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs one Find step and stores the hit's start in rangeStart. A second hit at the same
        ''' start means Find is stuck. Inside a content control, the range is then collapsed past
        ''' the hit and moved forward until it is outside the control, and the search retries.
        ''' Otherwise searching stops with False.
        ''' </summary>
        Private Shared Function ExecuteWithoutLoop(find As MsWord.Find, range As MsWord.Range, ByRef rangeStart As Integer) As Boolean
            With find
                Dim b As Boolean = .Execute()
                If b AndAlso rangeStart = range.Start Then
                    If HasParentContentControl(range) Then
                        Log.[Error]("infinite loop detected: trying to continue check")
                        range.Collapse(MsWord.WdCollapseDirection.wdCollapseEnd)
                        While HasParentContentControl(range)
                            Dim t As MsWord.Range = range
                            t.MoveStart(MsWord.WdUnits.wdCharacter, 1)
                        End While
                        Return ExecuteWithoutLoop(find, range, rangeStart)
                    Else
                        Log.[Error]("infinite loop detected: stopping check")
                        Return False
                    End If
                Else
                    rangeStart = range.Start
                End If
                Return b
            End With
        End Function

        <DebuggerNonUserCode>
        Private Shared Function HasParentContentControl(range As MsWord.Range) As Boolean
            ' Any error while reading ParentContentControl counts as no content control;
            ' DebuggerNonUserCode keeps the debugger from stepping into this helper.
            Try
                Return range.ParentContentControl IsNot Nothing
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' A Nothing argument sorts before every wrapper; otherwise ordering uses Start only, so
        ''' two wrappers with equal starts compare as equal even when their ends differ.
        ''' </summary>
        Public Function CompareTo(other As WordRangeWrapper) As Integer Implements IComparable(Of WordRangeWrapper).CompareTo
            If other Is Nothing Then
                Return 1
            End If
            Return DefaultComparer.Compare(Me, other)
        End Function

        Private Class WordWrapperComparer
            Inherits Comparer(Of WordRangeWrapper)

            Public Overrides Function Compare(x As WordRangeWrapper, y As WordRangeWrapper) As Integer
                ' Start values are non-negative Word offsets, so the sign of the difference gives
                ' their order.
                Return x.Start - y.Start
            End Function
        End Class
    End Class

End Namespace
