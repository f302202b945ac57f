' String constants that name JavaScript action and event types.
Namespace Jsto.Wpf
    Public Class JstoJavaScriptActionTypes
        Public Const OPEN_DEV_TOOLS As String = "@dev/OPEN_DEV_TOOLS"
        Public Const VISIBILITY As String = "@import/VISIBILITY"
    End Class
End Namespace
