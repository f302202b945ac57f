Imports System.Reflection
Imports Microsoft.Office.Tools
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane
    ''' <summary>
    ''' Hosts the library pane in the Office task pane. One pane per process, built by the first
    ''' ShowPane call and shown again by the later ones.
    ''' </summary>
    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Friend Class LibraryV2PaneHostForm
        Inherits WPFHostForm
        Implements IPaneHost

        Private Const PaneWidth As Integer = 350

        Private Shared _instance As LibraryV2PaneHostForm
        Private Shared _paneViewModel As PaneViewModel
        Private Shared _customTaskPaneCollectionWrapper As CustomTaskPaneCollectionWrapper

        Public Shared Function ShowPane(application As IOfficeApplication, customPanes As CustomTaskPaneCollection,
                                        settingsViewModelFactory As SettingsViewModelFactory, loadAction As LorviLinActions) As CustomTaskPaneCollectionWrapper
            Dim start = Date.Now
            If _customTaskPaneCollectionWrapper Is Nothing Then
                InitializeTaskPaneWrapper(application, customPanes, settingsViewModelFactory)
                StatsTracker.TrackLoadTime(Date.Now, start, loadAction)
            End If
            _customTaskPaneCollectionWrapper.Visible = True
            Return _customTaskPaneCollectionWrapper
        End Function

        Private Shared Sub InitializeTaskPaneWrapper(application As IOfficeApplication, customPanes As CustomTaskPaneCollection,
                                                     settingsViewModelFactory As SettingsViewModelFactory)
            _instance = New LibraryV2PaneHostForm
            Dim attachedPopupWindowDisplayer As New AttachedPopupWindowDisplayer(_instance)
            Dim localCache = NinjectKernel.Get(Of ILocalCache)
            Dim contentSourcesViewModel As New ContentSourcesViewModel(NinjectKernel.Get(Of IArrangeViewModel), _instance, UserInfo.GetCurrentInstance())
            _paneViewModel = New PaneViewModel(localCache, NinjectKernel.Get(Of ISyncSystem), NinjectKernel.Get(Of ILibraryRootsController),
                                               NinjectKernel.Get(Of IAsyncHelper), NinjectKernel.Get(Of ISystemState), settingsViewModelFactory,
                                               NinjectKernel.Get(Of IEffectiveSettings), New LinkedSlidesAsDeckExtractor(localCache),
                                               contentSourcesViewModel, attachedPopupWindowDisplayer)
            _instance.WPFHost.Child = New LibraryPane(_paneViewModel)
            _customTaskPaneCollectionWrapper = New CustomTaskPaneCollectionWrapper(application, customPanes, _instance, Messages.LibraryV2.UI.PaneName)
            _customTaskPaneCollectionWrapper.SetDpiIndependentWidth(PaneWidth)
        End Sub

        ''' <summary>
        ''' False until the pane is built.
        ''' </summary>
        Public Shared ReadOnly Property IsSynchronizingOrUploading As Boolean
            Get
                Return _paneViewModel IsNot Nothing AndAlso _paneViewModel.IsSynchronizingOrUploading
            End Get
        End Property

        ''' <summary>
        ''' Does nothing until the pane is built.
        ''' </summary>
        Public Shared Sub FocusOnContentSourceTab(tabName As String)
            _paneViewModel?.ContentSourcesViewModel?.FocusOnTab(tabName)
        End Sub

        Public Shared Sub FocusOnBrandfetchTab()
            FocusOnContentSourceTab(Messages.PowerPoint.ContentSource.LogoFinder)
        End Sub

        Public Shared Sub DisplayFavoriteInsertedToaster()
            NinjectKernel.Get(Of IToasterDisplayer).Display(New ToasterViewModel(Messages.LibraryV2.UI.GoToFavoriteTab, Messages.LibraryV2.UI.AddedToMyFavorites))
        End Sub

        Public ReadOnly Property CurrentPane As Windows.Forms.UserControl Implements IPaneHost.CurrentPane
            Get
                Return _customTaskPaneCollectionWrapper?.ActiveWindowPane?.Control
            End Get
        End Property
    End Class
End Namespace
