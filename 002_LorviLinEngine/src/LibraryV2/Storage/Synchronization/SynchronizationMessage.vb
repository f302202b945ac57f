Namespace LibraryV2.Storage.Synchronization
    ''' <summary>
    ''' What the synchronization is doing, for display. Replacing it with Nothing brings back the
    ''' message it started with. Each replacement calls back the owner.
    ''' </summary>
    Friend Class SynchronizationMessage
        Implements ISynchronizationMessage

        Private ReadOnly _defaultMessage As String
        Private ReadOnly _onChanged As Action

        Public Sub New(defaultMessage As String, onChanged As Action)
            _defaultMessage = defaultMessage
            _onChanged = onChanged
            CurrentMessage = defaultMessage
        End Sub

        Public ReadOnly Property CurrentMessage As String Implements ISynchronizationMessage.CurrentMessage

        Public Sub Replace(message As String) Implements ISynchronizationMessage.Replace
            _CurrentMessage = If(message, _defaultMessage)
            _onChanged?.Invoke()
        End Sub
    End Class
End Namespace
