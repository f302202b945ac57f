' Contract for a combo box entry with settable text and selection.
Namespace Tools.UI.WPF
Public Interface IMultiComboBoxItem
  Property Text As String
  Property IsSelected As Boolean
End Interface
End Namespace
