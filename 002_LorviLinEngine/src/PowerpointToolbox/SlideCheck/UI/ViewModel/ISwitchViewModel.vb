' View model exposing one WPF ICommand that switches views.
Imports System.Windows.Input

Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
Public Interface ISwitchViewModel
    ReadOnly Property SwitchView As ICommand
End Interface
End Namespace
