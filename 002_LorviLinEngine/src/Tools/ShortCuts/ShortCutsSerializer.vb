' Writes ShortCuts to an XML file and reads it back. Save logs and swallows any failure.
' Deserialize lets file and XML errors reach the caller; on success it binds the result to the
' code defaults and runs the duplicate check before returning it.
Imports System.IO
Imports System.Xml.Serialization
Imports LorviLin.Common.Logging

Namespace Tools.ShortCuts
    Public Class ShortCutsSerializer
        Implements IShortCutsSerializer
        Private ReadOnly _shortCutsDuplicateFinder As IShortCutsDuplicateFinder
        Sub New(shortCutsDuplicateFinder As IShortCutsDuplicateFinder)
            _shortCutsDuplicateFinder = shortCutsDuplicateFinder
        End Sub

        Public Sub Save(fileLocation As String, shortCuts As ShortCuts) Implements IShortCutsSerializer.Save
            Try
                Log.Info("Saving user shortcuts for category: " & shortCuts.Application.ToString)
                Dim serializer As XmlSerializer = New XmlSerializer(GetType(ShortCuts))

                ' StreamWriter creates the file or truncates an existing one, so a successful save
                ' replaces the whole previous content.
                Using writer As StreamWriter = New StreamWriter(fileLocation)
                    serializer.Serialize(writer, shortCuts)
                End Using
                Log.Info("Saving user shortcuts: success")
            Catch ex As Exception
                Log.Error("Saving user shortcuts failed", ex)
            End Try
        End Sub
        Public Function Deserialize(fileLocation As String, defaultShortCutsInCode As IReadOnlyList(Of ShortCutItem)) As ShortCuts Implements IShortCutsSerializer.Deserialize
            Dim deserializer As XmlSerializer = New XmlSerializer(GetType(ShortCuts))

            ' FileMode.Open throws when the file does not exist, and that exception is not caught
            ' here.
            Using reader As FileStream = New FileStream(fileLocation, FileMode.Open)
                Dim shortCuts As ShortCuts = CType(deserializer.Deserialize(reader), ShortCuts)
                ' The list is filtered and keys converted before the duplicate check, so the check
                ' sees the final item set.
                shortCuts.AfterDeserialize(defaultShortCutsInCode)
                _shortCutsDuplicateFinder.AssertNoDuplicates(shortCuts.ShortCutsList)
                Return shortCuts
            End Using
        End Function
    End Class
End Namespace
