' The view model for a list-backed search-bar field. It requires a content provider, and builds
' its SearchBarViewModel from that provider's items and a ListUpdateViewModel from the field's
' Update status. When the list finishes loading, it refreshes the search bar. Validation flags any
' text that SearchBarVM.HasWrongText rejects.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class WizardFieldSearchBarViewModel
    Inherits WizardFieldViewModel

    Public ReadOnly Property UpdateVM As ListUpdateViewModel
    Public ReadOnly Property SearchBarVM As SearchBarViewModel

    Public Sub New(ByVal wizardField As IWizardFieldWithList)
        MyBase.New(wizardField)
        ' ContentProvider is filled in by the base constructor. The TemplateWizardException is
        ' caught by WizardViewModel.TryCreateViewModel, which falls back to a disabled text field.
        If ContentProvider Is Nothing Then
            Throw New TemplateWizardException(
                String.Format("Template Wizard Configuration: wizard field {0} should have a ContentProvider",
                              wizardField.Id))
        End If
        _SearchBarVM = New SearchBarViewModel(ContentProvider.GetWizardFieldItems())
        _UpdateVM = New ListUpdateViewModel(wizardField.Update)
        ' SearchBarVM is assigned before this subscription, so the handler never sees Nothing.
        AddHandler wizardField.Update.IsLoaded, Sub() SearchBarVM.UpdateFromList()
    End Sub

    Protected Overrides Function HasIncorrectValue() As Boolean
        Return SearchBarVM.HasWrongText()
    End Function

End Class
End Namespace
