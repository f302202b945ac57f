' Holds one disabled flag for binding. A real change raises PropertyChanged and then calls the
' constructor's callback, while setting the same value does nothing.
Imports LorviLin.Common.Wpf

Namespace PowerPoint.TOCV3.UI
    Public Class GlobalPropertyDisabling
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _onDisablingChanged As Action

        Public Sub New(onDisablingChanged As Action)
            _onDisablingChanged = onDisablingChanged
        End Sub

        Private _isDisabled As Boolean

        Public Property IsDisabled As Boolean
            Get
                Return _isDisabled
            End Get
            Set
                If _isDisabled = Value Then Return
                _isDisabled = Value
                NotifyPropertyChanged(NameOf(IsDisabled))
                _onDisablingChanged.Invoke()
            End Set
        End Property

    End Class
End Namespace
