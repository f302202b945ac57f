' Hides LorviLin hyperlinks in a PowerPoint text range and later recreates them. BackupLinks
' records each link's start, length, display text, export id and a 1-based index, then deletes the
' link. On PowerPoint major versions above 14, it also wraps the link text in an invisible marker:
' begin tag, the index written in binary with two invisible characters, the text, then the end
' tag. RecoverLorvilinHyperlinks first locates links by regex on those markers. If there are no
' markers, it falls back to start and length when the whole text is unchanged; otherwise it only
' records errors. Errors from every call on one instance accumulate in _recoveryErrors.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelExport.LorviLinLink
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.ExportedData
Imports LorviLin.Engine.ImportExcel.ExportPrintMode
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Serialization

Namespace ImportExcel.HideTextExports

    ''' <summary>
    ''' Removes LorviLin hyperlinks from a text range but keeps what is needed to restore them:
    ''' position, display text, export id, and an index written in invisible characters around the
    ''' link text. Recovery errors from all restores on one instance collect in a single list.
    ''' </summary>
    Friend Class TextRangeCleaner
        ''' <summary>
        ''' InvisibleChar0 and InvisibleChar1 spell the binary digits 0 and 1 of a link index, and
        ''' they also make up both tags.
        ''' </summary>
        Private Const InvisibleChar0 As Char = ChrW(&H200C)
        Private Const InvisibleChar1 As Char = ChrW(&H200B)
        Private Const LinkGroup As String = "Link"

        Private Shared ReadOnly BeginTag As String = $"{InvisibleChar0}{InvisibleChar1}"
        ''' <summary>
        ''' The end tag uses the begin tag's characters in reverse order, so the two can be told
        ''' apart.
        ''' </summary>
        Private Shared ReadOnly EndTag As String = $"{InvisibleChar1}{InvisibleChar0}"
        ''' <summary>
        ''' A begin tag may match only at the start of the text or just after a visible character,
        ''' optionally followed by an end tag. This stops a match from starting inside another
        ''' marker's invisible run while still allowing two links that sit directly next to each
        ''' other.
        ''' </summary>
        Private Shared ReadOnly BeforeBeginTag As String = $"(^|[^{InvisibleChar0}{InvisibleChar1}]({EndTag})?)"
        Private ReadOnly _slideIndex As Integer
        Private ReadOnly _presentation As PresentationWrapper

        Public Sub New(slideIndex As Integer,
                       presentation As PresentationWrapper)
            _slideIndex = slideIndex
            _presentation = presentation
            _recoveryErrors = New List(Of SubHyperlinkRecoveryError)
        End Sub

        Friend Function BackupLinks(textRange As TextRange) As HyperlinksBackup
            Dim hyperlinks = CompleteHyperlinkExtractor _
                .GetCompleteHyperlinksInRange(textRange, _presentation) _
                .Where(Function(hyperlinkWrapper) ExportedPowerPointHyperlink _
                    .IsLorviLinHyperlink(hyperlinkWrapper)) _
                .ToList()
            Return BackupLinks(hyperlinks, textRange)
        End Function

        Friend Function BackupLinksForWholeShape(shape As Shape, textRange As TextRange) As HyperlinksBackup
            Dim hyperlinks = PptHyperlinkWrapper _
                .HyperlinksInShape(shape, _slideIndex, _presentation) _
                .Where(Function(h) LorviLinLinkPowerPointText.TryToCastAsLink(h) IsNot Nothing) _
                .ToList()
            Return BackupLinks(hyperlinks, textRange)
        End Function

        Private Function BackupLinks(hyperlinks As List(Of PptHyperlinkWrapper), textRange As TextRange) As HyperlinksBackup
            ' Returns Nothing when the range has no LorviLin links, so callers must handle a
            ' missing backup.
            If Not hyperlinks.Any() Then
                Return Nothing
            End If
            ' Leftover invisible characters are stripped first, so stale markers cannot duplicate
            ' the new ones and make recovery matches ambiguous.
            RemoveInvisibleChars(textRange)

            Dim backup As HyperlinksBackup = CreateBackup(hyperlinks)
            ' OriginalContent is captured after the links were deleted and the markers inserted,
            ' so it is the hidden-state text that HasContentBeenPreserved later compares against.
            backup.OriginalContent = GetRefContent(textRange.Text)

            Return backup
        End Function

        Private Function CreateBackup(hyperlinks As List(Of PptHyperlinkWrapper)) As HyperlinksBackup
            Dim backup As New HyperlinksBackup
            ' Indexes start at 1 because recovery treats 0 as "no index".
            Dim index As Integer = 1
            For Each hyperlinkWrapper As PptHyperlinkWrapper In hyperlinks
                Dim hyperlink As Hyperlink = hyperlinkWrapper.Hyperlink
                Dim data As New HyperlinkData()
                ' A link whose action setting is not owned by a TextRange is skipped and does not
                ' consume an index.
                Dim actionSetting As ActionSetting = CType(hyperlink.Parent, ActionSetting)

                ' Backup start and Length
                Dim textRange = TryCast(actionSetting.Parent, TextRange)
                If textRange IsNot Nothing Then
                    data.Start = textRange.Start
                    data.Length = textRange.Length
                    data.Index = index
                    data.OriginalLinkContent = GetRefContent(hyperlink.TextToDisplay)
                    data.ExportId = ExportedPowerPointHyperlink.GetStoredInformationString(hyperlink)
                    backup.Hyperlinks.Add(data)
                    ' The link is deleted only after its export id has been read from it.
                    hyperlink.Delete()

                    ' Add Invisible Char to the text before link
                    If OfficeVersionHelper.GetMajorVersionNumber() > 14 Then
                        AddInvisibleChars(textRange, index)

                        ' Shift the start of the hyperlink to avoid tampering at recovery time
                        data.Start += (BeginTag.Length + IndexToInvisibleBinaryString(index).Length)
                    End If

                    index += 1
                End If
            Next
            Return backup
        End Function

        Friend Shared Sub AddInvisibleChars(textRange As TextRange, index As Integer)
            Dim invisibleCharsInPptTextRange = IndexToInvisibleBinaryString(index)
            ' For example, index 2 ("10") around "Sales" yields begin tag + 2 code chars + "Sales"
            ' + end tag, which is 11 characters instead of 5.
            textRange.Text = $"{BeginTag}{invisibleCharsInPptTextRange}{textRange.Text}{EndTag}"
            ForceFontSpacingForInvisibleChars(textRange, invisibleCharsInPptTextRange)
        End Sub

        ''' <summary>
        ''' When multiple textRanges are viewed in PowerPoint's UI, a number of invisible textRanges are added to correctly position all runs in the textRanges.
        ''' This ensures that any additional invisible char will have no spacing.
        ''' Additionally, when fittext is enabled in PowerPoint, this displayed invisible textRange is resized to 1/4, which is the smallest possible size in PowerPoint.
        ''' These displayed invisible textRanges can sometimes interfere with perception of the font size and hyperlinks can be seen as too padded, unable to track the actual font size of the text,
        ''' because of the carefully added invisible chars, which pointlessly adds width to the link range, 
        ''' we remove this width by removing the spacing of each invisible char.
        ''' </summary>
        Private Shared Sub ForceFontSpacingForInvisibleChars(textRange As TextRange, indexCode As String)
            Dim frame2 = TryGetTextFrame2(textRange)
            If frame2 Is Nothing Then
                Return
            End If
            ' TextRange.Start is 1-based, like Characters. With Start 10 and index 5, characters
            ' 10 to 14 are zeroed.
            Dim indexCodeLength = BeginTag.Length + indexCode.Length
            frame2.TextRange.Characters(textRange.Start, indexCodeLength).Font.Spacing = 0
            ' With Start 10 and Length 11, the end tag occupies characters 19 and 20.
            Dim endTagStart = textRange.Start + textRange.Length - EndTag.Length
            frame2.TextRange.Characters(endTagStart, EndTag.Length).Font.Spacing = 0
        End Sub

        ''' <summary>
        ''' Any failure, such as a parent that is not a TextFrame or a missing Shape, is logged and
        ''' returns Nothing, and the marker then keeps its normal spacing.
        ''' </summary>
        Private Shared Function TryGetTextFrame2(textRange As TextRange) As TextFrame2
            Try
                Dim textFrame = CType(textRange.Parent, TextFrame)
                Return CType(textFrame?.Parent, Shape).TextFrame2
            Catch ex As Exception
                Log.Error("Failed to get TextFrame2 from TextRange")
                Return Nothing
            End Try
        End Function

        Private Shared Function IndexToInvisibleBinaryString(index As Integer) As String
            ' No leading zeros are written, and since indexes are at least 1 the code always
            ' starts with InvisibleChar1. For example, 6 gives "110", which becomes InvisibleChar1
            ' InvisibleChar1 InvisibleChar0.
            Dim binaryString As String = Convert.ToString(index, 2)
            Return binaryString _
                .Replace("0"c, InvisibleChar0) _
                .Replace("1"c, InvisibleChar1)
        End Function

        Private Shared Function ContainsInvisibleChars(textRange As TextRange) As Boolean
            ' Only InvisibleChar0 is tested, but both tags contain it, so any complete marker is
            ' detected.
            Return textRange.Text.Contains(InvisibleChar0)
        End Function

        Private Shared Sub RemoveInvisibleChars(textRange As TextRange)
            ' Only runs that contain InvisibleChar0 are rewritten, run by run. A run holding only
            ' InvisibleChar1 is left as it is.
            For Each paragraph As TextRange In textRange.ParagraphList()
                For Each run As TextRange In paragraph.Runs()
                    If ContainsInvisibleChars(run) Then
                        Dim cleanContent As String = run.Text _
                            .Replace(InvisibleChar0, String.Empty) _
                            .Replace(InvisibleChar1, String.Empty)
                        run.SetRunText(cleanContent)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Returns True on the marker path only if this instance has recorded no errors so far,
        ''' including errors from earlier calls.
        ''' </summary>
        Friend Function RecoverLorvilinHyperlinks(target As TextRange,
                                                 backup As HyperlinksBackup) As Boolean
            'Check if we can find invisible characters
            If ContainsInvisibleChars(target) Then
                For Each hyperlinkData In backup.Hyperlinks
                    RecoverLorvilinHyperlinkUsingInvisibleChars(target, hyperlinkData)
                Next
                ' Markers are removed only after every link is recreated, because each index's
                ' regex needs its marker still in the text.
                RemoveInvisibleChars(target)

                Return Not _recoveryErrors.Any()
            End If

            'No invisible character found, check for identical content before/after
            If HasContentBeenPreserved(target, backup) Then
                For Each hyperlinkData In backup.Hyperlinks
                    RecoverLorvilinHyperlinkByStartAndLength(target, hyperlinkData)
                Next
                Return True
            End If

            'No invisible char and changed content, fallback to text based detection
            Log.Error("Content changed, and text contains no invisible chars, " &
                      "could not recover LorviLin hyperlinks")
            ' If any link had display text, one error is added per link, including links with
            ' empty text. Otherwise a single empty error is added. Both branches return False.
            If backup.Hyperlinks.Any(Function(h) Not String.IsNullOrEmpty(h.OriginalLinkContent)) Then
                For Each hyperlinkData In backup.Hyperlinks
                    _recoveryErrors.Add(New SubHyperlinkRecoveryError(hyperlinkData.OriginalLinkContent, ""))
                Next
                Return False
            Else
                _recoveryErrors.Add(New SubHyperlinkRecoveryError("", ""))
            End If

            Return False
        End Function

        Private Shared Function HasContentBeenPreserved(target As TextRange,
                                                        backup As HyperlinksBackup) As Boolean
            Return GetRefContent(target.Text) = backup.OriginalContent
        End Function

        Private Shared Function GetRefContent(content As String) As String
            'textrange.text are serialized with Clipboard.SetData(), meaning each \t is replaced with \r
            'A comparison / string manipulation without this detail results in wrong start / length
            Return SerializationHelper.RemoveIllegalChars(content).Replace(vbTab, " ")
        End Function

        Private Sub RecoverLorvilinHyperlinkByStartAndLength(target As TextRange, data As HyperlinkData)
            Dim linkRange As TextRange
            Try
                ' Characters throws when the stored position no longer fits the text; the
                ' exception is caught and only logged.
                linkRange = target.Characters(data.Start, data.Length)
            Catch
                linkRange = Nothing
            End Try
            If linkRange IsNot Nothing Then
                TryCreateLorviLinHyperlink(linkRange,
                                          data.ExportId)
            Else
                Log.Error("Couldn't get the hyperlink range")
            End If
        End Sub

        Private Sub RecoverLorvilinHyperlinkUsingInvisibleChars(target As TextRange,
                                                               data As HyperlinkData)
            Dim linkRange As TextRange = GetLinkRangeUsingInvisibleChars(target, data)
            If linkRange Is Nothing Then
                Return
            End If
            TryCreateLorviLinHyperlink(linkRange,
                                      data.ExportId)
        End Sub

        Private Sub TryCreateLorviLinHyperlink(linkRange As TextRange,
                                              exportId As String)
            ExportedPowerPointHyperlink.TryCreateLorviLinHyperlink(
                linkRange,
                linkRange.Text,
                exportId,
                New PptHyperlinkWrapper.HyperlinkID(
                    exportId,
                    _presentation,
                    linkRange)
            )
        End Sub

        Friend Function GetLinkRangeUsingInvisibleChars(target As TextRange,
                                                        data As HyperlinkData) As TextRange
            'Get index
            If data.Index = 0 Then
                AddRecoveryError("Failed to recover link because it has no index",
                                 data.OriginalLinkContent)
                Return Nothing
            End If

            'Get matches using invisible chars
            Dim regex As Regex = GetInvisibleCharsRegexForIndex(data.Index)
            Dim matches As MatchCollection = regex.Matches(target.Text)
            ' No match means the marker was removed or altered.
            If matches.Count = 0 Then
                AddRecoveryError("Failed to recover link because it has no match",
                                 data.OriginalLinkContent)
                Return Nothing
            End If
            ' More than one match, for example when marked text was copied, is ambiguous, so
            ' nothing is recreated.
            If matches.Count > 1 Then
                AddRecoveryError("Failed to recover link because it has more than one match",
                                 data.OriginalLinkContent)
                Return Nothing
            End If

            'Get group in match
            Dim group As Group = matches(0).Groups(LinkGroup)
            ' Both sides go through GetRefContent, so tab differences alone do not count as a
            ' change.
            If GetRefContent(group.Value) <> data.OriginalLinkContent Then
                AddRecoveryError("Failed to recover link because its text has changed", data.OriginalLinkContent, group.Value)
                Return Nothing
            End If

            'Get link textrange
            Try
                ' Regex indexes are 0-based and Characters is 1-based, hence the +1. For example,
                ' a group at index 7 maps to Characters(8, length).
                Dim linkRange As TextRange = target.Characters(group.Index + 1, group.Length)
                Return linkRange
            Catch
                AddRecoveryError("Failed to recover link: failed to extract textRange", data.OriginalLinkContent)
                Return Nothing
            End Try
        End Function

        Private Sub AddRecoveryError(reason As String, originalLinkContent As String, Optional newContent As String = "")
            Dim message As String = $"{reason}. Original link content was ""{originalLinkContent}"""
            If Not String.IsNullOrEmpty(newContent) Then
                message &= $". New Content is {newContent}"
            End If
            Log.Error(message)
            _recoveryErrors.Add(New SubHyperlinkRecoveryError(originalLinkContent, newContent))
        End Sub

        Private Shared Function GetInvisibleCharsRegexForIndex(index As Integer) As Regex
            Dim invisibleCharsInPptTextRange As String = IndexToInvisibleBinaryString(index)
            ' The Link group excludes both invisible characters, so the index code must match
            ' exactly: index 1's code cannot match inside index 3's marker. The lazy quantifier
            ' ends the group at the first end tag.
            Dim pattern As String =
                $"{BeforeBeginTag}{BeginTag}{invisibleCharsInPptTextRange}(?<{LinkGroup}>[^{InvisibleChar0}{InvisibleChar1}]+?){EndTag}"
            Return New Regex(pattern)
        End Function


        Private ReadOnly _recoveryErrors As List(Of SubHyperlinkRecoveryError)

        ''' <summary>
        ''' Returns the live list rather than a copy, so errors added by later calls also appear in
        ''' it.
        ''' </summary>
        Public Function GetSubHyperlinkRecoveryErrors() As List(Of SubHyperlinkRecoveryError)
            Return _recoveryErrors
        End Function
    End Class

End Namespace
