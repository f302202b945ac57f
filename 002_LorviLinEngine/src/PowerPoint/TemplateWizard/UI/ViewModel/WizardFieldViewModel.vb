' The base view model that binds one wizard field to the UI. It exposes the label, the optional
' flag, whether input is allowed and the error state, and reads and writes UserInput directly
' through the field's Value. Validation combines a subclass hook, HasIncorrectValue, with an
' emptiness check. Once a field has shown an error, every edit queues a re-validation, so the
' error clears while the user types. SwitchActivationState lets other logic disable, clear or
' re-enable the field.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class WizardFieldViewModel
    Inherits NotifyPropertyChangedBase

    Public ReadOnly Property IsOptional As Boolean
    ''' <summary>
    ''' HasError and ErrorMessage raise no notifications themselves; ValidateInput raises them after
    ''' setting both.
    ''' </summary>
    Public Property HasError As Boolean
    Public Property ErrorMessage As String
    Protected ReadOnly Property ContentProvider As IContentProvider
    Public ReadOnly Property Label As String
    Public ReadOnly WizardField As IWizardField
    Public Property AllowUserInput As Boolean

    Public Property UserInput As String
        Get
            Return WizardField.Value
        End Get
        Set(value As String)
            WizardField.Value = value
            ' Re-validation runs only after an error is already shown, so fields are not flagged
            ' while first being filled in. It is queued on the dispatcher at Background priority.
            If HasError Then
                Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub() ValidateInput(),
                                                                 Global.System.Windows.Threading.DispatcherPriority.Background).FireAndForget()
            End If
        End Set
    End Property

    Public Sub New(wizardField As IWizardField)
        Me.WizardField = wizardField
        _Label = wizardField.Label
        _ContentProvider = wizardField.ContentProvider
        ' Fields whose provider is EmptyContentProvider start with input disabled.
        AllowUserInput = TypeOf wizardField.ContentProvider IsNot EmptyContentProvider
        HasError = False
        ErrorMessage = Messages.TemplateWizard.FieldCannotBeEmpty
        _IsOptional = wizardField.IsOptional
    End Sub

    Public Overridable Sub SwitchActivationState(shouldBeActivated As Boolean, keepActivated As Boolean)
        WizardField.Ignored = Not shouldBeActivated
        ' Activated gives True. Deactivated with keepActivated also gives True, though the field
        ' stays Ignored. Only deactivated without keepActivated gives False and clears the input
        ' below.
        AllowUserInput = If(shouldBeActivated, True, keepActivated)
        NotifyPropertyChanged(NameOf(AllowUserInput))

        If Not shouldBeActivated AndAlso Not keepActivated Then
            ' Going through UserInput writes an empty Value to the field, and re-validates if an
            ' error was showing.
            UserInput = String.Empty
            NotifyPropertyChanged(NameOf(UserInput))
        End If
    End Sub

    Public Overridable Sub ValidateInput()
        If HasIncorrectValue() Then
            HasError = True
            Me.ErrorMessage = Messages.TemplateWizard.IncorrectValue
        Else
            ' Empty input is an error only for an enabled, mandatory field. For example, "" with
            ' AllowUserInput True and IsOptional False is an error, while disabled or optional
            ' fields never fail this check.
            HasError = String.IsNullOrEmpty(UserInput) AndAlso AllowUserInput AndAlso Not IsOptional
            ' The message is reset even when there is no error, so a later emptiness error does
            ' not show the incorrect-value text.
            Me.ErrorMessage = Messages.TemplateWizard.FieldCannotBeEmpty
        End If

        NotifyPropertiesChanged(NameOf(HasError), NameOf(ErrorMessage))
    End Sub

    Protected Overridable Function HasIncorrectValue() As Boolean
        Return False
    End Function

End Class
End Namespace
