Imports System.IO
Imports System.Threading
Imports LorviLin.Common.Bits
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.Tools.AutoUpdate
Imports LorviLin.Engine.Tools.AutoUpdate.Certificates
Imports LorviLin.Engine.Tools.AutoUpdate.LocalNetworkUpdate
Imports Xunit

Namespace Tools
    ''' <summary>
    ''' Auto-update from a network folder: the newest package signed with an installed certificate
    ''' is found, copied to the local update folder and handed to the installer.
    ''' </summary>
    Public Class LocalNetworkUpdateTests
        Implements IDisposable

        Private Const Installed As String = "AF9AD9F32C3FE0227E0DDFBFD36E7C7F5AAF3211"
        Private Const Unknown As String = "0000000000000000000000000000000000000001"

        Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "lorvilin-update-" & Guid.NewGuid().ToString("N"))

        Private Class InstalledCertificates
            Implements IAutoUpdateCertificateFinder

            Public Function GetCertificates() As List(Of Certificate) Implements IAutoUpdateCertificateFinder.GetCertificates
                Return New List(Of Certificate) From {New Certificate(Date.Today.AddYears(1), Installed.ToLower())}
            End Function

            Public Function GetThumbprintOfCertificateWithMaxExpiryDate() As String Implements IAutoUpdateCertificateFinder.GetThumbprintOfCertificateWithMaxExpiryDate
                Return Installed
            End Function
        End Class

        Private Function Share(ParamArray fileNames As String()) As String
            Dim folder = Path.Combine(_root, "share")
            Directory.CreateDirectory(folder)
            For Each name In fileNames
                File.WriteAllText(Path.Combine(folder, name), name)
            Next
            Return folder
        End Function

        <Fact>
        Public Sub TheNewestPackageOfAnInstalledCertificateIsFoundCopiedAndHandedOn()
            Dim share = Me.Share($"8.2.0.0_{Installed}.zip", $"8.10.0.0_{Installed}.zip", $"9.0.0.0_{Unknown}.zip", "readme.zip")
            Dim finder As New UpdateFinder(New LocalFolder(share), New InstalledCertificates())

            Dim update = finder.GetUpdateToDownloadOrNothing()
            Assert.Equal(New Version(8, 10, 0, 0), update.Version)

            Dim localFolder = Directory.CreateDirectory(Path.Combine(_root, "local"))
            Dim handedOn As IDownloadJob = Nothing
            Dim done As New ManualResetEventSlim()
            Dim manager As New LocalFileDownloadManager(Sub(job)
                                                            handedOn = job
                                                            done.Set()
                                                        End Sub)
            manager.CreateAndStartDownloadJob(update, localFolder)

            Assert.True(done.Wait(TimeSpan.FromSeconds(10)))
            Assert.Equal(Path.Combine(localFolder.FullName, "8.10.0.0.zip"), handedOn.LocalFileName)
            Assert.Equal($"8.10.0.0_{Installed}.zip", File.ReadAllText(handedOn.LocalFileName))
        End Sub

        <Fact>
        Public Sub NoPackageOfAnInstalledCertificateOrNoFolderFindsNothing()
            Dim share = Me.Share($"9.0.0.0_{Unknown}.zip", "readme.zip")
            Assert.Null(New UpdateFinder(New LocalFolder(share), New InstalledCertificates()).GetUpdateToDownloadOrNothing())
            Assert.Null(New UpdateFinder(New LocalFolder(Path.Combine(_root, "missing")), New InstalledCertificates()).GetUpdateToDownloadOrNothing())
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(_root) Then Directory.Delete(_root, True)
        End Sub
    End Class
End Namespace
