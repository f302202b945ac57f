' View model contract exposing just a read-only Title.
Namespace JstoV2.Model
    Public Interface IEdgeViewModel
        ReadOnly Property Title As String
    End Interface
End Namespace
