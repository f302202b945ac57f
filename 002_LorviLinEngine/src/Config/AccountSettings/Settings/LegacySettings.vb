' Presents two ILegacySettings sources as one read-only view in which a value from the user source
' takes precedence over the one from the client source. LibraryRoots and RepositoryPath are each
' worked out once, on first read, through a Lazy, and the result is then reused. PowerBITimeout
' comes only from the user source and is read again on every access. Every setter throws
' NotSupportedException.
Imports LorviLin.Common
Imports LorviLin.Engine.LibraryV2.LibraryRoots

Namespace Config.AccountSettings.Settings
    Public Class LegacySettings
        Implements ILegacySettings

        Private ReadOnly _legacyUserSettings As ILegacySettings
        Private ReadOnly _legacyClientSettings As ILegacySettings
        ''' <summary>
        ''' The delegate runs on the first Value read, after the constructor has assigned both
        ''' sources. Its result is then cached for the life of the instance, even when that result
        ''' is Nothing.
        ''' </summary>
        Private ReadOnly _libraryRootsLazyInstance As New Lazy(Of List(Of LibraryRootSettings))(AddressOf GetLibraryRoots)
        Private ReadOnly _repositoryPathLazyInstance As New Lazy(Of String)(AddressOf GetRepositoryPath)

        Public Sub New(legacyUserSettings As ILegacySettings, legacyClientSettings As ILegacySettings)
            _legacyUserSettings = legacyUserSettings
            _legacyClientSettings = legacyClientSettings
        End Sub

        Public Property LibraryRoots As List(Of LibraryRootSettings) Implements ILegacySettings.LibraryRoots
            Get
                Return _libraryRootsLazyInstance.Value
            End Get
            Set(value As List(Of LibraryRootSettings))
                Throw New NotSupportedException()
            End Set
        End Property

        Public Property RepositoryPath As String Implements ILegacySettings.RepositoryPath
            Get
                Return _repositoryPathLazyInstance.Value
            End Get
            Set(value As String)
                Throw New NotSupportedException()
            End Set
        End Property

        ''' <summary>
        ''' An empty or Nothing user path falls back to the client path, so "" plus "C:\Repo" gives
        ''' "C:\Repo". A whitespace-only user path still counts as set.
        ''' </summary>
        Private Function GetRepositoryPath() As String
            Dim repositoryPath = _legacyUserSettings.RepositoryPath
            If Not String.IsNullOrEmpty(repositoryPath) Then
                Return repositoryPath
            End If
            Return _legacyClientSettings.RepositoryPath
        End Function

        Public Property PowerBITimeout As Integer? Implements ILegacySettings.PowerBITimeout
            Get
                Return _legacyUserSettings.PowerBITimeout
            End Get
            Set(value As Integer?)
                Throw New NotSupportedException()
            End Set
        End Property

        ''' <summary>
        ''' Any exception from either source is logged and turns into Nothing. Because the Lazy
        ''' caches that Nothing, the lookup is not retried.
        ''' </summary>
        Private Function GetLibraryRoots() As List(Of LibraryRootSettings)
            Try
                'Read libraries from UserSettings
                Dim libraries = _legacyUserSettings.LibraryRoots
                ' When libraries is Nothing, the null-conditional call yields Nothing instead of
                ' True, so a missing list falls through just like an empty one.
                If libraries?.Any = True Then Return libraries

                libraries = GetLegacyTeamLibraryRoots()
                If libraries?.Any = True Then Return libraries
            Catch e As Exception
                Logging.Log.Fatal("Unexpected failure", e)
            End Try
            Return Nothing ' If failure, there is no library
        End Function

        Private Function GetLegacyTeamLibraryRoots() As List(Of LibraryRootSettings)
            Dim legacylibraryRoots = _legacyClientSettings.LibraryRoots
            If legacylibraryRoots Is Nothing Then Return Nothing
            ' The Cast creates a new list. If an element is not a LibraryRootSettings, it throws
            ' inside the caller's Try.
            Return legacylibraryRoots.Cast(Of LibraryRootSettings).ToList
        End Function

    End Class
End Namespace
