' A source for the current time, given as a Date.
Namespace LibraryV2.Storage.Synchronization

    Public Interface ITimeProvider

        ReadOnly Property CurrentTime As Date

    End Interface

End Namespace
