' Highlights a shape for the user: it navigates PowerPoint to the shape, draws a rotated rectangle
' overlay over its bounds, and afterwards returns to the slides that were selected before.
' StartHighlighting and StopHighlighting work as a pair. The slide selection saved by the first is
' consumed and cleared by the second, and the overlay built by the first is closed by the second.
' Shapes on masters or layouts, shapes from other presentations and unsupported view types are
' ignored.
Imports System.Drawing
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter.Navigation
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Powerpoint
Imports LorviLin.Engine.Tools.UI.WPF
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ShapeManipulation.SmartPainter.Highlight
    Public Class ShapeHighlighter
        Implements IShapeHighlighter

        Private ReadOnly _application As Application
        Private ReadOnly _powerPointNavigator As IPowerPointNavigator

#Region " Ctor "
        Public Sub New(application As Application, powerPointNavigator As IPowerPointNavigator)
            _application = application
            _powerPointNavigator = powerPointNavigator
        End Sub
#End Region

        ''' <summary>
        ''' Slides that were selected when highlighting began; Nothing when none could be read or
        ''' after they have been restored.
        ''' </summary>
        Private _preHighlightSelection As SlideRange
        Private _highlight As MultiRectanglePreview

#Region "Start Highlighting"
        Public Sub StartHighlighting(shape As Shape) Implements IShapeHighlighter.StartHighlighting

            If Not HighlightIsAllowed(shape) Then Return

            TryStoreSlideSelection()
            ShowTargetShape(shape)
            BuildHighlight(shape)
        End Sub

        ''' <summary>
        ''' All three conditions must hold; otherwise StartHighlighting does nothing, leaving the
        ''' selection and the view untouched.
        ''' </summary>
        Private Function HighlightIsAllowed(shape As Shape) As Boolean
            Return ShapeIsFromNormalView(shape) _
                   AndAlso CurrentViewTypeIsAllowed() _
                   AndAlso ShapeIsFromActivePresentation(shape)
        End Function

        Private Shared Function ShapeIsFromNormalView(shape As Shape) As Boolean
            Return TypeOf (shape.Parent) Is Slide
        End Function

        Private Function CurrentViewTypeIsAllowed() As Boolean
            ' With no active window, highlighting is refused.
            Dim window = _application.TryGetActiveWindow()
            If window Is Nothing Then Return False

            Dim viewType = window.ActualViewType()
            Select Case viewType
                ' Only these views allow highlighting; every other view type, such as slide sorter
                ' or master view, returns False.
                Case PpViewType.ppViewNormal, PpViewType.ppViewOutline, PpViewType.ppViewSlide, PpViewType.ppViewThumbnails
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Private Function ShapeIsFromActivePresentation(shape As Shape) As Boolean
            Return shape.ParentPresentation() Is _application.ActivePresentation
        End Function

        Private Sub TryStoreSlideSelection()
            'Error when no selection is possible
            Try
                ' The selection is saved before navigating, because BringToView changes the
                ' visible slide.
                _preHighlightSelection = _application.ActiveWindow?.Selection.SaferSlideRange()
            Catch
                _preHighlightSelection = Nothing
            End Try
        End Sub

        Private Sub ShowTargetShape(shape As Shape)
            _powerPointNavigator.BringToView(shape)
        End Sub

        Private Sub BuildHighlight(shape As Shape)
            ' Uses the shape's own position and size; rotation is passed separately so the overlay
            ' can follow a rotated shape.
            Dim rectangle = New RectangleF(shape.Left, shape.Top, shape.Width, shape.Height)
            Dim rectangleWithRotation = New RectangleWithRotation(shape.TryGetRotation(), rectangle, False)

            _highlight = New MultiRectanglePreview()
            _highlight.Show(
                New List(Of RectangleWithRotation) From {rectangleWithRotation},
                _application.ActiveWindow.Presentation,
                False)
        End Sub
#End Region

#Region "Stop Highlighting"
        Public Sub StopHighlighting() Implements IShapeHighlighter.StopHighlighting
            CloseHighlight()
            TryRestoreSlideSelection()
        End Sub

        Private Sub CloseHighlight()
            _highlight?.Close()
        End Sub

        Private Sub TryRestoreSlideSelection()
            Try
                If _preHighlightSelection IsNot Nothing Then
                    ' Navigates to the first previously selected slide before reselecting the
                    ' whole range. Any failure is logged rather than thrown, and the saved
                    ' selection is kept when it fails.
                    _powerPointNavigator.BringToView(_preHighlightSelection(1))
                    _preHighlightSelection.Select()
                    _preHighlightSelection = Nothing
                End If
            Catch ex As Exception
                Log.Error("Error Restoring Selection after highlighting a shape", ex)
            End Try
        End Sub
#End Region

    End Class
End Namespace
