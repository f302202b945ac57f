' A Windows Forms DialogResult plus a do-not-display-again flag; their defaults are None and
' False.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Forms

Namespace Tools.UI
Public Structure FlexibleDialogResult
  Public DialogResult As DialogResult
  Public DoNotDisplayAgain As Boolean
End Structure
End Namespace
