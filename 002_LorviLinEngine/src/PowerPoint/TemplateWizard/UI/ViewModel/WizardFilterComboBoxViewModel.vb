' Lets the user choose which of two field view models stays shown, from three entries: first only,
' second only, or both. Choosing an entry reactivates the field deactivated by the previous entry,
' then deactivates the new entry's field. Each call passes that filter's own keepActivated flag.
' The box starts on the "both" entry, and validation never reports an error.
Imports System.Collections.Generic
Imports System.Linq
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class WizardFilterComboBoxViewModel
    Inherits WizardFieldViewModel


    ''' <summary>
    ''' {0} and {1} take the fields' labels.
    ''' </summary>
    Private Const OneFilterSelectedLabel = "{0} only"
    Private Const BothFiltersSelectedLabel = "Both {0} & {1}"

    Public ReadOnly Property ListItems As List(Of WizardFilterComboBoxItem)

    Private _comboBoxItemSelected As WizardFilterComboBoxItem
    Public Property ComboBoxItemSelected As WizardFilterComboBoxItem
        Get
            Return _comboBoxItemSelected
        End Get
        Set
            ' Value must not be Nothing, since Equals is called on it. The item type does not
            ' override Equals, so choosing the same entry again compares references and does
            ' nothing.
            If Value.Equals(ComboBoxItemSelected) Then
                Return
            End If

            ' On the first assignment, or after the "both" entry, there is no earlier filter, so
            ' no field is reactivated.
            Me._comboBoxItemSelected?.WizardViewModelFilter?.WizardViewModel.SwitchActivationState(
                shouldBeActivated:=True,
                keepActivated:=_comboBoxItemSelected.WizardViewModelFilter.KeepActivated
            )

            If Value.WizardViewModelFilter Is Nothing
                ' Nothing to do, both filters will be displayed
            else
                Value.WizardViewModelFilter.WizardViewModel.SwitchActivationState(
                    shouldBeActivated:=False,
                    keepActivated:=Value.WizardViewModelFilter.KeepActivated
                )
            End If

            Me._comboBoxItemSelected = Value
        End Set
    End Property

    Public Sub New(wizardField As IWizardFieldWithList, firstItem As ViewModelFilter,
                   secondItem As ViewModelFilter)
        MyBase.New(wizardField)
        _ListItems = GenerateListItems(firstItem, secondItem)
        ' Single finds the one entry with no filter, the third, so the box starts with both fields
        ' shown.
        ComboBoxItemSelected = ListItems.Single(Function(item) item.WizardViewModelFilter Is Nothing)

        ' The setter raises no change notification, so the starting selection is announced here.
        NotifyPropertyChanged(NameOf(ComboBoxItemSelected))
    End Sub

    Public Overrides Sub ValidateInput()
        HasError = False
    End Sub

    Private Shared Function GenerateListItems(firstViewModel As ViewModelFilter,
                                              secondViewModel As ViewModelFilter) As List(Of WizardFilterComboBoxItem)
        Dim listItems = New List(Of WizardFilterComboBoxItem)()

        ' Each "only" entry carries the other field's filter. With labels A and B, "A only"
        ' deactivates B, "B only" deactivates A, and "Both A & B" deactivates neither.
        listItems.Add(New WizardFilterComboBoxItem(secondViewModel, String.Format(OneFilterSelectedLabel, firstViewModel.WizardViewModel.WizardField.Label)))
        listItems.Add(New WizardFilterComboBoxItem(firstViewModel, String.Format(OneFilterSelectedLabel, secondViewModel.WizardViewModel.WizardField.Label)))
        listItems.Add(New WizardFilterComboBoxItem(Nothing,
                                                   String.Format(BothFiltersSelectedLabel, firstViewModel.WizardViewModel.WizardField.Label, secondViewModel.WizardViewModel.WizardField.Label)))

        Return listItems
    End Function

End Class
End Namespace
