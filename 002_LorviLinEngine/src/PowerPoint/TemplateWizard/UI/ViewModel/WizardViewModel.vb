' Builds the view models for every field of a wizard model and validates them together. Filter
' combo boxes are built last, because their CreateViewModel receives the list of view models
' already created. ValidateInputs refreshes each field's error state before reporting whether any
' error remains.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class WizardViewModel
    Public ReadOnly Property Fields As List(Of WizardFieldViewModel)
    Public ReadOnly Property TemplateName As String

    Public Sub New(wizardModel As Model.WizardModel)
        Fields = GenerateViewModels(wizardModel)
        TemplateName = wizardModel.TemplateName
    End Sub

    Public Function ValidateInputs() As Boolean
        ' Every field is validated before Any runs. Calling Any alone would stop at the first
        ' error and leave later fields with stale error states.
        Fields.ForEach(Sub([field]) [field].ValidateInput())
        Return Not Fields.Any(Function([field]) [field].HasError)
    End Function

    Private Shared Function GenerateViewModels(wizardModel As Model.WizardModel) As List(Of WizardFieldViewModel)
        Dim list = wizardModel.Fields.Where(Function([field]) Not TypeOf [field] Is WizardFieldFilterComboBox).
            Select(AddressOf TryCreateViewModel).ToList()
        For Each [field] In wizardModel.Fields.Where(Function(f) TypeOf f Is WizardFieldFilterComboBox)
            Dim filterWithList = DirectCast([field], WizardFieldFilterComboBox)
            ' Filter combo boxes are appended at the end, so Fields differs from the model's order
            ' whenever a filter is not already last.
            list.Add(filterWithList.CreateViewModel(list))
        Next
        Return list
    End Function

    Private Shared Function TryCreateViewModel([field] As IWizardField) As WizardFieldViewModel
        Try
            Return [field].CreateViewModel()
        Catch ex As TemplateWizardException
            Log.Error(ex.Message)
            Return New WizardFieldViewModel([field]) With {
                .AllowUserInput = False
            }
        End Try
    End Function
End Class
End Namespace
