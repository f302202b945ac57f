Imports System.Windows

Namespace JstoV2.Wpf
Partial Public Class EdgeWindowWaitingDataTemplate
    Inherits ResourceDictionary

End Class
End Namespace
