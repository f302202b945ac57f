' View model for a multi-select combo box, with items in an ObservableCollection for WPF binding,
' a description, and an ICommand that applies the option.
Imports System.Collections.ObjectModel
Imports LorviLin.Engine.Tools.UI.WPF
Imports System.Windows.Input

Namespace PowerPoint.TOCV3.UI.Options.ViewModels.AdminLevel
Public Interface ITocOptionMultiComboBoxViewModel
    ReadOnly Property MultiComboBoxItems As ObservableCollection(Of IMultiComboBoxItem)
    ReadOnly Property Description As String
    ReadOnly Property ApplyOptionCommand As ICommand

End Interface
End Namespace
