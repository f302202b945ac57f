' Copies the newest add-in file from a remote folder into the install folder when the hex code in
' its file name differs from the one stored in local settings. It does nothing if more than one
' app from this install is running, if the remote folder is missing, or if no file name matches.
' Any exception is logged as fatal rather than rethrown.
Imports System.IO
Imports System.Text.RegularExpressions
Imports LorviLin.Common
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Config

Public Class LocalLorviLinPlusUpdater
    Private Const FileName = "LorviLin_Plus"
    Private Const FileExtension = "xlam"
    Private Const CertificateThumbprintFormat = "[A-Fa-f0-9]*"

    Private ReadOnly _remoteFolder As IFolder
    Private ReadOnly _installFolder As DirectoryInfo
    ''' <summary>
    ''' Captures the hex run after the dash. For example, "LorviLin_Plus-AB12.xlam" yields "AB12".
    ''' The unescaped dot matches any character, and an empty hex run still matches.
    ''' </summary>
    Private ReadOnly Property FileFormatRegex As Regex = New Regex($"{FileName}-({CertificateThumbprintFormat}).{FileExtension}")

    Public Sub New(ByVal remoteFolder As IFolder, ByVal installFolder As String)
        _remoteFolder = remoteFolder
        _installFolder = New DirectoryInfo(installFolder)
    End Sub


    Public Sub TryToUpdate()
        Try
            If OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall() > 1 Then Exit Sub

            If Not _remoteFolder.Exists Then
                Exit Sub
            End If

            Dim lastUpdateFile = GetLatestUpdate()

            If lastUpdateFile Is Nothing Then
                Exit Sub
            End If

            ' The name already passed IsMatch in GetLatestUpdate, so group 1 exists here.
            Dim lastCertificateThumbprint = FileFormatRegex.Match(lastUpdateFile.Name).Groups.Item(1).Value

            ' A missing stored value forces a copy. The comparison ignores case, so "ab12" and
            ' "AB12" count as equal.
            If CurrentCertificateThumbprint Is Nothing OrElse String.Compare(CurrentCertificateThumbprint, lastCertificateThumbprint, StringComparison.InvariantCultureIgnoreCase) <> 0 Then
                File.Copy(lastUpdateFile.FullName, CurrentFile, True)
                ' Recorded only after the copy succeeds, so a failed copy is retried on the next
                ' call.
                CurrentCertificateThumbprint = lastCertificateThumbprint
                Log.Info($"[AutoUpdate] Local LorviLin_Plus.xlam update ({lastCertificateThumbprint}).")
            End If
        Catch ex As Exception
            Log.Fatal($"[AutoUpdate] Local Network {NameOf(LocalLorviLinPlusUpdater)}.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the matching file with the latest modification date, or Nothing when none match.
    ''' </summary>
    Private Function GetLatestUpdate() As IFile
        Return _remoteFolder.
                        EnumerateFiles("*." & FileExtension).
                        Where(Function(file As IFile) FileFormatRegex.IsMatch(file.Name)).
                        OrderByDescending(Function(file As IFile) file.ModificationDate).
                        DefaultIfEmpty(Nothing).FirstOrDefault
    End Function

    Private ReadOnly Property CurrentFile As String
        Get
            Return Path.Combine(_installFolder.FullName, $"{FileName}.{FileExtension}")
        End Get
    End Property

    ''' <summary>
    ''' Stored in the shared settings singleton, so the value outlives this instance.
    ''' </summary>
    Private Shared Property CurrentCertificateThumbprint As String
        Get
            Return LocalSettings.SystemState.Instance.LocalUpdateLorviLinPlusThumbprint
        End Get
        Set
            LocalSettings.SystemState.Instance.LocalUpdateLorviLinPlusThumbprint = Value
        End Set
    End Property


End Class
