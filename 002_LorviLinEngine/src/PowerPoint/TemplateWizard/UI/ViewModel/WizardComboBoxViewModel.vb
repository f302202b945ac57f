' Shows a wizard field's provider items in a combo box, with an update view model built on the
' field's Update. ListItems is read once at construction and is Nothing when there is no content
' provider. Each IsLoaded event raises a ListItems change so the view re-reads it.
Imports System.Collections.Generic
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Engine.PowerPoint.TemplateWizard.WizardFields

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class WizardComboBoxViewModel
    Inherits WizardFieldViewModel

    Public ReadOnly Property UpdateVM As ListUpdateViewModel

    Public ReadOnly Property ListItems As List(Of WizardListItem)


    Public Sub New(wizardField As IWizardFieldWithList)
        MyBase.New(wizardField)

        Me._ListItems = ContentProvider?.GetWizardFieldItems()

        Me._UpdateVM = New ListUpdateViewModel(wizardField.Update)

        AddHandler wizardField.Update.IsLoaded,
            Sub() NotifyPropertyChanged(NameOf(ListItems))
    End Sub
End Class
End Namespace
