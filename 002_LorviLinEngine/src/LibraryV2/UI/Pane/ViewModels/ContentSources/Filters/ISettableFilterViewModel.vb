' Extends a filter view model with a call that sets its state from FilterValues.
Imports Microsoft.VisualBasic
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.PowerPoint.Tombstone.Pane.ViewModels.Filters

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    Public Interface ISettableFilterViewModel
        Inherits IFilterViewModel

        Sub SetFilter(values As FilterValues)

    End Interface
End Namespace
