' Picks the WPF data template for one search-bar entry: HierarchicalPair entries get
' HierarchicalPairTemplate, and other wizard list items get DefaultTemplate. An object that is not
' an IWizardListItem falls back to DefaultTemplate only in the designer. At run time it throws.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class SearchBarTemplateSelector
    Inherits System.Windows.Controls.DataTemplateSelector


    Public Property DefaultTemplate() As System.Windows.DataTemplate

    Public Property HierarchicalPairTemplate() As System.Windows.DataTemplate


    Public Overrides Function SelectTemplate(item As Object, container As System.Windows.DependencyObject) As System.Windows.DataTemplate
        Dim wizardListItem As IWizardListItem = TryCast(item, IWizardListItem)
        If wizardListItem Is Nothing Then
            ' The designer can pass placeholder data that is not a wizard list item, so the
            ' default template is returned there instead of failing.
            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(container) Then
                Return DefaultTemplate
            Else
                Throw New Exception()
            End If
        End If

        Dim itemType As Type = wizardListItem.GetType()

        ' The check compares exact types, so a type derived from HierarchicalPair gets
        ' DefaultTemplate.
        If itemType = GetType(HierarchicalPair) Then
            Return HierarchicalPairTemplate
        Else
            Return DefaultTemplate
        End If
    End Function
End Class
End Namespace
