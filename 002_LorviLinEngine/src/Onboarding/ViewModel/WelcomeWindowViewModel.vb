' Backs the welcome window by exposing an image path and a close command. Closing raises
' ShouldBeClosed for the view and then dispatches LorviLinWelcomeCompleted through the injected
' dispatcher.
Imports System.Windows.Input
Imports LorviLin.Common.Event
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Onboarding.Domain.Events
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Onboarding.ViewModel

    Public Class WelcomeWindowViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _eventDispatcher As IEventDispatcher

        ''' <summary>
        ''' Defaults to False, and the setter notifies on every assignment, whether the value
        ''' changed or not.
        ''' </summary>
        Private _shouldBeClosed As Boolean
        Public Property ShouldBeClosed As Boolean
            Get
                Return _shouldBeClosed
            End Get
            Set(value As Boolean)
                _shouldBeClosed = value
                NotifyPropertiesChanged(NameOf(ShouldBeClosed))
            End Set
        End Property

        ''' <summary>
        ''' Close both sets the flag and dispatches LorviLinWelcomeCompleted, so the window cannot
        ''' close without reporting completion.
        ''' </summary>
        Public ReadOnly Property CloseCommand As ICommand = New ActionCommand(AddressOf Close, True, "LorviLin Welcome Window - Close")

        ''' <summary>
        ''' A WPF component resource path, resolved against a resource compiled into the named
        ''' assembly rather than against a file on disk.
        ''' </summary>
        Public ReadOnly Property ImageSourcePath As String = "/Jalbera.LorviLin.Engine;component/Resources/Welcome/AllFeatures.png"

        Public Sub New(eventDispatcher As IEventDispatcher)
            _eventDispatcher = eventDispatcher
        End Sub

        ''' <summary>
        ''' Reads the dispatcher at click time, after the constructor has stored it, even though the
        ''' command was built during field initialization.
        ''' </summary>
        Private Sub Close()
            ShouldBeClosed = True
            _eventDispatcher.Dispatch(New LorviLinWelcomeCompleted())
        End Sub

    End Class
End Namespace
