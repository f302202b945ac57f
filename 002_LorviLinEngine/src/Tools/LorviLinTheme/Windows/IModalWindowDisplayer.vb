' Contract with a single method that takes a WPF Window to display modally.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows

Namespace Tools.LorviLinTheme.Windows
Public Interface IModalWindowDisplayer

  Sub DisplayModal(window As Window)

End Interface
End Namespace
