' Contract for a tree item view model with settable visibility, expansion state and an untyped
' children sequence.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections

Namespace Tools.LorviLinTheme.Styles.TreeViewItem
Public Interface IBasicTreeViewItemViewModel
  Property IsVisible() As Boolean
  Property IsExpanded() As Boolean
  Property Children() As IEnumerable
End Interface
End Namespace
