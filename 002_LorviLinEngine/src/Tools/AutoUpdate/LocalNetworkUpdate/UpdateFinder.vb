' Finds the highest-version update archive in a remote folder whose thumbprint matches one of the
' certificates from the certificate finder. Each .zip is turned into an Update. Unparsable files
' and those with unknown thumbprints are dropped, and the rest are ordered newest first. Any
' exception is logged as fatal and turned into Nothing, so callers only ever see an update or
' Nothing.
Imports System.Collections.Generic
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.AutoUpdate.Certificates

Namespace Tools.AutoUpdate.LocalNetworkUpdate

	Public Class UpdateFinder
		Implements IUpdateFinder

		Private ReadOnly _remoteFolder As IFolder
		Private ReadOnly _autoUpdateCertificateFinder As IAutoUpdateCertificateFinder

		Private Const FileFormat As String = "*.zip"

		Public Sub New(remoteFolder As IFolder, autoUpdateCertificateFinder As IAutoUpdateCertificateFinder)
			_remoteFolder = remoteFolder
			_autoUpdateCertificateFinder = autoUpdateCertificateFinder
		End Sub

		Public Function GetUpdateToDownloadOrNothing() As IUpdate Implements IUpdateFinder.GetUpdateToDownloadOrNothing
			Try
				If (Not _remoteFolder.Exists) Then
					DoLog($"Folder '{_remoteFolder}' doesn't exist")
					Return Nothing
				End If

				Dim updateFiles = SortedUpdates()

				' Because the order is descending, the first element is the newest, for example
				' 2.1.0 before 2.0.5. The lazy query only runs when it is enumerated here, so
				' search errors land in the Catch.
				Dim latestUpdateOrNothing = updateFiles.FirstOrDefault

				If (latestUpdateOrNothing Is Nothing) Then
					DoLog($"No available updates found")
					Return Nothing
				End If

				Return latestUpdateOrNothing

			Catch ex As Exception
				DoLogFatal("unexpected exception", ex)
				Return Nothing
			End Try
		End Function

		Private Function SortedUpdates() As IEnumerable(Of IUpdate)
			Dim installedThumbprints = GetInstalledThumbprints()
			' Both sides are compared in upper case, so a thumbprint written in lower case in a
			' file name still matches its certificate.
			Return _remoteFolder.SearchFiles(FileFormat).Select(Function([file]) Update.TryToCreateFrom([file])).Where(Function(update) Not update Is Nothing AndAlso installedThumbprints.Contains(update.Thumbprint.ToUpper)).OrderByDescending(Function(update) update.Version)
		End Function

		Private Function GetInstalledThumbprints() As List(Of String)
			Dim certificates = _autoUpdateCertificateFinder.GetCertificates

			Return certificates.Select(Function(cert) (cert.Thumbprint).ToUpper).ToList()
		End Function

		Private Sub DoLog(message As String)
			Log.Info($"[AutoUpdate] Local Network {NameOf(UpdateFinder)}: {message}")
		End Sub

		Private Sub DoLogFatal(message As String, ex As Exception)
			Log.Fatal($"[AutoUpdate] Local Network {NameOf(UpdateFinder)}: {message}", ex)
		End Sub
	End Class
End Namespace
