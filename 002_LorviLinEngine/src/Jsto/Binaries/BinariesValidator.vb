Imports System.IO
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Jsto.Exceptions

Namespace Jsto.Binaries
''' <summary>
''' Checks that the Chromium binaries of the expected version are installed: the library, the
''' browser process and the resources with their locales. A missing install throws
''' ChromiumException, so the caller installs it; files that are there but empty throw
''' CorruptedBinariesException.
''' </summary>
Friend Class BinariesValidator
    Private ReadOnly _binariesPath As BinariesPath

    Public Sub New(binariesPath As BinariesPath)
        _binariesPath = binariesPath
    End Sub

    Public Sub CheckInstall()
        If Not Directory.Exists(_binariesPath.ChromiumCurrentVersionBinariesFolder) Then
            Throw New ChromiumException($"Chromium binaries are not installed in {_binariesPath.ChromiumCurrentVersionBinariesFolder}")
        End If
        For Each folder In {_binariesPath.ResourcesDirPath, _binariesPath.LocalesDirPath}
            If Not Directory.Exists(folder) Then Throw New ChromiumException($"Chromium folder {folder} is missing")
        Next
        For Each file In {_binariesPath.CefDllPath, _binariesPath.BrowserExecutablePath}
            Dim info As New FileInfo(file)
            If Not info.Exists Then Throw New ChromiumException($"Chromium file {file} is missing")
            If info.Length = 0 Then Throw New CorruptedBinariesException($"Chromium file {file} is empty")
        Next
    End Sub

    Public Function TryCheckInstall() As Boolean
        Try
            CheckInstall()
            Return True
        Catch ex As ChromiumException
            Log.Info(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Logs each file of the install with its size, to tell a broken install from a partial one.
    ''' </summary>
    Public Sub LogBinariesContent()
        Dim folder As New DirectoryInfo(_binariesPath.ChromiumCurrentVersionBinariesFolder)
        If Not folder.Exists Then
            Log.Info($"Chromium binaries folder {folder.FullName} does not exist")
            Return
        End If
        For Each file In folder.EnumerateFiles("*", SearchOption.AllDirectories)
            Log.Info($"Chromium binaries: {file.FullName} ({file.Length} bytes)")
        Next
    End Sub
End Class
End Namespace
