' Wraps the BITS job base class behind the auto-update download interface and keeps at most one
' named download job at a time. The constructor registers JobTransferred as a finish handler, so
' each finished transfer can reach ProcessJob. The interface members forward to the base class's
' job list, processing and cancellation.
Imports SharpBits.Base
Imports LorviLin.Common.Bits

Namespace Tools.AutoUpdate

    Public Class BitsManager
        Inherits LorvilinBitsManager
        Implements IDownloadManager

        Private Const JobName As String = "LorviLin Auto Update Job"

        Public Sub New(jobStateProcessor As DownloadJobStateProcessorBase)
            MyBase.New(jobStateProcessor, JobName)
            MyBase.AddDownloadFinishedHandlers(AddressOf JobTransferred)
        End Sub

        Public Function AnyRemainingJobs() As Boolean Implements IDownloadManager.AnyRemainingJobs
            Return Me.Jobs.Any()
        End Function

        Public Sub ProcessCurrentJobs() Implements IDownloadManager.ProcessCurrentJobs
            Me.ProcessJobs()
        End Sub

        Public Sub TryCancel(reason As String) Implements IDownloadManager.TryCancel
            Me.TryCancelAll(reason)
        End Sub

        Public Sub CreateAndStartDownloadJob(update As IUpdate, localFolder As IO.DirectoryInfo) Implements IDownloadManager.CreateAndStartDownloadJob
            ' A second call throws while the base class still lists any job, so callers should
            ' check AnyRemainingJobs first.
            If Me.Jobs.Any Then Throw New InvalidOperationException("[AutoUpdate] Cannot have more than one job at a time")

            Dim remoteFileName As String = update.UpdateFile.FullName
            ' The local file is named after the version, so a version whose text is 2.3.1 becomes
            ' "2.3.1.zip" inside localFolder.
            Dim localFileName As String = IO.Path.Combine(localFolder.FullName, update.Version.ToString() & ".zip")

            Dim job = MyBase.CreateJob(JobType.Download)
            job.AddFile(remoteFileName, localFileName)
            ' The file is added before Resume so the job has something to transfer when it starts.
            job.Resume()
        End Sub

        Private Sub JobTransferred(sender As Object, args As NotificationEventArgs)
            ' A job whose transfer finished is processed only if SelectLorviLinJobs returns it;
            ' otherwise nothing happens.
            Dim job = Me.SelectLorviLinJobs(New BitsJob() {args.Job}).SingleOrDefault()
            If job IsNot Nothing Then ProcessJob(job)
        End Sub

    End Class

End Namespace
