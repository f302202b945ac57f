' Holds a JavaScript action together with an import target in one object whose two fields are set
' only by the constructor.
Imports LorviLin.Engine.Jsto
Imports LorviLin.Engine.PowerBi.Service.Import

Namespace PowerBi.Controller
    Friend Class ImportRequest

        Public ReadOnly Action As JavaScriptAction
        Public ReadOnly Target As ImportTarget

        Public Sub New(action As JavaScriptAction, target As ImportTarget)
            Me.Action = action
            Me.Target = target
        End Sub

    End Class
End Namespace
