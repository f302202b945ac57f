' Extends ITabViewModel with one more read-only member, an ICommand named OnLoadedCommand.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Input

Namespace Tools.LorviLinTheme.Tabs
Public Interface ILoadableTabViewModel : Inherits ITabViewModel

  ReadOnly Property OnLoadedCommand As ICommand

End Interface
End Namespace
