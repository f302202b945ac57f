' Holds the display state of one thumbnail. Its content and flags are fixed at construction, and
' only the selection can change. The selection changes through the toggle command or the property
' setter, and the setter raises a change notification for bindings.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.UI.Pane.ViewModels
    Public Class ThumbnailViewModel
        Inherits NotifyPropertyChangedBase

        Public ReadOnly Property IsDefined As Boolean
        Public ReadOnly Property Data As Byte()
        Public ReadOnly Property IsLinked As Boolean
        Public ReadOnly Property IsLinkBroken As Boolean
        Public ReadOnly Property IsLocked As Boolean
        Public ReadOnly Property IsSource As Boolean

        Private _isSelected As Boolean
        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                ' Returning early on an unchanged value avoids redundant IsSelected notifications.
                If _isSelected = value Then Exit Property
                _isSelected = value
                NotifyPropertyChanged(NameOf(IsSelected))
            End Set
        End Property

        ''' <summary>
        ''' The command ignores its parameter and flips the selection through the property, so the
        ''' change notification still fires.
        ''' </summary>
        Public ReadOnly Property ToggleSelectedCommand As ICommand = New ActionCommand(Sub() IsSelected = Not IsSelected, True, "Toggle thumbnail selection")

        Public Sub New(isDefined As Boolean)
            ' This short form gives an empty byte array instead of Nothing and sets all flags to
            ' false, so bindings to Data never see null.
            Me.New(isDefined, New Byte() {}, False, False, False, False)
        End Sub

        Public Sub New(isDefined As Boolean, data As Byte(), isLinked As Boolean, isLinkBroken As Boolean, isLocked As Boolean, isSource As Boolean)
            Me.IsDefined = isDefined
            Me.Data = data
            Me.IsLinked = isLinked
            Me.IsLinkBroken = isLinkBroken
            Me.IsLocked = isLocked
            Me.IsSource = isSource
        End Sub
    End Class
End Namespace
