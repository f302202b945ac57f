' Backs the library settings screen. It lists user-editable library roots and content sources,
' gathers the roots' validation errors, and offers add-library and log-out commands. Loading runs
' once on the thread pool through an async lazy initializer, which resolves the roots controller,
' builds the team-settings checkbox model, connects to SharePoint and fills both collections.
' InitializeAsync then sets FinishedLoading and refreshes every binding. Before that, Errors and
' UserName return Nothing and IsDefaultLibraryActivated is False, so the collections are never
' read before they are built.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Threading.Tasks
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Language.Messages.Settings.LibrarySettings
Imports LorviLin.Common.SharePoint
Imports LorviLin.Common.SharePoint.Authentication
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.AccountSettings.Settings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Interop.Office
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.LibraryV2.UI.Pane
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports LorviLin.Common.Helpers
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Settings
    Public Class LibrarySettingsViewModel
        Inherits NotifyPropertyChangedBase

        Public Property TeamSettingsCheckboxViewModel As TeamSettingsCheckboxViewModel
        Public Property LibraryRootsController As ILibraryRootsController

        ''' <summary>
        ''' The handler is held in a field so the same delegate can be detached when Libraries is
        ''' replaced. Any add or remove re-raises Errors, Libraries and IsDefaultLibraryActivated.
        ''' </summary>
        Private ReadOnly _onLibraryCollectionChanged As NotifyCollectionChangedEventHandler = _
            Sub()
                RefreshErrors()
                NotifyPropertyChanged(NameOf(Libraries))
                NotifyPropertyChanged(NameOf(IsDefaultLibraryActivated))
            End Sub

        Private _libraries As ObservableCollection(Of LibraryRootViewModel)

        Public Property Libraries As ObservableCollection(Of LibraryRootViewModel)
            Get
                Return _libraries
            End Get
            Private Set(value As ObservableCollection(Of LibraryRootViewModel))
                ' The handler is detached from the previous collection first, so a discarded
                ' collection stops triggering refreshes on this view model.
                If _libraries IsNot Nothing Then
                    RemoveHandler _libraries.CollectionChanged, _onLibraryCollectionChanged
                End If

                _libraries = value

                If _libraries IsNot Nothing Then
                    AddHandler _libraries.CollectionChanged, _onLibraryCollectionChanged
                End If

                NotifyPropertyChanged(NameOf(Libraries))
                NotifyPropertyChanged(NameOf(IsDefaultLibraryActivated))
                RefreshErrors()
            End Set
        End Property

        Private _dynamicLibraries As ObservableCollection(Of ContentSourceViewModel)

        Public Property DynamicLibraries As ObservableCollection(Of ContentSourceViewModel)
            Get
                Return _dynamicLibraries
            End Get
            Private Set(value As ObservableCollection(Of ContentSourceViewModel))
                _dynamicLibraries = value
                ' Change notification is also raised for the section-visibility flag, which is
                ' computed from this collection, and for IsIntegrator.
                NotifyPropertiesChanged(NameOf(DynamicLibraries), NameOf(IsIntegrator), NameOf(DynamicLibrariesSectionIsVisible))
            End Set
        End Property

        Public ReadOnly Property IsDefaultLibraryActivated As Boolean
            Get
                ' True only when loading has finished, the user list is empty and the controller
                ' has a default root. For example, removing the last user library fires the
                ' collection handler, and this then becomes True if a default root exists.
                Return FinishedLoading AndAlso _libraries.Count = 0 AndAlso LibraryRootsController.HasDefaultLibraryRoot()
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                If Not FinishedLoading Then Return Nothing
                ' The name comes from the first online root. With no online root, or a null name,
                ' the result is the empty string, which differs from the Nothing returned before
                ' loading.
                Dim sharePointLibraryRoot = LibraryRootsController.GetLibraryRoots.OfType(Of OnlineLibraryRoot)().FirstOrDefault()
                If sharePointLibraryRoot Is Nothing Then Return String.Empty
                Return If(sharePointLibraryRoot.GetUserName(), String.Empty)
            End Get
        End Property

        Public ReadOnly Property LogOutCommand As ICommand
            Get
                ' A new command object is created on every read of this property.
                Return New ActionCommand(AddressOf LogOut, True, "Library Settings log out")
            End Get
        End Property

        Public ReadOnly Property AddLibrary As ICommand

        Public Property FinishedLoading As Boolean

        Public ReadOnly Property Errors As List(Of String)
            Get
                If Not FinishedLoading Then Return Nothing
                ' Flattens the error values of every library's validator into one list, in library
                ' order.
                Return _libraries.SelectMany(Function(l) l.Validator.ValidationErrors.Errors.Values).ToList()
            End Get
        End Property

        Public ReadOnly Property DynamicLibrariesSectionIsVisible As Boolean
            Get

                Return DynamicLibraries IsNot Nothing AndAlso DynamicLibraries.Any()
            End Get
        End Property

        Public ReadOnly Property IsIntegrator As Boolean
            Get
                Return OptionSystem.IsIntegrator
            End Get
        End Property

        Public Property DisplayDynamicLibrariesFromCustomization As Boolean
            Get
                ' Reads and writes go straight to the user settings singleton; this view model
                ' raises no change notification for them.
                Return UserSettings.Instance.DisplayDynamicLibrariesFromCustomization
            End Get
            Set(value As Boolean)
                UserSettings.Instance.DisplayDynamicLibrariesFromCustomization = value
            End Set
        End Property

        Private ReadOnly _effectiveSettings As IEffectiveSettings

        Friend Sub New(effectiveSettings As IEffectiveSettings)
            _effectiveSettings = effectiveSettings
            ' The add command is created once here, unlike LogOutCommand.
            AddLibrary = New ActionCommand(AddressOf DoAddLibrary, True, "Library Settings add library")
        End Sub

        Private Sub LoadDynamicLibraries()

            ' Content sources are read from the EffectiveSettings singleton, not from the injected
            ' _effectiveSettings field. Each source is paired with a provider created for it.
            DynamicLibraries = EffectiveSettings.Instance.ContentSources.Select(Function(cs) New ContentSourceViewModel(cs, ContentProviderFactory.CreateFromContentSource(cs))).ToObservableCollection()
        End Sub


        Public Sub RefreshErrors()
            NotifyPropertyChanged(NameOf(Errors))
        End Sub

        Private Function CreateTeamSettingsCheckboxViewModel() As TeamSettingsCheckboxViewModel
            ' The LibraryRoots and ContentSources properties are picked by name on both
            ' interfaces, so the team-settings checkbox handles those two settings.
            Dim localSettingsProperty = GetType(IEffectiveSettings).GetAllProperties().Where(Function(prop) prop.Name = "LibraryRoots" OrElse prop.Name = "ContentSources")
            Dim settingsProperty = GetType(ISettings).GetAllProperties().Where(Function(prop) prop.Name = "LibraryRoots" OrElse prop.Name = "ContentSources")
            ' When the team setting changes, the callback announces a root change, reconnects and
            ' reloads the user libraries, and then reloads the dynamic libraries.
            Return New TeamSettingsCheckboxViewModel(_effectiveSettings, settingsProperty, localSettingsProperty, Sub()
                                                                                                                     LibraryRootsController.RaiseLibraryRootsChanged()
                                                                                                                     LoadAndConnectToLibraries()
                                                                                                                     LoadDynamicLibraries()
                                                                                                                 End Sub, "GetLibrariesFromServer")
        End Function

        Private Sub DoAddLibrary()
            ' A root with empty settings is appended; the collection handler then refreshes
            ' Errors, and the team-settings model is told that the settings changed.
            Dim libRootVm = CreateLibraryViewModel(New LibraryRootSettings())
            Libraries.Add(libRootVm)
            TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
        End Sub

        Private Sub LoadAndConnectToLibraries()
            ' The SharePoint connection attempt, with SettingsLibrary as the reason, runs before
            ' the libraries are listed.
            LibraryRootsController.ConnectToSharePoint(ReasonType.SettingsLibrary)
            LoadLibraries()
        End Sub

        Private Sub LoadLibraries()
            ' The default and suggestions roots are left out of the editable list. Each remaining
            ' root is copied into new settings by friendly name, unexpanded path and type.
            ' Assigning Libraries through its setter moves the collection handler onto the new
            ' collection.
            Libraries = LibraryRootsController.GetLibraryRoots().
                Where(Function(libraryRoot) libraryRoot.IsDefaultLibrary = False AndAlso
                                             Not libraryRoot.IsSuggestionsLibrary).
                Select(Function(libRoot) CreateLibraryViewModel(New LibraryRootSettings(libRoot.FriendlyName, libRoot.UnexpandedPath, libRoot.LibraryType))).
                ToObservableCollection()
        End Sub

        Private Function CreateLibraryViewModel(libraryRoot As LibraryRootSettings) As LibraryRootViewModel
            ' Each library view model gets its own folder browser and a reference back to this
            ' view model.
            Dim folderBrowser = New LocalPathBrowser()
            Return New LibraryRootViewModel( _
                libraryRoot:=libraryRoot, _
                librarySettingsViewModel:=Me, _
                singleFolderBrowser:=folderBrowser)
        End Function

        Private Sub LogOut()
            ' Disconnection is started without being awaited; the libraries are reloaded and every
            ' binding is refreshed straight after.
            SharePointService.Instance.SharePointContextFactory.DisconnectAllContextsAsync().FireAndForget(Nothing)
            LoadLibraries()
            NotifyAllPropertiesChanged()
        End Sub

        ''' <summary>
        ''' Lazily runs CreateValuesAsync on the thread pool, so every await of Value shares that
        ''' single run.
        ''' </summary>
        Private ReadOnly _initializer As AsyncLazyWithExceptionCaching(Of Boolean) = AsyncLazyWithExceptionCaching(Of Boolean).OnThreadPool(AddressOf CreateValuesAsync)

        Private Async Function CreateValuesAsync() As Task(Of Boolean)
            ' The order matters: the checkbox model's callback and LoadAndConnectToLibraries both
            ' use LibraryRootsController, so it is assigned first.
            Await Task.Run(Sub()
                               LibraryRootsController = NinjectKernel.Get(Of ILibraryRootsController)()
                               TeamSettingsCheckboxViewModel = CreateTeamSettingsCheckboxViewModel()
                               LoadAndConnectToLibraries()
                               LoadDynamicLibraries()
                           End Sub)
            Return True
        End Function

        Public Async Function InitializeAsync() As Task
            Dim completed = Await _initializer.Value
            ' Continues only on the first completion. A later call finds FinishedLoading already
            ' True and returns without raising notifications again.
            If Not (completed AndAlso Not FinishedLoading) Then Return
            FinishedLoading = True
            NotifyAllPropertiesChanged()
        End Function

    End Class

End Namespace
