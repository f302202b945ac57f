Imports Ninject.Modules
Imports LorviLin.Engine.Tools.AutoUpdate.Certificates
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.UI.UserPrompts

Namespace Tools.NinjectHelpers
    ''' <summary>
    ''' Binds the engine services that the code takes from NinjectKernel. Services shared by all
    ''' their users (prompts, windows) are singletons.
    ''' </summary>
    Public Class EngineModule
        Inherits NinjectModule

        Public Overrides Sub Load()
            Bind(Of IUserPromptService)().To(Of UserPromptService)().InSingletonScope()
            Bind(Of IModalWindowDisplayer)().To(Of ModalWindowDisplayer)().InSingletonScope()
            Bind(Of ILorviLinCertificateFinder)().To(Of LorviLinCertificateFinder)()
            Bind(Of IAutoUpdateCertificateFinder)().To(Of AutoUpdateCertificateFinder)()
            Bind(Of PowerpointToolbox.Anonymizing.IReporter)().To(Of PowerpointToolbox.Anonymizing.MsgBoxReporter)()
            Bind(Of LorviLin.Common.IAsyncHelper)().To(Of Async.AsyncHelper)()
        End Sub
    End Class
End Namespace
