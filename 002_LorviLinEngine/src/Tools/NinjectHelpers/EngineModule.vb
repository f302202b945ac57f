Imports Ninject.Modules
Imports LorviLin.Common.Event
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.CrossAppMarshaling.LorviLinAddinFinder
Imports LorviLin.Engine.Onboarding.UI.Helpers
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.WPF.Toasters

Namespace Tools.NinjectHelpers
    ''' <summary>
    ''' Binds the engine services that the code takes from NinjectKernel. Services shared by all
    ''' their users (prompts, windows, toasters, events) are singletons.
    ''' </summary>
    Public Class EngineModule
        Inherits NinjectModule

        Public Overrides Sub Load()
            Bind(Of IUserPromptService)().To(Of UserPromptService)().InSingletonScope()
            Bind(Of IModalWindowDisplayer)().To(Of ModalWindowDisplayer)().InSingletonScope()
            Bind(Of PowerpointToolbox.Anonymizing.IReporter)().To(Of PowerpointToolbox.Anonymizing.MsgBoxReporter)()
            Bind(Of LorviLin.Common.IAsyncHelper)().To(Of Async.AsyncHelper)()
            Bind(Of IToasterDisplayer)().To(Of ToasterDisplayer)().InSingletonScope()
            Bind(Of IWindowRectangleService)().To(Of WindowRectangleService)()
            Bind(Of IEventDispatcher)().To(Of EventDispatcher)().InSingletonScope()
            Bind(Of IHttpClientWrapper)().To(Of HttpClientWrapper)()
            Bind(Of IAddinFinder)().To(Of AddinFinder)()
            Bind(Of Global.LorviLin.Engine.Config.AccountSettings.EffectiveSettings.IEffectiveSettings)().ToMethod(Function(context) Global.LorviLin.Engine.Config.AccountSettings.EffectiveSettings.EffectiveSettingsFactory.TryBuild()).InSingletonScope()
            Bind(Of ICustomizationRetrievalService)().To(Of CustomizationRetrievalService)()
            Bind(Of Global.LorviLin.Engine.LibraryV2.Publish.ITemplateChecker)().To(Of Global.LorviLin.Engine.LibraryV2.Publish.TemplateChecker)()
            Bind(Of Global.LorviLin.Engine.LibraryV2.UI.ActionCommands.IAdminActionPermission)().To(Of Global.LorviLin.Engine.LibraryV2.UI.ActionCommands.AdminActionPermission)()
            Bind(Of Global.LorviLin.Engine.LibraryV2.LibraryFavorites.Serialization.IFavoritesRepository)().To(Of Global.LorviLin.Engine.LibraryV2.LibraryFavorites.Serialization.FavoritesRepository)().InSingletonScope()
            Bind(Of Global.LorviLin.Engine.PowerPoint.TOCV3.IPresentationAsTocItemProvider)().To(Of Global.LorviLin.Engine.PowerPoint.TOCV3.PresentationAsTocItemProvider)()
            Bind(Of Global.LorviLin.Engine.PowerPoint.ShapeManipulation.Locker.ILockedSlideWatermarker)().To(Of Global.LorviLin.Engine.PowerPoint.ShapeManipulation.Locker.LockedSlideWatermarker)()
            Bind(Of Global.LorviLin.Engine.ExcelExport.HideTextExports.Manager.IHideTextExportsManager)().To(Of Global.LorviLin.Engine.ExcelExport.HideTextExports.Manager.HideTextExportsManager)().InSingletonScope()
            Bind(Of Global.LorviLin.Engine.Config.LocalSettings.ISystemState)().ToMethod(Function(context) Global.LorviLin.Engine.Config.LocalSettings.SystemState.Instance)
            Bind(Of Global.LorviLin.Engine.LibraryV2.Storage.LocalCache.ILocalCache)().ToMethod(Function(context) New Global.LorviLin.Engine.LibraryV2.Storage.LocalCache.LocalCache(New Global.LorviLin.Engine.Config.LocalSettings.LocalContentManager().GetLibraryCacheDirectory(Global.LorviLin.Common.OfficeAppTypeFinder.CurrentAppType))).InSingletonScope()
            Bind(Of Global.LorviLin.Engine.LibraryV2.Settings.ILibraryRootsController)().To(Of Global.LorviLin.Engine.LibraryV2.Settings.LibraryRootsController)().InSingletonScope()
            Bind(Of Global.LorviLin.Engine.PowerPoint.Templates.Repositories.ILibraryRootsToTemplateFolderMappingHelper)().To(Of Global.LorviLin.Engine.PowerPoint.Templates.Repositories.LibraryRootsToTemplateFolderMappingHelper)()
            Bind(Of Async.IThreadDispatcher)().ToMethod(Function(context) New Async.ThreadDispatcher(Engine.Instance.MainThreadDispatcher))
            Bind(Of Global.LorviLin.Engine.LibraryV2.Storage.Synchronization.ISyncSystem)().To(Of Global.LorviLin.Engine.LibraryV2.Storage.Synchronization.SyncSystem)().InSingletonScope()
        End Sub
    End Class
End Namespace
