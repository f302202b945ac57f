' Scrolls the active PowerPoint window with the arrow keys while zoomed in beyond 100 percent, two
' scroll units per press. Move returns True only when the key was used, which the keyboard hook
' takes as the signal to swallow it. Vertical moves compare the slide index before and after and
' undo the scroll when it crossed to another slide, so scrolling stays within the current slide.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Logging

Namespace PowerPoint.Studio.MoveOnSlides.Keyboard
Public Class KeyboardMoveHelper

    Private Const StepSize As Integer = 2

    Public Shared Function Move(key As System.Windows.Forms.Keys) As Boolean
        Dim app = Engine.PowerPoint.Application
        Dim activeWindow = app.ActiveWindow
        Dim currentView As View = activeWindow.View
        Dim zoom = currentView.Zoom
        ' At 100 percent or less the key is left for PowerPoint to handle.
        If zoom > 100 Then
            Return Scroll(key, activeWindow)
        End If
        Return False
    End Function

    Private Shared Function Scroll(key As System.Windows.Forms.Keys, activeWindow As DocumentWindow) As Boolean

        Dim precedentSlideIndex = MoveHelper.TryGetSlideIndex(activeWindow)

        Select Case key
            Case System.Windows.Forms.Keys.Up
                ScrollUp(activeWindow)

                Dim nextSlideIndex = MoveHelper.TryGetSlideIndex(activeWindow)
                ' Example: pressing Up at the top of slide 3 shows slide 2, so an equal downward
                ' scroll returns to slide 3; if either index is unavailable, nothing is undone.
                If precedentSlideIndex.HasValue And nextSlideIndex.HasValue AndAlso
                   precedentSlideIndex <> nextSlideIndex Then
                    ScrollDown(activeWindow)
                End If

                Return True

            Case System.Windows.Forms.Keys.Down
                ScrollDown(activeWindow)

                Dim nextSlideIndex = MoveHelper.TryGetSlideIndex(activeWindow)
                If precedentSlideIndex.HasValue And nextSlideIndex.HasValue AndAlso
                   precedentSlideIndex <> nextSlideIndex Then
                    ScrollUp(activeWindow)
                End If

                Return True

            Case System.Windows.Forms.Keys.Left
                ScrollLeft(activeWindow)
                Return True

            Case System.Windows.Forms.Keys.Right
                ScrollRight(activeWindow)
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Shared Sub ScrollRight(activeWindow As DocumentWindow)
        activeWindow.SmallScroll(ToRight:=StepSize)
    End Sub

    Private Shared Sub ScrollLeft(activeWindow As DocumentWindow)
        activeWindow.SmallScroll(ToLeft:=StepSize)
    End Sub

    Private Shared Sub ScrollDown(activeWindow As DocumentWindow)
        ' The first positional argument of SmallScroll is Down.
        activeWindow.SmallScroll(StepSize)
    End Sub

    Private Shared Sub ScrollUp(activeWindow As DocumentWindow)
        activeWindow.SmallScroll(Up:=StepSize)
    End Sub
End Class
End Namespace
