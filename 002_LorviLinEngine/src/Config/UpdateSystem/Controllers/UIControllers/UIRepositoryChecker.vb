Namespace Config.UpdateSystem.Controllers.UIControllers
    ''' <summary>
    ''' The UI side of the customization check: tells the ribbon that the customization of the
    ''' repository could not be brought in, so the settings button shows its badge.
    ''' </summary>
    Public Class UIRepositoryChecker

        Public Shared Event CustomizationFailed()

    End Class
End Namespace
