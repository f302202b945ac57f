' Builds a temporary zip of diagnostic data and hands it to MailOpener to open a message to the
' support address with the zip attached. SendLogToSupport first logs how many Office apps from
' this install are running. FillZipFile then writes three generated information files, copies
' three settings JSON files, adds the service logs and finally adds the whole log folder. Each of
' these adds catches and logs its own errors, so one failure does not stop the rest. If building
' or sending throws, a plain mailto message without attachment is opened instead. The temporary
' zip is deleted afterwards in both cases.
Imports System.IO
Imports System.IO.Compression
Imports Newtonsoft.Json
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Support
Imports LorviLin.Engine.Tools.MailToolbox

Namespace Tools.Debugging
    Public Class MailSender
        Private Const AccountWebSettingsFileName As String = "AccountWebSettings.json"
        Private Const DefaultAccountSettings As String = "DefaultAccountSettings.json"
        Private Const EffectiveSettingsFileName As String = "EffectiveSettings.json"
        Private Const UserOverriddenSettingsFileName As String = "UserOverriddenSettings.json"

        ''' <summary>
        ''' The stamp is precise only to the minute, so two reports built in the same minute get the
        ''' same entry prefix.
        ''' </summary>
        Private Const DateFormat As String = "yyyyMMdd-HHmm"
        Private Const SettingsFileName As String = "Settings"
        Private Const SystemFileName As String = "System"


        Public Shared Sub SendLogToSupport(ByVal exceptionMessage As String)
            Dim nbExcel = OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall(OfficeAppType.Excel)
            Dim nbPowerPoint = OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall(OfficeAppType.PowerPoint)
            Dim countWord = OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall(OfficeAppType.Word)
            ' This is logged before the archive is built, so it comes before the "Gathering"
            ' messages written below.
            Log.Info($"Currently running: {nbExcel} Excel, {nbPowerPoint} PowerPoint and {countWord} Word instances.")
            ' The path is obtained before the Try so the Finally block has it to delete whether
            ' zipping and sending succeed or fail.
            Dim zipFilePath As String = FileSystem.CreateTempFileInfo(".zip", True).FullName
            Try
                FillZipFile(zipFilePath)
                SendZipFile(exceptionMessage, zipFilePath)
            Catch ex As Exception
                Log.[Error]($"{NameOf(MailSender)} {NameOf(SendLogToSupport)}", ex)
                ' This is the fallback when the attachment could not be built or sent: the user
                ' still gets a support message, without the zip.
                MailOpener.PopMailWithMailto(EffectiveSettings.Instance.SupportMailAddress, Messages.Instance.Mail.MailToSupportSubject, Messages.Instance.Mail.MailToSupportBody)
            Finally
                TryDeletingZipFile(zipFilePath)
            End Try
        End Sub

        Friend Shared Sub FillZipFile(zipFilePath As String)
            ' ZipFile.Open in Update mode opens the temporary file, or creates it if absent, and
            ' allows entries to be added. Entry names are encoded as UTF-8.
            Using zip As ZipArchive = ZipFile.Open(zipFilePath, ZipArchiveMode.Update, Text.Encoding.UTF8)
                ' The prefix is computed once, so all generated and copied settings entries share
                ' one timestamp and sit under the log folder's name, beside the folder that
                ' TryAddLogs adds.
                Dim prefix As String = GetInformationFilePrefix()
                ' With the prefix, "Settings" becomes an entry ending in "_SettingsInfos.xml".
                TryAddGeneratedFile(zip, prefix & GetXmlInformationFileSuffix(SettingsFileName), AddressOf WriteSettingsInformation)
                TryAddGeneratedFile(zip, prefix & GetXmlInformationFileSuffix(SystemFileName), AddressOf WriteSystemInformation)
                TryAddGeneratedFile(zip, prefix & EffectiveSettingsFileName, AddressOf WriteEffectiveSettings)
                ' Each settings file that is absent is logged and skipped rather than treated as
                ' an error.
                TryAddExistingFile(zip, EffectiveSettingsFactory.GetAccountWebSettingsPath, prefix & AccountWebSettingsFileName)
                TryAddExistingFile(zip, EffectiveSettingsFactory.GetUserOverriddenSettingsPath, prefix & UserOverriddenSettingsFileName)
                TryAddExistingFile(zip, EffectiveSettingsFactory.GetAccountDefaultSettingsPath, prefix & DefaultAccountSettings)
                ' Logging continues throughout this method, so the log folder is added last to
                ' capture as many of these gathering messages as possible.
                TryAddServiceLogs(zip)
                TryAddLogs(zip)
            End Using
        End Sub

        Private Shared Sub SendZipFile(exceptionMessage As String, zipFilePath As String)
            MailOpener.PopMailWithObjectModelAndAttachment(EffectiveSettings.Instance.SupportMailAddress, Messages.Instance.Mail.MailToSupportSubject, Messages.Instance.Mail.MailToSupportBody, exceptionMessage, zipFilePath)
        End Sub

        Private Shared Sub TryDeletingZipFile(ByVal zipFilePath As String)
            If File.Exists(zipFilePath) Then FileDeleter.TrySaferDelete(New FileInfo(zipFilePath))
        End Sub

        ''' <summary>
        ''' Every failure, including a missing file or an unreadable one, ends in a log line. The
        ''' caller always continues with the next entry.
        ''' </summary>
        Private Shared Sub TryAddExistingFile(ByVal archive As ZipArchive, ByVal filePath As String, relativeFilePath As String)
            Try
                Log.Info($"Gathering {relativeFilePath}")
                If Not File.Exists(filePath) Then
                    Log.Info($"No {relativeFilePath}")
                    Exit Sub
                End If

                archive.CreateEntryFromOpenedFile(filePath, relativeFilePath, CompressionLevel.Fastest)
            Catch ex As Exception
                Log.Error($"Failed to gather {relativeFilePath}", ex)
            End Try
        End Sub

        Private Shared Sub TryAddGeneratedFile(archive As ZipArchive, relativeFilePath As String, ByVal streamWriter As Action(Of Stream))
            Try
                Log.Info($"Gathering {relativeFilePath}")
                ' The entry is created before the writer runs. If the writer throws partway, the
                ' entry remains in the archive with whatever was written.
                Dim entry As ZipArchiveEntry = archive.CreateEntry(relativeFilePath, CompressionLevel.Fastest)
                Using writer As Stream = entry.Open
                    streamWriter.Invoke(writer)
                    ' WriteEffectiveSettings already closes this stream through its StreamWriter;
                    ' calling Close on a closed stream does nothing.
                    writer.Close()
                End Using
            Catch ex As Exception
                Log.Error($"Failed to gather {relativeFilePath}", ex)
            End Try
        End Sub

        Private Shared Sub TryAddServiceLogs(archive As ZipArchive)
            Try
                Log.Info("Gathering service related logs")
                Dim files As New List(Of String)()
                ' Directory.GetFiles searches only the top level of the service folder. If the
                ' folder is missing, GetFiles throws, the exception is caught below, and every
                ' service log is skipped.
                files.AddRange(Directory.GetFiles(FileSystem.LorviLinServiceFolder, "UpdateServiceLog-*.txt"))
                files.AddRange(Directory.GetFiles(FileSystem.LorviLinServiceFolder, "ManagerLog-*.txt"))
                For Each filePath As String In files
                    ' These entries are named by file name alone, so they sit at the archive root
                    ' without the settings prefix.
                    TryAddExistingFile(archive, filePath, Path.GetFileName(filePath))
                Next
            Catch ex As Exception
                Log.Error("Failed to gather service related logs", ex)
            End Try
        End Sub

        Private Shared Sub TryAddLogs(archive As ZipArchive)
            Try
                Log.Info("Gathering logs")
                Dim di As DirectoryInfo = New DirectoryInfo(FileSystem.Log)
                ' The log files go under the log folder's own name and are stored without
                ' compression.
                archive.RecursivelyZipDirectory(di, di.Name & "/", CompressionLevel.NoCompression, True, Nothing)
            Catch ex As Exception
                Log.Error("Failed to gather logs", ex)
            End Try
        End Sub

        Private Shared Sub WriteSystemInformation(ByVal output As Stream)
            SystemInfoGenerator.GenerateSystemInfosFile(output)
        End Sub

        Private Shared Sub WriteSettingsInformation(ByVal output As Stream)
            Call New SettingsInfoGenerator(EffectiveSettings.Instance).Generate(output)
        End Sub

        Private Shared Sub WriteEffectiveSettings(ByVal output As Stream)
            ' Disposing the StreamWriter also closes the zip entry stream it wraps, which
            ' completes the entry.
            Using writer As New StreamWriter(output)
                Using jsonWriter As New JsonTextWriter(writer)
                    Dim ser As JsonSerializer = JsonSerializer.Create()
                    ser.Formatting = Formatting.Indented
                    ser.Serialize(jsonWriter, EffectiveSettings.Instance)
                    jsonWriter.Flush()
                End Using
            End Using
        End Sub

        Private Shared Function GetXmlInformationFileSuffix(ByVal fileName As String) As String
            ' For example, "System" gives "SystemInfos.xml".
            Return $"{fileName}Infos.xml"
        End Function

        Private Shared Function GetInformationFilePrefix() As String
            Dim logFolderName As String = LorviLin.Common.Helpers.PathHelper.GetFileOrFolderName(FileSystem.Log)
            ' The timestamp uses local time in the yyyyMMdd-HHmm form, followed by an underscore
            ' so the file suffix can be appended directly.
            Return LorviLin.Common.Helpers.PathHelper.Combine(logFolderName, $"{DateTime.Now.ToString(DateFormat)}_")
        End Function
    End Class
End Namespace
