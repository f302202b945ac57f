' Connects a hierarchical-pairs search bar to a WizardFieldHierarchicalPairs field. The field must
' have a content provider, and its items feed the pairs view model. Each SelectedItem change in
' that view model is copied into the field's SelectedPair. Deactivating the field without keeping
' it active clears the field's pair, the view model's selection and its search text. The value
' counts as incorrect when the search text differs from the selected item's name.
Imports System.ComponentModel
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class WizardFieldHierarchicalPairsViewModel
    Inherits WizardFieldViewModel


    Public ReadOnly Property UpdateVM As ListUpdateViewModel

    Public ReadOnly Property HierarchicalPairsVM As HierarchicalPairsViewModel

    Private ReadOnly Property HierarchicalPairsField As WizardFieldHierarchicalPairs
        Get
            Return DirectCast(Me.WizardField, WizardFieldHierarchicalPairs)
        End Get
    End Property

    Public Sub New(wizardField As WizardFieldHierarchicalPairs)
        MyBase.New(wizardField)

        ' The check runs after the base constructor, which supplies ContentProvider.
        If Me.ContentProvider Is Nothing Then
            Throw New TemplateWizardException($"Template Wizard Configuration: wizard field {wizardField.Id} should have a ContentProvider")
        End If

        _HierarchicalPairsVM = New HierarchicalPairsViewModel(ContentProvider?.GetWizardFieldItems())
        AddHandler HierarchicalPairsVM.PropertyChanged, AddressOf OnHierarchicalPairVMPropertyChanged

        _UpdateVM = New ListUpdateViewModel(wizardField.Update)
    End Sub

    Public Overrides Sub SwitchActivationState(shouldBeActivated As Boolean, keepActivated As Boolean)
        MyBase.SwitchActivationState(shouldBeActivated, keepActivated)

        ' The values are cleared only when the field is deactivated and not kept. Reactivation, or
        ' a kept deactivation, leaves the selection in place.
        If Not shouldBeActivated AndAlso
                Not keepActivated Then
            ' Clearing the field directly means the field is reset even if the view model raises
            ' no notification below.
            Me.HierarchicalPairsField.SelectedPair = Nothing
            Me.HierarchicalPairsVM.SelectedItem = Nothing
            Me.HierarchicalPairsVM.ClearSearchTextSilently()
        End If
    End Sub

    Protected Overrides Function HasIncorrectValue() As Boolean
        Return Me.HierarchicalPairsVM.HasWrongText()
    End Function

    Private Sub OnHierarchicalPairVMPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = NameOf(HierarchicalPairsVM.SelectedItem) Then
            ' A selected item that is not a HierarchicalPair makes DirectCast throw; a Nothing
            ' selection clears SelectedPair.
            HierarchicalPairsField.SelectedPair = DirectCast(HierarchicalPairsVM.SelectedItem, HierarchicalPair)
        End If

    End Sub

End Class
End Namespace
