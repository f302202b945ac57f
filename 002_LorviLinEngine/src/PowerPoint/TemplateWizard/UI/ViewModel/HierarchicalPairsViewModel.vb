' Search-bar view model for a hierarchical pair list. The base class and the filter share the same
' list, and every refresh sends the current SearchText through the filter.
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders

Namespace PowerPoint.TemplateWizard.UI.ViewModel
    Public Class HierarchicalPairsViewModel
        Inherits SearchBarViewModel
        Private ReadOnly _hierarchicalPairFilter As HierarchicalPairFilter
        Sub New(hierarchicalPairs As List(Of WizardListItem))
            MyBase.New(hierarchicalPairs)
            _hierarchicalPairFilter = New HierarchicalPairFilter(hierarchicalPairs)
        End Sub

        ''' <summary>
        ''' The filter instance is reused, which is safe because FilterHierarchicalPairs clears its
        ''' id sets on every call.
        ''' </summary>
        Protected Overrides Function GetFilteredItems() As IEnumerable(Of IWizardListItem)
            Return _hierarchicalPairFilter.WithSearchText(SearchText).FilterHierarchicalPairs()
        End Function

    End Class
End Namespace
