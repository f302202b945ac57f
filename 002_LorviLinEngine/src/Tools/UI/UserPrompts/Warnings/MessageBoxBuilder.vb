' Collects a title, a message, the button labels and the cancel-default flag, then builds a themed
' MessageBox from them. Callers start with ResetUserMessage, then call the setters in any order,
' then call GetResult.
Imports System
Imports System.Windows.Controls

Namespace Tools.UI.UserPrompts.Warnings

    Public Class MessageBoxBuilder

        Private _title As String
        Private _message As String
        Private _labelYes As String
        Private _isCancelDefaultButton As Boolean
        Private _labelCancel As String
        Private _labelNo As String

        ''' <summary>
        ''' Sets the texts and puts every label back to empty and the flag back to False, so no
        ''' state from a previous box remains.
        ''' </summary>
        Sub ResetUserMessage(ByVal message As String, ByVal title As String)
            _title = title
            _message = message
            _labelYes = ""
            _isCancelDefaultButton = False
            _labelCancel = ""
            _labelNo = ""
        End Sub

        Sub SetLabelConfirmation(ByVal labelYes As String)
            _labelYes = labelYes
        End Sub

        Sub SetLabelCancel(ByVal labelCancel As String)
            _labelCancel = labelCancel
        End Sub

        Sub SetLabelAlternative(ByVal labelNo As String)
            _labelNo = labelNo
        End Sub

        Sub SetCancelAsDefaultButton(isCancelDefaultButton As Boolean)
            _isCancelDefaultButton = isCancelDefaultButton
        End Sub

        Public Function GetResult() As LorviLinTheme.Windows.Message.MessageBox
            ' Each call builds a new box. The alternative label is passed before the cancel label.
            Return New LorviLinTheme.Windows.Message.MessageBox(_title, _message, _labelYes, _labelNo, _labelCancel, _isCancelDefaultButton)
        End Function

    End Class

End Namespace
