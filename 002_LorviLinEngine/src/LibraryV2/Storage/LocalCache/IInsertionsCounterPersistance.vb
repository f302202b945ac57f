Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.LocalCache
    Public Interface IInsertionsCounter
        Sub IncrementCounter(storedItem As IStoredItem)
        ''' <summary>
        ''' numberOfItems caps how many item ids come back.
        ''' </summary>
        Function GetMostInserted(numberOfItems As Integer) As IEnumerable(Of String)
    End Interface

    ''' <summary>
    ''' Stores the number of insertions made by the user for each library item.
    ''' </summary>
    Public Interface IInsertionsCounterPersistance
        ''' <summary>
        ''' The dictionary maps item ids to insertion counts; Load and Save move the whole
        ''' dictionary at once.
        ''' </summary>
        Function Load() As IDictionary(Of String, Integer)
        Sub Save(insertionsCounter As IDictionary(Of String, Integer))
    End Interface
End Namespace
