' Holds the user's default layout conversions as one shared instance, kept as XML in a file named
' Migration under the slide-migration user directory. GetInstance loads that file on first use. If
' loading yields Nothing, it creates an empty default and writes it to disk at once, so the file
' exists afterwards. Every change made through ReplacePreferedConversion is saved immediately,
' overwriting the whole file.
Imports System.IO
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.SlideConverter.Tools

Namespace PowerPoint.SlideConverter.Models
    <Serializable, SerializedIn("User configuration", Method.Xml, "")>
    Public Class MigrationOptions
        ''' <summary>
        ''' Set by the first GetInstance call and returned by every later call.
        ''' </summary>
        Private Shared _instance As MigrationOptions
        ''' <summary>
        ''' The storage file name carries no extension.
        ''' </summary>
        Private Shared ReadOnly StorageFileFullName As String = Path.Combine(Global.LorviLin.Common.Config.FileSystem.PowerPointSlideMigrationUserDirectory.FullName,
                                                                             "Migration")

        Public Property DefaultLayoutConversions As DefaultLayoutConversions = New DefaultLayoutConversions()

        Public Shared Function GetInstance() As MigrationOptions
            If _instance Is Nothing Then
                _instance = Load(StorageFileFullName)
            End If

            ' Reached when Load returned Nothing, meaning the file was missing or could not be
            ' deserialized.
            If _instance Is Nothing Then
                _instance = CreateDefaultMigration()
            End If

            Return _instance
        End Function

        Public Sub ReplacePreferedConversion(sourceFullName As String, targetFullName As String)
            DefaultLayoutConversions.Update(sourceFullName, targetFullName)
            Save(StorageFileFullName)
        End Sub

        Public Shared Function Load(loadPath As String) As MigrationOptions
            ' Any exception, whether a missing file, malformed XML or a different root type, is
            ' logged and turned into Nothing instead of propagating.
            Try
                Log.Info($"Slide Migration : deserializing migration at {loadPath}")
                Using file As New FileStream(loadPath, FileMode.Open, FileAccess.Read)
                    Dim migrationOptions As MigrationOptions =
                        CType(CreateSerializer().Deserialize(file), MigrationOptions)
                    Log.Info($"Slide Migration : finished deserializing migration at {loadPath}")
                    Return migrationOptions
                End Using
            Catch ex As Exception
                Log.Error($"Slide Migration : problem deserializing migration at {loadPath}, did not load it.",
                          ex)
                Return Nothing
            End Try
        End Function

        Public Sub Save(savePath As String)
            Log.Info($"Slide Migration : serializing migration to {savePath}")

            ' Unlike Load, this catches nothing, so write errors reach the caller.
            ' StreamWriter(path) replaces any existing file content.
            Using sw As New StreamWriter(savePath)
                CreateSerializer().Serialize(sw, Me)
            End Using

            Log.Info($"Slide Migration : finished serializing migration")
        End Sub

        Private Shared Function CreateDefaultMigration() As MigrationOptions
            Dim migration As New MigrationOptions()
            migration.Save(StorageFileFullName)
            Return migration
        End Function

        Private Shared Function CreateSerializer() As XmlSerializer
            ' A fresh serializer is built on each call. XmlSerializer handles only public members,
            ' such as DefaultLayoutConversions.
            Return New XmlSerializer(GetType(MigrationOptions))
        End Function
    End Class
End Namespace
