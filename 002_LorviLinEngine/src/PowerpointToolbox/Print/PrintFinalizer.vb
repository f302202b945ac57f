Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Print
    Friend Class PrintFinalizer
        Private ReadOnly _facingPages As FacingPages

        Public Sub New(ByVal presentation As MsPowerPoint.Presentation)
            _facingPages = New FacingPages(presentation)
        End Sub

        ''' <summary>
        ''' Facing pages must be added before numbering, because numbering tells content slides from
        ''' facing pages.
        ''' </summary>
        Public Sub FinalizePresentation()
            If _facingPages.PrintSettings.TwoSides Then AddFacingPages()
            SetPageNumbers()
        End Sub

        Private Sub AddFacingPages()
            For Each slide As  _
                MsPowerPoint.Slide In _facingPages.PresentationSlides
                _facingPages.Add(slide.SlideIndex, True, False)
            Next
        End Sub

        Private Sub SetPageNumbers()
            ' Texts must be captured before the helper slide is inserted, so they can later be
            ' compared with the shifted texts.
            Dim shapeTextsBySlide As SlideToShapeTextsMap = StoreShapeTextsBySlide()
            _facingPages.PresentationSlides.AddSlide(1, _facingPages.PrintSettings.FacingPageLayout)
            ' Holds the number of the last content page; when the helper slide is numbered 1, this
            ' starts at 0.
            Dim slideBeforePageOne As Integer = _facingPages.PresentationSlides(1).SlideNumber - 1
            For Each slide As  _
                MsPowerPoint.Slide In _facingPages.PresentationSlides
                If slide.SlideIndex = 1 Then Continue For
                Dim pageNumber As Integer
                ' A facing page takes the number the next content slide will get, without
                ' advancing the counter, so the order facing, content, facing, content yields
                ' pages 1, 1, 2, 2.
                If FacingPages.IsFacingPage(slide) Then
                    pageNumber = slideBeforePageOne + 1
                Else
                    slideBeforePageOne = slideBeforePageOne + 1
                    pageNumber = slideBeforePageOne
                End If

                UpdatePageNumber(shapeTextsBySlide(slide), slide, pageNumber.ToString())
            Next
            ' Deleting the helper slide shifts the slides back after their texts have been
            ' rewritten with page numbers.
            Dim pageOne As MsPowerPoint.Slide = _facingPages.PresentationSlides(1)
            pageOne.Delete()
        End Sub

        Private Function StoreShapeTextsBySlide() As SlideToShapeTextsMap
            Dim shapesTexts As New SlideToShapeTextsMap
            For Each slide As  _
                MsPowerPoint.Slide In _facingPages.PresentationSlides
                shapesTexts.Add(slide, GetCandidateShapesTexts(slide))
            Next
            Return shapesTexts
        End Function

        ''' <summary>
        ''' Keeps only shapes whose text contains the slide number as a substring, each keyed by
        ''' shape with its text as it reads before insertion.
        ''' </summary>
        Private Shared Function GetCandidateShapesTexts(ByVal slide As MsPowerPoint.Slide) _
            As IDictionary(Of MsPowerPoint.Shape, String)
            Dim candidateShapesTexts As _
                    New Dictionary(Of Microsoft.Office.Interop.PowerPoint.Shape, String)
            Dim slideNumber As Integer = slide.SlideNumber
            For Each shape As MsPowerPoint.Shape In slide.Shapes.ToList()
                If shape.HasTextFrame = False Then Continue For
                Dim textFrame As MsPowerPoint.TextFrame = shape.TextFrame
                If textFrame.HasText = False Then Continue For
                Dim textRange As MsPowerPoint.TextRange = textFrame.TextRange
                If textRange.Text.Contains(CStr(slideNumber)) Then _
                    candidateShapesTexts.Add(shape, textRange.Text)
            Next
            Return candidateShapesTexts
        End Function

        ''' <summary>
        ''' Texts that are unchanged after insertion did not follow the slide number, so they are
        ''' skipped. In the escaped old text, each occurrence of the old number becomes a digit
        ''' group, and groups that equal the new number are replaced by the page number. Example: a
        ''' shape on slide 5, formerly 4, read "Slide 4" and now reads "Slide 5". The pattern is
        ''' "Slide\ (\d+)", the group "5" matches, and page 3 gives "Slide 3".
        ''' </summary>
        Private Shared Sub UpdatePageNumber _
            (ByVal shapeTextsBeforeSlideInsertion As _
                IDictionary(Of MsPowerPoint.Shape, String), ByVal slide As _
                MsPowerPoint.Slide, ByVal pageNumber As String)
            Dim slideNumberBeforeInsertion As String = (slide.SlideNumber - 1).ToString()
            Dim slideNumberAfterInsertion As String = slide.SlideNumber.ToString()

            For Each shape In shapeTextsBeforeSlideInsertion.Keys
                Dim textRange As MsPowerPoint.TextRange = GetShapeTextRange(shape)
                Dim newText As String = textRange.Text
                Dim oldText As String = shapeTextsBeforeSlideInsertion.Item(shape)
                If newText = oldText Then Continue For
                Dim textPattern As String = Regex.Escape(oldText).Replace(slideNumberBeforeInsertion, "(\d+)")
                Dim oldTextRegex As New Regex(textPattern)
                'Only first match can be replaced with this overload, but we know old text was modified
                textRange.Text = _
                    oldTextRegex.Replace(newText, GetMatchEvaluator(slideNumberAfterInsertion, pageNumber))
            Next
        End Sub

        Private Shared Function GetMatchEvaluator _
            (ByVal slideNumberAfterSlideInsertion As String, ByVal pageNumber As String) As MatchEvaluator
            Return _
                Function(match As Match) As String
                    Dim matchReplace As String = match.Value
                    ' Groups are handled from last to first, so that swapping one for a number of
                    ' different length does not move the positions of the groups still to be
                    ' handled.
                    For groupIndex As Integer = (match.Groups.Count - 1) To 1 Step -1
                        Dim group As Group = match.Groups(groupIndex)
                        If group.Value <> slideNumberAfterSlideInsertion Then Continue For
                        Dim index As Integer = group.Index
                        matchReplace = matchReplace.Substring(0, index) + pageNumber _
                            + matchReplace.Substring(index + group.Length)
                    Next
                    Return matchReplace
                End Function
        End Function

        Private Shared Function GetShapeTextRange(ByVal shape As MsPowerPoint.Shape) As MsPowerPoint.TextRange
            Dim textFrame As MsPowerPoint.TextFrame = shape.TextFrame
            Return textFrame.TextRange
        End Function

        ''' <summary>
        ''' A named alias for the per-slide map from shape to captured text.
        ''' </summary>
        Private Class SlideToShapeTextsMap
            Inherits Dictionary(Of MsPowerPoint.Slide, IDictionary(Of MsPowerPoint.Shape, String))
        End Class
    End Class
End Namespace
