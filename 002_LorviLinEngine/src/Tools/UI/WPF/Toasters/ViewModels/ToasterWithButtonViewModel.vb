' Toast with one button whose command first hides the toast and then runs the supplied action.
' buttonAction is invoked without a Nothing check, so it must be supplied.
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.UI.WPF.Toasters.ViewModels
    Public Class ToasterWithButtonViewModel
        Inherits ToasterViewModel

        Public ReadOnly Property ButtonText As String
        Public ReadOnly Property ButtonCommand As Windows.Input.ICommand

        Public Sub New(title As String, text As String, buttonText As String, buttonAction As System.Action)
            MyBase.New(text, title)

            Me.ButtonText = buttonText
            Me.ButtonCommand = New ActionCommand(Sub()
                                                     Visibility = False
                                                     buttonAction.Invoke
                                                 End Sub, True, "Toaster button")
        End Sub
    End Class
End Namespace
