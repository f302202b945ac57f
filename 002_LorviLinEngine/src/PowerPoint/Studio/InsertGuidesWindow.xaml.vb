Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Studio
Partial Public Class InsertGuidesWindow
    Inherits WpfWindow
End Class
End Namespace
