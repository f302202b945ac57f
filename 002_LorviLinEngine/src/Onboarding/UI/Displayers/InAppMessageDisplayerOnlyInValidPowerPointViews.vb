' Wraps another displayer and forwards Display to it only when PowerPoint has an active document
' window whose active pane is not in slide sorter, thumbnails or outline view. CanDisplay is
' passed straight through, so it can return True while a later Display call shows nothing because
' of the current view. The view check runs at each Display call, not at construction.
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces
Imports LorviLin.Engine.Tools.Extensions

Namespace Onboarding.UI.Displayers

    Public Class InAppMessageDisplayerOnlyInValidPowerPointViews
        Implements IInAppMessageDisplayer

        Private ReadOnly _innerInAppMessageDisplayer As IInAppMessageDisplayer

        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

        ''' <summary>
        ''' The views in which the message is suppressed; any other pane view type counts as valid.
        ''' </summary>
        Private ReadOnly _invalidViewTypes As New List(Of Microsoft.Office.Interop.PowerPoint.PpViewType) From {Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewSlideSorter, Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewThumbnails, Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewOutline}

        Public Sub New(innerInAppMessageDisplayer As IInAppMessageDisplayer, application As Microsoft.Office.Interop.PowerPoint.Application)
            _innerInAppMessageDisplayer = innerInAppMessageDisplayer
            _application = application
        End Sub

        Public Sub Display(viewModel As IInAppMessageViewModel) Implements IInAppMessageDisplayer.Display
            Dim activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow = _application.TryGetActiveWindow()

            ' With no active window, such as when no presentation is open, the message is silently
            ' dropped.
            If activeWindow Is Nothing Then
                Return
            End If

            If IsValidViewType(activeWindow.ActivePane.ViewType) Then
                _innerInAppMessageDisplayer.Display(viewModel)
            End If
        End Sub

        Private Function IsValidViewType(viewType As Microsoft.Office.Interop.PowerPoint.PpViewType) As Boolean
            Return Not _invalidViewTypes.Contains(viewType)
        End Function

        ''' <summary>
        ''' Does not check the view; callers get only the inner displayer's answer.
        ''' </summary>
        Public Function CanDisplay() As Boolean Implements IInAppMessageDisplayer.CanDisplay
            Return _innerInAppMessageDisplayer.CanDisplay()
        End Function
    End Class
End Namespace
