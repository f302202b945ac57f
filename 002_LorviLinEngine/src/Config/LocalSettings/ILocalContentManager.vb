' Friend contract for local folders. It exposes one library cache directory per Office
' application, plus tombstone and default library folders. GetLibraryCacheDirectory takes a
' nullable OfficeAppType, so Nothing is an accepted argument.
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Helpers
Imports System.IO

Namespace Config.LocalSettings
    Friend Interface ILocalContentManager

        ReadOnly Property AllCachePaths() As IEnumerable(Of StructuredPath)
        ReadOnly Property LibraryCachePowerpointDirectory() As DirectoryInfo
        ReadOnly Property LibraryCacheExcelDirectory() As DirectoryInfo
        ReadOnly Property LibraryCacheWordDirectory() As DirectoryInfo
        ReadOnly Property TombstoneDirectory() As DirectoryInfo
        ReadOnly Property DefaultLibraryDirectory() As DirectoryInfo
        Function GetLibraryCacheDirectory(applicationType As OfficeAppType?) As DirectoryInfo

    End Interface
End Namespace
