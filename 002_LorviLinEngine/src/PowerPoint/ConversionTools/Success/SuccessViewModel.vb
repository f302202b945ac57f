' Backs the success pane shown after slides are migrated between presentations. It builds the
' informative message from SlidesCount and offers a command that hides the pane, opens the
' conversion tools with the stored migration report and records a stats event.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ConversionTools.Success
    Public Class SuccessViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _conversionToolsService As ConversionToolsService
        Private ReadOnly _report As MigrationBetweenPresentationsReport
        ''' <summary>
        ''' A public field rather than a notifying property; callers must set it before the view
        ''' reads InformativeText, because changing it later raises no notification.
        ''' </summary>
        Public SlidesCount As Integer

        Public Sub New(conversionToolsService As ConversionToolsService, report As MigrationBetweenPresentationsReport)
            _conversionToolsService = conversionToolsService
            _report = report
        End Sub

        Public ReadOnly Property InformativeText As String
            Get
                ' SlidesCount is passed twice: once as the count that selects the singular or
                ' plural message and once as the value formatted into it.
                Return Messages.Pluralize(SlidesCount, Messages.PowerPoint.SlideConverter.Destination.SuccessPaneSingular, Messages.PowerPoint.SlideConverter.Destination.SuccessPaneTitlePlural, SlidesCount)
            End Get
        End Property

        Public Property OpenConversionTools As ICommand = New ActionCommand(AddressOf ClosePaneAndOpenConversionTools, True, "Open ConversionTools")

        Private Sub ClosePaneAndOpenConversionTools()
            ' The pane is hidden before the conversion tools open, and the click is recorded last.
            SuccessPaneHostForm.HidePane()
            _conversionToolsService.OpenConversionTools(_report)
            StatsTracker.TrackSingleAction(LorviLinActions.Notification_ClickSeeLog)
        End Sub
    End Class
End Namespace
