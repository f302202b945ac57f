' Resolves the per-user content folder once and hands out fixed subfolders of it for the
' PowerPoint, Excel and Word library caches, tombstones and the default library. The folder comes
' from the effective ContentLocation setting with environment variables expanded, or else from a
' Content folder under the user folder. Each directory property goes through
' FileSystem.EnsureFolderIsCreated on every read. AllCachePaths and GetLibraryCacheDirectory are
' both built from those same getters, so asking for one cache also touches the other two.
Imports System.IO
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.Tools.Extensions

Namespace Config.LocalSettings
    Friend Class LocalContentManager
        Implements ILocalContentManager
        ''' <summary>
        ''' Set only in the constructor, so a later change of ContentLocation is not seen by an
        ''' instance that already exists.
        ''' </summary>
        Private ReadOnly _usedContentPath As String

        Public Sub New()
            Dim contentLocation = EffectiveSettings.EffectiveSettings.Instance.ContentLocation
            ' A blank or whitespace-only setting counts as unset. For example,
            ' "%LOCALAPPDATA%\Content" becomes the expanded absolute path, while a variable
            ' Windows does not know is left in the text as written.
            If Not String.IsNullOrWhiteSpace(contentLocation) Then
                _usedContentPath = Environment.ExpandEnvironmentVariables(contentLocation)
            Else
                _usedContentPath = Path.Combine(FileSystem.LorviLinUserFolder.FullName, "Content")
            End If
        End Sub

        Public ReadOnly Property AllCachePaths As IEnumerable(Of StructuredPath) Implements ILocalContentManager.AllCachePaths
            Get
                ' A new list on every read, always in the order PowerPoint, Excel, Word, each
                ' converted with ToStructuredPath.
                Return New List(Of StructuredPath) From {
                    LibraryCachePowerpointDirectory.ToStructuredPath(),
                    LibraryCacheExcelDirectory.ToStructuredPath(),
                    LibraryCacheWordDirectory.ToStructuredPath()
                }
            End Get
        End Property

        Public ReadOnly Property LibraryCachePowerpointDirectory As DirectoryInfo Implements ILocalContentManager.LibraryCachePowerpointDirectory
            Get
                ' The PowerPoint cache uses the unsuffixed "LibraryCache" folder name, while Excel
                ' and Word get their own suffixed folders beside it.
                Return FileSystem.EnsureFolderIsCreated(Path.Combine(_usedContentPath, "LibraryCache"))
            End Get
        End Property

        Public ReadOnly Property LibraryCacheExcelDirectory As DirectoryInfo Implements ILocalContentManager.LibraryCacheExcelDirectory
            Get
                Return FileSystem.EnsureFolderIsCreated(Path.Combine(_usedContentPath, "LibraryCacheExcel"))
            End Get
        End Property

        Public ReadOnly Property LibraryCacheWordDirectory As DirectoryInfo Implements ILocalContentManager.LibraryCacheWordDirectory
            Get
                Return FileSystem.EnsureFolderIsCreated(Path.Combine(_usedContentPath, "LibraryCacheWord"))
            End Get
        End Property

        Public ReadOnly Property TombstoneDirectory As DirectoryInfo Implements ILocalContentManager.TombstoneDirectory
            Get
                Return FileSystem.EnsureFolderIsCreated(Path.Combine(_usedContentPath, "Tombstones"))
            End Get
        End Property

        Public ReadOnly Property DefaultLibraryDirectory As DirectoryInfo Implements ILocalContentManager.DefaultLibraryDirectory
            Get
                Return FileSystem.EnsureFolderIsCreated(Path.Combine(_usedContentPath, "DefaultLibrary"))
            End Get
        End Property

        Public Function GetLibraryCacheDirectory(applicationType As OfficeAppType?) As DirectoryInfo Implements ILocalContentManager.GetLibraryCacheDirectory
            ' Rebuilt on every call, and building it evaluates all three cache getters before the
            ' lookup happens.
            Dim appCacheDirectories = New Dictionary(Of OfficeAppType, DirectoryInfo) From {
                {OfficeAppType.PowerPoint, LibraryCachePowerpointDirectory},
                {OfficeAppType.Excel, LibraryCacheExcelDirectory},
                {OfficeAppType.Word, LibraryCacheWordDirectory}
            }

            ' Nothing, or an OfficeAppType other than the three mapped ones, is logged and then
            ' rejected with NotSupportedException instead of returning Nothing. For example, a
            ' call with Nothing logs "GetLibraryCacheDirectory was called with no application
            ' type".
            If Not applicationType.HasValue OrElse Not appCacheDirectories.ContainsKey(applicationType.Value) Then
                Dim type = If(applicationType.HasValue, $"unmanaged application type: {applicationType.Value}", "no application type")
                Log.Error($"{NameOf(GetLibraryCacheDirectory)} was called with {type}")
                Throw New NotSupportedException()
            End If

            Return appCacheDirectories(applicationType.Value)
        End Function


    End Class

End Namespace
