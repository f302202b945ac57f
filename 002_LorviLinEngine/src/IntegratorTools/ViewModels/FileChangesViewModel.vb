' Holds a list of changed-file records, supplied through the constructor, for a view to bind to.
Imports LorviLin.Common.RepositoryManagement
Imports LorviLin.Common.Extensions

Namespace IntegratorTools.ViewModels
Public Class FileChangesViewModel
    Public Sub New(changes As List(Of FileChanged))
        Me.Changes = changes
    End Sub

    Public Property Changes As List(Of FileChanged)

End Class
End Namespace
