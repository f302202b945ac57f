Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.Operations
''' <summary>
''' Agenda step that writes the page numbers into the slide number placeholders. When hidden slides
''' are not counted, a hidden slide shows no number and the next visible slide carries on from the
''' last visible one; otherwise every slide shows its own slide number. Its Label is Nothing.
''' </summary>
Public Class UpdatePagination
    Implements IAgendaOperation

    Private ReadOnly _tocController As TocController

    Public ReadOnly Property Label As String = Nothing Implements IAgendaOperation.Label

    Public Sub New(tocController As TocController)
        _tocController = tocController
    End Sub

    Public Sub Execute(uiDispatcher As Tools.Async.IThreadDispatcher, Optional statusDisplay As Tools.LorviLinTheme.Windows.WaitWindow.IStatusDisplay = Nothing) Implements IAgendaOperation.Execute
        Dim presentation = _tocController.Toc.Pres
        ' Numbers written by hand would overwrite a custom placeholder text, so such decks are
        ' left alone.
        If Not ContainsOnlyStandardSlideNumberPlaceholder(presentation) Then Return

        Dim skipHiddenSlides = _tocController.Toc.tocOptions.UserPresentationOptions.DoNotCountHiddenSlidesInPagination
        Dim visibleSlidesCount = 0
        For Each slide As Slide In presentation.Slides
            Dim isHidden = slide.SlideShowTransition.Hidden = MsoTriState.msoTrue
            If Not isHidden Then visibleSlidesCount += 1

            Dim pageNumber As String
            If Not skipHiddenSlides Then
                pageNumber = slide.SlideNumber.ToString()
            ElseIf isHidden Then
                pageNumber = String.Empty
            Else
                pageNumber = visibleSlidesCount.ToString()
            End If
            For Each placeholder In GetSlideNumberPlaceholders(slide)
                placeholder.TextFrame.TextRange.Text = pageNumber
            Next
        Next
    End Sub

    ''' <summary>
    ''' True when every slide number placeholder of the slides holds a bare number (or nothing), as
    ''' the standard slide number field shows it.
    ''' </summary>
    Public Shared Function ContainsOnlyStandardSlideNumberPlaceholder(presentation As Presentation) As Boolean
        Dim number As Integer
        Return presentation.Slides.Cast(Of Slide).
            SelectMany(AddressOf GetSlideNumberPlaceholders).
            Select(Function(placeholder) placeholder.TextFrame.TextRange.Text.Trim()).
            All(Function(text) text = String.Empty OrElse Integer.TryParse(text, number))
    End Function

    Private Shared Function GetSlideNumberPlaceholders(slide As Slide) As IEnumerable(Of Shape)
        Return slide.Shapes.Placeholders.Cast(Of Shape).
            Where(Function(shape) shape.PlaceholderFormat.Type = PpPlaceholderType.ppPlaceholderSlideNumber).ToList()
    End Function
End Class
End Namespace
