Imports System.Windows.Input
Imports LorviLin.Common.Wpf

Namespace Tools.UI.WPF
    ''' <summary>
    ''' The message a screen shows in its message area: its text, its kind and what clicking it does.
    ''' Nothing shows until a message is set, and HideMessage takes it away again.
    ''' </summary>
    Public Class MessageAreaViewModel
        Inherits NotifyPropertyChangedBase

        Public Property Message As String
        Public Property MessageType As MessageType
        Public Property ClickCommand As ICommand
        Public Property IsVisible As Boolean

        Public Sub UpdateMessage(message As String, messageType As MessageType, Optional clickCommand As ICommand = Nothing)
            Me.Message = message
            Me.MessageType = messageType
            Me.ClickCommand = clickCommand
            IsVisible = Not String.IsNullOrEmpty(message)
            NotifyPropertiesChanged(NameOf(Me.Message), NameOf(Me.MessageType), NameOf(Me.ClickCommand), NameOf(IsVisible))
        End Sub

        Public Sub HideMessage()
            IsVisible = False
            NotifyPropertyChanged(NameOf(IsVisible))
        End Sub
    End Class
End Namespace
