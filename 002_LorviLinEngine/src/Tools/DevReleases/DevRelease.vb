' Builds a dev release record from a pipeline run's date and ID and a repository ref name, and
' derives display names from that ref. GetFriendlyBranchName drops the first two slash-separated
' segments. BranchName then takes the last remaining segment and FolderName the first. Instances
' come only from Create, because the constructor is private.
Imports LorviLin.Common.AzurePipelines
Imports LorviLin.Common.ReleaseNotes

Namespace Tools.DevReleases

    Public Class DevRelease
        Public Property BranchFullName As String
        Public ReadOnly Property BranchName As String
            Get
                ' For example, "refs/heads/feature/login" becomes "feature/login", which gives
                ' "login".
                Return GetFriendlyBranchName(BranchFullName).Split("/"c).Last()
            End Get
        End Property
        Public ReadOnly Property FolderName As String
            Get
                Dim parts = GetFriendlyBranchName(BranchFullName).Split("/"c)
                ' A single remaining segment, as with "main", has no folder, so "-" is returned.
                ' Deeper refs keep only their first segment.
                Return If(parts.Length > 1, parts(0), "-")
            End Get
        End Property
        Public ReadOnly ReleaseDate As DateTime
        Public ReadOnly Property ReleaseDateAsString As String
            Get
                Return ReleaseDate.ToString("dd MMM yyyy HH:mm:ss")
            End Get

        End Property
        Public ReadOnly PipelineRunID As String

        Private Shared Function GetFriendlyBranchName(fullBranchName As String) As String
            fullBranchName = String.Join("/", fullBranchName.Split("/"c).Skip(2))
            Return fullBranchName
        End Function

        Private Sub New(releaseDateValue As DateTime, runId As String, fullBranchName As String)
            ReleaseDate = releaseDateValue
            PipelineRunID = runId
            BranchFullName = fullBranchName
        End Sub

        Public Shared Function Create(run As AzurePipelineRunDTO, repo As AzureRepositoryDTO) As DevRelease
            Return New DevRelease(run.Date, run.ID, repo.RefName)
        End Function

    End Class

End Namespace
