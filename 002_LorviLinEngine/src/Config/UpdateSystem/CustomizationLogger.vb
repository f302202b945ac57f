' Keeps a plain-text log of customization actions in a file under the log folder and can read back
' its newest lines. Writing never throws: failures are swallowed, appends are retried, and a file
' over the size limit is replaced rather than rotated.
Option Strict On
Option Explicit On

Imports System.IO
Imports LorviLin.Common

Namespace Config.UpdateSystem
Public Class CustomizationLogger
    Private Const MaxFileSizeInKb As Long = 1000

    Private Shared ReadOnly Filepath As String =
            System.IO.Path.Combine(Common.Config.FileSystem.Log, "customization.txt")

    Public Shared Sub Log(action As String, description As String, user As String, exportDate As DateTime?,
                          filename As String)
        Try
            Dim logLine As String =
                    $"{DateTime.UtcNow.ToShortDateString()} {DateTime.UtcNow.ToShortTimeString()}" & vbTab &
                    $"{action}" & vbTab &
                    $"Description: {description}" & vbTab &
                    $"User: {user}" & vbTab &
                    $"ExportDate: {exportDate}" & vbTab &
                    $"File: {filename}" & Environment.NewLine
            Dim ff As New FileInfo(Filepath)
            ' Size is checked in KB. A 1,100,000-byte file is about 1074 KB, which is over 1000,
            ' so the file is overwritten with just this line.
            If ff.Exists AndAlso ff.Length / 1024.0 > MaxFileSizeInKb Then
                System.IO.File.WriteAllText(Filepath, logLine)
            Else
                RetryAppendAllText(logLine)
            End If
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Makes one first attempt plus up to three retries 50 ms apart, four attempts in all; after
    ''' that the line is dropped silently.
    ''' </summary>
    Private Shared Sub RetryAppendAllText(logLine As String, Optional retries As Integer = 3)
        Try
            System.IO.File.AppendAllText(Filepath, logLine)
        Catch
            If retries = 0 Then Return
            Threading.Thread.Sleep(50)
            RetryAppendAllText(logLine, retries - 1)
        End Try
    End Sub

    <DebuggerNonUserCode>
    Public Shared Function ReadLastLines(numberOfLines As Integer) As String
        Try
            ' Reverse buffers every line, so the whole file is read. The result lists the newest
            ' lines first, and any error, such as a missing file, yields an empty string.
            Dim reversedFile As IEnumerable(Of String) = File.ReadLines(Filepath).Reverse()
            Dim res As String = ""
            Dim i As Integer = 0
            For Each line In reversedFile
                If i >= numberOfLines Then
                    Exit For
                End If
                res &= line & Environment.NewLine
                i += 1
            Next
            Return res
        Catch
        End Try
        Return String.Empty
    End Function
End Class
End Namespace
