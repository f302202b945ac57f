' Tracks whether a field's list update is still loading or has failed, for binding. The
' constructor seeds both flags from the FieldUpdateStatus, then subscribes to its UpdateFailed and
' IsLoaded events. Each setter also raises IsEnabled, so bound controls re-enable themselves once
' loading finishes without failure.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class ListUpdateViewModel
    Inherits NotifyPropertyChangedBase

    Private _hasFailed As Boolean
    Private _isLoading As Boolean

    Public Property HasFailed As Boolean
        Get
            Return _hasFailed
        End Get
        Protected Set(value As Boolean)
            _hasFailed = value
            NotifyPropertiesChanged(NameOf(HasFailed), NameOf(IsEnabled))
        End Set
    End Property

    Public Property IsLoading As Boolean
        Get
            Return _isLoading
        End Get
        Protected Set(value As Boolean)
            _isLoading = value
            NotifyPropertiesChanged(NameOf(IsLoading), NameOf(IsEnabled))
        End Set
    End Property

    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return Not _isLoading AndAlso Not _hasFailed
        End Get
    End Property

    Public Sub New(update As FieldUpdateStatus)
        ' For example, IsAlreadyLoaded False gives IsLoading True and IsEnabled False until
        ' IsLoaded fires.
        IsLoading = Not update.IsAlreadyLoaded
        HasFailed = update.UpdateAlreadyFailed

        ' The handlers are lambdas held only by the events, so they cannot be removed later, and
        ' the status object keeps this instance alive.
        Dim failedEventHandler As FieldUpdateStatus.UpdateFailedEventHandler = Sub() HasFailed = True
        AddHandler update.UpdateFailed, failedEventHandler

        Dim loadEventHandler As FieldUpdateStatus.IsLoadedEventHandler = Sub() IsLoading = False
        AddHandler update.IsLoaded, loadEventHandler
    End Sub
End Class
End Namespace
