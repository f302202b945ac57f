' Base class for persisting an object in one directory, either as a BinaryFormatter file or as a
' versioned JSON file. Subclasses write through SerializeAsBinary and SerializeAsJson, which use
' the file names given at construction. Reading goes through the shared Load, which decides by
' file timestamps which file to deserialize and uses the deserializer delegates the caller
' supplies. When Load picks the binary file, it deletes the JSON file first.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Serialization

Namespace Tools.Serialization
    Public MustInherit Class BaseSerializationPersistence
        Private ReadOnly _saveDirectoryPath As String
        Private ReadOnly _binFileName As String
        Private ReadOnly _jsonFileName As String

        Public Sub New(saveDirectoryPath As String, binFileName As String, Optional jsonFileName As String = Nothing)
            _saveDirectoryPath = saveDirectoryPath
            _binFileName = binFileName
            _jsonFileName = jsonFileName
        End Sub

        Public Function GetBinaryFilePath() As String
            Return GetFilePath(_saveDirectoryPath, _binFileName)
        End Function

        Public Function GetJsonFilePath() As String
            ' When no JSON file name was given, Path.Combine receives Nothing and throws
            ' ArgumentNullException. JSON paths therefore need a name at construction.
            Return GetFilePath(_saveDirectoryPath, _jsonFileName)
        End Function

        Protected Shared Function GetFilePath(directoryPath As String, fileName As String) As String
            Return Path.Combine(directoryPath, fileName)
        End Function

        ''' <summary>
        ''' Load is shared and takes the directory and file names as parameters; it never reads the
        ''' instance fields.
        ''' </summary>
        Protected Shared Function Load(Of T)(directoryPath As String,
                                             jsonFileName As String,
                                             binFileName As String,
                                             jsonDeserializer As Func(Of String, T),
                                             binaryDeserializer As Func(Of String, T)
                                            ) As T
            Log.Info($"Loading {GetType(T).Name} Object")

            Dim jsonStylesFilePath = GetFilePath(directoryPath, jsonFileName)
            Dim binaryStyleFilePath = GetFilePath(directoryPath, binFileName)

            Dim result As T
            If ShouldLoadStylesFromJsonFile(jsonStylesFilePath, binaryStyleFilePath) Then
                result = jsonDeserializer.Invoke(jsonStylesFilePath)
            Else
                ' The JSON file is removed so an outdated JSON cannot be chosen by a later Load.
                ' After that, only the binary file remains.
                LorviLin.Common.FileIO.FileDeleter.SaferDelete(jsonStylesFilePath)
                result = binaryDeserializer.Invoke(binaryStyleFilePath)
            End If

            Log.Info($"Loading {GetType(T).Name} Object: Success")
            Return result
        End Function

        ''' <summary>
        ''' JSON wins if it exists and the binary file is missing or was written no more than one
        ''' minute after the JSON. Example: JSON at 10:00:00 and binary at 10:00:45 gives 10:01:00
        ''' &gt;= 10:00:45, so JSON is loaded. Binary at 10:01:30 means the binary file is loaded.
        ''' </summary>
        Protected Shared Function ShouldLoadStylesFromJsonFile(jsonFilePath As String, binaryFilePath As String) As Boolean
            Dim fiJson As New FileInfo(jsonFilePath)
            Dim fiBin As New FileInfo(binaryFilePath)

            If Not fiJson.Exists Then Return False

            Dim minJsonDate As Date = fiJson.LastWriteTimeUtc.AddMinutes(1)
            Return (Not fiBin.Exists OrElse Date.Compare(minJsonDate, fiBin.LastWriteTimeUtc) >= 0)
        End Function

        Protected Sub SerializeAsBinary(data As Object)
            ' FileMode.Create creates the file or truncates an existing one. The directory must
            ' already exist.
            Using fs As New FileStream(GetBinaryFilePath, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
                Dim bf As New BinaryFormatter()
                bf.Serialize(fs, data)
            End Using
        End Sub

        Protected Sub SerializeAsJson(data As Object)
            Dim jss As New JsonFileSerializationService()
            jss.SaveTo(data, GetJsonFilePath())
        End Sub

        Public Shared Function DeserializeFromBinary(Of T)(binFilePath As String) As T
            ' FileMode.Open throws FileNotFoundException when the file is missing, and Load does
            ' not catch it.
            Using fs As New FileStream(binFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim bf As New BinaryFormatter()
                Return CType(bf.Deserialize(fs), T)
            End Using
        End Function

        ''' <summary>
        ''' T must derive from ConfigurationVersionDTO.
        ''' </summary>
        Protected Shared Function DeserializeFromJson(Of T As ConfigurationVersionDTO)(jsonFilePath As String) As T
            Dim jss As New JsonFileSerializationService()
            Return jss.LoadVersionedJsonFrom(Of T)(jsonFilePath)
        End Function
    End Class
End Namespace
