' View model for one library root row in the library settings window. Edits to the name or path
' replace the wrapped root through LibraryRootFactory, notify bindings, and then save at once
' through TryApply. That save first validates every row in the parent view model and then stores
' all of their roots. Path changes run with the sync system's watchers stopped and keep the row's
' pane visibility. Accessibility is recomputed on a background task and reads as Nothing until
' that task finishes.
Imports System.Windows.Forms
Imports System.Windows.Input
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Common.SharePoint.Authentication
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.LibraryRoots.Accessibility
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.UI.Settings
Public Class LibraryRootViewModel
    Inherits NotifyPropertyChangedBase
    Implements IWithAccessibilityType, IValidatableLibraryRoot

    Public Property FriendlyName As String Implements IValidatableLibraryRoot.FriendlyName
        Get
            Return _libraryRoot.FriendlyName
        End Get
        Set

            ' Validation runs before the root is rebuilt, so an exception from it leaves the
            ' current root unchanged.
            Validator.ValidateFriendlyName(Value)

            ' Only the name changes; the existing unexpanded path and library type are kept.
            _libraryRoot = LibraryRootFactory.Build(Value, _libraryRoot.UnexpandedPath, _libraryRoot.LibraryType)

            NotifyPropertyChanged(NameOf(FriendlyName))

            TryApply()
        End Set
    End Property


    Public Property Path() As String Implements IValidatableLibraryRoot.Path
        Get
            Return _libraryRoot.Path.PathAsString
        End Get
        Set(ByVal Value As String)

            Validator.ValidatePath(Value.ToStructuredPath())

            ' Visibility is read through the old root before the path changes, then written back
            ' in Finally for the new path, even if the update throws.
            Dim wasVisibleInPane = VisibleInPane

            Try
                ExecuteWithWatchersOff(Sub() UpdatePath(Value))
            Finally
                VisibleInPane = wasVisibleInPane
            End Try
        End Set
    End Property

    ''' <summary>
    ''' ISyncSystem is resolved from the Ninject kernel on each call, and Finally restarts the
    ''' watchers even when the action throws.
    ''' </summary>
    Private Shared Sub ExecuteWithWatchersOff(action As Action)

        Log.Info("Deactivation of library watchers for library roots modifications")

        Dim syncSystem = Tools.NinjectHelpers.NinjectKernel.Get(Of ISyncSystem)()
        syncSystem.StopWatchers()
        Try
            action.Invoke()
        Finally
            Log.Info("Reactivation of library watchers for library roots modifications")
            syncSystem.StartWatchers()
        End Try
    End Sub

    Private Sub UpdatePath(unexpandedPath As String)
        ' A path the user sets always makes the root PathType.Custom, replacing whatever library
        ' type it had.
        _libraryRoot = LibraryRootFactory.Build(_libraryRoot.FriendlyName, unexpandedPath, PathType.Custom)
        NotifyPropertyChanged(NameOf(Path))

        Dim folderToBrowseInSharepoint As StructuredPath = unexpandedPath.ToStructuredPath()
        ' For SharePoint paths, contexts are authenticated before the accessibility check below
        ' runs against the new root.
        If folderToBrowseInSharepoint.IsSharepoint Then
            SharePointService.Instance.SharePointContextFactory.AuthenticateContexts(unexpandedPath.ToStructuredPath(), ReasonType.LibraryRootCreation, _libraryRoot.LibraryType)
        End If
        FireLibraryRootAccessibilityUpdate()

        TryApply()
    End Sub


    Public ReadOnly Property AccessibilityType As AccessibilityType? Implements IWithAccessibilityType.AccessibilityType
        Get
            Return _accessibilityType
        End Get

    End Property

    Public Property VisibleInPane As Boolean
        Get
            ' The getter looks visibility up by root, while the setter stores it by the root's
            ' path.
            Return UserSettings.Instance.GetLibraryRootVisibility(_libraryRoot)
        End Get
        Set(value As Boolean)
            ' Setting the current value returns early, so it causes no settings write and no
            ' notification.
            If value = VisibleInPane Then
                Return
            End If
            UserSettings.Instance.SetLibraryRootVisibility(_libraryRoot.Path, value)
            NotifyPropertyChanged(NameOf(VisibleInPane))
        End Set
    End Property

    Public ReadOnly Property Browse As ICommand
    Public Property Delete As ICommand
    Private Property Apply As ICommand


    Public ReadOnly Validator As LibraryRootValidator
    Private _libraryRoot As ILibraryRoot
    Private ReadOnly _singleFolderBrowser As ISingleFolderBrowser
    Private ReadOnly _librarySettingsViewModel As LibrarySettingsViewModel
    Private _accessibilityType As AccessibilityType?

    Public Sub New(
                  libraryRoot As LibraryRootSettings,
                  librarySettingsViewModel As LibrarySettingsViewModel,
                  singleFolderBrowser As ISingleFolderBrowser)

        _libraryRoot = LibraryRootFactory.Build(libraryRoot.FriendlyName, libraryRoot.UnexpandedPath, libraryRoot.LibraryType)
        _librarySettingsViewModel = librarySettingsViewModel
        _singleFolderBrowser = singleFolderBrowser

        ' The lambda is evaluated each time it is used, so the validator always compares against
        ' the parent's current rows other than this one.
        Validator = New LibraryRootValidator(Me, Function() _librarySettingsViewModel.Libraries.Except({Me}), AddressOf librarySettingsViewModel.RefreshErrors)

        Apply = New ActionCommand(AddressOf DoApply, True, "Library Settings apply")
        Delete = New ActionCommand(AddressOf DoDelete, True, "Library Settings delete")
        ' Browse is a ReadOnly auto-property, so it is assigned through its backing field.
        _Browse = New ActionCommand(AddressOf DoBrowse, True, "Library Settings browse")

        FireLibraryRootAccessibilityUpdate()
    End Sub

    Private Sub FireLibraryRootAccessibilityUpdate()
        ' The task is not awaited, so construction and path updates return before accessibility is
        ' known.
        UpdateLibraryRootAccessibilityAsync().FireAndForget()
    End Sub

    Private Async Function UpdateLibraryRootAccessibilityAsync() As Task
        ' The reset happens on the calling thread, so bindings show an unknown state while the
        ' check runs.
        _accessibilityType = Nothing
        NotifyPropertyChanged(NameOf(AccessibilityType))
        Await Task.Run(AddressOf UpdateLibraryRootAccessibility)
  End Function

    ''' <summary>
    ''' This runs on a thread-pool thread. The cache is cleared first so the result comes from a
    ''' fresh check, and the change notification is raised from that thread.
    ''' </summary>
    Private Sub UpdateLibraryRootAccessibility()
        LibraryAccessibility.InvalidateCache()
        _accessibilityType = _libraryRoot.Accessibility.GetAccessibility()
        NotifyPropertyChanged(NameOf(AccessibilityType))
    End Sub

    Private Sub DoApply()

        ' All stops at the first row that fails. With three rows where the second fails, the third
        ' is never validated and nothing is saved.
        If (_librarySettingsViewModel.Libraries.All(Function(library) library.Validator.Validate())) Then

            ' Every row's root is saved, not only this one's.
            Dim libraryRoots = _librarySettingsViewModel.Libraries.Select(Function(vm) vm._libraryRoot).ToList()

            _librarySettingsViewModel.LibraryRootsController.SaveLibraryRoots(libraryRoots)
            ' Visibility entries for paths that are no longer among the saved roots are removed.
            CleanRootVisibilities(libraryRoots)
            _librarySettingsViewModel.TeamSettingsCheckboxViewModel.NotifySettingsHaveChanged()
        End If
    End Sub

    Private Shared Sub CleanRootVisibilities(libraryRoots As List(Of ILibraryRoot))
        UserSettings.Instance.RemoveOldLibraryRootVisibilities(libraryRoots.Select(Function(root) root.Path).ToList())
    End Sub

    Private Sub DoDelete()

        If (UserConfirmsLibraryDeletion()) Then
            ' The row is removed from the list before saving. If another row then fails
            ' validation, the removal stays in the UI but is not saved.
            _librarySettingsViewModel.Libraries.Remove(Me)
            DoApply()
        End If
    End Sub

    Private Shared Function UserConfirmsLibraryDeletion() As Boolean

        Dim answer = UserDialog.ShowMessageBox(Language.Messages.SettingsWindow.Library.DeleteLibraryWarningMessage, Language.Messages.SettingsWindow.Library.DeleteLibraryWarningTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
        ' Only OK confirms; Cancel returns False.
        Return (answer = DialogResult.OK)

    End Function

    Private Sub DoBrowse()

        ' The browser starts from the cleaned current folder; a Nothing result skips any change.
        Dim selectedPath = _singleFolderBrowser.BrowseSinglePath(Tools.CommonTools.GetCleanFolderName(Path))

        If (Not selectedPath Is Nothing) Then
            TrySetPathAndFriendlyNameIfEmpty(selectedPath)
        End If

    End Sub

    Private Sub TrySetPathAndFriendlyNameIfEmpty(selectedPath As String)
        Try
            ' Setting Path already triggers a save. The friendly name is filled from the last path
            ' segment only when it is blank.
            Path = selectedPath
            If String.IsNullOrWhiteSpace(FriendlyName) Then
                FriendlyName = selectedPath.ToStructuredPath().FileOrFolderName
            End If
        Catch
        End Try
    End Sub

    Private Sub TryApply()
        Try
            ' Errors from saving go to the engine's exception handler instead of propagating to
            ' the property setters.
            Apply.Execute(Nothing)
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "TryApply", True, Nothing)
        End Try
    End Sub
End Class
End Namespace
