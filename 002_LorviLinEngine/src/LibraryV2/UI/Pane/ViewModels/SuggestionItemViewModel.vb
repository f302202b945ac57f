' Provides view models for replacement suggestions. SuggestionItemViewModel wraps a cached stored
' suggestion slide deck and exposes approve and reject commands. Approval is handed to a callback
' supplied by whoever creates the item. Rejection deletes the item through the base class and then
' records a stats action. SuggestionMessageViewModel backs a dialog in which the user types a
' message, and records in the tri-state Canceled whether the dialog ended by cancelling or by
' sending.
Imports System.Threading.Tasks
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ItemViewModels
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels
    Public Class SuggestionItemViewModel
        Inherits PowerpointSlideDeckItemViewModel

        Private ReadOnly _approveCallback As Func(Of SuggestionItemViewModel, Task)
        Public ReadOnly Property Message As String

        Public ReadOnly Property ApproveSuggestionCommand As ICommand
        Public ReadOnly Property RejectSuggestionCommand As ICommand

        Public Shared ReadOnly Property ApproveSuggestionButtonTooltip As String
            Get
                ' The approve text appears only on an Office version newer than 2013; otherwise
                ' the tooltip explains that an update is needed.
                If IsOfficeRecentEnough Then
                    Return Messages.LibraryV2.UI.Approve
                Else
                    Return OfficeTooOldMessage
                End If
            End Get
        End Property

        Public Shared ReadOnly Property IsOfficeRecentEnough As Boolean
            Get
                ' The comparison is strictly greater than, so Office 2013 itself counts as too
                ' old.
                Return OfficeVersionHelper.GetMajorVersionNumber() > OfficeVersionHelper.EOfficeVersion.Office2013
            End Get
        End Property

        Public Shared ReadOnly Property OfficeTooOldMessage As String
            Get
                ' Returns Nothing when Office is recent enough, so a caller can check for a
                ' message instead of checking the version again.
                Return If(IsOfficeRecentEnough, Nothing, Messages.PowerPoint.NeedPowerPointUpdate)
            End Get
        End Property

        Public Sub New(item As ICache(Of IStoredSuggestionSlideDeck), approveCallback As Func(Of SuggestionItemViewModel, Task), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
            MyBase.New(item, attachedPopupWindowDisplayer)

            ' Each command's description includes the stored suggestion id, which tells apart the
            ' commands of different suggestions; both actions run through the engine's main-thread
            ' async command.
            _ApproveSuggestionCommand = New EngineAsyncActionOnMainThreadCommand(AddressOf ApproveSuggestionAsync, $"Approve suggestion {CachedItem.StoredItem.Id}")
            _RejectSuggestionCommand = New EngineAsyncActionOnMainThreadCommand(AddressOf RejectSuggestionAsync, $"Reject suggestion {CachedItem.StoredItem.Id}")
            _Message = item.StoredItem.SuggestionMessage

            _approveCallback = approveCallback
        End Sub

        Friend Async Function ApproveSuggestionAsync() As Task
            ' The item passes itself to the callback, so the owner can decide how to approve this
            ' specific suggestion.
            Await _approveCallback.Invoke(Me)
        End Function

        Private Async Function RejectSuggestionAsync() As Task
            ' Tracking runs only after the delete completes, so an exception from DoDeleteAsync
            ' skips the stats call.
            Await DoDeleteAsync()
            StatsTracker.TrackSingleAction(LorviLinActions.PPTReplacementSuggestionRejected)
        End Function
    End Class

    Public Class SuggestionMessageViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _itemName As String

        ''' <summary>
        ''' The field starts empty rather than Nothing, so CharacterCount can read Length and shows
        ''' "0/400" before any input.
        ''' </summary>
        Private _message As String = ""

        Public ReadOnly Property HintSentence As String
            Get
                Return String.Format(Messages.LibraryV2.UI.AboutToSuggestReplacingItem, _itemName)
            End Get
        End Property

        Public Property Message As String
            Get
                Return _message
            End Get
            Set(value As String)
                ' Assigning the same text raises no notification; a change raises CharacterCount,
                ' which is derived from the message.
                If value = _message Then Exit Property
                _message = value
                NotifyPropertyChanged(NameOf(CharacterCount))
            End Set
        End Property

        Public ReadOnly Property MaxLength As Integer = 400

        Public ReadOnly Property CharacterCount As String
            Get
                ' For example, a 12-character message gives "12/400"; this only displays the limit
                ' and does not enforce it.
                Return $"{Message.Length}/{MaxLength}"
            End Get
        End Property
        Public Sub New(itemName As String)
            _itemName = itemName
        End Sub

        ''' <summary>
        ''' The value stays Nothing until the user cancels or sends; both paths set it only while it
        ''' has no value, so the first choice is kept.
        ''' </summary>
        Private _canceled As Boolean?
        Public ReadOnly Property Canceled As Boolean?
            Get
                Return _canceled
            End Get
        End Property

        Public ReadOnly Property CancelSuggestionCommand As ICommand = New ActionCommand(Sub(ac) CancelSuggestion(), True, "Cancel")

        Private Sub CancelSuggestion()
            If Not _canceled.HasValue Then _canceled = True
        End Sub

        Public ReadOnly Property SendSuggestionCommand As ICommand = New ActionCommand(Sub(ac) SendSuggestion(ac), True, "Suggestion sent")

        Private Sub SendSuggestion(window As System.Windows.Window)
            If Not _canceled.HasValue Then _canceled = False
            ' The window arrives as the command parameter, and setting its DialogResult to True
            ' closes the modal dialog with a positive result.
            window.DialogResult = True
        End Sub

    End Class
End Namespace
