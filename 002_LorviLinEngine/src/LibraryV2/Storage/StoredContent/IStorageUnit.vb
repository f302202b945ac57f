' A storage unit's name, structured distant path and dummy flag.
Imports LorviLin.Common.Helpers

Namespace LibraryV2.Storage.StoredContent

    Public Interface IStorageUnit

        ReadOnly Property Name As String
        ReadOnly Property DistantPath As StructuredPath
        ReadOnly Property IsDummy As Boolean

    End Interface

End Namespace
