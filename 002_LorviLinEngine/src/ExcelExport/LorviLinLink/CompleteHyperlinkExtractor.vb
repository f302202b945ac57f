Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ImportExcel.HideTextExports
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.LorviLinLink
    ''' <summary>
    ''' This class fills in the gaps in Powerpoint logic to verify that a link with a screen tip is
    ''' the same one than its parent.
    ''' </summary>
    Public Class CompleteHyperlinkExtractor
        ''' <summary>
        ''' Represent the position of a textrange in a paragraph
        ''' </summary>
        Public Class TextRangePosition
            ''' <summary>
            ''' StartIndex is fixed. EndIndex stays writable so run lengths can be added to it.
            ''' </summary>
            Public ReadOnly Property StartIndex As Integer

            Public Property EndIndex As Integer

            Public Sub New(startIndex As Integer, endIndex As Integer)
                Me.StartIndex = startIndex
                Me.EndIndex = endIndex
            End Sub
        End Class

        ''' <summary> Return all hyperlinks in specified TEXTRANGE. If the TEXTRANGE is fully contained
        ''' in the link range, but they are not exactly the same, return the range of the 
        ''' parent link instead of the specific TEXTRANGE. ie: the complete link range.
        ''' 
        ''' Otherwise, if the textrange is completely part of an hyperlink, we always return the
        ''' parent textrange even if the object/range specified is a sub-part of a range we do not
        ''' want to export.
        ''' 
        ''' To avoid returning several links with the same tooltip but only one of the range
        ''' enclosing it, we keep a cache of already seen links.</summary>
        ''' <param name="textrange">The textrange from which hyperlinks will be returned</param>
        ''' <param name="presentation">The presentation where the textrange is located</param>
        ''' <returns>The complete hyperlinks found in the textrange</returns>
        Public Shared Function GetCompleteHyperlinksInRange(
            textrange As TextRange,
            presentation As PresentationWrapper
        ) As IEnumerable(Of PptHyperlinkWrapper)
            ' Maps each screen tip to the complete ranges already returned. The query is lazy and
            ' this dictionary is captured, so a second enumeration of the result shares the filled
            ' cache and drops links already returned.
            Dim hyperLinkCache = New Dictionary(Of String, List(Of TextRangePosition))()

            ' Links without a screen tip are dropped, as are links lying inside a range already
            ' returned for the same tip. This works because each element passes through Where and
            ' then Select before the next one is tested.
            Return PptHyperlinkWrapper _
                .HyperlinksInRange(textrange, presentation) _
                .Where(
                    Function(pptHyperlinkWrapper) Not (
                                String.IsNullOrEmpty(TryGetScreenTip(pptHyperlinkWrapper)) OrElse
                                CacheContainsThisLinkAtThisPosition(pptHyperlinkWrapper, hyperLinkCache)
                    )
                ) _
                .Select(
                    Function(unseenPptHyperlinkWrapper)
                        ' Falls back to the link itself when no complete link is found.
                        Dim pptHyperlinkWrapper =
                                If(TryGetCompleteHyperlink(unseenPptHyperlinkWrapper),
                                   unseenPptHyperlinkWrapper)

                        ' The complete range is cached, not the fragment, so later fragments of
                        ' the same link are skipped.
                        CacheTextRangePosition(pptHyperlinkWrapper, hyperLinkCache)

                        Return pptHyperlinkWrapper
                    End Function
                )
        End Function

        ' Returns if this pptHyperlinkWrapper is already cached
        Private Shared Function CacheContainsThisLinkAtThisPosition(
            pptHyperlinkWrapper As PptHyperlinkWrapper,
            hyperLinkCache As Dictionary(Of String, List(Of TextRangePosition))
        ) As Boolean
            Dim parentTextRange = pptHyperlinkWrapper.Hyperlink.TryGetParentTextRange()
            Dim cachedTextRangePosition = GetCachedTextRangePositions(pptHyperlinkWrapper, hyperLinkCache)
            ' The cached range must fully enclose the link. For example, cached 5..12 covers a
            ' link starting at 7 with length 3, which ends at 10.
            Return cachedTextRangePosition.Any(
                Function(oldTextRange) oldTextRange.StartIndex <= parentTextRange.Start AndAlso
                                     oldTextRange.EndIndex >= (parentTextRange.Start + parentTextRange.Length)
            )
        End Function

        ' Cache the pptHyperlinkWrapper TextRange position
        Private Shared Sub CacheTextRangePosition(
            pptHyperlinkWrapper As PptHyperlinkWrapper,
            hyperLinkCache As Dictionary(Of String, List(Of TextRangePosition))
        )
            Dim textRangeParent = pptHyperlinkWrapper.Hyperlink.TryGetParentTextRange()

            Dim cachedTextRangePosition = GetCachedTextRangePositions(pptHyperlinkWrapper, hyperLinkCache)
            ' EndIndex is exclusive: Start + Length, so start 5 with length 7 gives 12.
            cachedTextRangePosition.Add(New TextRangePosition(textRangeParent.Start, textRangeParent.Start + textRangeParent.Length))
        End Sub

        ' Return the list of TextRangePositions associated with this pptHyperlinkWrapper.
        Private Shared Function GetCachedTextRangePositions(
            pptHyperlinkWrapper As PptHyperlinkWrapper,
            hyperLinkCache As Dictionary(Of String, List(Of TextRangePosition))
         ) As List(Of TextRangePosition)
            Dim textRangePositionListInCache As New List(Of TextRangePosition)()
            hyperLinkCache.TryGetValue(pptHyperlinkWrapper.Hyperlink.ScreenTip, textRangePositionListInCache)
            ' TryGetValue sets the variable to Nothing when the key is absent, so the list created
            ' above is never kept. An unseen tip gets a fresh list, stored so later calls add to
            ' it.
            If textRangePositionListInCache Is Nothing Then
                textRangePositionListInCache = New List(Of TextRangePosition)()
                hyperLinkCache.Add(pptHyperlinkWrapper.Hyperlink.ScreenTip, textRangePositionListInCache)
            End If
            Return textRangePositionListInCache
        End Function

        ' Check if the hyperLink's text range does correspond to a Complete link,
        ' and if yes if the link textRange corresponds to the text range belonging to the complete link.
        ' If yes returns Hyperlink, else Nothing
        Private Shared Function TryGetCompleteHyperlink(pptHyperlinkWrapper As PptHyperlinkWrapper) As PptHyperlinkWrapper
            Dim completePptHyperlinkWrapper = GetCompleteHyperlink(pptHyperlinkWrapper)

            Dim hyperlink As Hyperlink = completePptHyperlinkWrapper.Hyperlink
            Dim hyperLinkParent = hyperlink.Parent

            Dim actionSetting = TryCast(hyperLinkParent, ActionSetting)

            ' Gives Nothing unless the complete link belongs to an ActionSetting, and the caller
            ' then keeps the original link.
            Return If(actionSetting IsNot Nothing, completePptHyperlinkWrapper, Nothing)
        End Function

        ' Get a hyperlink object from one of its parentwrapper.
        Private Shared Function GetCompleteHyperlink(link As PptHyperlinkWrapper) As PptHyperlinkWrapper
            Dim linkRange As TextRange = link.Hyperlink.TryGetParentTextRange()

            ' Ranges inside table cells, or with no parent range, are rebuilt from runs. All
            ' others are searched among the slide's links.
            If linkRange Is Nothing OrElse linkRange.IsInCell() Then
                Return GetCompleteHyperlinkUsingRuns(link)
            Else
                Dim parentShape As Shape = linkRange.TryGetParentShape()
                Dim slide As Slide = parentShape.Parent
                Dim linksInSlide As IEnumerable(Of Hyperlink) = slide.ValidHyperlinks()
                Dim hyperlink = FindCompleteHyperlink(
                    linkRange,
                    parentShape,
                    linksInSlide
                )
                If hyperlink IsNot Nothing Then

                    Dim linkTextRange As TextRange = hyperlink.TryGetParentTextRange()
                    ' The new wrapper keeps the original presentation but takes its screen tip and
                    ' range from the link found.
                    Return New PptHyperlinkWrapper(
                        hyperlink,
                        New PptHyperlinkWrapper.HyperlinkID(
                            hyperlink.ScreenTip,
                            link.HypID.Presentation,
                            linkTextRange
                        )
                    )
                Else
                    Return link
                End If
            End If
        End Function

        ' Search in slide links a link that begins before originalTextRange and finishes after it...
        ' Implicitly, the complete link should be in the same shape than originalShape, otherwise
        '   its content is unexportable (range name can't support more than one shape).
        Private Shared Function FindCompleteHyperlink(
            originalTextRange As TextRange,
            originalShape As Shape,
            links As IEnumerable(Of Hyperlink)
        ) As Hyperlink
            ' First throws when nothing matches. That exception, and any thrown while testing a
            ' link, both give Nothing.
            Try
                Return links.First(
                    Function(h)
                        Dim parentTextRange = h.TryGetParentTextRange()
                        If parentTextRange IsNot Nothing Then
                            Dim parentShape = parentTextRange.TryGetParentShape()
                            ' Bounds are inclusive, so a link spanning 10..20 encloses a range
                            ' 12..20.
                            Return (originalShape.Id = parentShape.Id AndAlso
                                originalTextRange.Start >= parentTextRange.Start AndAlso
                                originalTextRange.End() <= parentTextRange.End())
                        Else
                            Return False
                        End If
                    End Function)
            Catch
                Return Nothing
            End Try
        End Function

        ' Since PowerPoint does not return the correct hyperlinkRange named 'link' in the slide, for
        ' link that are not in shapes, we try to infer the parent link according to the runs that have
        ' the same screentip, if one of the runs is the one that fired the event
        ' (and if only one of this group of runs could fire the event).
        ' If anything goes wrong, we return the original link.
        Private Shared Function GetCompleteHyperlinkUsingRuns(
            hyperlinkWrapper As PptHyperlinkWrapper
        ) As PptHyperlinkWrapper
            Dim actionSetting = CType(hyperlinkWrapper.Hyperlink.Parent, ActionSetting)

            Dim linkRange = CType(actionSetting.Parent, TextRange)
            Dim textFrame = CType(linkRange.Parent, TextFrame)

            If textFrame Is Nothing Then
                Return hyperlinkWrapper
            End If

            Dim matchingRange = GetRangeMatchingThisHyperlink(
                hyperlinkWrapper.Hyperlink,
                textFrame.TextRange,
                linkRange
            )

            If matchingRange Is Nothing Then
                Return hyperlinkWrapper
            End If

            Dim hyperLink = matchingRange.Hyperlink()
            Return New PptHyperlinkWrapper(
                hyperLink,
                New PptHyperlinkWrapper.HyperlinkID(
                    hyperLink.ScreenTip,
                    hyperlinkWrapper.HypID.Presentation,
                    hyperLink.TryGetParentTextRange()
                )
            )
        End Function

        Private Shared Function GetRangeMatchingThisHyperlink(hyperlink As Hyperlink, parentLinkRange As TextRange,
                                                       linkRange As TextRange) As TextRange
            Dim runs = parentLinkRange.RunList()

            Dim matchingRange = GetRangePositionMatchingThisHyperlink(hyperlink.ScreenTip, runs)
            If matchingRange Is Nothing Then Return Nothing

            ' Characters takes a start and a length. EndIndex is exclusive, so the length is
            ' EndIndex - StartIndex.
            Dim possibleLinkRange = parentLinkRange.Characters(Start:=matchingRange.StartIndex,
                                                               Length:=matchingRange.EndIndex - matchingRange.StartIndex)
            ' The rebuilt range is accepted only if it contains the range of the original link.
            Return If(possibleLinkRange.Contains(linkRange), possibleLinkRange, Nothing)
        End Function

        ' Return the TextRangePosition that contains all the runs with the same screentip.
        ' This function is only at the module level for unit testing purpose (no text frame needed)
        Public Shared Function GetRangePositionMatchingThisHyperlink(screenTip As String, runs As List(Of TextRange)) _
            As CompleteHyperlinkExtractor.TextRangePosition
            ' Only the first group of consecutive runs with this tip counts. A later group with
            ' the same tip is ignored.
            Dim firstTextRangeWithScreenTip = runs.FirstOrDefault(Function(run) run.Hyperlink().ScreenTip = screenTip)

            If firstTextRangeWithScreenTip Is Nothing Then Return Nothing

            ' Matching is by reference to the run found. Skip(1) drops that run itself.
            Dim existingRunsAfterFirstFound =
                    runs.SkipWhile(Function(run) run IsNot firstTextRangeWithScreenTip).Skip(1).ToList()

            Dim currentTextRangePosition As New TextRangePosition(firstTextRangeWithScreenTip.Start, firstTextRangeWithScreenTip.Start + firstTextRangeWithScreenTip.Length)

            ' Stops at the first run with a different tip. For example, runs at 1 (length 4), 5
            ' (length 3) and 8 (length 2) sharing a tip give 1..11. The lambda mutates and returns
            ' the seed object, so its accumulator parameter is never read.
            Dim finalTextRangeEnlargedToLastRunWithSameScreenTip =
                    existingRunsAfterFirstFound _
                    .TakeWhile(Function(run) run.Hyperlink().ScreenTip = screenTip) _
                    .Aggregate(
                        currentTextRangePosition,
                        Function(matchingRange, nextRun)
                            currentTextRangePosition.EndIndex += nextRun.Length
                            Return currentTextRangePosition
                        End Function
                        )

            Return finalTextRangeEnlargedToLastRunWithSameScreenTip
        End Function

        ' Returns the screen tip or nothing if the shape has none
        Private Shared Function TryGetScreenTip(pptHyperlinkWrapper As PptHyperlinkWrapper) As String
            ' Reading ScreenTip can throw. That link is then treated as having no tip and is
            ' filtered out.
            Try
                Return pptHyperlinkWrapper.Hyperlink.ScreenTip
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
