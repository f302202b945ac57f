' Nullable Boolean selection state, so the value can be unset, plus a select command.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Input

Namespace Tools.UI.Preview
Public Interface ISelectable

  Property IsSelected As Boolean?

  ReadOnly Property SelectCommand As ICommand

End Interface
End Namespace
