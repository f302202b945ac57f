' Backs the window that publishes the current slides to a destination, owning the publish
' parameters, the slide deck preview and the field that holds the storage unit name. Whenever the
' parameters raise ParametersChanged, the preview deck is rebuilt from them. Publishing first
' validates the name and then runs asynchronously. The asynchronous part ends any edit in
' progress, confirms an override with the user, closes the window, publishes, and renames the
' storage unit if the name was changed.
Imports System.Threading.Tasks
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language.Messages.LibraryV2.Publish.PublishWindow
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels

    Public Class PublishSlidesWindowViewModel
        Inherits NotifyPropertyChangedBase


        Private Const FeatureName As String = "Publish Window: Publish"

        Private ReadOnly _destinationPath As StructuredPath
        Private ReadOnly _renameStorageUnitFunc As Func(Of String, Task)

        Public Sub New(destination As String,
                       previewableSlideInformations As List(Of PreviewableSlideInformationViewModel),
                       parametersForPublishViewModel As ParametersForPublishViewModel,
                       contentParentInformationViewModel As ContentParentInformationViewModel,
                       storageUnitNameFieldViewModel As IFieldWithWarningViewModel,
                       renameStorageUnitFunc As Func(Of String, Task))
            Me.ParametersForPublishViewModel = parametersForPublishViewModel

            ' Writes the backing field because Title is a read-only auto property.
            _Title = contentParentInformationViewModel.ParentName

            Me.StorageUnitNameFieldViewModel = storageUnitNameFieldViewModel
            _destinationPath = destination.ToStructuredPath()

            _renameStorageUnitFunc = renameStorageUnitFunc

            AddHandler Me.ParametersForPublishViewModel.ParametersChanged, AddressOf HandleParametersChanged
            Me.PreviewableSlideDeckViewModel = New PreviewableSlideDeckViewModel(previewableSlideInformations)
        End Sub

        Private Sub HandleParametersChanged()
            PreviewableSlideDeckViewModel.AdaptToUpdatedParameters(ParametersForPublishViewModel)
        End Sub

        Public ReadOnly Property Title As String
        Public Property PreviewableSlideDeckViewModel As PreviewableSlideDeckViewModel
        Public ReadOnly Property ParametersForPublishViewModel As ParametersForPublishViewModel
        Public ReadOnly Property PublishCommand As ICommand = New ActionCommand(AddressOf Publish, True, FeatureName)

        Private Sub Publish()
            ' Validation runs synchronously, so an invalid name throws before any asynchronous
            ' work starts.
            _destinationPath.GetNameValidator().ThrowIfInvalid(StorageUnitNameFieldViewModel.CurrentValue)

            ' Errors from the unawaited task are routed to the engine's exception handler under
            ' this feature name.
            PublishAsync().FireAndForget(Sub(ex) Engine.Instance.HandleException(ex, FeatureName, True, Nothing))
        End Sub

        Public Property CloseWindow As Boolean
            Get
                Return _closeWindow
            End Get
            Set
                _closeWindow = Value
                NotifyPropertyChanged(NameOf(CloseWindow))
            End Set
        End Property

        Private _closeWindow As Boolean


        Private Async Function PublishAsync() As Task
            ' A publish request made while the name is still being edited only ends the edit; the
            ' user has to publish again to proceed.
            If StorageUnitNameFieldViewModel.IsEditingField Then
                StorageUnitNameFieldViewModel.IsEditingField = False
                Return
            End If

            Dim storageUnitName As String = Me.StorageUnitNameFieldViewModel.CurrentValue
            Dim Publisher As IPublisherWithParameters = Me.ParametersForPublishViewModel.GetPublisher()
            Publisher.SetStorageUnitName(storageUnitName)

            If Not Publisher.IsOverrideUnNecessaryOrAuthorizedByUser() Then
                Return
            End If

            ' The window is told to close before publishing is awaited, so the publish continues
            ' after the window goes away.
            CloseWindow = True

            Await Publisher.PublishAsync()

            ' Renaming happens only after a successful publish; if PublishAsync throws, the rename
            ' is skipped.
            If Me.StorageUnitNameFieldViewModel.HasValueChanged AndAlso _renameStorageUnitFunc IsNot Nothing Then
                Await _renameStorageUnitFunc.Invoke(storageUnitName)
            End If
        End Function

        Public Property StorageUnitNameFieldViewModel As IFieldWithWarningViewModel
    End Class

End Namespace
