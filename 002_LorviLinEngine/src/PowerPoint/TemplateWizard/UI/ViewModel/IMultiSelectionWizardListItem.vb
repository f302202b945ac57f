' View-model row for a multi-selection wizard list: wraps an IWizardListItem with checked, visible
' and loaded flags, image bytes, label text, a name or initials, and a command that unchecks it.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.UI.ViewModel
    Public Interface IMultiSelectionWizardListItem
        ReadOnly Property Item As IWizardListItem
        Property IsChecked As Boolean
        Property IsVisible As Boolean
        Property Loaded As Boolean
        Property Image As Byte()
        Property Label As String
        Property NameOrInitials As String
        ReadOnly Property UncheckItem As ICommand
    End Interface
End Namespace
