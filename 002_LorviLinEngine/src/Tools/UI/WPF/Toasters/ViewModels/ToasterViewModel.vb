' View model for a notification toast. It holds the title and text, a visibility flag that the
' close command turns off, and three fade flags, and each setter raises a change notification so a
' bound view can react. Derived view models add a button, a checkbox or a spinner and drive the
' same flags.
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Wpf

Namespace Tools.UI.WPF.Toasters.ViewModels
    Public Class ToasterViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property CloseCommand As Windows.Input.ICommand

        ''' <summary>
        ''' The three fade flags are independent, so setting one does not clear the others.
        ''' </summary>
        Private _runFadeOut As Boolean
        Public Property RunFadeOut As Boolean
            Get
                Return _runFadeOut
            End Get
            Set
                _runFadeOut = Value
                NotifyPropertyChanged("RunFadeOut")
            End Set
        End Property
        Private _runFadeInThenOut As Boolean
        Public Property RunFadeInThenOut As Boolean
            Get
                Return _runFadeInThenOut
            End Get
            Set
                _runFadeInThenOut = Value
                NotifyPropertyChanged("RunFadeInThenOut")
            End Set
        End Property
        Private _runFadeInOnly As Boolean
        Public Property RunFadeInOnly As Boolean
            Get
                Return _runFadeInOnly
            End Get
            Set
                _runFadeInOnly = Value
                NotifyPropertyChanged("RunFadeInOnly")
            End Set
        End Property


        ''' <summary>
        ''' Starts as True so a new toast is shown; CloseCommand sets it to False.
        ''' </summary>
        Private _visibility As Boolean = True
        Public Property Visibility As Boolean
            Get
                Return _visibility
            End Get
            Set
                _visibility = Value
                NotifyPropertyChanged("Visibility")
            End Set
        End Property

        Private _text As String
        Public Property Text As String
            Get
                Return _text
            End Get
            Protected Set
                _text = Value
                NotifyPropertyChanged("Text")
            End Set
        End Property

        Private _title As String
        Public Property Title As String
            Get
                Return _title
            End Get
            Set
                _title = Value
                NotifyPropertyChanged("Title")
            End Set
        End Property

        Public Sub New(text As String, Optional title As String = "")
            Me.Title = title
            Me.Text = text
            RunFadeInOnly = False

            CloseCommand = New ActionCommand(Sub()
                                                 Visibility = False
                                             End Sub, True, "Toaster close")
        End Sub
    End Class
End Namespace
