Imports LorviLin.Common.Wpf

Namespace Tools.UI.WPF
''' <summary>
''' One entry of a multi-select combo box; a change of its checked state is announced.
''' </summary>
Public Class MultiComboBoxItem
  Inherits NotifyPropertyChangedBase
  Implements IMultiComboBoxItem

  Private _text As String
  Private _isSelected As Boolean

  Public Property Text As String Implements IMultiComboBoxItem.Text
    Get
      Return _text
    End Get
    Set(value As String)
      If _text = value Then Return
      _text = value
      NotifyPropertyChanged(NameOf(Text))
    End Set
  End Property

  Public Property IsSelected As Boolean Implements IMultiComboBoxItem.IsSelected
    Get
      Return _isSelected
    End Get
    Set(value As Boolean)
      If _isSelected = value Then Return
      _isSelected = value
      NotifyPropertyChanged(NameOf(IsSelected))
    End Set
  End Property
End Class
End Namespace
