' Abstract base for a downloadable customization. Subclasses supply the remote file name and the
' download itself. The base class picks a per-part temp path, logs a finished download and hands
' the file to the shared unpacker manager.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.UIControllers

Namespace Config.UpdateSystem.Controllers.BackendControllers

    Public MustInherit Class CustomizationPackage

        Protected MustOverride ReadOnly Property RemoteFileName As String

        Public ReadOnly Property Metadata As Customization

        Public Sub New(metadata As Customization)
            Me.Metadata = metadata
        End Sub

        Private Shared Function GetLocalFileName(partIndex As Integer) As String
            ' Index 0 gives "1.LorviLin", so the same part always reuses the same temp path.
            Return CStr(partIndex + 1) & ".LorviLin"
        End Function

        Public Async Function DownloadAndStartUnpackAsync(Optional partIndex As Integer = 0) As Task
            Dim fileName = Path.Combine(Global.LorviLin.Common.Config.FileSystem.Temp, GetLocalFileName(partIndex))
            Dim success = Await DownloadAsync(fileName)
            ' When DownloadAsync reports failure, nothing is logged or unpacked and no error is
            ' raised.
            If success Then
                CustomizationLogger.Log("Download End", Metadata.Name, Metadata.User, Metadata.ExportDate, RemoteFileName)
                Dim unpacker = New FileBackgroundUnpacker(fileName)
                UICustomizationRefresher.UnpackerManager.Start(unpacker)
            End If
        End Function

        ''' <summary>
        ''' Returning True is what triggers the log entry and the background unpacking of
        ''' localFilePath.
        ''' </summary>
        Protected MustOverride Function DownloadAsync(localFilePath As String) As Task(Of Boolean)

    End Class

End Namespace
