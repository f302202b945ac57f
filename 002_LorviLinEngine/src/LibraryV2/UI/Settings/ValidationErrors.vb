Namespace LibraryV2.UI.Settings

    ''' <summary>
    ''' Holds one message per property name. Every Clear or Set invokes the change callback.
    ''' </summary>
    Public Class ValidationErrors
        Public Sub New(signalErrorsChanged As Action)
            _SignalErrorsChanged = signalErrorsChanged
            _Errors = New Dictionary(Of String, String)
        End Sub

        Sub Clear(propertyName As String)
            ' Removing a name that has no error is harmless, but it still signals a change.
            Errors.Remove(propertyName)
            SignalErrorsChanged.Invoke()
        End Sub

        Sub [Set](propertyName As String, errorMessage As String)
            Errors(propertyName) = errorMessage
            SignalErrorsChanged.Invoke()
            ' Set always throws after recording and signalling, so callers receive the message as
            ' an exception.
            Throw New Exception(errorMessage)
        End Sub

        Public ReadOnly Property Errors As Dictionary(Of String, String)

        Private ReadOnly Property SignalErrorsChanged As Action
    End Class
End Namespace
