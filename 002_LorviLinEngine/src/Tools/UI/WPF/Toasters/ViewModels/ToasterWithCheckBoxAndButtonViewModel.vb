' Toast with a checkbox and a button. The check command passes the current IsChecked value to its
' action without hiding the toast, while the button command hides the toast and then runs its own
' action. ResourceKey is only stored and exposed.
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.UI.WPF.Toasters.ViewModels
    Public Class ToasterWithCheckboxAndButtonViewModel
        Inherits ToasterViewModel

        Public ReadOnly Property CheckCommand As Windows.Input.ICommand
        Public ReadOnly Property CheckBoxText As String
        Public ReadOnly Property ButtonText As String
        Public ReadOnly Property ButtonCommand As Windows.Input.ICommand
        Public ReadOnly Property ResourceKey As String

        Private _isChecked As Boolean
        Public Property IsChecked As Boolean
            Get
                Return _isChecked
            End Get
            Set
                _isChecked = Value
                NotifyPropertiesChanged("IsChecked")
            End Set
        End Property

        Public Sub New(title As String, text As String, checkboxText As String, checkBoxAction As Action(Of Boolean), buttonText As String, buttonAction As System.Action, resourceKey As String)
            MyBase.New(text, title)

            Me.CheckBoxText = checkboxText
            ' IsChecked is read when the command runs, not when it is built, so the action sees
            ' the value current at that moment. checkBoxAction is invoked without a Nothing check.
            Me.CheckCommand = New ActionCommand(Sub() checkBoxAction.Invoke(Me.IsChecked), True, "Toaster checkbox")
            Me.ButtonText = buttonText
            Me.ButtonCommand = New ActionCommand(Sub()
                                                     Visibility = False
                                                     buttonAction.Invoke
                                                 End Sub, True, "Toaster button")
            Me.ResourceKey = resourceKey
        End Sub
    End Class
End Namespace
