Imports LorviLin.Common.Bits

Namespace Tools.AutoUpdate
    ''' <summary>
    ''' A package copied from a folder (a network share or a synchronized library) to the local
    ''' update folder.
    ''' </summary>
    Public Class LocalFileDownloadJob
        Implements IDownloadJob

        Public Sub New(remoteFileName As String, localFileName As String)
            Me.RemoteFileName = remoteFileName
            Me.LocalFileName = localFileName
        End Sub

        Public ReadOnly Property RemoteFileName As String Implements IDownloadJob.RemoteFileName
        Public ReadOnly Property LocalFileName As String Implements IDownloadJob.LocalFileName
    End Class
End Namespace
