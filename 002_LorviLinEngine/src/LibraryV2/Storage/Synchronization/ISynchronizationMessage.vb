' Holds a current message string and a call that replaces it.
Option Strict On
Option Explicit On

Namespace LibraryV2.Storage.Synchronization
    Public Interface ISynchronizationMessage

        Sub Replace(message As String)

        ReadOnly Property CurrentMessage As String

    End Interface
End Namespace
