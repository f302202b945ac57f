' Opens the Excel Link Manager pane in PowerPoint, either through the engine's guarded invoke or
' by running the engine checks directly. Both entry points build the same kind of
' ExcelLinkManagerBuilder from the services injected in the constructor. They pass it, with the
' pane watcher, to ExcelLinkManagerPaneHostForm.ShowPane. Any failure is tracked as a stat and
' turns off the setting that lets the manager replace Update All, and then the ribbon is asked to
' redraw.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.PaneWatcher
Imports LorviLin.Engine.ExcelExport.HideTextExports.Manager
Imports LorviLin.Engine.ExcelExport.LorviLinLink.LinksBreaker
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace ExcelExport.ExcelLinkManager
    Public Class OpenExcelLinkManagerCommand
        Private ReadOnly _application As Application
        Private ReadOnly _dispatcher As IThreadDispatcher
        Private ReadOnly _excelLinkManagerPaneWatcher As IExcelLinkManagerPaneWatcher
        Private ReadOnly _hideTextExportsManager As IHideTextExportsManager
        Private ReadOnly _presentationViewTypeWatcher As IPresentationViewTypeWatcher
        Private ReadOnly _userPromptService As IUserPromptService
        Private ReadOnly _linksBreakerService As ILinksBreakerService
        Private ReadOnly _linkUpdatesNotifier As Updater.LinkUpdatesNotifier
        Private ReadOnly _openedExcelLinkManagers As OpenedExcelLinkManagers

        Public Sub New(application As Application,
                       dispatcher As IThreadDispatcher,
                       excelLinkManagerPaneWatcher As IExcelLinkManagerPaneWatcher,
                       hideTextExportsManager As IHideTextExportsManager,
                       presentationViewTypeWatcher As IPresentationViewTypeWatcher,
                       userPromptService As IUserPromptService,
                       linksBreakerService As ILinksBreakerService,
                       linkUpdatesNotifier As Updater.LinkUpdatesNotifier,
                       openedExcelLinkManagers As OpenedExcelLinkManagers)
            _application = application
            _dispatcher = dispatcher
            _excelLinkManagerPaneWatcher = excelLinkManagerPaneWatcher
            _hideTextExportsManager = hideTextExportsManager
            _presentationViewTypeWatcher = presentationViewTypeWatcher
            _userPromptService = userPromptService
            _linksBreakerService = linksBreakerService
            _linkUpdatesNotifier = linkUpdatesNotifier
            _openedExcelLinkManagers = openedExcelLinkManagers
        End Sub

        ''' <summary>
        ''' Runs the pane opening inside InvokeWithEngine with a fresh PowerPoint check list, and
        ''' exceptions reach OnExceptionThrown through the callback argument.
        ''' </summary>
        Public Sub Execute()
            Dim engineChecker As IEngineCheckList = New PowerPointEngineCheckerFactory(True, True).Build()

            DirectCast(Engine.PowerPoint, IEngine).InvokeWithEngine(
                Sub()
                    ExcelLinkManagerPaneHostForm.ShowPane(_excelLinkManagerPaneWatcher, BuildExcelLinkManagerBuilder())
                End Sub,
                engineChecker,
                Nothing,
                "Open Excel Link Manager Pane",
                AddressOf OnExceptionThrown
            )
        End Sub

        ''' <summary>
        ''' Works like Execute, but performs the checks itself and lets the caller adjust the
        ''' builder first; whatever builderInitialization returns is the builder passed to ShowPane.
        ''' </summary>
        Public Sub ExecuteWithoutEngine(builderInitialization As Func(Of ExcelLinkManagerBuilder, ExcelLinkManagerBuilder))
            Dim engineChecker As IEngineCheckList = New PowerPointEngineCheckerFactory(True, True).Build()

            Try

                ' A Nothing check list skips the checks; otherwise the pane opens only when
                ' PerformChecks returns True, and a False result exits without a message.
                If engineChecker Is Nothing OrElse engineChecker.PerformChecks() Then
                    Dim builder As ExcelLinkManagerBuilder = builderInitialization.Invoke(BuildExcelLinkManagerBuilder())
                    ExcelLinkManagerPaneHostForm.ShowPane(_excelLinkManagerPaneWatcher, builder)
                End If
            Catch ex As Exception
                ' The local handler runs first, so the setting is reset and the ribbon invalidated
                ' before the engine's own exception handling runs.
                OnExceptionThrown(ex)
                DirectCast(Engine.PowerPoint, IEngine).HandleException(ex, "Open Excel Link Manager Pane", True, Nothing)
            End Try
        End Sub
        ''' <summary>
        ''' Creates a new builder on each call from the injected services, and the same
        ''' OpenedExcelLinkManagers instance is passed to every builder.
        ''' </summary>
        Private Function BuildExcelLinkManagerBuilder() As ExcelLinkManagerBuilder
            Return New ExcelLinkManagerBuilder(
                _application,
                _dispatcher,
                _hideTextExportsManager,
                _presentationViewTypeWatcher,
                _userPromptService,
                _linksBreakerService,
                _linkUpdatesNotifier,
                _openedExcelLinkManagers
            )
        End Function

        ''' <summary>
        ''' Records the error message, disables ExcelLinkManagerReplacesUpdateAll and then asks the
        ''' ribbon to invalidate; any exception raised here is swallowed so this handler cannot
        ''' itself throw.
        ''' </summary>
        Private Shared Sub OnExceptionThrown(exception As Exception)
            Try
                StatsTracker.TrackTechnicalStat($"ELM load error: {exception.Message}")
                LocalSettings.UserSettings.Instance.ExcelLinkManagerReplacesUpdateAll = False

                OfficeAddin.LorviLinRibbon.TryInvalidateRibbon()
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Namespace
