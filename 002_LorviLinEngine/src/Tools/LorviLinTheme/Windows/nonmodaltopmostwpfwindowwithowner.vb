' Topmost, non-modal WPF window tied to one PowerPoint document window. It listens to PowerPoint
' window activation, deactivation and selection events, and to its own deactivation. It restores
' itself when its owner window becomes active. When another window becomes active, or the window
' loses focus to something other than its owner, it minimizes unless it is itself the foreground
' window.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Exceptions
Imports System.Windows
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.LorviLinTheme.Windows

    Public Class NonModalTopMostWpfWindowWithOwner
        Inherits WpfWindow

        Private WithEvents _application As MsPowerPoint.Application
        Private ReadOnly _ownerHandle As IntPtr

        Private ReadOnly _owner As MsPowerPoint.DocumentWindow

        ''' <summary>
        ''' Throws if no owner document window is given, because every event handler compares
        ''' against it.
        ''' </summary>
        Protected Sub New(application As MsPowerPoint.Application, owner As MsPowerPoint.DocumentWindow)
            _application = application
            _owner = owner
            If owner Is Nothing Then
                Throw New ErrorMessageException(Messages.PowerPoint.WrongPptView)
            End If

            ' The owner's native handle is kept for foreground checks when this window loses
            ' focus.
            Me._ownerHandle = New IntPtr(owner.HWND)

            Me.Topmost = True
            Me.HideMinimizeAndMaximizeButtons()
        End Sub

        Private Sub OnOwnerActivated(presentation As MsPowerPoint.Presentation, documentWindow As MsPowerPoint.DocumentWindow) Handles _application.WindowActivate
            If documentWindow Is _owner Then
                restore()
            ElseIf Not IsForegroundWindow(Me.GetWindowHandle()) Then
                minimize()
            End If
        End Sub

        Private Sub OnOwnerDeactivated(presentation As MsPowerPoint.Presentation, documentWindow As MsPowerPoint.DocumentWindow) Handles _application.WindowDeactivate
            ' Deactivation of PowerPoint windows other than the owner is ignored here.
            If Not documentWindow Is _owner Then
                Return
            End If

            If IsForegroundWindow(Me.GetWindowHandle()) Then
                Return
            End If

            minimize()
        End Sub

        Private Sub OnWindowSelectionChanged(sel As MsPowerPoint.Selection) Handles _application.WindowSelectionChange
            ' On any selection change, the window is restored only if the active window is the
            ' owner; in every other case it is minimized.
            Dim activeWindow As MsPowerPoint.DocumentWindow = _application.TryGetActiveWindow()
            If activeWindow Is _owner Then

                restore()
            Else
                minimize()
            End If
        End Sub

        Private Sub OnSlideSelectionChanged(slideRange As MsPowerPoint.SlideRange) Handles _application.SlideSelectionChanged
            Dim activeWindow As MsPowerPoint.DocumentWindow = _application.TryGetActiveWindow()
            If activeWindow Is _owner Then
                restore()
            Else
                minimize()
            End If
        End Sub

        Private Sub OnMeDeactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
            ' Losing focus to the owner window keeps this window shown; losing it to any other
            ' window minimizes it.
            If IsForegroundWindow(_ownerHandle) Then
                restore()
            ElseIf Not IsForegroundWindow(Me.GetWindowHandle()) Then
                minimize()
            End If
        End Sub

        Private Sub restore()
            Me.WindowState = WindowState.Normal
        End Sub

        Private Sub minimize()
            Me.WindowState = WindowState.Minimized
        End Sub

        Private Shared Function IsForegroundWindow(windowHandle As IntPtr) As Boolean
            ' Compares the handle with the system foreground window handle.
            Return NativeAPI.GetForegroundWindow() = windowHandle
        End Function

    End Class

End Namespace
