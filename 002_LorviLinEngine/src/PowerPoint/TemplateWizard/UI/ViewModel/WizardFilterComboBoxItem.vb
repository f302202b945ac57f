' Two small immutable holders used by the filter combo box. ViewModelFilter pairs a field view
' model with the keepActivated flag passed to SwitchActivationState. WizardFilterComboBoxItem
' pairs such a filter with the label shown in the box.
Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class ViewModelFilter
    Public ReadOnly Property WizardViewModel As WizardFieldViewModel

    Public ReadOnly Property KeepActivated As Boolean

    Public Sub New(wizardViewModel As WizardFieldViewModel, keepActivated As Boolean)
        _WizardViewModel = wizardViewModel
        _KeepActivated = keepActivated
    End Sub
End Class

Public Class WizardFilterComboBoxItem

    ''' <summary>
    ''' Nothing marks the entry that deactivates no field.
    ''' </summary>
    Public ReadOnly Property WizardViewModelFilter As ViewModelFilter

    Public ReadOnly Property DisplayName As String

    Public Sub New(vmFilter As ViewModelFilter, displayName As String)
        _WizardViewModelFilter = vmFilter
        _DisplayName = displayName
    End Sub

End Class
End Namespace
