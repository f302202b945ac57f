' Supplies the local system time through ITimeProvider, reading Now each time it is asked.
Namespace LibraryV2.Storage.Synchronization

    Public Class SystemTimeProvider
        Implements ITimeProvider

        Public ReadOnly Property CurrentTime As Date Implements ITimeProvider.CurrentTime
            Get
                Return Now
            End Get
        End Property

    End Class

End Namespace
