' Contract for a tab that exposes read-only header text and an icon key.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.LorviLinTheme.Tabs
Public Interface ITabViewModel

  ReadOnly Property Header As String

  ReadOnly Property IconKey As String

End Interface
End Namespace
