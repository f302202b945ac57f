' Immutable view model that supplies the IEdgeViewModel title, fixed at construction.
Namespace JstoV2.Model
    Public Class EdgeViewModel
        Implements IEdgeViewModel

        Public ReadOnly Property Title As String Implements IEdgeViewModel.Title

        Sub New(title As String)
            Me.Title = title
        End Sub


    End Class
End Namespace
