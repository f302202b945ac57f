' Shows the update pane and reloads it.
Namespace PowerBiV2.View
    Public Interface IUpdatePane
        Sub ShowAndReload()
    End Interface
End Namespace
