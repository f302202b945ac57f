' Builds a multi-selection search bar from the field's content-provider items and turns the
' checked items into the field's value. Each SelectedItems change, from a check toggle or a list
' rebuild, rewrites Value as the checked items' key strings joined by semicolons.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class WizardFieldSearchBarMultiSelectionViewModel
    Inherits WizardFieldViewModel

    Public ReadOnly Property UpdateVM As ListUpdateViewModel

    Public ReadOnly Property SearchBarVM As SearchBarMultiSelectionViewModel

    Public Sub New(
        wizardField As IWizardFieldWithList,
        selectedItemDataService As ISelectedItemDataService
    )
        MyBase.New(wizardField)

        ' A missing provider is treated as a configuration error, raised before any search bar is
        ' built.
        If Me.ContentProvider Is Nothing Then
            Throw New TemplateWizardException(
                $"Template Wizard Configuration: wizard field {wizardField.Id} should have a ContentProvider"
            )
        End If

        _SearchBarVM = New SearchBarMultiSelectionViewModel(
            ContentProvider.GetWizardFieldItems(),
            selectedItemDataService
        )

        _UpdateVM = New ListUpdateViewModel(wizardField.Update)

        AddHandler SearchBarVM.PropertyChanged, AddressOf OnSearchBarVMPropertyChanged
    End Sub

    Private Sub OnSearchBarVMPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = NameOf(SearchBarVM.SelectedItems) Then
            ' For example, checked items with keys "A" and "B" give "A;B", and no checked items
            ' give an empty string.
            WizardField.Value = String.Join(";", SearchBarVM.SelectedItems.Select(Function(i) i.Item.KeyString))
        End If
    End Sub

End Class
End Namespace
