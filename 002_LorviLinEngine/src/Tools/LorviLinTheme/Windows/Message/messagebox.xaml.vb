' Themed message box with up to three buttons. Each button has its own view model that holds the
' choice it stands for. Clicking a button writes that choice into the window's view model and
' closes the window, so UserChoice can be read afterwards. A button is visible only when its label
' is not empty.
Namespace Tools.LorviLinTheme.Windows.Message
    Public Class MessageBox
        Inherits WpfWindow

        ''' <summary>
        ''' Returns DataContext, which the constructor sets to a MessageBoxViewModel.
        ''' </summary>
        Public ReadOnly Property ViewModel As MessageBoxViewModel
            Get
                Return DataContext
            End Get
        End Property

        Public ReadOnly Property UserChoice() As UserChoices
            Get
                Return ViewModel.UserChoice()
            End Get
        End Property

        Public Sub New(title As String, text As String, labelYes As String, Optional labelNo As String = Nothing, Optional labelCancel As String = Nothing, Optional isCancelTheDefault As Boolean = False)
            Me.Title = title

            ' The cancel button is the default only when isCancelTheDefault is set; otherwise the
            ' yes button is the default.
            Dim cancelButtonVM = New MessageBoxButtonViewModel(labelCancel, UserChoices.Cancellation, isCancelTheDefault, True)
            Dim yesButtonVM = New MessageBoxButtonViewModel(labelYes, UserChoices.Confirmation, Not isCancelTheDefault, False)
            ' The no button takes the cancel role only when there is no visible cancel button. For
            ' example, with labels "Yes" and "No" and no cancel label, the No button answers
            ' Escape.
            Dim noButtonVM = New MessageBoxButtonViewModel(labelNo, UserChoices.Alternative, False, Not cancelButtonVM.IsVisible)
            ' DataContext is assigned before InitializeComponent, so the bindings find the view
            ' model when they are first resolved.
            Me.DataContext = New MessageBoxViewModel(text, cancelButtonVM, yesButtonVM, noButtonVM)

            InitializeComponent()
        End Sub
    End Class

    Public Class MessageBoxButtonViewModel
        Private ReadOnly _userChoice As UserChoices
        ''' <summary>
        ''' The command parameter is cast to MessageBox, so bindings must pass the owning window.
        ''' </summary>
        Public Property ConfirmResultCommand As System.Windows.Input.ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(Sub(o As Object) ConfirmResult(CType(o, MessageBox)), True, "Confirm Message Box Button")

        Public Sub New(label As String, userChoice As UserChoices, isDefault As Boolean, isCancel As Boolean)
            Me.Label = label
            Me.IsDefault = isDefault
            Me.IsCancel = isCancel
            Me._userChoice = userChoice
        End Sub

        Public ReadOnly Property Label As String

        Public ReadOnly Property IsDefault As Boolean

        Public ReadOnly Property IsCancel As Boolean

        Public ReadOnly Property IsVisible As Boolean
            Get
                Return Not String.IsNullOrEmpty(Label)
            End Get
        End Property

        Private Sub ConfirmResult(wd As MessageBox)
            wd.ViewModel.UserChoice = _userChoice
            wd.Close()
        End Sub
    End Class

End Namespace
