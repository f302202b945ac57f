' Rotates the Chromium log in two stages. The current log is moved to a name stamped with its last
' write time. If that file is at least LogChunkSize, it is split into numbered chunk files and
' then deleted. Chromium log files older than the cutoff are then deleted, and the oldest by name
' are deleted until the total fits the size cap. Any failure is logged rather than thrown.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Logging

Namespace Jsto.Helpers
Public Class LogHelper

    ''' <summary>
    ''' 1 MiB; decides whether a renamed log is split, and bounds each chunk's character count.
    ''' </summary>
    Private Const LogChunkSize As Integer = 1048576

    ' Cutoff days and size of files 
    Private Const ChromiumLogsCutOffDays As Integer = 30
    ''' <summary>
    ''' 5 MiB total across all matching Chromium log files.
    ''' </summary>
    Private Const ChromiumLogsCutOffSize As Integer = 5 * 1024 * 1024

    ' Chromium log file name prefix
    Private Const ChromiumLogFileNamePrefix As String = "chromium-"

    ' Rename limit
    Private Const MaxRenameTries As Integer = 100

    Public Shared Sub TryRotateLogs()
        Try
            ' Splitting runs first so that the renamed log and its chunks are included in the
            ' cleanup.
            SplitChromiumLogs()
            CleanupLogFiles()
        Catch ex As Exception
            Log.Error("Could not rotate Chromium logs", ex)
        End Try
    End Sub

    Private Shared Sub SplitChromiumLogs()
        If Not File.Exists(FileSystem.ChromiumLog) Then
            Return
        End If

        ' The rename happens even for small logs, which are then kept whole under the new name.
        Dim tmp = RenameLog()
        Dim logFile = New FileInfo(tmp)
        If logFile.Length < LogChunkSize Then
            Return
        End If

        SplitFile(tmp)
        logFile.TrySaferDelete()
    End Sub

    Private Shared Function RenameLog() As String
        Dim lastWriteTimeUtc = New FileInfo(FileSystem.ChromiumLog).LastWriteTimeUtc
        ' Hyphens replace colons in the time because colons are not valid in Windows file names.
        Dim fileName = ChromiumLogFileNamePrefix & lastWriteTimeUtc.ToString("yyyy-MM-ddTHH-mm-ssZ") & ".log"
        Dim newPath = Path.Combine(FileSystem.Log, fileName)

        If File.Exists(newPath) Then
            ' On a name clash, NameFinder is asked for a free path, with MaxRenameTries as its
            ' limit.
            newPath = NameFinder.FindAvailableFilePath(New FileInfo(newPath), MaxRenameTries)
        End If

        Log.Info($"Moving {FileSystem.ChromiumLog} to {newPath}")
        File.Move(FileSystem.ChromiumLog, newPath)

        Return newPath
    End Function

    Private Shared Sub SplitFile(path As String)
        Using writers As IEnumerator(Of StreamWriter) = GetLogFiles(path).GetEnumerator()
            Using stream As FileStream = File.OpenRead(path)
                Using reader = New StreamReader(stream)
                    Log.Info($"Moving {path} to {writers.Current}")

                    Dim sum = 0
                    While reader.Peek >= 0
                        ' On the first pass Current is Nothing, so MoveNext opens chunk 0. Later
                        ' passes open the next chunk once sum passes LogChunkSize. Advancing the
                        ' iterator leaves its Using blocks, which closes the previous writer.
                        If sum > LogChunkSize OrElse writers.Current Is Nothing Then
                            writers.MoveNext()
                            sum = 0
                        End If

                        Dim line = reader.ReadLine()
                        writers.Current.WriteLine(line)
                        ' sum counts characters, not bytes or line breaks, so a chunk on disk can
                        ' exceed 1 MiB.
                        sum += line.Length
                    End While
                End Using
            End Using
        End Using
    End Sub

    Private Shared Sub CleanupLogFiles()
        Log.Info("Deleting old Chromium logs")

        ' Older than ChromiumLogsCutOffDays
        Dim dateCutOff = DateTime.Now.AddDays(-ChromiumLogsCutOffDays)
        Dim files = GetChromiumLogs().Where(Function(file) file.CreationTime < dateCutOff).ToList()
        If files.Count > 0 Then
            files.ForEach(Sub(file) file.SaferDelete())
        End If

        ' No more than ChromiumLogsCutOffSize
        Dim all = GetChromiumLogs().OrderBy(Function(file) file.Name).ThenBy(Function(file) file.LastWriteTime).ToList()
        ' The total is recomputed each pass, and the loop ends once the list is empty.
        While all.Sum(Function(file) file.Length) > ChromiumLogsCutOffSize
            Dim file = all(0)
            all.RemoveAt(0)
            file.TrySaferDelete()
        End While
    End Sub

    Private Shared Function GetChromiumLogs() As IEnumerable(Of FileInfo)
        ' The match is against the full path, so chunk files such as chromium-T.0.log are
        ' included.
        Return Directory.GetFiles(FileSystem.Log).Where(Function(fileName) fileName.Contains(ChromiumLogFileNamePrefix)).Select(Function(fileName) New FileInfo(fileName))
    End Function

    Private Shared Iterator Function GetLogFiles(ByVal path As String) As IEnumerable(Of StreamWriter)
        For i = 0 To Integer.MaxValue
            ' For example, chromium-T.log becomes chromium-T.0.log, then chromium-T.1.log.
            Dim newFilePath = path.Replace(".log", "." & i & ".log")
            Using filestream As FileStream = File.OpenWrite(newFilePath)
                Using writer = New StreamWriter(filestream)
                    ' The writer stays open until the consumer advances or disposes the
                    ' enumerator.
                    Yield writer
                End Using
            End Using
        Next
    End Function

End Class
End Namespace
