' Holds one editable custom colour as three byte channels plus a name, and derives a WPF brush and
' a six-digit hex string from them for binding. Changing any channel notifies both derived
' properties, and the delete command only raises PleaseDeleteMe, leaving removal to whoever
' subscribed.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Integrator.CustomColors
Public Class CustomColorViewModel
    Inherits NotifyPropertyChangedBase

    Private _red As Byte
    Public Property Red As Byte
        Get
            Return _red
        End Get
        Set(value As Byte)
            ' Only ColorBrush and ColorHexa are announced; the channel property itself raises no
            ' change notification.
            If _red <> value Then
                _red = value
                NotifyPropertiesChanged("ColorBrush", "ColorHexa")
            End If
        End Set
    End Property

    Private _green As Byte

    Public Property Green As Byte
        Get
            Return _green
        End Get
        Set(value As Byte)
            If _green <> value Then
                _green = value
                NotifyPropertiesChanged("ColorBrush", "ColorHexa")
            End If

        End Set
    End Property

    Private _blue As Byte

    Public Property Blue As Byte
        Get
            Return _blue
        End Get
        Set(value As Byte)
            If _blue <> value Then
                _blue = value
                NotifyPropertiesChanged("ColorBrush", "ColorHexa")
            End If
        End Set
    End Property

    Public Property ColorName As String


    Public ReadOnly Property ColorBrush As System.Windows.Media.Brush
        Get
            ' A new brush is built on every read, so bindings refresh after the channel setters
            ' announce the change.
            Return New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(Red, Green, Blue))
        End Get
    End Property


    Public ReadOnly Property ColorHexa As String
        Get
            ' Each channel becomes two uppercase hex digits, e.g. 255, 128, 0 gives "FF8000".
            Return _red.ToString("X2") & _green.ToString("X2") & _blue.ToString("X2")
        End Get
    End Property

    Public Event PleaseDeleteMe As EventHandler

    Public Property DeleteCommand As ICommand = New ActionCommand(AddressOf OnDelete, True, "PowerPoint Custom Color delete")

    Public Sub New()
    End Sub

    Public Sub New(name As String, hexaColor As String)
        ColorName = name
        ' Reads consecutive two-character pairs as hex, so "FF8000" sets Red 255, Green 128, Blue
        ' 0; going through the setters also raises the derived notifications.
        Red = Val("&H" & Mid(hexaColor, 1, 2))
        Green = Val("&H" & Mid(hexaColor, 3, 2))
        Blue = Val("&H" & Mid(hexaColor, 5, 2))
    End Sub


    Private Sub OnDelete()
        RaiseEvent PleaseDeleteMe(Me, Nothing)
    End Sub

End Class
End Namespace
