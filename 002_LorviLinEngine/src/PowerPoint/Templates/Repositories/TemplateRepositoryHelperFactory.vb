' Builds TemplateRepositoryHelper instances that share one backup factory, move service, option
' system and modified-template checker, set once in the constructor. Only the repositories
' provider is supplied per call, so helpers can be made for different providers while reusing the
' same services.
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerPoint.Templates.Services
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.Tools.Licensing

Namespace PowerPoint.Templates.Repositories
Public Class TemplateRepositoryHelperFactory
    ReadOnly _templateBackupFactory As ITemplateBackupFactory
    ReadOnly _templateMoveService As ITemplateMoveService
    ReadOnly _optionSystem As IOptionSystem
    ReadOnly _modifiedTemplateChecker As ModifiedTemplateChecker

    Public Sub New(ByVal templateBackupFactory As ITemplateBackupFactory,
                   ByVal templateMoveService As ITemplateMoveService,
                   ByVal optionSystem As IOptionSystem,
                   modifiedTemplateChecker As ModifiedTemplateChecker)
        _templateBackupFactory = templateBackupFactory
        _templateMoveService = templateMoveService
        _optionSystem = optionSystem
        _modifiedTemplateChecker = modifiedTemplateChecker
    End Sub

    ''' <summary>
    ''' Returns a new helper on each call; nothing is cached, so helpers built with different
    ''' providers share only the injected services.
    ''' </summary>
    Function Create(ByVal repositoriesProvider As ITemplateRepositoriesProvider) As TemplateRepositoryHelper
        Return New TemplateRepositoryHelper(_templateBackupFactory, _templateMoveService, repositoriesProvider, _optionSystem, _modifiedTemplateChecker)
    End Function

End Class
End Namespace
