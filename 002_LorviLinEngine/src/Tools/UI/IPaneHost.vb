' Contract exposing one read-only Windows Forms UserControl, CurrentPane.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Forms

Namespace Tools.UI
Public Interface IPaneHost

  ReadOnly Property CurrentPane As UserControl

End Interface
End Namespace
