' Reads the legacy per-user list of library roots from a JSON file and exposes it through
' ILegacySettings as read-only data. By default the file is UserLibrarySettings.json in the user
' folder. RepositoryPath and PowerBITimeout are passed through from UserSettings.Instance. Every
' setter throws NotSupportedException.
Imports System.IO
Imports Newtonsoft.Json
Imports LorviLin.Common.Config
Imports LorviLin.Engine.Config.AccountSettings.Settings
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Common.Logging

Namespace Config.LocalSettings
Public Class LegacyUserSettings
    Implements ILegacySettings

    ''' <summary>
    ''' Fixed at construction. The file is read again on every get of LibraryRoots, and nothing is
    ''' cached.
    ''' </summary>
    Private ReadOnly _userLibrarySettingsPath As String

    Public Sub New()
        Dim userFolderPath = FileSystem.LorviLinUserFolder.FullName
        _userLibrarySettingsPath = Path.Combine(userFolderPath, "UserLibrarySettings.json")
    End Sub

    Public Sub New(userLibrarySettingsPath As String)
        _userLibrarySettingsPath = userLibrarySettingsPath
    End Sub


    ''' <summary>
    ''' Never throws to the caller. It returns Nothing for a missing file, blank content, a JSON
    ''' null, or any read or parse exception (that last case is logged as an error), so callers must
    ''' treat Nothing as "no legacy roots". An empty JSON array "[]" yields an empty list rather
    ''' than Nothing.
    ''' </summary>
    Public Property LibraryRoots As List(Of LibraryRootSettings) Implements ILegacySettings.LibraryRoots
        Get
            Try
                If Not File.Exists(_userLibrarySettingsPath) Then
                    Log.Info($"Legacy library user settings '{_userLibrarySettingsPath}' not found")
                    Return Nothing
                End If
                Dim content = File.ReadAllText(_userLibrarySettingsPath)
                If String.IsNullOrWhiteSpace(content) Then
                    Log.Info($"Legacy library user settings '{_userLibrarySettingsPath}' content was null or whitespace")
                    Return Nothing
                End If

                Dim roots = JsonConvert.DeserializeObject(Of List(Of LibraryRootSettings))(content)
                If roots Is Nothing Then
                    Log.Info($"Legacy library user settings '{_userLibrarySettingsPath}' deserialized object was null")
                    Return Nothing
                End If
                ' Cast plus ToList hands back a new list, separate from the one the deserializer
                ' produced.
                Return roots.Cast(Of LibraryRootSettings)().ToList()

            Catch ex As Exception
                Log.Error($"Legacy library user settings '{_userLibrarySettingsPath}' unexpected exception, returning null", ex)
                Return Nothing
            End Try
        End Get
        Set(value As List(Of LibraryRootSettings))
            Throw New NotSupportedException()
        End Set
    End Property

    Public Property RepositoryPath As String Implements ILegacySettings.RepositoryPath
        Get
            ' Not taken from the JSON file: this is the current UserSettings singleton value, read
            ' on each get.
            Return UserSettings.Instance.LocalRepository
        End Get
        Set(ByVal value As String)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Property PowerBITimeout As Integer? Implements ILegacySettings.PowerBITimeout
        Get
            Return UserSettings.Instance.PowerBITimeout
        End Get
        Set(ByVal value As Integer?)
            Throw New NotSupportedException()
        End Set
    End Property

End Class
End Namespace
