' Describes a tab view model that exposes a PresentationNavigator.
Imports LorviLin.Engine.PowerPoint.TOCV3.Helper

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
Public Interface ITabViewModelWithPresentationNavigator
    ReadOnly Property PresentationNavigator As PresentationNavigator
End Interface
End Namespace
