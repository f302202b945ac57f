' Writes text into a shape and formats it as a list, using the shape's existing paragraphs as
' style templates for up to three levels. SetTextAndFormatParagraphs reads the templates before it
' replaces the text. It then deletes any <#Style=...#> marker paragraphs. Next, for each
' paragraph, it picks a level from the leading '-' or 'N.' markup, applies that level's template
' and strips the markup. A level template comes from a paragraph tagged with a style marker or,
' failing that, from the paragraph at the matching position. When a deeper level has no template,
' a shallower one is used and an error is logged.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Text.RegularExpressions

Namespace PowerPoint.DynamicParts.TextParts

   Public Class ParagraphFormatter
      ''' <summary>
      ''' Group 1 of the markup regexes equals this for bullet items; any other captured marker is a
      ''' number such as '3.'.
      ''' </summary>
      Private Const UnnumberedListMarkup As String = "-"
      Private Const LevelGroup As String = "levelGroup"


      Private ReadOnly Property Level0 As Paragraph

      Private ReadOnly Property Level1 As Paragraph

      Private ReadOnly Property Level2 As Paragraph
      ''' <summary>
      ''' Level 1 markup must start at column zero, and level 2 markup needs at least one leading
      ''' space, so '- a' matches only level 1 and '  - a' only level 2.
      ''' </summary>
      Private Shared ReadOnly Property Level1MarkupRegex As Regex = New Regex("^([-]|[0-9]+\.) *", RegexOptions.Compiled)
      Private Shared ReadOnly Property Level2MarkupRegex As Regex = New Regex("^ +([-]|[0-9]+\.) *", RegexOptions.Compiled)

      ''' <summary>
      ''' Accepts either level's markup plus any trailing spaces, so the marker can be removed once
      ''' the level is decided.
      ''' </summary>
      Private Shared ReadOnly Property CleaningMarkupRegex As Regex = New Regex("^ *([-]|[0-9]+\.) *", RegexOptions.Compiled)
      ''' <summary>
      ''' Matches markers such as '&lt;#Style=Level2#&gt;' in any letter case and captures which
      ''' level the paragraph defines.
      ''' </summary>
      Private Shared ReadOnly Property StylePartRegex As Regex = New Regex($"<#Style=(?<{LevelGroup}>Level1|Level2)#>", RegexOptions.Compiled Or RegexOptions.IgnoreCase)
      Private Shared ReadOnly Property LineBreakRegex As Regex = New Regex("(\r\n|\r|\n)", RegexOptions.Compiled)
      Private Shared ReadOnly Property MoreThanTwoEndOfLine As Regex = New Regex("(\r\n){2,}", RegexOptions.Compiled)

      ''' <summary>
      ''' True only when a level 1 template was found; only then does SetTextAndFormatParagraphs
      ''' normalize line breaks.
      ''' </summary>
      Private ReadOnly Property HandleMarkup As Boolean
         Get
            Return Level1 IsNot Nothing
         End Get
      End Property

      Private Sub New(level0 As Paragraph,
                      level1 As Paragraph,
                      level2 As Paragraph)

         _Level0 = level0
         _Level1 = level1
         _Level2 = level2
      End Sub

      Public Shared Function IsStylePart(shapeText As String) As Boolean
         Return StylePartRegex.IsMatch(shapeText)
      End Function

      ''' <summary>
      ''' Returns the text actually written, which differs from newText when line breaks were
      ''' normalized. If the shape has no text frame or no text, the formatter is Nothing: the text
      ''' is still set and the markers removed, but no paragraph formatting is applied.
      ''' </summary>
      Public Shared Function SetTextAndFormatParagraphs(shape As Shape,
                                                        newText As String,
                                                        lineBreaksAlreadyFormatted As Boolean) As String
         ' Must run before SetText, because the templates are read from the paragraphs currently
         ' in the shape.
         Dim paragraphFormatter = BuildFromShape(shape)

         ' force linebreak if markup
         If paragraphFormatter?.HandleMarkup AndAlso Not lineBreaksAlreadyFormatted Then
            newText = FormatLineBreaks(newText)
         End If

         shape.SetText(newText)
         ' Markers are deleted before formatting, so they are neither styled nor treated as list
         ' items.
         CleanStyleParts(shape)
         paragraphFormatter?.ApplyTo(shape)

         Return newText
      End Function

      Private Shared Function BuildFromShape(cellShape As Shape) As ParagraphFormatter
         If cellShape.HasTextFrame.ToBoolean() Then
            Dim textFrame = cellShape.TextFrame
            If textFrame.HasText.ToBoolean() Then
               Dim textRange = textFrame.TextRange
               Dim textRange2 = cellShape.TextFrame2.TextRange
               Dim level0 = GetLevel(textRange, textRange2, 0)
               Dim level1 = GetLevel(textRange, textRange2, 1)
               Dim level2 = GetLevel(textRange, textRange2, 2)
               Dim formatter = New ParagraphFormatter(level0, level1, level2)
               Return formatter
            End If
         End If
         Return Nothing
      End Function

      Public Shared Function FormatLineBreaks(text As String) As String
         ' replace newline characters by CrLf
         Dim replaceNewlineByHtmlLineBreak = LineBreakRegex.Replace(text, vbCrLf)
         ' Runs of two or more CrLf collapse to one CrLf followed by a lone Lf. For example,
         ' 'a\n\n\nb' becomes 'a' CrLf CrLf CrLf 'b' and then 'a' CrLf Lf 'b'.
         Dim mergeLineBreaks = MoreThanTwoEndOfLine.Replace(replaceNewlineByHtmlLineBreak, $"{ControlChars.CrLf}{ControlChars.Lf}")
         Return mergeLineBreaks
      End Function

      Private Shared Function GetLevel(textRange As TextRange,
                                       textRange2 As Microsoft.Office.Core.TextRange2,
                                       levelIndex As Integer) As Paragraph
         ' A positive result is the 1-based index of the template paragraph; 0 means no paragraph
         ' can serve as this level's template.
         Dim paragraphIndex = FindLevelParagraphIndex(textRange.ParagraphList(), levelIndex)
         If (paragraphIndex > 0) Then
            Dim ParagraphTextRange As TextRange = textRange.Paragraphs(paragraphIndex)
            Dim paragraphTextRange2 = textRange2(paragraphIndex)
            Return Paragraph.BuildFromTextRanges(ParagraphTextRange, paragraphTextRange2)
         End If
         Return Nothing
      End Function

      ''' <summary>
      ''' Level 0 uses paragraph 1. Levels 1 and 2 first look for a paragraph tagged with their
      ''' style marker, then fall back to paragraph level+1. With two untagged paragraphs, level 0
      ''' gets 1, level 1 gets 2 and level 2 gets 0.
      ''' </summary>
      Private Shared Function FindLevelParagraphIndex(paragraphs As List(Of TextRange),
                                                      level As Integer) As Integer
         If (level = 1 OrElse level = 2) Then
            Dim index = paragraphs.FindIndex(Function(p)
                                                Dim match = StylePartRegex.Match(p.Text)
                                                ' The comparison ignores case, in line with the
                                                ' case-insensitive StylePartRegex.
                                                Return match.Success AndAlso String.Equals(match.Groups(LevelGroup).Value, $"level{level}", StringComparison.OrdinalIgnoreCase)
                                             End Function)

            If (index > -1) Then
               ' FindIndex is 0-based, while PowerPoint paragraph indices start at 1.
               Return index + 1
            End If
         End If

         If (paragraphs.Count >= level + 1) Then
            Return level + 1
         End If
         Return 0
      End Function

      Private Shared Sub CleanStyleParts(shape As Shape)
         ' Paragraphs are collected first and deleted afterwards, because deleting inside the loop
         ' would shift the indices ForEachParagraph is walking.
         Dim listToDelete = New List(Of TextRange)
         ForEachParagraph(shape,
                          Sub(paragraph, paragraph2)
                             If StylePartRegex.IsMatch(paragraph.Text) Then
                                listToDelete.Add(paragraph)
                             End If
                          End Sub)
         listToDelete.ForEach(Sub(p) p.Delete())
      End Sub

      Private Sub ApplyTo(shape As Shape)
         ForEachParagraph(shape, AddressOf SetFormat)
      End Sub

      Private Shared Sub ForEachParagraph(shape As Shape,
                                          callback As Action(Of TextRange, Microsoft.Office.Core.TextRange2))
         ' Returns early when the shape has no non-empty text, so the callback is never invoked.
         Dim textRange = shape.GetNonEmptyTextRangeOrNothing()

         If (textRange Is Nothing) Then
            Return
         End If

         Dim textRange2 = shape.TextFrame2.TextRange

         ' The upper bound is read once when the loop starts. Each classic paragraph range is
         ' paired with textRange2 at the same 1-based index.
         For iParagraph As Integer = 1 To textRange.Paragraphs().Count
            callback.Invoke(textRange.Paragraphs(iParagraph), textRange2(iParagraph))
         Next
      End Sub

      Private Sub SetFormat(paragraph As TextRange,
                            paragraph2 As Microsoft.Office.Core.TextRange2)
         Dim text = paragraph.Text
         ' Empty paragraphs are left exactly as they are.
         If Not String.IsNullOrEmpty(text) Then
            DetermineAndApplyLevel(paragraph, text, paragraph2)
            ' Must follow level detection, which still needs the markup in text.
            CleanupMarkdown(paragraph, text)
         End If
      End Sub

      Private Sub DetermineAndApplyLevel(paragraph As TextRange,
                                         text As String,
                                         paragraph2 As Microsoft.Office.Core.TextRange2)
         Dim level2Match As Match
         Dim level1Match As Match

         level2Match = Level2MarkupRegex.Match(text)
         level1Match = Level1MarkupRegex.Match(text)


         ' '  - x' uses Level2 when it exists and otherwise Level1. '- x' or '2. x' uses Level1.
         ' Text without markup, or markup whose template is missing, falls through to Level0.
         Dim applyLevel2 = level2Match.Success AndAlso Level2 IsNot Nothing
         Dim applyLevel1 = Level1 IsNot Nothing AndAlso (level2Match.Success AndAlso Level2 Is Nothing OrElse
                                                         level1Match.Success)
         If applyLevel2 Then
            ApplyLevel(Level2, level2Match, paragraph, paragraph2)
         ElseIf applyLevel1 Then
            If (level2Match.Success) Then
               Log.Error($"Template Wizard Slide Clone: using bullet level1 definition because no bullet level2 definition in template for text {text}", Nothing)
            End If
            ApplyLevel(Level1, level1Match, paragraph, paragraph2)
         ElseIf Level0 IsNot Nothing Then
            If (level2Match.Success) Then
               Log.Error($"Template Wizard Slide Clone: using bullet level0 definition because no bullet level2 nor level1 definition in template for text {text}", Nothing)
            Else
               If (level1Match.Success) Then
                  Log.Error($"Template Wizard Slide Clone: using bullet level0 definition because no bullet level1 definition in template for text {text}", Nothing)
               End If
            End If

            Level0.ApplyTo(paragraph, paragraph2)
         End If
      End Sub

      Private Sub CleanupMarkdown(paragraph As TextRange,
                                  text As String)
         ' For example, '  3. Item' becomes 'Item'. Carriage returns are also removed from the
         ' text written back.
         Dim cleanedText = CleaningMarkupRegex.Replace(text, "")
         cleanedText = cleanedText.Replace(vbCr, "")
         paragraph.Text = cleanedText
      End Sub

      Private Shared Sub ApplyLevel(level As Paragraph,
                                    levelMatch As Match,
                                    paragraph As TextRange,
                                    paragraph2 As Microsoft.Office.Core.TextRange2)
         ' A '-' marker keeps the template's own bullet through ApplyTo. A numeric marker such as
         ' '12.' switches to a numbered bullet through ApplyNumberingTo.
         If levelMatch.Groups(1).Value = UnnumberedListMarkup Then
            level.ApplyTo(paragraph, paragraph2)
         Else
            level.ApplyNumberingTo(paragraph, paragraph2)
         End If
      End Sub
   End Class

End Namespace
