' Builds the list of library content sources from two places: sources defined in effective
' settings, kept only when the user's visibility setting for their expanded path allows it, and,
' if the user enables it, subfolders of "Dynamic Libraries" in the integrator repository that hold
' both a schema file and a data file. The ribbon helpers filter that combined list by
' AddQuickAccessInRibbon. The returned sequences are lazy LINQ chains, so every call rebuilds them
' and their filters run when they are enumerated.
Imports System.IO
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings

Namespace LibraryV2.ContentSources
Public Class ContentSourceProvider
    Private Const DynamicLibrariesFolder = "Dynamic Libraries"

    Public Shared Function GetContentSources() As IEnumerable(Of ContentSource)
        Dim contentSources = GetContentSourcesFromSettings()

        If Not UserSettings.Instance.DisplayDynamicLibrariesFromCustomization Then
            Return contentSources
        End If

        ' Customization folders are appended after the settings-defined sources, so settings
        ' sources always come first.
        Return contentSources.Concat(GetContentSourcesFromCustomization())
    End Function

    Private Shared Function GetContentSourcesFromSettings() As IEnumerable(Of ContentSource)
        If EffectiveSettings.Instance.ContentSources Is Nothing Then
            Return New List(Of ContentSource)()
        End If

        ' The visibility lookup is deferred by Where and is read again on each enumeration.
        Return EffectiveSettings.Instance.ContentSources.Where(Function(cs) UserSettings.Instance.GetDynamicLibraryVisibility(cs.ExpandedPath))
    End Function

    Private Shared Function GetContentSourcesFromCustomization() As IEnumerable(Of ContentSource)
        Dim libraryFolder = New DirectoryInfo(Path.Combine(Common.Config.FileSystem.IntegratorGitRepo, DynamicLibrariesFolder))
        If Not libraryFolder.Exists Then
            ' An empty array makes the Concat in GetContentSources add nothing when the folder is
            ' missing.
            Return New ContentSource() {}
        End If

        Return libraryFolder.GetDirectories().Where(AddressOf IsValidDynamicLibraryFolder).Select(AddressOf CreateContentSourceFromLocalFolder)
    End Function

    Private Shared Function CreateContentSourceFromLocalFolder(dir As DirectoryInfo) As ContentSource
        ' AddQuickAccessInRibbon is False here, so folder-based sources never reach the ribbon
        ' lists.
        Return New ContentSource() With {
            .AddQuickAccessInRibbon = False,
            .ContentType = ContentType.DynamicLibrary,
            .FriendlyName = dir.Name,
            .Url = dir.FullName
        }
    End Function

    Private Shared Function IsValidDynamicLibraryFolder(dir As DirectoryInfo) As Boolean
        ' Each role accepts either format independently: Schema.csv with Data.xlsx passes, but
        ' Schema.xlsx on its own fails.
        Dim schemaExists = FileExists(dir, "Schema.csv") OrElse FileExists(dir, "Schema.xlsx")
        Dim dataExists = FileExists(dir, "Data.csv") OrElse FileExists(dir, "Data.xlsx")
        Return schemaExists AndAlso dataExists
    End Function

    Private Shared Function FileExists(dir As DirectoryInfo, filename As String) As Boolean
        Dim file = New FileInfo(Path.Combine(dir.FullName, filename))
        Return file.Exists
    End Function

    Public Shared Function GetContentSourcesVisibleInRibbon() As IEnumerable(Of ContentSource)
        ' Only settings-defined sources can pass this filter, because folder-based sources are
        ' always created with the flag off.
        Return GetContentSources().Where(Function(cs) cs.AddQuickAccessInRibbon)
    End Function

    Public Shared Function HasAnyContentSourcesVisibleInRibbon() As Boolean
        ' Any stops at the first match, so later sources are not evaluated.
        Return GetContentSourcesVisibleInRibbon().Any()
    End Function
End Class
End Namespace
