' Chooses the DataTemplate for each wizard field view model by its exact runtime type, from
' templates supplied through its properties. Items that are not field view models get
' TextBoxTemplate only in the designer, and throw otherwise.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class WizardFieldTemplateSelector
    Inherits DataTemplateSelector

    Public Property ComboBoxTemplate As DataTemplate
    Public Property ComboBoxFilterTemplate As DataTemplate
    Public Property TextBoxTemplate As DataTemplate
    Public Property HierarchicalPairsTemplate As DataTemplate
    Public Property SearchBarTemplate As DataTemplate
    Public Property SearchBarMultiSelectionTemplate As DataTemplate
    Public Property PathTemplate As DataTemplate

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        Dim vm As WizardFieldViewModel = TryCast(item, WizardFieldViewModel)
        If vm Is Nothing Then
            If DesignerProperties.GetIsInDesignMode(container) Then
                Return TextBoxTemplate
            Else
                ' Outside design mode, an item that is not a field view model is treated as an
                ' error rather than given a default template.
                Throw New Exception
            End If
        End If

        ' Type equality is compared, not assignability, so case order does not matter. A subclass
        ' gets its own template only if it is listed. For example, WizardFieldSearchBarViewModel
        ' gets SearchBarTemplate even though it derives from WizardFieldViewModel, while an
        ' unlisted subclass reaches Case Else and throws instead of falling back to
        ' TextBoxTemplate.
        Select Case vm.GetType
            Case GetType(WizardFieldHierarchicalPairsViewModel)
                Return HierarchicalPairsTemplate
            Case GetType(WizardComboBoxViewModel)
                Return ComboBoxTemplate
            Case GetType(WizardFieldSearchBarViewModel)
                Return SearchBarTemplate
            Case GetType(WizardFieldSearchBarMultiSelectionViewModel)
                Return SearchBarMultiSelectionTemplate
            Case GetType(WizardFieldViewModel)
                Return TextBoxTemplate
            Case GetType(WizardFieldPathViewModel)
                Return PathTemplate
            Case GetType(WizardFilterComboBoxViewModel)
                Return ComboBoxFilterTemplate
            Case Else
                ' The message includes the view model's type name, so an unmapped new view model
                ' type is easy to identify.
                Throw New InvalidEnumArgumentException($"Unknown ViewModel for {NameOf(WizardFieldTemplateSelector)}: {TypeName(vm)}")
        End Select
    End Function

End Class
End Namespace
