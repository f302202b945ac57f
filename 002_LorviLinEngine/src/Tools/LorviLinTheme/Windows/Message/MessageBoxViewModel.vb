' Carries a message box's text, its cancel, confirm and alternative button view models, and the
' choice the user made. When no choice was recorded, UserChoice reports Cancellation if the cancel
' button is visible and Alternative otherwise, so a dismissed box still yields an answer.
Namespace Tools.LorviLinTheme.Windows.Message
Public Class MessageBoxViewModel

    Private _userChoice As UserChoices?

    Public Property UserChoice As UserChoices
        Get

            If Not _userChoice.HasValue Then
                Return If(CancelButtonViewModel.IsVisible, UserChoices.Cancellation, UserChoices.Alternative)
            End If

            Return _userChoice.Value
        End Get
        Set(value As UserChoices)
            _userChoice = value
        End Set
    End Property

    Public ReadOnly Property Text As String
    Public ReadOnly Property CancelButtonViewModel As MessageBoxButtonViewModel
    Public ReadOnly Property ConfirmButtonViewModel As MessageBoxButtonViewModel
    Public ReadOnly Property AlternativeButtonViewModel As MessageBoxButtonViewModel

    Public Sub New(text As String, cancelButtonViewModel As MessageBoxButtonViewModel, confirmButtonViewModel As MessageBoxButtonViewModel, alternativeButtonViewModel As MessageBoxButtonViewModel)
        ' Writes the backing fields of the read-only auto properties, which can be assigned only
        ' in the constructor.
        _Text = text
        _CancelButtonViewModel = cancelButtonViewModel
        _ConfirmButtonViewModel = confirmButtonViewModel
        _AlternativeButtonViewModel = alternativeButtonViewModel
    End Sub

End Class
End Namespace
