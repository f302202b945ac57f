' Lists customization packages as a Task of List, so callers await the result.
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers

Namespace Config.UpdateSystem.Controllers.Interfaces
    Public Interface ICustomizationRepository
        Function ListCustomizationsAsync() As Task(Of List(Of CustomizationPackage))
    End Interface
End Namespace
