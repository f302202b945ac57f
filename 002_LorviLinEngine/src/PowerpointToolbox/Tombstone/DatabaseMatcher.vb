Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository.Tombstone

Namespace PowerpointToolbox.Tombstone
    ''' <summary>
    ''' Provides tombstones for a particular installation
    ''' </summary>
    Friend Class DatabaseMatcher
        Private ReadOnly _tombstonesFolderInLocal As DirectoryInfo

        Public Sub New(tombstonesFolderInLocal As DirectoryInfo)
            _tombstonesFolderInLocal = tombstonesFolderInLocal
        End Sub

        ''' <summary>
        ''' for good coding practices, only make a public function for it that passes everything in.
        '''         also, here we only pass the names of the databases needed for each folder instead of the entire databases
        ''' </summary>
        Public Function GetDatabases(databasesInLibrary As List(Of ITombstoneDatabase),
                                     databasesInConfigFolder As List(Of String), databasesInLocalFolder As List(Of String)) As List(Of ITombstoneDatabase)

            ' This is taken from the library list only, so databases built from config or local
            ' names are never deleted here.
            Dim libraryDatabasesToRemove As List(Of ITombstoneDatabase) = GetDeletedLibraryDatabases(databasesInLibrary)

            Dim allDatabases = New List(Of ITombstoneDatabase)
            allDatabases.AddRange(databasesInLibrary)

            AddConfigOrLocalDatabases(allDatabases, databasesInConfigFolder)
            AddConfigOrLocalDatabases(allDatabases, databasesInLocalFolder)

            ' This runs after the merge, so a library entry with no versions is dropped even when
            ' config or local folders also list it.
            RemoveDatabases(allDatabases, libraryDatabasesToRemove)

            Return allDatabases
        End Function

        Private Shared Function GetDeletedLibraryDatabases(databases As List(Of ITombstoneDatabase)) As List(Of ITombstoneDatabase)
            '' These are databases that have no version available in the library. They are either too recent to be used in this installation or too old and are no longer needed.
            Return databases.Where(Function(db) Not db.SqliteVersionsInLibrary.Any()).ToList()
        End Function

        Private Shared Sub AddConfigOrLocalDatabases(allDatabases As IList(Of ITombstoneDatabase), configOrLocalDatabaseNames As IEnumerable(Of String))
            For Each configOrLocalDatabaseName As String In configOrLocalDatabaseNames
                ' Throws if two entries share a name. A name found in both config and local lists
                ' is built once; the second pass finds it and only marks it as local.
                Dim databaseFromLibrary = allDatabases.SingleOrDefault(Function(db) db.Name = configOrLocalDatabaseName)
                If databaseFromLibrary Is Nothing Then
                    '' If it does not yet exist we add it. 
                    databaseFromLibrary = DatabaseFinder.BuildDatabase(configOrLocalDatabaseName)
                    allDatabases.Add(databaseFromLibrary)
                End If
                '' otherwise we should only updatethe AvailableLocally
                '' no need to process the case where it does not exist in both the database and the config
                '' because in this function we only process those that exist
                databaseFromLibrary.AvailableLocally = True
            Next
        End Sub

        ''' <summary>
        ''' ByRef is needed because Except returns a new list; without it the caller's list would
        ''' keep the removed entries.
        ''' </summary>
        Private Sub RemoveDatabases(ByRef databases As List(Of ITombstoneDatabase), databasesToRemove As List(Of ITombstoneDatabase))

            For Each database As ITombstoneDatabase In databasesToRemove
                ' Each local copy is a folder named after the database; a missing folder is
                ' skipped.
                Dim databasePath = Path.Combine(_tombstonesFolderInLocal.FullName, database.Name)
                If Directory.Exists(databasePath) Then
                    Log.Info($"Deleting tombstone database in {databasePath}")
                    Dim di As New DirectoryInfo(databasePath)
                    di.TrySaferDeleteFolderAndContent()
                End If
            Next

            databases = databases.Except(databasesToRemove).ToList
        End Sub


    End Class

End Namespace
