Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels
    ''' <summary>
    ''' The replace window: the selected slides take the place of a stored deck, which keeps its
    ''' name.
    ''' </summary>
    Public Class ReplaceSlidesWindowViewModel
        Inherits NotifyPropertyChangedBase

        Private Const FeatureName As String = "Publish Window: Replace"

        Private _closeWindow As Boolean

        Public Sub New(previewableSlideDeckViewModel As PreviewableSlideDeckViewModel,
                       parametersForReplaceViewModel As ParametersForReplaceViewModel,
                       contentParentInformationViewModel As ContentParentInformationViewModel,
                       cachedSlideDeck As ICache(Of IStoredSlideDeck))
            Me.PreviewableSlideDeckViewModel = previewableSlideDeckViewModel
            Me.ParametersForReplaceViewModel = parametersForReplaceViewModel
            Me.CachedSlideDeck = cachedSlideDeck
            Title = contentParentInformationViewModel.ParentName

            ' Each parameter change rebuilds the previews' lock and link status.
            AddHandler parametersForReplaceViewModel.ParametersChanged,
                Sub() previewableSlideDeckViewModel.AdaptToUpdatedParameters(parametersForReplaceViewModel)
        End Sub

        Public ReadOnly Property Title As String
        Public ReadOnly Property PreviewableSlideDeckViewModel As PreviewableSlideDeckViewModel
        Public ReadOnly Property ParametersForReplaceViewModel As ParametersForReplaceViewModel
        Public ReadOnly Property CachedSlideDeck As ICache(Of IStoredSlideDeck)
        Public ReadOnly Property ReplaceCommand As ICommand = New ActionCommand(AddressOf Replace, True, FeatureName)

        Public Property CloseWindow As Boolean
            Get
                Return _closeWindow
            End Get
            Set(value As Boolean)
                _closeWindow = value
                NotifyPropertyChanged(NameOf(CloseWindow))
            End Set
        End Property

        Private Sub Replace()
            ReplaceAsync().FireAndForget(Sub(ex) Engine.Instance.HandleException(ex, FeatureName, True, Nothing))
        End Sub

        Friend Async Function ReplaceAsync() As Task
            Dim publisher As IPublisherWithParameters = ParametersForReplaceViewModel.GetPublisher()
            publisher.SetStorageUnitName(CachedSlideDeck.CachedStorageUnit.NameWithoutExtension)

            ' If the user declines, the window stays open and nothing is replaced.
            If Not publisher.IsOverrideUnNecessaryOrAuthorizedByUser() Then Return

            CloseWindow = True
            Await publisher.PublishAsync()
        End Function
    End Class
End Namespace
