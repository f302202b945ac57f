' Returns customizations ready to install, already ordered, plus the one currently installed.
Namespace Config.UpdateSystem
    Public Interface ICustomizationRetrievalService

        Function GetOrderedCustomizationsReadyToInstall() As List(Of Customization)

        Function GetInstalledUpdate() As Customization

    End Interface
End Namespace
