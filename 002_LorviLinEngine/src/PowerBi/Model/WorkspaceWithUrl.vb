' Workspace with an embed URL. Its FilterReports lets a subclass narrow a report list.
Namespace PowerBi.Model

	Friend Class WorkspaceWithUrl

		Public Property EmbedUrl() As String
		Public Property Name() As String
		Public Property WorkspaceId() As String

		Public Sub New(embedUrl As String, name As String, workspaceId As String)
			Me.EmbedUrl = embedUrl
			Me.Name = name
			Me.WorkspaceId = workspaceId
		End Sub
        ''' <summary>
        ''' The base version applies no filter and returns the same list instance that was passed
        ''' in.
        ''' </summary>
        Public Overridable Function FilterReports(reports As List(Of Report)) As List(Of Report)
            Return reports
        End Function

    End Class

    ''' <summary>
    ''' Workspace that keeps only reports whose ownership matches the flag set at construction.
    ''' </summary>
    Friend Class SpecialWorkspaceWithUrl
        Inherits WorkspaceWithUrl

        Public Sub New(embedUrl As String, name As String, workspaceId As String, isOwnedByMe As Boolean)
            MyBase.New(embedUrl, name, workspaceId)
            Me.IsOwnedByMe = isOwnedByMe
        End Sub

        ''' <summary>
        ''' Private and set only by the constructor, so the filter is fixed for the object's
        ''' lifetime.
        ''' </summary>
        Private Property IsOwnedByMe() As Boolean

        Public Overrides Function FilterReports(reports As List(Of Report)) As List(Of Report)
            ' Returns a new list. A True flag keeps only reports with IsOwnedByMe True; a False
            ' flag keeps only those with IsOwnedByMe False. Passing Nothing raises
            ' ArgumentNullException from Where.
            Return reports.Where(Function(report) report.IsOwnedByMe = IsOwnedByMe).ToList()
        End Function

    End Class

End Namespace
