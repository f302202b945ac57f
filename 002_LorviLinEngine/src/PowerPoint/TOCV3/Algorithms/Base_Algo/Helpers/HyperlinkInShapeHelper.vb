' Redirects table-of-contents shape hyperlinks that point at a hidden section-divider slide, so
' they land on the first visible slide of that section instead. This happens only when hidden
' slides are left out of pagination. TryUpdateHyperlinksInShapes takes the shapes tagged
' "TOCSHAPE" and reads the slide ID at the front of each shape's click hyperlink sub-address. It
' then looks that slide up, asks FindFirstVisibleSlideInSection for a target, and rewrites the
' sub-address through AddHyperlink. A failure on one shape is logged and the loop moves on to the
' next shape.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TOCV3.Algorithms.Base_Algo.Helpers
Public Class HyperlinkInShapeHelper
    Public Shared Sub TryUpdateHyperlinksInShapes(slide As Slide, tocContentOptions As TocContentOptions)
        Dim presentation = slide.TryGetParentPresentation()

        If presentation Is Nothing Then
            Logging.Log.[Error]($"Could not get parent presentation for slide '{slide.Name}'")
            Return
        End If

        Dim slides As Slides = presentation.Slides
        Dim shapes = slide.ShapeList
        Dim tocShapes = ToolsPpt.GetShapeListFromTag(shapes, "TOCSHAPE", Nothing)

        For Each tocShape In tocShapes

            Try
                Dim slideIdInHyperlink = GetSlideIDFromHyperlink(tocShape)
                Dim slideOfShape = slides.FindBySlideID(slideIdInHyperlink)
                ' Visible dividers, ordinary slides, or an inactive option leave the existing
                ' hyperlink untouched.
                If slideOfShape.IsSectionDivider() AndAlso slideOfShape.IsHidden AndAlso tocContentOptions.UserPresentationOptions.DoNotCountHiddenSlidesInPagination Then
                    Dim firstVisibleSlideInSection = FindFirstVisibleSlideInSection(slideOfShape, slides)
                    AddHyperlink(tocShape, firstVisibleSlideInSection.SlideID, firstVisibleSlideInSection.SlideIndex)
                End If
            Catch ex As Exception
                Logging.Log.[Error]("[Skip slide numbers in hidden slides] An error occurred while trying to update hyperlinks in toc shapes.", ex)
            End Try
        Next
    End Sub

    Public Shared Sub AddHyperlink(shape As Shape, slideId As Integer, slideIndex As Integer)
        With shape.ActionSettings(PpMouseActivation.ppMouseClick)
            ' Writes the "id,index,text" form that GetSlideIDFromHyperlink reads back by its first
            ' field, e.g. ID 260 at index 5 gives "260,5,dummyText".
            .Hyperlink.SubAddress = slideId & "," & slideIndex & ",dummyText"
        End With
    End Sub

    Private Shared Function GetSlideIDFromHyperlink(shape As Shape) As Integer
        Dim subAddress As String = shape.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.SubAddress
        ' "257,3,Agenda" yields "257"; an empty or non-numeric first field fails the parse below,
        ' and the caller's Catch logs it.
        Dim slideIdString = subAddress.Split(New Char() {","c})(0)
        Dim slideId As Integer

        If Not Integer.TryParse(slideIdString, slideId) Then
            Throw New Exception($"Could not parse slide ID '{slideIdString}' to an integer.")
        End If

        Return slideId
    End Function

    Private Shared Function FindFirstVisibleSlideInSection(originalSlide As Slide, slides As Slides) As Slide
        Dim slideIndex = originalSlide.SlideIndex

        ' SlideIndex is 1-based, so skipping that many items starts right after the divider, e.g.
        ' a divider at index 3 starts the scan at index 4; reaching the next divider or the end
        ' returns the divider itself.
        For Each slide In slides.ToList().Skip(slideIndex)
            If slide.IsSectionDivider() Then Return originalSlide
            If Not slide.IsHidden Then Return slide
        Next

        Return originalSlide
    End Function
End Class
End Namespace
