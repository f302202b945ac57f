' Single-method contract for deleting a Customization; it returns no result.
Namespace Config.UpdateSystem.Controllers.Interfaces
    Public Interface ICustomizationDeleter
        Sub Delete(customization As Customization)
    End Interface
End Namespace
