' Manages a single popup window attached to the current pane of the pane host. A non-fixed popup
' follows hover requests and is replaced or refreshed. A fixed popup keeps its content and is
' closed only by ClosePopup. The popup is hidden whenever the Office window is deactivated.
' ForbidNextFixingAttempt makes exactly the next ShowFixedPopup call a no-op.
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Engine.Tools.UI

Namespace Tools.LorviLinTheme.Windows.Popup
    Partial Public Class AttachedPopupWindowDisplayer

        ''' <summary>
        ''' Its CurrentPane is used as the owner each time the popup is shown.
        ''' </summary>
        Private ReadOnly _paneHost As IPaneHost
        Private _popup As AttachedPopupWindow
        ''' <summary>
        ''' One-shot flag. It is set by ForbidNextFixingAttempt and cleared by the next
        ''' ShowFixedPopup call.
        ''' </summary>
        Private _fixingForbiddenSignal As Boolean

        Public Sub New(paneHost As IPaneHost)
            _paneHost = paneHost

            AddWindowDeactivateHandler()
        End Sub

        Public Sub ShowNotFixedPopup(popupViewModelSource As IPopupViewModelSource)
            ' A missing or hidden popup is replaced by a freshly created non-fixed one.
            If _popup Is Nothing OrElse Not _popup.IsVisible Then
                CreateAndShowPopup(popupViewModelSource, False)
            Else
                ' A visible fixed popup keeps its content, so hovering elsewhere does not
                ' overwrite it.
                If _popup.Fixed Then
                    Return
                End If

                ' A visible non-fixed popup is refreshed in place rather than recreated.
                _popup.UpdateContent(GetAttachedPopupViewModel(popupViewModelSource, False))
            End If
        End Sub

        Public Sub ShowFixedPopup(popupViewModelSource As IPopupViewModelSource)
            If _fixingForbiddenSignal Then
                ' The flag is consumed here, so only one fixing attempt is skipped.
                _fixingForbiddenSignal = False
                Return
            End If

            ' Unlike ShowNotFixedPopup, an existing popup is reused even when hidden: its content
            ' is updated and it is shown again.
            If _popup Is Nothing Then
                CreateAndShowPopup(popupViewModelSource, True)
            Else
                UpdateFixedPopup(popupViewModelSource)
                ShowPopup()
            End If
        End Sub

        Private Sub CreateAndShowPopup(popupViewModelSource As IPopupViewModelSource, fixed As Boolean)
            Dim popupViewModel = GetAttachedPopupViewModel(popupViewModelSource, fixed)

            _popup = New AttachedPopupWindow(popupViewModel)

            ShowPopup()
        End Sub

        Private Sub UpdateFixedPopup(popupViewModelSource As IPopupViewModelSource)
            Dim popupViewModel = GetAttachedPopupViewModel(popupViewModelSource, True)

            _popup.UpdateContent(popupViewModel)
        End Sub

        Private Shared Function GetAttachedPopupViewModel(popupViewModelSource As IPopupViewModelSource,
                                                          fixed As Boolean) As IAttachedPopupViewModel
            Dim popupViewModel = popupViewModelSource.GetPopupViewModel()

            If fixed Then
                ' Only the fixed path goes through AsFixedPopupViewModelIfAllowed; the non-fixed
                ' path uses the source view model unchanged.
                popupViewModel = popupViewModel.AsFixedPopupViewModelIfAllowed()
            End If

            Return popupViewModel
        End Function

        Private Sub ShowPopup()
            ' When _popup is Nothing, the null-conditional comparison yields Nothing, which If
            ' treats as false.
            If _popup?.IsVisible = True Then
                Return
            End If

            Try
                ' Topmost is set only around Show, so the popup comes to the front once without
                ' staying above other windows. Any exception from showing is swallowed.
                _popup.Topmost = True
                _popup.Show(_paneHost.CurrentPane)
                _popup.Topmost = False
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' The popup is hidden when the Office window loses the focus.
        ''' </summary>
        Private Sub AddWindowDeactivateHandler()
            ' The document and window arguments are ignored, and a deactivation only hides the
            ' popup, keeping it in _popup.
            OfficeWrapper.OfficeApplication.OfficeApplicationFactory.GetCurrentApplication().AddWindowDeactivateHandler(Sub(document, window) HidePopup())
        End Sub

        Private Sub HidePopup()
            ' Hiding keeps the instance and its Fixed state. ShowFixedPopup will reuse it, while
            ' ShowNotFixedPopup will replace it.
            _popup?.Hide()
        End Sub

        Public Sub ClosePopupIfNotFixed()
            ' Fixed popups survive this call and are closed only through ClosePopup.
            If _popup?.Fixed = True Then
                Return
            End If

            ClosePopup()
        End Sub

        Public Sub ClosePopup()
            _popup?.Close()
            ' Clearing the field makes the next show request create a new window.
            _popup = Nothing
        End Sub

        Public Sub ForbidNextFixingAttempt()
            _fixingForbiddenSignal = True
        End Sub
    End Class
End Namespace
