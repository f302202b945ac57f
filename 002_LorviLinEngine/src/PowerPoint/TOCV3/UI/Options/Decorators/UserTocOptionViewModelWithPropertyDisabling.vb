' Decorates a user-level TOC boolean option. It forwards the tooltip, description, value and
' ValueChanged of the wrapped option, but reports it unavailable while a shared
' GlobalPropertyDisabling flag is set. Setting Value raises that flag around the inner update.
' Every decorator sharing the same flag instance therefore reports IsAvailable false until the
' update finishes. A change in the flag makes each decorator raise change notifications for all
' its properties, so bound controls re-read availability.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.Options.ViewModels.UserLevel

Namespace PowerPoint.TOCV3.UI.Options.Decorators
    Friend Class UserTocOptionViewModelWithPropertyDisabling
        Inherits NotifyPropertyChangedBase
        Implements IUserTocOptionViewModel

        Public Sub New(userTocOptionViewModel As IUserTocOptionViewModel, globalPropertyDisabling As GlobalPropertyDisabling)
            _userTocOptionViewModel = userTocOptionViewModel
            _GlobalPropertyDisabling = globalPropertyDisabling
            ' This also fires for the flag changes this instance makes in its own setter, so every
            ' sharer re-notifies twice per edit.
            AddHandler Me.GlobalPropertyDisabling.PropertyChanged, AddressOf NotifyAllPropertiesChanged
        End Sub

        Private WithEvents _userTocOptionViewModel As IUserTocOptionViewModel

        Private _GlobalPropertyDisabling As GlobalPropertyDisabling

        Private ReadOnly Property GlobalPropertyDisabling As GlobalPropertyDisabling
            Get
                Return _GlobalPropertyDisabling
            End Get
        End Property

        Public ReadOnly Property ToolTip As String Implements ITocOptionViewModel(Of Boolean).ToolTip
            Get
                Return _userTocOptionViewModel.ToolTip
            End Get
        End Property

        Public Property Value As Boolean Implements ITocOptionViewModel(Of Boolean).Value
            Get
                Return _userTocOptionViewModel.Value
            End Get
            Set(Value As Boolean)
                ' The flag is raised before the inner update so sibling options become unavailable
                ' while it runs. Finally clears it even when the update throws. The exception goes
                ' to the engine's handler and is not rethrown to the binding.
                GlobalPropertyDisabling.IsDisabled = True
                Try
                    _userTocOptionViewModel.Value = Value
                Catch ex As Exception
                    CType(Engine.PowerPoint, IEngine).HandleException(ex, NameOf(Value), True, Nothing)
                Finally
                    GlobalPropertyDisabling.IsDisabled = False
                End Try
            End Set
        End Property

        Public ReadOnly Property Description As String Implements ITocOptionViewModel(Of Boolean).Description
            Get
                Return _userTocOptionViewModel.Description
            End Get
        End Property

        Public ReadOnly Property IsAvailable As Boolean Implements IUserTocOptionViewModel.IsAvailable
            Get
                ' Both conditions must hold, so the inner option's own unavailability still
                ' applies when the flag is clear.
                Return (Not GlobalPropertyDisabling.IsDisabled) AndAlso _userTocOptionViewModel.IsAvailable
            End Get

        End Property

        Public Event ValueChanged As ITocOptionViewModel(Of Boolean).ValueChangedEventHandler Implements ITocOptionViewModel(Of Boolean).ValueChanged

        ''' <summary>
        ''' WithEvents hooks the inner option once the constructor assigns it. Its ValueChanged is
        ''' then re-raised as this decorator's event, so listeners of the decorator see inner
        ''' changes.
        ''' </summary>
        Public Sub ForwardValueChangedEvent() Handles _userTocOptionViewModel.ValueChanged
            RaiseEvent ValueChanged()
        End Sub

    End Class
End Namespace
