Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports LorviLin.Common
Imports LorviLin.Common.Extensions

Namespace Config.UpdateSystem.Controllers.BackendControllers

    Public Class CustomizationPacker

        ''' <summary>
        ''' Matches lock-file names such as "~$Deck.pptx"; the "\$" is a literal dollar sign.
        ''' </summary>
        Friend Const LorviLinTemporaryTemplatePotxPattern As String = "~\$(.*)\.(potx|pptx)"

        Private ReadOnly _customization As Customization
        Private ReadOnly _configFolder As DirectoryInfo


        Public Sub New(customization As Customization, configFolder As DirectoryInfo)
            _customization = customization
            _configFolder = configFolder
        End Sub

        Public Sub PackConfig(outputFile As String)
            Using stream = New FileStream(outputFile, FileMode.OpenOrCreate, FileAccess.Write)
                ' The header goes first, so the archive's bytes follow it in the same file.
                CustomizationHeaderHelper.CreateHeader(_customization, stream)
                ' leaveOpen is True so closing the archive leaves the stream for the outer Using
                ' to close; entry names are UTF-8.
                Using archive = New ZipArchive(stream, ZipArchiveMode.Create, True, Encoding.UTF8)
                    PackConfig(archive)
                End Using
            End Using
        End Sub

        Friend Sub PackConfig(archive As ZipArchive)
            If Not _customization.ContainsCustomizationParts Then
                AddEntireFolder(archive, _configFolder)
            Else
                AddSelectedCustomizationParts(archive)
            End If
            ' Top-level files are packed in both cases, because neither branch adds them.
            PackFiles(archive, _configFolder)
        End Sub

        Private Sub AddSelectedCustomizationParts(archive As ZipArchive)
            For Each customizationPart In _customization.CustomizationParts
                customizationPart.Pack(archive)
            Next
        End Sub

        Private Shared Sub AddEntireFolder(archive As ZipArchive, configFolder As DirectoryInfo)
            ' Version-control data is kept out of the package.
            Dim folders = configFolder.EnumerateDirectories().Where(Function(folder) folder.Name <> ".git")
            For Each folder In folders
                ' The "name/" prefix keeps each entry's path relative to the config folder.
                archive.RecursivelyZipDirectory(folder, folder.Name + "/", CompressionLevel.NoCompression, True, New List(Of String) From {LorviLinTemporaryTemplatePotxPattern})
            Next
        End Sub

        Private Shared Sub PackFiles(archive As ZipArchive, configFolder As DirectoryInfo)
            Dim files = configFolder.GetFiles("*", SearchOption.TopDirectoryOnly)
            For Each file In files
                archive.CreateEntryFromFileOrThrow(file.FullName, file.Name, CompressionLevel.NoCompression)
            Next
        End Sub

    End Class

End Namespace
