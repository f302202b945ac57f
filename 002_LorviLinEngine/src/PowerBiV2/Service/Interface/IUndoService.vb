' Wraps an action for undo, with or without a returned result.
Namespace PowerBiV2.Service.Interface
    Public Interface IUndoService
        Sub WrapAction(action As Action)
        Function WrapAction(Of TReturn)(action As Func(Of TReturn)) As TReturn
    End Interface
End Namespace
