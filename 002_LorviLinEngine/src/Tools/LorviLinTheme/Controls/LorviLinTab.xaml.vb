Namespace Tools.LorviLinTheme.Controls
Public Partial Class LorviLinTab
End Class
End Namespace
