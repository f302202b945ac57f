' Ninject module that registers the host PowerPoint Application and the resource manager as
' constants. It routes MessageBoxBuilder and IUserPromptService to whatever NinjectKernel resolves
' for them.
Imports Ninject.Modules
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Namespace PowerPoint
Public Class EngineApplicationModule : Inherits NinjectModule

    Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
    Private ReadOnly _resourceManager As System.Resources.ResourceManager

    Public Sub New(ByVal application As Microsoft.Office.Interop.PowerPoint.Application, ByVal resourceManager As System.Resources.ResourceManager)
        _application = application
        _resourceManager = resourceManager
    End Sub

    Public Overrides Sub Load()
        Bind(Of Microsoft.Office.Interop.PowerPoint.Application)().ToConstant(_application)
        Bind(Of System.Resources.ResourceManager)().ToConstant(_resourceManager)
        ' InSingletonScope means NinjectKernel.Get runs on the first request in a kernel using
        ' this module, and later requests reuse that instance.
        Bind(Of MessageBoxBuilder)().ToMethod(Function(ctx) NinjectKernel.Get(Of MessageBoxBuilder)()).InSingletonScope()
        Bind(Of IUserPromptService)().ToMethod(Function(ctx) NinjectKernel.Get(Of IUserPromptService)()).InSingletonScope()
    End Sub

End Class
End Namespace
