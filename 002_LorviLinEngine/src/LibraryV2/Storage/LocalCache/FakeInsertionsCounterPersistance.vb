' Insertions-counter persistence that keeps nothing: each Load returns a new empty dictionary and
' Save discards its argument, so counts last only in memory.
Namespace LibraryV2.Storage.LocalCache
    Public Class FakeInsertionsCounterPersistance
        Implements IInsertionsCounterPersistance

        Public Function Load() As IDictionary(Of String, Integer) Implements IInsertionsCounterPersistance.Load
            Return New Dictionary(Of String, Integer)
        End Function

        Public Sub Save(insertionsCounter As IDictionary(Of String, Integer)) Implements IInsertionsCounterPersistance.Save
        End Sub
    End Class
End Namespace
