Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions
Imports PowerPointObject = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.DynamicParts.TextParts
    ''' <summary>
    ''' Format the text inside a shape.
    '''
    ''' For now, bold / italic / underline formatting is supported during the Content Population.
    ''' Double asterisks mean bold: "**some text**"
    ''' Asterisk / underscore mean italic: "*some text*" - "_some other text_"
    ''' Double underscore mean underline: "__some text__"
    ''' You can escape one formatting marker if you don’t want the text to be formatted: "\_this text won't be formatted_"
    ''' </summary>
    Public Class TextFontFormatter
        Public Const InnerTextGroup As String = "InnerText"
        Private Const MarkerGroup As String = "Marker"
        Public Const UriGroup As String = "Uri"

        ''' <summary>
        ''' The inner text is lazy and needs at least one character, and that character must not be
        ''' a backslash, so "\_" cannot close a marker.
        ''' </summary>
        Public Shared ReadOnly Property UnderlineRegex As Regex = New Regex($"(?<!\\)(?<{MarkerGroup}>_)(?<{InnerTextGroup}>.*?[^\\])_", RegexOptions.Compiled)
        Public Shared ReadOnly Property BoldRegex As Regex = New Regex($"(?<!\\)(?<{MarkerGroup}>\*\*)(?<{InnerTextGroup}>.*?[^\\])\*\*", RegexOptions.Compiled)
        Public Shared ReadOnly Property ItalicRegex As Regex = New Regex($"(?<!\\)(?<{MarkerGroup}>\*)(?<{InnerTextGroup}>.*?[^\\])\*", RegexOptions.Compiled)
        ''' <summary>
        ''' The Uri group becomes the hyperlink address of the whole match range.
        ''' </summary>
        Public Shared ReadOnly Property HyperlinkRegex As Regex = New Regex($"(?<!\\)(?<{MarkerGroup}>\[)(?<{InnerTextGroup}>.*(?<!\\))\]\((?<{UriGroup}>.*)\)", RegexOptions.Compiled)

        Public Shared Sub Format(shape As PowerPointObject.Shape)
            Dim textRange As TextRange = shape.GetNonEmptyTextRangeOrNothing()
            If textRange Is Nothing Then
                Return
            End If

            ' Escape backslashes are what stop the regexes from matching escaped markers, so they
            ' are removed only after every paragraph is formatted.
            textRange.ParagraphList().ForEach(AddressOf Format)
            textRange.ParagraphList().ForEach(Sub(paragraph) paragraph.RunList().ForEach(AddressOf RemoveEscapeChars))
        End Sub

        Public Shared Sub Format(textRange As TextRange)
            Format(textRange, UnderlineRegex, Sub(tr, m) tr.Font.Underline = True.ToMsoTriState)
            ' Bold must run before italic. Otherwise the italic regex would match "**a*" inside
            ' "**a**" and break the bold markers.
            Format(textRange, BoldRegex, Sub(tr, m) tr.Font.Bold = True.ToMsoTriState)
            Format(textRange, ItalicRegex, Sub(tr, m) tr.Font.Italic = True.ToMsoTriState)
            Format(textRange, HyperlinkRegex, Sub(tr, m) tr.Hyperlink().Address = m.Groups(UriGroup).Value)
        End Sub

        Private Shared Sub Format(textRange As TextRange, regex As Regex, applyFormat As Action(Of TextRange, Match))
            ' Because we remove the Markers, the positions of the following matches will be offset.
            ' To avoid this issue, we process the matches from last to first, so a processed match position will not affect the subsequent matches positions to be processed.
            ' Example: "***blabla**. **blibli**."
            ' -> First, "blibli" is processed.
            ' -> Then, "blabla" is processed thanks to having first processed the text occurring later in the string.
            ' -> Then, "*" is isolated, so it is NOT a marker. So it remains in the final text.
            ' Thus, the first "*" in the original string is treated as normal text. Same happens if it were present as "**\***".

            Dim orderedMatches As IOrderedEnumerable(Of Match) =
                    regex.Matches(textRange.Text).Cast(Of Match)() _
                        .OrderByDescending(Function(m) m.Index + m.Length)

            For Each match As Match In orderedMatches
                ' We do NOT use "InnerText" now, because its Lenght can be different from the actual text size.
                Dim innerTextRange As TextRange = textRange.Characters(match.Index + 1, match.Length)
                applyFormat(innerTextRange, match)

                RemoveMarkers(textRange, match)
            Next
        End Sub

        Private Shared Sub RemoveMarkers(textRange As TextRange, match As Match)

            Dim markerLength As Integer = match.Groups(MarkerGroup).Value.Length
            Dim innerTextLength As Integer = match.Groups(InnerTextGroup).Value.Length

            ' The param MatchObj.Index --> starts from 0
            ' The param of TextRange.Characters() --> starts from 1
            Dim trailingTextRange As TextRange = textRange.Characters(match.Index + 1 + innerTextLength + markerLength, match.Length - innerTextLength - markerLength)
            ' The trailing marker is deleted before the leading one, so the leading marker's
            ' position is still correct.
            trailingTextRange.Delete()

            Dim leadingTextRange As TextRange = textRange.Characters(match.Index + 1, markerLength)
            leadingTextRange.Delete()

        End Sub


        Private Shared Sub RemoveEscapeChars(textRange As TextRange)
            ' Only "\*", "\_" and "\-" are unescaped; other backslashes stay. A trailing vbCr is
            ' stripped before the text is written back into the run.
            Dim str As String = textRange.Text.Replace("\*", "*").Replace("\_", "_").Replace("\-", "-")
            WithHyperlinkPreservation(textRange, Sub(tr) tr.Text = If(str.EndsWith(vbCr), str.Substring(0, str.Length - 1), str))
        End Sub

        Private Shared Sub WithHyperlinkPreservation(textRange As TextRange, action As Action(Of TextRange))
            ' The address is read before the action and reassigned afterwards when it was not
            ' Nothing, so the run keeps its link.
            Dim uri As String = textRange.Hyperlink().Address

            action(textRange)

            If Not uri Is Nothing Then
                textRange.Hyperlink().Address = uri
            End If
        End Sub
    End Class
End Namespace
