' Stores the insertion counts as a JSON file named InsertionsCounter.json inside the given cache
' folder and reads it back as a string-to-integer dictionary.
Imports System.IO
Imports LorviLin.Common.Serialization
Imports Newtonsoft.Json
Imports LorviLin.Common.Logging

Namespace LibraryV2.Storage.LocalCache
    Public Class InsertionsCounterPersistance
        Implements IInsertionsCounterPersistance

        Private Const InsertionsCounterFileName = "InsertionsCounter.json"

        Private ReadOnly _filePath As String

        Public Sub New(cacheFolder As DirectoryInfo)
            _filePath = Path.Combine(cacheFolder.FullName, InsertionsCounterFileName)
        End Sub

        Public Function Load() As IDictionary(Of String, Integer) Implements IInsertionsCounterPersistance.Load
            ' A missing file means no insertions yet, so an empty dictionary is returned; an
            ' unreadable file is not caught here, and the exception reaches the caller.
            If Not File.Exists(_filePath) Then
                Return New Dictionary(Of String, Integer)
            End If

            Dim jsonFileSerializer As New JsonFileSerializationService()
            Return jsonFileSerializer.LoadFrom(Of Dictionary(Of String, Integer))(_filePath)
        End Function

        Public Sub Save(insertionsCounter As IDictionary(Of String, Integer)) Implements IInsertionsCounterPersistance.Save
            Try
                ' The whole dictionary is written, replacing any earlier file content; failures
                ' are only logged, so the in-memory counts can run ahead of the file.
                Dim serializedData = JsonConvert.SerializeObject(insertionsCounter)

                Using writer = New StreamWriter(_filePath)
                    writer.Write(serializedData)
                End Using
            Catch ex As Exception
                Log.Error("Error while saving insertions counter", ex)
            End Try
        End Sub
    End Class
End Namespace
