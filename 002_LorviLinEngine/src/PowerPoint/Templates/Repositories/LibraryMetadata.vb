' Holds a library's fixed friendly name and a settable folder path.
Namespace PowerPoint.Templates.Repositories
Public Class LibraryMetadata

    Public Sub New(friendlyName As String)
        Me.FriendlyName = friendlyName
    End Sub

    Public ReadOnly Property FriendlyName As String
    Public Property Path As String

End Class
End Namespace
