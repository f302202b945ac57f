Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.UI.WPF.Toasters.ViewModels
    ''' <summary>
    ''' A toaster with a check box, such as "do not show again": checking it passes the new state
    ''' to the action.
    ''' </summary>
    Public Class ToasterWithCheckBoxViewModel
        Inherits ToasterViewModel

        Public ReadOnly Property CheckCommand As Windows.Input.ICommand
        Public ReadOnly Property CheckBoxText As String

        Private _isChecked As Boolean
        Public Property IsChecked As Boolean
            Get
                Return _isChecked
            End Get
            Set
                _isChecked = Value
                NotifyPropertyChanged("IsChecked")
            End Set
        End Property

        Public Sub New(title As String, text As String, checkBoxText As String, checkBoxAction As Action(Of Boolean))
            MyBase.New(text, title)
            Me.CheckBoxText = checkBoxText
            CheckCommand = New ActionCommand(Sub() checkBoxAction.Invoke(IsChecked), True, "Toaster checkbox")
        End Sub
    End Class
End Namespace
