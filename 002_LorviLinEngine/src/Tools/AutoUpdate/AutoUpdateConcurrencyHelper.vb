' Coordinates exclusive use of an update download folder through a ".lock" file that holds the
' name of the current app type. CanGetLock deletes a lock whose creation time is at least one hour
' old, refuses a younger one, and otherwise tries to create the file. GetLockingApp reads the file
' back as an OfficeAppType. RemoveLock deletes the file. All three find the file through
' GetLockFile and report expected failures through the caller's LogMethod delegate.
Imports LorviLin.Common
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers

Namespace Tools.AutoUpdate
Public Class AutoUpdateConcurrencyHelper
    Const LockFileName = ".lock"

    ''' <summary>
    ''' Age at which an existing lock counts as stale and may be taken over.
    ''' </summary>
    Private Shared ReadOnly LockExpirationDelay As TimeSpan = TimeSpan.FromHours(1)

    Delegate Sub LogMethod(ByVal message As String)

    Public Shared Function CanGetLock(ByVal downloadFolder As String, ByVal logMethod As LogMethod) As Boolean
        Dim lockFile = GetLockFile(downloadFolder)
        If lockFile.Exists Then
            ' Example: a lock created 90 minutes ago is deleted and acquisition is retried; one
            ' created 30 minutes ago makes this return False. Both times are local.
            If DateTime.Now - lockFile.CreationTime >= LockExpirationDelay Then
                lockFile.TrySaferDelete()
            Else
                logMethod($"{lockFile.FullName} already exists and is less than one hour old")
                Return False
            End If
        End If
        ' If the stale file could not be deleted, CreateNew in TryGetLock fails on the existing
        ' file, so this still returns False.
        Return TryGetLock(lockFile.FullName, logMethod)
    End Function

    Public Shared Function GetLockingApp(ByVal downloadFolder As String, ByVal logMethod As LogMethod) As OfficeAppType?
        Dim lockFile = GetLockFile(downloadFolder)
        If lockFile.Exists = False Then
            Return Nothing
        End If

        Try
            Dim lockAppLine = System.IO.File.ReadAllText(lockFile.FullName)
            ' The text was written with WriteLine, so it ends with a line break, which Enum.Parse
            ' tolerates. An unreadable file or an unknown name falls to the catch and yields
            ' Nothing.
            Return CType([Enum].Parse(GetType(OfficeAppType), lockAppLine), OfficeAppType)
        Catch ex As Exception
            logMethod($"Could not read lock file: {lockFile.FullName}")
            Return Nothing
        End Try
    End Function

    Public Shared Sub RemoveLock(ByVal downloadFolder As String, ByVal logMethod As LogMethod)
        Dim lockFile = GetLockFile(downloadFolder)
        If Not lockFile.Exists Then
            logMethod($"Lock file not found: {lockFile.FullName}")
            Return
        End If
        lockFile.TrySaferDelete()
    End Sub

    Private Shared Function GetLockFile(ByVal downloadFolder As String) As System.IO.FileInfo
        Dim lockFilePath = PathHelper.Combine(downloadFolder, LockFileName)
        Return New System.IO.FileInfo(lockFilePath)
    End Function

    <DebuggerNonUserCode>
    Private Shared Function TryGetLock(ByVal lockFilePath As String, ByVal logMethod As LogMethod) As Boolean
        Try
            ' CreateNew throws if the file already exists, so checking and creating happen as one
            ' step even when processes race for the lock.
            Using fs = System.IO.File.Open(lockFilePath, System.IO.FileMode.CreateNew)
                Using sw As New System.IO.StreamWriter(fs)
                    sw.WriteLine(OfficeAppTypeFinder.CurrentAppType)
                End Using
                Return True
            End Using
        Catch ex As Exception
            ' Tells a lost race, where the file now exists, apart from other creation failures
            ' such as a missing folder or denied access.
            Dim lockFile As New System.IO.FileInfo(lockFilePath)
            If lockFile.Exists Then
                logMethod($"{lockFilePath} already exists (it may have been created by another process)")
            Else
                logMethod($"{lockFilePath} could not be created: {ex.Message}.")
            End If
            Return False
        End Try
    End Function
End Class
End Namespace
