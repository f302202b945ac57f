' Unzips one downloaded customization archive on a dedicated low-priority background thread. The
' target is a folder under the pending-updates directory, named after the archive. Start records
' the completion callback, raises the busy flag and starts the thread; the thread extracts,
' deletes the archive, clears the flag and then calls back. A failure is logged on the thread and
' the callback is not invoked; IsUnpacking then reports False because the thread has ended.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Compression
Imports System.Threading
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Interfaces

Namespace Config.UpdateSystem.Controllers.BackendControllers
    Public Class FileBackgroundUnpacker
        Implements IUnpacker

        Private ReadOnly _thread As Thread
        Private ReadOnly _filePath As String
        Private _callbackOnOver As Action

        Private _isUnpacking As Boolean

        ''' <summary>
        ''' The thread is created once here, so Start can run only once per instance; a second
        ''' Thread.Start throws.
        ''' </summary>
        Public Sub New(jobLocalFileName As String)
            Me._thread = New Thread(AddressOf SafeUnpack) With {
                .Priority = ThreadPriority.BelowNormal,
                .IsBackground = True,
                .Name = "File Background Unpacker"
            }
            Me._filePath = jobLocalFileName
        End Sub

        Public Sub Start(callbackOnOver As Action) Implements IUnpacker.Start
            Me._callbackOnOver = callbackOnOver
            Me._isUnpacking = True

            Me._thread.Start(Me._filePath)
        End Sub

        Public Function IsUnpacking() As Boolean Implements IUnpacker.IsUnpacking
            ' Both checks are needed: the flag clears before the callback runs on the still-alive
            ' thread, and on failure the thread ends without clearing the flag.
            Return Me._thread.IsAlive AndAlso Me._isUnpacking
        End Function

        Public Shared Sub TryAbort(unpacker As FileBackgroundUnpacker, abortedBy As String)
            Try
                If unpacker._thread.IsAlive Then
                    Logging.Log.Info($"[ConfigUpdate] customization unpack thread was aborted by {abortedBy}")
                    ' Any exception from Abort is swallowed by the Catch below.
                    unpacker._thread.Abort()
                End If
            Catch
                'Ignore and return silently
            End Try
        End Sub

        Private Sub SafeUnpack(sourceFile As String)
            Try
                Unpack(sourceFile)
            Catch ex As Exception
                Logging.Log.Error($"[ConfigUpdate] Failed to unpack zip file { sourceFile }", ex)
            End Try
        End Sub

        Friend Shared Sub Unpack(inputFile As String, destinationDirectory As String)
            Using archive = ZipFile.OpenRead(inputFile)
                archive.ExtractToDirectory(destinationDirectory)
            End Using
        End Sub

        Private Sub Unpack(sourceFile As String)
            Dim destDirectory = Path.Combine(Common.Config.FileSystem.PendingUpdates.FullName, Path.GetFileNameWithoutExtension(sourceFile))
            Logging.Log.Info($"[ConfigUpdate] Unpack start: { sourceFile } to { destDirectory }")

            Dim binFolder = New DirectoryInfo(destDirectory)
            ' Refuses to extract over an existing folder, e.g. a second "Pack.zip" aimed at
            ' PendingUpdates\Pack; SafeUnpack logs the exception.
            If binFolder.Exists Then
                Throw New Exception($"[ConfigUpdate] trying to unzip customization {sourceFile} to an existing destination {destDirectory}")
            End If

            binFolder.Create()
            Unpack(sourceFile, destDirectory)

            Dim zipFile = New FileInfo(sourceFile)
            ' The archive is deleted only after a successful extraction.
            zipFile.SaferDelete()

            Logging.Log.Info($"[ConfigUpdate] Unpack done: { sourceFile } to { destDirectory }")
            ' Cleared before the callback so that UnpackerManager, asking IsUnzipOnGoing inside
            ' the callback, no longer counts this unpacker.
            Me._isUnpacking = False
            Me._callbackOnOver.Invoke()
        End Sub
    End Class
End Namespace
