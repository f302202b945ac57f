' Gathers customizations for the update system: it reads the subfolders of the pending updates
' folder, leaving out the download folder, requires their names to be the integers 1 to N, loads
' them in that order and keeps those whose client code matches this client. It also loads the
' customization in the config folder and marks it as installed.
Imports LorviLin.Common
Imports LorviLin.Common.Enumerations
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Config
Imports LorviLin.Common.Logging

Namespace Config.UpdateSystem

    Public Class CustomizationRetrievalService
        Implements ICustomizationRetrievalService

        Public Function GetOrderedCustomizationsReadyToInstall() As List(Of Customization) Implements ICustomizationRetrievalService.GetOrderedCustomizationsReadyToInstall
            Log.Info("[ConfigUpdate] Get downloaded and ready to install updates: start")

            Dim separateDownloadInProgressFolder As New Dictionary(Of Integer, IO.DirectoryInfo)()

            ' Each folder name must parse as an integer. Dictionary.Add throws on a repeated key,
            ' so folders named "01" and "1", which both parse to 1, make the call fail.
            For Each downloadFolder As IO.DirectoryInfo In GetPendingUpdateFoldersExceptDownloadFolder()
                Dim customizationVersion As Integer
                If Not Integer.TryParse(downloadFolder.Name, customizationVersion) Then
                    Throw New Exception("[ConfigUpdate] Invalid folder name found inside the pending updates folder")
                End If
                separateDownloadInProgressFolder.Add(customizationVersion, downloadFolder)
            Next

            Dim orderedCustomizationFolders As New List(Of IO.DirectoryInfo)()
            Dim nbOfDocs As Integer = separateDownloadInProgressFolder.Count
            ' The names must form 1..N with no gaps. For example, folders 1, 2 and 4 give a count
            ' of 3, key 3 is missing, and the method throws.
            For i As Integer = 1 To nbOfDocs
                If Not separateDownloadInProgressFolder.ContainsKey(i) Then
                    Throw New CustomizationException("[ConfigUpdate] Folder names not valid inside the pending updates folder")
                Else
                    orderedCustomizationFolders.Add(separateDownloadInProgressFolder(i))
                End If
            Next

            ' Order is kept from the loop above. A load that returns Nothing is caught by the
            ' null-conditional operator and filtered out in the same way as a customization for
            ' another client.
            Dim orderCustomizations = orderedCustomizationFolders.Select(Function(d) Customization.Load(d)).Where(Function(c) c?.ClientCode = ClientSettings.ClientSettingsHelper.GetClientCode()).ToList()

            If orderCustomizations.Any(Function(c) c Is Nothing) Then
                Throw New CustomizationException("[ConfigUpdate] Cannot load customization from pending updates folder")
            End If

            Log.Info("[ConfigUpdate] Get downloaded Update: " & orderCustomizations.Count & " customization found")

            Return orderCustomizations
        End Function

        Private Shared Function GetPendingUpdateFoldersExceptDownloadFolder() As IEnumerable(Of IO.DirectoryInfo)
            If Not FileSystem.PendingUpdates.Exists Then
                Return New List(Of IO.DirectoryInfo)
            End If

            ' If the pending updates folder does not exist, an empty list is returned. Otherwise
            ' the download folder is excluded by comparing names only.
            Return FileSystem.PendingUpdates.EnumerateDirectories().Where(Function(d) d.Name <> FileSystem.GetOrCreateDownload.Name)
        End Function

        Public Function GetInstalledUpdate() As Customization Implements ICustomizationRetrievalService.GetInstalledUpdate
            ' Load may return Nothing, so the status is only set when a customization was actually
            ' read.
            Dim customization As Customization = Customization.Load(FileSystem.ConfigFolder)

            If customization IsNot Nothing Then
                customization.Status = UpdateInfoStatus.Installed
            End If

            Return customization
        End Function
    End Class

End Namespace
