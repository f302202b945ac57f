' Inserter contract reduced to a single parameterless Insert operation.
Namespace LibraryV2.Insert
    Public Interface IItemsInserter
        Sub Insert()
    End Interface
End Namespace
