' Takes a snapshot of a PowerPoint document window's view type, active pane type and selected
' slide indices when constructed, and puts them back on Restore. Restore reapplies the view and
' the pane, then compares the current selection with the saved one and reselects the saved slides
' only when the two differ.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.Powerpoint
    Public Class WindowStateRestorer
        Private ReadOnly _window As DocumentWindow
        Private _windowViewType As PpViewType
        Private _paneType As PpViewType
        Private _selectedSlidesIndices() As Integer
        Public Sub New(window As DocumentWindow)
            _window = window
            Store()
        End Sub

        Private Sub Store()
            _windowViewType = _window.ViewType
            Dim activePane As Pane = _window.ActivePane

            _paneType = activePane.ViewType

            _selectedSlidesIndices = GetSelectedSlideIndices()
        End Sub

        Private Function GetSelectedSlideIndices() As Integer()
            Try
                ' Any failure while reading the selection yields an empty array. Indices are
                ' sorted, so comparisons do not depend on the order in which slides were selected.
                Dim selection = _window.Selection
                Return selection.SaferSlides.Select(Function(slide) slide.SlideIndex).OrderBy(Function(index) index).ToArray
            Catch
            End Try
            Return New Integer() {}
        End Function

        Public Function Restore() As Boolean
            _window.ViewType = _windowViewType

            Dim activePane As Pane = _window.ActivePane
            Dim currentPaneType = activePane.ViewType
            _window.Panes.Activate(_paneType)

            If _selectedSlidesIndices Is Nothing Then Return _paneType <> currentPaneType

            Dim currentSlidesSelected = GetSelectedSlideIndices()

            ' Equal counts plus every current index being in the saved list means the same
            ' selection. For example, saved {2,5} and current {2,5} leave the selection alone,
            ' while current {2} differs in count and triggers reselection.
            If currentSlidesSelected.Count = _selectedSlidesIndices.Count AndAlso currentSlidesSelected.All(Function(index) _selectedSlidesIndices.Contains(index)) Then
                Return False
            End If

            Dim currentPresentation = _window.Presentation
            Dim slideRange = currentPresentation.Slides.Range(_selectedSlidesIndices)

            ToolsPpt.TrySelectSlides(slideRange, _window)
            Return False
        End Function
    End Class
End Namespace
