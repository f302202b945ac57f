Imports LorviLin.Common.Exceptions

Namespace PowerpointToolbox.Tombstone
    ''' <summary>
    ''' Notes which libraries hold each tombstone database while the databases are found: a name
    ''' held by several libraries cannot be told apart.
    ''' </summary>
    Friend Class DatabaseDuplicateDetector
        Private ReadOnly _librariesByDatabase As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

        Public Sub AddDatabase(databaseName As String, libraryName As String)
            Dim libraries As List(Of String) = Nothing
            If Not _librariesByDatabase.TryGetValue(databaseName, libraries) Then
                libraries = New List(Of String)
                _librariesByDatabase.Add(databaseName, libraries)
            End If
            libraries.Add(libraryName)
        End Sub

        Public ReadOnly Property DuplicatedDatabases As List(Of String)
            Get
                Return _librariesByDatabase.Where(Function(kvp) kvp.Value.Count > 1).Select(Function(kvp) kvp.Key).ToList()
            End Get
        End Property

        Public Sub ThrowIfDuplicatesFound()
            Dim duplicates = _librariesByDatabase.Where(Function(kvp) kvp.Value.Count > 1).ToList()
            If Not duplicates.Any() Then Return
            Dim details = String.Join("; ", duplicates.Select(Function(kvp) $"{kvp.Key} ({String.Join(", ", kvp.Value)})"))
            Throw New ErrorMessageException($"Tombstone databases found in several libraries: {details}")
        End Sub
    End Class
End Namespace
