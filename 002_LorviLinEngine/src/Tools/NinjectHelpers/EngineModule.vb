Imports Ninject
Imports Ninject.Modules
Imports LorviLin.Common.Event
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.CrossAppMarshaling.LorviLinAddinFinder
Imports LorviLin.Engine.Onboarding.UI.Helpers
Imports LorviLin.Engine.PowerPoint.ColorReplacement.ColorReplacers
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
            Bind(Of Global.LorviLin.Engine.ExcelExport.ExcelLinkManager.PaneWatcher.IExcelLinkManagerPaneWatcher)().To(Of Global.LorviLin.Engine.ExcelExport.ExcelLinkManager.PaneWatcher.ExcelLinkManagerPaneWatcher)().InSingletonScope()
            Bind(Of Global.LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI.IArrangeViewModel)().To(Of Global.LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI.ArrangeViewModel)()
            ' The colors toolbar recolors as the selection color replacer does: slides shape by shape, TOC shapes left alone, tables cell by cell.
            Bind(Of Global.LorviLin.Engine.PowerPoint.ColorsToolbar.Replacers.IColorToolbarReplacer)().To(Of Global.LorviLin.Engine.PowerPoint.ColorsToolbar.Replacers.ColorToolbarReplacer)()
            Bind(Of Global.LorviLin.Engine.PowerPoint.ColorsToolbar.Replacers.ITableCellColorReplacer)().To(Of Global.LorviLin.Engine.PowerPoint.ColorsToolbar.Replacers.TableCellColorReplacer)()
            Bind(Of ISlidesColorReplacer)().To(Of SlidesColorReplacer)()
            Bind(Of ISlideColorReplacer)().To(Of SlideColorReplacer)()
            Bind(Of IAmbiguousShapeColorReplacer)().ToMethod(Function(context) New IgnoringTocShapesDecorator(AmbiguousShapeColorReplacer.CreateRegularFreezeColor()))
            ' Insertions are counted in the library cache folder of the host, and tracked with the pane's state that the view models set.
            Bind(Of Global.LorviLin.Engine.LibraryV2.Storage.LocalCache.IInsertionsCounter)().ToMethod(Function(context) New Global.LorviLin.Engine.LibraryV2.Storage.LocalCache.InsertionsCounter(New Global.LorviLin.Engine.LibraryV2.Storage.LocalCache.InsertionsCounterPersistance(New Global.LorviLin.Engine.Config.LocalSettings.LocalContentManager().GetLibraryCacheDirectory(Global.LorviLin.Common.OfficeAppTypeFinder.CurrentAppType)), context.Kernel.Get(Of Global.LorviLin.Engine.LibraryV2.Storage.LocalCache.ILocalCache)())).InSingletonScope()
            Bind(Of Global.LorviLin.Engine.LibraryV2.Tracking.ILibraryInsertionTracking)().To(Of Global.LorviLin.Engine.LibraryV2.Tracking.LibraryInsertionTracking)().InSingletonScope()
            ' PowerPoint's templates: the shared template list and change handler, their readers and backups.
            Bind(Of Global.LorviLin.Engine.PowerPoint.Templates.Repositories.ITemplateRepositoryReadersProvider)().To(Of Global.LorviLin.Engine.PowerPoint.Templates.Repositories.TemplateRepositoryReadersProvider)()
            Bind(Of Global.LorviLin.Engine.PowerpointToolbox.Templates.ITemplateList)().To(Of Global.LorviLin.Engine.PowerPoint.Templates.LazyTemplateList)()
            Bind(Of Global.LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler, Global.LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler)().ToMethod(Function(context) Global.LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange.TemplatesAndStylesChangeHandler.Instance)
            Bind(Of Global.LorviLin.Engine.PowerpointToolbox.Templates.ITemplateBackupFactory)().To(Of Global.LorviLin.Engine.PowerpointToolbox.Templates.TemplateBackupFactory)()
            Bind(Of MsPowerPoint.Application)().ToMethod(Function(context) Engine.PowerPoint?.Application)
            ' Breaking Excel links asks the user first, and closes the links' contextual menu once they are broken.
            Bind(Of Global.LorviLin.Engine.ExcelExport.LorviLinLink.LinksBreaker.ILinksBreakerService)().ToMethod(Function(context) New Global.LorviLin.Engine.ExcelExport.LorviLinLink.LinksBreaker.WithUserConfirmation(New Global.LorviLin.Engine.ExcelExport.LorviLinLink.LinksBreaker.WithClosingOfExcelLinkActionsContextualMenu(context.Kernel.Get(Of Global.LorviLin.Engine.ExcelExport.LorviLinLink.LinksBreaker.LinksBreakerService)(), context.Kernel.Get(Of MsPowerPoint.Application)()), context.Kernel.Get(Of IUserPromptService)()))
            Bind(Of Global.LorviLin.Engine.PowerPoint.IPresentationViewTypeWatcher)().To(Of Global.LorviLin.Engine.PowerPoint.PresentationViewTypeWatcher)().InSingletonScope()
            Bind(Of Global.LorviLin.Common.SharePoint.DocumentLibrary.SharePointContextFactory)().ToMethod(Function(context) Global.LorviLin.Common.SharePoint.DocumentLibrary.SharePointService.Instance.SharePointContextFactory)
            ' One processor for the add-in: the "new templates and styles" toaster shows at most once an hour.
            Bind(Of Global.LorviLin.Engine.TemplatesAndStyles.Infra.TemplatesAndStylesOutdatedEventProcessor)().ToSelf().InSingletonScope().WithConstructorArgument("interval", TimeSpan.FromHours(1))
        End Sub
    End Class
End Namespace
