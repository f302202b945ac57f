' Wraps one open PowerPoint presentation as a destination for moving slides, and loads a small
' preview of it. The constructor builds the migrate command. When the command runs, it records the
' action, migrates the slides selected in the active window into the wrapped presentation, and
' shows the returned report in the destination pane. LoadPreviews queues the thumbnail work on the
' main thread dispatcher. Until that work runs, PreviewLoading is True and the other two flags are
' False; afterwards exactly one of PreviewLoadSuccess and PreviewLoadFailure is True.
Imports System.Drawing
Imports System.Windows.Input
Imports System.Windows.Threading
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking
Imports MSPPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideConverter.UI.Source.ViewModels
''' <summary>
''' The ViewModel associated to the model <see cref="Presentation"/>.
''' </summary>
''' <seealso cref="NotifyPropertyChangedBase" />
Public Class PresentationViewModel
    Inherits NotifyPropertyChangedBase
#Region "Attributes"

    ''' <summary>
    ''' The target presentation.
    ''' </summary>
    Public ReadOnly TargetPresentation As MSPPT.Presentation

    ''' <summary>
    ''' The slide migration service
    ''' </summary>
    Private ReadOnly _slideMigrationService As ISlideMigrationService


    ''' <summary>
    ''' The powerpoint application.
    ''' </summary>
    Private ReadOnly _application As MSPPT.Application


    ''' <summary>
    ''' The slide migration destination pane service
    ''' </summary>
    Private ReadOnly _slideMigrationDestinationPaneService As ISlideMigrationDestinationPaneService
#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the name of the presentation.
    ''' </summary>
    ''' <remarks>May access the backend.</remarks>
    Public ReadOnly Property Name As String
        Get
            Return TargetPresentation.Name
        End Get
    End Property

#End Region

#Region "Commands"

    ''' <summary>
    ''' Migrates the current selected slides to the current selected destination presentation.
    ''' </summary>
    Public ReadOnly Property MigrateCommand As ICommand

    ''' <summary>
    ''' These setters raise no change notification, so LoadPreview must raise it explicitly after
    ''' assigning them.
    ''' </summary>
    Public Property Preview As Drawing.Image
    Public Property PreviewLoadSuccess As Boolean
    Public Property PreviewLoadFailure As Boolean
    Public Property PreviewLoading As Boolean

#End Region


#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PresentationViewModel">PresentationViewModel</see> class.
    ''' </summary>
    ''' <param name="targetPresentation">The target presentation.</param>
    ''' <param name="application">The application.</param>
    Public Sub New(targetPresentation As MSPPT.Presentation, application As MSPPT.Application, slideMigrationService As ISlideMigrationService, slideMigrationDestinationPaneService As ISlideMigrationDestinationPaneService)
        ' Bindings that read the properties before the preview is loaded see the loading state,
        ' because setting this property raises no notification.
        Me.PreviewLoading = True
        Me.TargetPresentation = targetPresentation
        _application = application
        _slideMigrationDestinationPaneService = slideMigrationDestinationPaneService
        _slideMigrationService = slideMigrationService
        ' Checklist definition
        Dim checklist As New PowerpointEngineCheckList(True, False) With {.CheckForSlideSelected = True}
        ' The action is tracked before Migrate runs, so it is counted even when the migration
        ' returns no report.
        _MigrateCommand = New EngineActionCommand(Sub()
                                                      StatsTracker.TrackSingleAction(LorviLinActions.MigrateSlides)
                                                      Migrate()
                                                  End Sub, "Migrate slides", checklist)
    End Sub


#End Region

#Region "Methods"

    ''' <summary>
    ''' Migrates the source slides to the current target presentation.
    ''' </summary>
    Private Sub Migrate()
        Dim documentWindow As MSPPT.DocumentWindow = _application.ActiveWindow
        Dim selectedSlides As MSPPT.SlideRange = ToolsPpt.GetActiveSlidesOrNothing(documentWindow)
        Dim report = _slideMigrationService.MigrateSlides(selectedSlides, TargetPresentation)
        ' When no report is returned, the destination pane is left as it is.
        If report Is Nothing Then Return
        _slideMigrationDestinationPaneService.Display(report)
    End Sub

    Private Sub LoadPreview(targetPresentation As MSPPT.Presentation)
        ' TryGetPreview turns any failure into Nothing, so both outcome flags are derived only
        ' from whether an image came back.
        Preview = TryGetPreview(targetPresentation)
        PreviewLoadSuccess = Preview IsNot Nothing
        PreviewLoadFailure = Not PreviewLoadSuccess
        PreviewLoading = False
        ' Notifications are raised only after all four values are set, so a binding never sees a
        ' mix of old and new flags.
        NotifyPropertyChanged("PreviewLoading")
        NotifyPropertyChanged("PreviewLoadSuccess")
        NotifyPropertyChanged("PreviewLoadFailure")
        NotifyPropertyChanged("Preview")
    End Sub

    Private Shared Function TryGetPreview(targetPresentation As MSPPT.Presentation) As Drawing.Image
        Try
            ' Each side is divided by this factor and floored. For example, a 1000x562 capture
            ' becomes Floor(333.3)=333 by Floor(187.3)=187.
            Const scale As Double = 3
            ' First throws for a presentation with no slides; the Catch turns that into Nothing,
            ' which sets the failure flag.
            Dim firstSlide As MSPPT.Slide = targetPresentation.SlideList.First()
            Dim targetImage = ToolsPpt.Thumbnails.SlideToImageUsingClipboard(firstSlide)
            Return ToolsPpt.Thumbnails.ResizeImage(targetImage, CInt(Math.Floor(targetImage.Width / scale)), CInt(Math.Floor(targetImage.Height / scale)))
        Catch
            Return Nothing
        End Try
    End Function

    Public Sub LoadPreviews()
        ' The load is queued at ApplicationIdle so the clipboard capture runs after pending UI
        ' work. The operation is not awaited, so LoadPreviews returns before the preview exists.
        Engine.Instance.MainThreadDispatcher.InvokeAsync(
            Sub()
                LoadPreview(TargetPresentation)
            End Sub, DispatcherPriority.ApplicationIdle).FireAndForget()
    End Sub
#End Region
End Class

End Namespace
