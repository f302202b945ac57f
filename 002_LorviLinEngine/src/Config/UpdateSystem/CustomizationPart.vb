' Describes one folder of the installed configuration that travels inside a customization package,
' addressed by ConfigPath. Pack adds that folder to a zip archive as a directory entry. Install
' copies the unpacked folder from the pending-updates area back into the configuration folder.
' Subclasses change the install behaviour: thumbnails keep the existing destination folder, and
' templates run a template integration step after the copy.
Option Explicit On
Option Strict On

Imports System.IO.Compression
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.Templates.Backstage
Imports LorviLin.Engine.Tools

Namespace Config.UpdateSystem
<Serializable>
<SerializedIn("Content of .LorviLin files (legacy)", Method.bin)>
<SerializedIn("Content of .LorviLin files (4.2.3.0 onwards)", Method.json)>
Public Class CustomizationPart
    Public ConfigPath As String

    ''' <summary>
    ''' Marked as a compile error for direct calls; it exists for serializers that create instances
    ''' by reflection.
    ''' </summary>
    <Obsolete("For XML Serialization Only", True)>
    Public Sub New()
    End Sub

    Public Sub New(configPath As String)
        Me.ConfigPath = configPath
    End Sub

    Private ReadOnly Property InstalledPath As String
        Get
            Return IO.Path.Combine(Common.Config.FileSystem.PathToConfigFolder, ConfigPath)
        End Get
    End Property

    Protected Overridable ReadOnly Property MakeSureDestinationFolderDoesNotExists As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Substring drops the Config(False) prefix and the separator after it, so ConfigPath must
    ''' start with that prefix. A ConfigPath shorter than the prefix throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private ReadOnly Property PendingPath(partialCustomizationFolderName As String) As String
        Get
            Return IO.Path.Combine(Common.Config.FileSystem.PendingUpdates.FullName, partialCustomizationFolderName,
                                   ConfigPath.Substring(Common.Config.FileSystem.Config(False).Length + 1))
        End Get
    End Property

    ''' <summary>
    ''' Will install the customization part to the local machine from the Pending Update folder to
    ''' the Installed Configuration.
    ''' </summary>
    ''' <param name="partialCustomizationFolderName">Name of the temporary folder where the partial Customization is holded</param>
    ''' <exception cref="IO.IOException">If destination folder would still be lock </exception>
    Public Overridable Sub Install(partialCustomizationFolderName As String)
        Try
            Dim installedPathInfo = New IO.DirectoryInfo(InstalledPath)
            ' If the parent is missing, the destination cannot exist yet, so the parent is only
            ' created. Otherwise an existing destination is deleted first when the subclass asks
            ' for it.
            If Not installedPathInfo.Parent.Exists Then
                IO.Directory.CreateDirectory(installedPathInfo.Parent.FullName)
            ElseIf MakeSureDestinationFolderDoesNotExists AndAlso installedPathInfo.Exists Then
                installedPathInfo.SaferDeleteFolderAndContent()
            End If

            CommonTools.DirectoryCopy(PendingPath(partialCustomizationFolderName), InstalledPath)
            Log.Info($"[ConfigUpdate] Installation of {InstalledPath} successful")
        Catch ex As Exception
            Log.Fatal($"[ConfigUpdate] Installation of {InstalledPath} failed", ex)
            Throw
        End Try
    End Sub

    Public Overridable Sub Pack(archive As ZipArchive)
        Dim configurationFolderSubset = New IO.DirectoryInfo(InstalledPath)
        Dim entryName As String = GetEntryName()

        ' Folder contents are stored without compression.
        archive.RecursivelyZipDirectory(configurationFolderSubset, entryName, CompressionLevel.NoCompression, False, Nothing)
        Log.Info($"[ConfigUpdate] Pack {InstalledPath} is successful.")
    End Sub

    Private Function GetEntryName() As String
        ' Expects InstalledPath to start with the Config(True) path; the trailing slash marks a
        ' directory entry in the archive.
        Return $"{InstalledPath.Substring(Common.Config.FileSystem.Config(True).Length + 1)}/"
    End Function
End Class

<Serializable>
<SerializedIn("Content of .LorviLin files (legacy)", Method.bin)>
<SerializedIn("Content of .LorviLin files (4.2.3.0 onwards)", Method.json)>
Public Class CustomizationPartThumbnails
    Inherits CustomizationPart

    <Obsolete("For XML Serialization Only", True)>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(configPath As String)
        MyBase.New(configPath)
    End Sub

    ''' <summary>
    ''' The destination folder is not deleted before copying, so files already there remain unless
    ''' the copy overwrites them.
    ''' </summary>
    Protected Overrides ReadOnly Property MakeSureDestinationFolderDoesNotExists As Boolean
        Get
            Return False
        End Get
    End Property

End Class

<Serializable>
<SerializedIn("Content of .LorviLin files (legacy)", Method.bin)>
<SerializedIn("Content of .LorviLin files (4.2.3.0 onwards)", Method.json)>
Public Class CustomizationPartPPtTemplate
    Inherits CustomizationPart

    <Obsolete("For XML Serialization Only", True)>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(configPath As String)
        MyBase.New(configPath)
    End Sub

    Public Overrides Sub Pack(archive As ZipArchive)
        MyBase.Pack(archive)
    End Sub

    ''' <summary>
    ''' Template integration runs only after the base copy has succeeded, because the base rethrows
    ''' on failure.
    ''' </summary>
    Public Overrides Sub Install(partialCustomizationFolderName As String)
        MyBase.Install(partialCustomizationFolderName)
        TemplateIntegration.InstallAtConfigUpdate()
    End Sub
End Class

End Namespace
