' Drives a hover popup that shows rendered agenda slide images and lets the user page through
' them. Opening the popup or running the refresh command starts background generation through the
' injected generator. When the images arrive, setting the index clamps it and raises change
' notifications for the image and the navigation flags. While the preview is displayed, the model
' listens to the host pane's visibility so the popup hides with the pane. Closing cancels the
' latest generation token.
Imports System.Collections.Generic
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.Preview
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition
    Public Class AgendaPreviewViewModel
        Inherits HoverPopupTriggerViewModelBase
        Implements IPreviewable

        ''' <summary>
        ''' Opening selects the second image; with a single image, the clamp in CurrentPreviewIndex
        ''' turns 1 into 0.
        ''' </summary>
        Private Const DefaultPreviewIndex As Integer = 1

        Private ReadOnly _masterWidthHeightRatio As Double
        Private _isDisplayed As Boolean
        Private _currentPreviewIndex As Integer

        Private _cancellationTokenSource As CancellationTokenSource

        Public Sub New(agendaPreviewGenerator As IAgendaPreviewGenerator, paneHost As IPaneHost)
            MyBase.New(paneHost)

            _AgendaPreviewGenerator = agendaPreviewGenerator
            ' The ratio is read once here, so later changes to the master size are not reflected
            ' in PreviewWidth or PreviewHeight.
            _masterWidthHeightRatio = agendaPreviewGenerator.GetMasterWidthHeightRatio()
        End Sub

        Public ReadOnly Property AgendaPreviewGenerator As IAgendaPreviewGenerator

        Public Property IsDisplayed As Boolean
            Get
                Return _isDisplayed
            End Get
            Set(value As Boolean)
                ' The early return means the pane handler is added only on a false-to-true change
                ' and removed only on a true-to-false change, which avoids duplicate
                ' subscriptions.
                If _isDisplayed = value Then
                    Return
                End If

                _isDisplayed = value
                OnIsDisplayedChanged()
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' GeneratePreviewAsync replaces this list whole. Its setter raises no notification, so the
        ''' view refreshes only through the CurrentPreviewIndex assignment that follows.
        ''' </summary>
        Private Property AgendaPreviewImages As List(Of Byte()) = New List(Of Byte())()

        Public ReadOnly Property CurrentPreview As Byte() Implements IPreviewable.CurrentPreview
            Get
                If Not AgendaPreviewImages.Any() Then
                    Return Nothing
                End If

                Return AgendaPreviewImages(CurrentPreviewIndex)
            End Get
        End Property

        Public ReadOnly Property HasPreviousPreview As Boolean Implements IPreviewable.HasPreviousPreview
            Get
                Return CurrentPreviewIndex > 0
            End Get
        End Property

        Public ReadOnly Property HasNextPreview As Boolean Implements IPreviewable.HasNextPreview
            Get
                Return CurrentPreviewIndex < (AgendaPreviewImages.Count - 1)
            End Get
        End Property

        Public ReadOnly Property IsHoverable As Boolean = True Implements IPreviewable.IsHoverable

        Public ReadOnly Property PreviewWidth As Double Implements IPreviewable.PreviewWidth
            Get
                ' Landscape or square masters get a width of 528 and portrait ones 338. Height
                ' follows from the ratio: a 16:9 master gives 528 / 1.777… = 297.
                If _masterWidthHeightRatio >= 1 Then
                    Return 528
                Else
                    Return 338
                End If
            End Get
        End Property

        Public ReadOnly Property PreviewHeight As Double Implements IPreviewable.PreviewHeight
            Get
                Return PreviewWidth / _masterWidthHeightRatio
            End Get
        End Property

        Private Property CurrentPreviewIndex As Integer
            Get
                Return _currentPreviewIndex
            End Get
            Set(value As Integer)
                ' Clamps to the valid range: with 3 images, 5 becomes 2 and -1 becomes 0. With no
                ' images, Min gives -1 and Max gives 0, while CurrentPreview returns Nothing.
                _currentPreviewIndex = Math.Max(0, Math.Min(value, AgendaPreviewImages.Count - 1))

                ' These three values derive from the index and the list, so the view rereads the
                ' image and the button states.
                NotifyPropertiesChanged(NameOf(CurrentPreview), NameOf(HasPreviousPreview), NameOf(HasNextPreview))
            End Set
        End Property

        Public ReadOnly Property RefreshPreviewCommand As ICommand = New ActionCommand(Sub() RefreshPreview(), True,
                                                                                       "Refresh agenda preview") Implements IPreviewable.RefreshPreviewCommand

        ''' <summary>
        ''' The index setter clamps at either end, so executing this or the next command at a
        ''' boundary stays in range.
        ''' </summary>
        Public ReadOnly Property PreviousPreviewCommand As ICommand = New ActionCommand(Sub() CurrentPreviewIndex -= 1,
                                                                                        True,
                                                                                        "Agenda Preview: Previous preview") Implements IPreviewable.PreviousPreviewCommand

        Public ReadOnly Property NextPreviewCommand As ICommand = New ActionCommand(Sub() CurrentPreviewIndex += 1, True,
                                                                                    "Agenda Preview: Next preview") Implements IPreviewable.NextPreviewCommand

        Public ReadOnly Property OnClosingCommand As ICommand = New ActionCommand(Sub()
                                                                                      IsDisplayed = False
                                                                                      HidePreviewCommand.Execute(Nothing)

                                                                                      _cancellationTokenSource?.Cancel()
                                                                                  End Sub, True,
                                                                                  "Closing window")

        Private Sub RefreshPreview()
            ' Keeps the page the user was viewing; if the regenerated set is shorter, the setter
            ' clamps the index.
            Dim selectedIndex = CurrentPreviewIndex
            GeneratePreviewAsync(selectedIndex).FireAndForget(Nothing)

            StatsTracker.TrackSingleAction(LorviLinActions.PPTPresentationOptionsRefreshPreview)
        End Sub

        Public Overrides Function GetPopupViewModel() As IAttachedPopupViewModel
            StatsTracker.TrackTechnicalStat("Show agenda preview")

            ' Generation is not awaited, so the popup model returns at once; images appear when
            ' the index setter notifies.
            GeneratePreviewAsync(DefaultPreviewIndex).FireAndForget(Nothing)

            Return New AgendaPreviewPopupViewModel(Me)
        End Function

        Private Sub OnIsDisplayedChanged()
            If PaneHost?.CurrentPane Is Nothing Then
                Return
            End If

            If IsDisplayed Then
                AddHandler PaneHost.CurrentPane.VisibleChanged, AddressOf OnPaneVisibilityChanged
            Else
                RemoveHandler PaneHost.CurrentPane.VisibleChanged, AddressOf OnPaneVisibilityChanged
            End If
        End Sub

        Private Sub OnPaneVisibilityChanged(sender As Object, e As EventArgs)
            Dim control = TryCast(sender, UserControl)

            ' Hides the popup when the hosting pane is hidden while the preview is shown.
            If IsDisplayed AndAlso control IsNot Nothing AndAlso Not control.Visible Then
                HidePopup()
            End If
        End Sub

        Friend Async Function GeneratePreviewAsync(previewIndexToSelect As Integer) As Task
            IsDisplayed = True
            _cancellationTokenSource = New CancellationTokenSource()

            ' Generation runs on a thread-pool thread with the new token. The index is set only
            ' after the list is replaced, so the clamp uses the new count.
            AgendaPreviewImages = Await Task.Run(Function() AgendaPreviewGenerator.GeneratePreviewImages(_cancellationTokenSource.Token))
            CurrentPreviewIndex = previewIndexToSelect
        End Function
    End Class
End Namespace
