' Serves as the wait window's status display: the running action sets Title and Details and can
' offer an alternate action whose button runs a callback. A new title clears the details, by
' default withdraws any offered alternate action, then pauses the setting thread. Running the
' alternate command withdraws the offer before calling back.
Imports System.Threading
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.LorviLinTheme.Windows.WaitWindow
Public Class AsyncWaitWindowViewModel
    Inherits NotifyPropertyChangedBase
    Implements IStatusDisplay

    Private _title As String
    Private _details As String
    Private _skipCurrentStepCallback As Action
    Private _alternateActionMessage As String
    Private _alternateActionButton As String
    Private _alternateActionIsResetWhenTitleChanges As Boolean = True

    Public Sub New(title As String, details As String)
        _title = title
        _details = details
        _alternateActionMessage = Nothing
    End Sub

    Public Property Title As String Implements IStatusDisplay.Title
        Get
            Return _title
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and an empty string as equal, so switching between
            ' them raises no notification.
            If Not _title = value Then
                _title = value
                ' Cleared through the field so one notification call covers both properties.
                _details = ""
                NotifyPropertiesChanged("Title", "Details")
                If _alternateActionIsResetWhenTitleChanges Then
                    ResetAlternateActionInformation
                End If
                ' Sleeps the calling thread 50 ms after each title change; called from the UI
                ' thread, it stalls the UI for that time.
                LetUIRefresh
            End If
        End Set
    End Property

    Public Property Details As String Implements IStatusDisplay.Details
        Get
            Return _details
        End Get
        Set(value As String)
            If Not _details = value Then
                _details = value
                NotifyPropertyChanged("Details")
            End If
        End Set
    End Property

    Public Property AlternateActionCommand As New ActionCommand(AddressOf ExecuteAlternateAction, True, NameOf(AlternateActionCommand))

    Public ReadOnly Property AlternateActionMessage As String
        Get
            Return _alternateActionMessage
        End Get
    End Property

    Public ReadOnly Property AlternateActionButton As String
        Get
            Return _alternateActionButton
        End Get
    End Property

    Public Sub OfferAlternateAction(callbackOnSkip As Action, buttonText As String, message As String, Optional resetWhenTitleChanges As Boolean = True) Implements IStatusDisplay.OfferAlternateAction
        _skipCurrentStepCallback = callbackOnSkip
        _alternateActionButton = buttonText
        _alternateActionMessage = message
        ' With False the offer survives later title changes until the command runs.
        _alternateActionIsResetWhenTitleChanges = resetWhenTitleChanges
        NotifyAlternateActionInformationChanged
    End Sub

    Private Sub ExecuteAlternateAction()
        ' Cleared before the callback, so the message and button go away even if the callback
        ' throws; the callback itself stays stored.
        ResetAlternateActionInformation

        If Not _skipCurrentStepCallback Is Nothing Then
            _skipCurrentStepCallback.Invoke
        End If

    End Sub

    Private Sub ResetAlternateActionInformation()
        _alternateActionMessage = Nothing
        _alternateActionButton = Nothing
        NotifyAlternateActionInformationChanged
    End Sub

    Private Sub NotifyAlternateActionInformationChanged()
        NotifyPropertiesChanged("AlternateActionMessage", "AlternateActionButton")
    End Sub


    Public Shared Sub LetUIRefresh()
        Thread.Sleep(50)
    End Sub

End Class
End Namespace
