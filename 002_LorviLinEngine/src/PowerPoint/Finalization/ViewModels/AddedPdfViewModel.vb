' An entry in the added-PDF list that never reorders or removes itself. Its commands only raise
' events that carry the entry itself, and the owning list does the work. The owner also writes
' Index, IsFirst and IsLast after each change, and each of those setters raises a change
' notification even when the value is unchanged.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common

Namespace PowerPoint.Finalization.ViewModels
Public Class AddedPdfViewModel : Inherits Common.Wpf.NotifyPropertyChangedBase

    Public ReadOnly Property Path As String

#Region "EventHanlders"

    ''' <summary>
    ''' Raising an event with no handler attached does nothing, so these requests take effect only
    ''' after the owner subscribes.
    ''' </summary>
    Public Event AskToMoveUp(pdf As AddedPdfViewModel)
    Public Event AskToMoveDown(pdf As AddedPdfViewModel)
    Public Event AskToBeDeleted(pdf As AddedPdfViewModel)

#End Region

    Public Property Index As Integer
        Get
            Return _index
        End Get
        Set(value As Integer)
            _index = value
            NotifyPropertiesChanged(NameOf(Index))
        End Set
    End Property

    Private _index As Integer
    Private _isFirst As Boolean
    Private _isLast As Boolean

    Public Property IsFirst As Boolean
        Get
            Return _isFirst
        End Get
        Set(value As Boolean)
            _isFirst = value
            NotifyPropertiesChanged(NameOf(IsFirst))
        End Set
    End Property

    Public Property IsLast As Boolean
        Get
            Return _isLast
        End Get
        Set(value As Boolean)
            _isLast = value
            NotifyPropertiesChanged(NameOf(IsLast))
        End Set
    End Property

    ''' <summary>
    ''' Computed from Path on each read, and Path is fixed in the constructor, so the title stays
    ''' the same for the item's lifetime.
    ''' </summary>
    Public ReadOnly Property Title As String
        Get
            Return Common.Helpers.PathHelper.GetFileOrFolderName(Path)
        End Get
    End Property

    Public Sub New(path As String)
        Me.Path = path
    End Sub

#Region "Commands"

    ''' <summary>
    ''' DeleteCommand is read-only, while the two move commands can be replaced by assignment.
    ''' </summary>
    Public ReadOnly Property DeleteCommand As Input.ICommand = New Tools.LorviLinTheme.Commands.
        ActionCommand(AddressOf Delete,
                      True,
                      "Add PDF, delete PDF")

    Public Property MoveUpCommand As Input.ICommand = New Tools.LorviLinTheme.Commands.
        ActionCommand(AddressOf MoveUp,
                      True,
                      "Add PDF, Move PDF up")

    Public Property MoveDownCommand As Input.ICommand = New Tools.LorviLinTheme.Commands.
        ActionCommand(AddressOf MoveDown,
                      True,
                      "Add PDF, Move PDF down")

    Public Sub Delete()
        RaiseEvent AskToBeDeleted(Me)
    End Sub

    Public Sub MoveUp()
        RaiseEvent AskToMoveUp(Me)
    End Sub

    Public Sub MoveDown()
        RaiseEvent AskToMoveDown(Me)
    End Sub

#End Region

End Class
End Namespace
