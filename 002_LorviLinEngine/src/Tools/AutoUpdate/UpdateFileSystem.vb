' Turns a downloaded update archive into a ready NewBin folder, and later asks Folders to switch
' binaries. UnpackAndDelete clears any stale UnpackBin, extracts the zip and verifies the file
' count. It then deletes Download, replaces any existing NewBin and renames UnpackBin to NewBin.
' IsReadyToFinish is true only once that sequence has completed.
Imports System.Data
Imports System.Threading
Imports System.Runtime.CompilerServices
Imports LorviLin.Common.AutoUpdate
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Stats.Tracking
Imports LorviLin.Common.Helpers.Tools
Imports LorviLin.Engine.Config.AccountSettings
Imports System.IO
Imports System.IO.Compression

Namespace Tools.AutoUpdate

	Public Class UpdateFileSystem
		Private ReadOnly Property Folders As Folders

		''' <summary>
		''' Milliseconds (5 s) waited before the first count of extracted files, and used for each
		''' of the two retry delays.
		''' </summary>
		Private Const WaitTimeBeforeCountingFiles As Integer = 5 * 1000

#Region "public api"
		Public ReadOnly Property IsReadyToFinish As Boolean
			Get
				Return Folders.NewBin.Exists AndAlso Not Folders.UnpackBin.Exists AndAlso Not ContainsZipFile(Folders.Download)
			End Get
		End Property

		Private Shared Function ContainsZipFile(folder As DirectoryInfo) As Boolean
			Return folder.Exists AndAlso folder.EnumerateFiles("*.zip").Any()
		End Function

		Public Sub New(folders As Folders)
			Me.Folders = folders
		End Sub

		''' <summary>
		''' unzip and extract file
		''' </summary>
		Public Sub UnpackAndDelete(path As String)
			' ExtractToDirectory fails if target files already exist, so UnpackBin left over from
			' an interrupted run is removed first.
			If (Folders.UnpackBin.Exists) Then
				Folders.UnpackBin.SaferDeleteFolderAndContent()
			End If

			Unpack(path)

			' This is reached only after extraction and the file check succeed, because either
			' failure throws out of Unpack.
			Folders.Download.SaferDeleteFolderAndContent()

			' MoveTo fails when the destination exists, so the old NewBin is cleared before the
			' rename.
			If (Folders.NewBin.Exists) Then
				Folders.NewBin.SaferDeleteFolderAndContent()
			End If

			MoveToNewBin()
		End Sub

		''' <summary>
		''' Tries the rename once, then once more after 500 ms. A second failure is logged, tracked
		''' and rethrown to UnpackAndDelete's caller.
		''' </summary>
		Private Sub MoveToNewBin()
			Try
				Folders.UnpackBin.MoveTo(Folders.NewBin.FullName)
			Catch ex As Exception
				Log.Warning($"{NameOf(MoveToNewBin)} failed, retrying...", ex)
				GoTo retry_move
			End Try

			Return

retry_move:

			Try
				Thread.Sleep(500)

				Folders.UnpackBin.MoveTo(Folders.NewBin.FullName)

				Log.Info($"{NameOf(MoveToNewBin)} succeeded after retrying.")
			Catch ex As Exception
				LogError("Failed to move to NewBinaries after retry", ex)
				StatsTracker.TrackSingleAction(LorviLinActions.AutoUpdateErrorMoveNewBin)
				Throw
			End Try
		End Sub

		Public Function SwitchBinaries() As Boolean
			Return Folders.TrySwitchBinaries(Sub(m, e) LogError(m, e))
		End Function
#End Region

#Region "unpack"
		Private Sub Unpack(path As String)
			Dim destinationDirectoryName = Folders.UnpackBin.FullName
			Using archive As ZipArchive = ZipFile.OpenRead(path)
				archive.ExtractToDirectory(destinationDirectoryName)
				SafeCheckNumberOfFiles(destinationDirectoryName, archive)
			End Using
		End Sub
#End Region

#Region "Number of files check"
		' We observed cases where we end up with an incomplete Binaries_Unpack folder
		' AU continues and fails to start as it is missing files needed to start
		' Suspect is Antivirus deleting files slightly later

		Private Shared Sub SafeCheckNumberOfFiles(destinationDirectoryName As String, archive As ZipArchive)
			Try
				If (EffectiveSettings.EffectiveSettings.Instance.FeatureToggles.HasFlag(Config.AccountSettings.Settings.FeatureToggles.DisableUnpackCheck)) Then
					Log.Info("Bypassing check of unzipped files number due to feature toggle")
					Return
				End If

				' Waits before counting so that files removed shortly after extraction show up as
				' missing.
				Thread.Sleep(WaitTimeBeforeCountingFiles)

				Dim destinationFilesNames = archive.GetFileNames()

				Log.Info($"Checking number of unzipped files: expecting {destinationFilesNames.Count} files")

				' Passes two 5-second delays to RetryWrapper, which runs the count check below.
				Dim retryWrapper = New RetryWrapper(New Integer() {WaitTimeBeforeCountingFiles, WaitTimeBeforeCountingFiles})

				retryWrapper.RetryAction(Sub() CheckNumberOfFiles(destinationDirectoryName, destinationFilesNames))

				Log.Info("Successfully checked number of unzipped files")
			Catch ex As Exception
				' Tracks any failure, then rethrows it, so UnpackAndDelete stops before Download
				' is deleted.
				StatsTracker.TrackSingleAction(LorviLinActions.AutoUpdateInvalidNumberOfFilesError)
				Throw
			End Try
		End Sub

		Private Shared Sub CheckNumberOfFiles(destinationDirectoryName As String, expectedFileNames As IList(Of String))
			Dim dir = New DirectoryInfo(destinationDirectoryName)
			Dim files As List(Of FileInfo) = dir.EnumerateFiles("*", SearchOption.AllDirectories).ToList()
			' Only counts are compared, across all subfolders. The message names archive file
			' names not found among the extracted FileInfo names, for example 10 expected but 9
			' found.
			If (files.Count < expectedFileNames.Count) Then
				Dim expectedFiles = files.Select(Function(f) f.Name)
				Dim missingFiles As String = String.Join(", ", expectedFileNames.Except(expectedFiles))
				Throw New AutoUpdateException($"Some files are missing in {destinationDirectoryName} (expected {expectedFileNames.Count} files," &
				                              $" only {files.Count} files were found). These files were probably blocked by Antivirus. Missing files are: {missingFiles}", Nothing)
			End If
		End Sub
#End Region

#Region "privates"
		''' <summary>
		''' CallerMemberName fills method with the calling member, so each logged message names
		''' where it came from.
		''' </summary>
		Private Shared Sub LogError(message As String, ex As Exception, <CallerMemberName> Optional ByVal method As String = "")
			Dim logMessage = $"[AutoUpdate] {NameOf(UpdateFileSystem)}: {method} {message}"
			Log.[Error](logMessage, ex)
		End Sub
#End Region
	End Class
End Namespace
