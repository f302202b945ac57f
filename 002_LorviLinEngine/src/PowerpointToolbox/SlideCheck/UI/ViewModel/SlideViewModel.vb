' Holds one slide's entry in a grouped list: its number as display text, a thumbnail, its warnings
' and the command that switches to its detail view. Warning and group handling are left to
' WarningGroupBaseViewModel.
Imports System.Windows.Input
Imports System.Windows.Media.Imaging


Namespace PowerpointToolbox.SlideCheck.UI.ViewModel
    Friend Class SlideViewModel
        Inherits WarningGroupBaseViewModel
        Implements ISwitchViewModel

        Public ReadOnly Property SwitchView As ICommand Implements ISwitchViewModel.SwitchView
        Public ReadOnly Property Image As BitmapImage
        Public ReadOnly Property SlideNumber As String

        Public Sub New(slideNumber As Integer, image As BitmapImage, warnings As List(Of WarningViewModel), switchView As ICommand, group As IEnumerable(Of SlideViewModel))
            MyBase.New(warnings, group)
            Me.SwitchView = switchView
            Me.SlideNumber = slideNumber.ToString()
            Me.Image = image
        End Sub

    End Class
End Namespace
