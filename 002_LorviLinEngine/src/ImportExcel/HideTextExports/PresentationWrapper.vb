' Wraps one PowerPoint presentation so LorviLin hyperlinks can be hidden or restored on every
' slide, with a presentation tag marking the hidden state. NextTextRangecontainer walks every
' shape on every slide and wraps each one as a TableWrapper or a ShapeWrapper, passing it the
' slide index and this wrapper. Those wrappers do the per-shape work and can call back into
' GetHyperlinks. Hiding and recovery each run over all containers before they touch the tag, and
' LinksVisibility reads only that tag.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Fusion
Imports LorviLin.Engine.ExcelExport.HideTextExports
Imports LorviLin.Engine.Tools.Extensions

Namespace ImportExcel.HideTextExports

''' <summary>
''' Wraps a presentation for hiding and restoring LorviLin links. A presentation tag records that
''' links are currently hidden.
''' </summary>
Public Class PresentationWrapper

    Private ReadOnly _pres As Presentation
    Private Const HiddenTextExportsTag As String = "LorviLinLinkMode"

    Friend ReadOnly Property FullName As String
        Get
            Return _pres.FullName
        End Get
    End Property

    Public Sub New(presentation As Presentation)
        _pres = presentation
        ' The cache starts empty and fills lazily from GetHyperlinks, keyed by the slide index
        ' passed in.
        _hyperlinksBySlideId = New Dictionary(Of Integer, List(Of Hyperlink))
    End Sub

    Private ReadOnly _hyperlinksBySlideId As Dictionary(Of Integer, List(Of Hyperlink))

    Public Function GetHyperlinks(slideIndex As Integer) As List(Of Hyperlink)
        ' Each index is scanned once and kept for the wrapper's lifetime, so later edits to that
        ' slide are not reflected in the cached list.
        If Not _hyperlinksBySlideId.ContainsKey(slideIndex) Then
            Dim slide As Slide = _pres.Slides(slideIndex)
            Dim hyperlinks As List(Of Hyperlink) = slide.ValidHyperlinks().ToList()
            _hyperlinksBySlideId.Add(slideIndex, hyperlinks)
        End If
        Return _hyperlinksBySlideId(slideIndex)
    End Function

    Public Shared Function LinksVisibility(presentation As Presentation) As Manager.TextExportsVisibility
        ' A missing or empty tag value means Visible, and any non-empty value means Hidden.
        If String.IsNullOrEmpty(presentation.Tags(HiddenTextExportsTag)) Then
            Return Manager.TextExportsVisibility.Visible
        Else
            Return Manager.TextExportsVisibility.Hidden
        End If
    End Function

    Public Function LinksVisibility() As Manager.TextExportsVisibility
        Return LinksVisibility(_pres)
    End Function

    Friend Sub HideLinksAndTagPresentation()
        For Each textRangeContainer In NextTextRangecontainer()
            textRangeContainer.HideLorvilinHyperlinks()
        Next
        ' The tag is set only after every container has been processed, so an exception partway
        ' through leaves it unset.
        _pres.Tags.Add(HiddenTextExportsTag, "1")
    End Sub

    Friend Function RecoverLinksAndRemovePresentationTag() As IEnumerable(Of IHyperlinkRecoveryError)
        Dim hyperlinkRecoveryErrors As New List(Of IHyperlinkRecoveryError)
        For Each textRangeContainer In NextTextRangecontainer()
            hyperlinkRecoveryErrors.AddRange(textRangeContainer.RecoverLorviLinHyperlinks())
        Next
        ' The tag is deleted even when recovery errors were collected.
        _pres.Tags.Delete(HiddenTextExportsTag)

        Return hyperlinkRecoveryErrors
    End Function

    Public Function UnWrap() As Presentation
        Return _pres
    End Function

    ''' <summary>
    ''' Containers are created lazily as the caller enumerates.
    ''' </summary>
    Private Iterator Function NextTextRangecontainer() As IEnumerable(Of ITextRangeContainer)
        For Each slide As Slide In _pres.Slides
            For Each pptShape As Shape In slide.ShapeList()
                Dim textRangeContainer As ITextRangeContainer
                If pptShape.IsTable Then
                    textRangeContainer = New TableWrapper(pptShape, slide.SlideIndex, Me)
                Else
                    textRangeContainer = New ShapeWrapper(pptShape, slide.SlideIndex, Me)

                End If
                Yield textRangeContainer
            Next
        Next
    End Function
End Class
End Namespace
