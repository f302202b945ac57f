' Routes every PowerPoint add-in command through the same sequence: ask
' PowerPointEngineStateManager.StartEngine for permission, describe in a PowerpointEngineCheckList
' what the window and selection must offer, let PerformChecksAndDisplayUserMessages validate it,
' then hand the returned PowerpointEngineCheckResult (selected slides, shapes, text range or
' selection ranges) to a feature class. Most failures go to the inherited HandleException with a
' short label naming the command. Commands that touch the table of contents or the theme also
' silence PowerPoint alerts for the run, restore them in Finally and then force garbage collection
' to let go of Office COM objects. Three application event handlers keep the IsExiting flag in
' step with opened and closed presentations. The shared Engine.PowerPoint reference set in the
' constructor is what several properties read back.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Tools
Imports LorviLin.Common
Imports LorviLin.Common.Authentication
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.UI.Popup
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager
Imports LorviLin.Engine.ExcelExport.UpdateAll.ExcelLinkManagerService
Imports LorviLin.Engine.ExcelLinkManager.LinkInfo
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.FactSetMigration
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.UpdateAll
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.UI.Pane
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerBiV2
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Engine.PowerpointToolbox.Anonymizing
Imports LorviLin.Engine.PowerpointToolbox.Print
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting.XAML
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeSorter
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI
Imports LorviLin.Engine.PowerpointToolbox.Tombstone
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.InsertEdit
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.Settings
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.PowerpointToolbox.Integrator.ImportImages
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.PowerPoint.ZalderenSpecifics
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Authentication
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.Controller
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.DTOs.Response
Imports LorviLin.Engine.PowerPoint.AzureOpenAI.UI
Imports LorviLin.Engine.PowerPoint.CrossReferencing
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Update
Imports LorviLin.Engine.PowerPoint.Finalization.Views
Imports LorviLin.Engine.PowerPoint.FunFacts
Imports LorviLin.Engine.PowerPoint.GifInserter
Imports LorviLin.Engine.PowerPoint.Integrator
Imports LorviLin.Engine.PowerPoint.Integrator.CustomColors
Imports LorviLin.Engine.PowerPoint.Integrator.FontChanges
Imports LorviLin.Engine.PowerPoint.Integrator.SampleDocument
Imports LorviLin.Engine.PowerPoint.Integrator.ShowTags.ViewModels
Imports LorviLin.Engine.PowerPoint.Integrator.ShowTags.Views
Imports LorviLin.Engine.PowerPoint.Integrator.ThemeFileSelector
Imports LorviLin.Engine.PowerPoint.NewOutline
Imports LorviLin.Engine.PowerPoint.Paragraph
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles
Imports LorviLin.Engine.PowerPoint.Presentations.TocConvert
Imports LorviLin.Engine.PowerPoint.SelectionWrapping
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeSnapshot
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeStyles
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeStyles.StyleApplier
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.SmartPainter
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.CustomShapes
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Creators
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.ShapeInserter
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.TableStyles.Styles
Imports LorviLin.Engine.PowerPoint.SlideCheck
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Source.ViewModels
Imports LorviLin.Engine.PowerPoint.Studio.FreezeShapes
Imports LorviLin.Engine.PowerPoint.TemplateWizard
Imports LorviLin.Engine.PowerPoint.TOCV3.UI
Imports LorviLin.Engine.PowerPoint.Translator
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports LorviLin.Engine.Tools.PDF
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.PowerPoint.Studio
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI

''' <summary>
''' Turns each ribbon command into one guarded run: start the engine, run a checklist, act, and
''' stop the engine in Finally. It also tracks presentation lifetime and raises
''' LorviLinExitRequired once the last visible presentation closes.
''' </summary>
Public Class PowerpointEngine
    Inherits Engine
    Implements IPowerpointEngine
    ''' <summary>
    ''' Raised from OnPresentationCloseFinal once no presentation with a window is left; because
    ''' IsExiting is set just before it and checked first there, later closings in the same shutdown
    ''' do not raise it again until OnPresentationOpen clears the flag.
    ''' </summary>
    Public Event LorviLinExitRequired() Implements IPowerpointEngine.LorviLinExitRequired
    ''' <summary>
    ''' The PowerPoint Application handed to the constructor; commands read ActiveWindow,
    ''' ActivePresentation, Presentations and DisplayAlerts from it, and the lifetime handlers are
    ''' attached to its events.
    ''' </summary>
    Public Property Application As Application Implements IPowerpointEngine.Application
    ''' <summary>
    ''' Fixed to "PowerPoint" in the constructor through the _FriendlyName backing field, which is
    ''' how VB assigns a ReadOnly auto-property outside its declaration.
    ''' </summary>
    Public Overrides ReadOnly Property FriendlyName As String
    ''' <summary>
    ''' Read through the shared Engine.PowerPoint reference rather than Me.Application; the
    ''' constructor points that reference at this instance, so both lead to the same Application
    ''' while this engine is the current one.
    ''' </summary>
    Public Overrides ReadOnly Property CommandBars As CommandBars
        Get
            Return Engine.PowerPoint.Application.CommandBars
        End Get
    End Property
    ''' <summary>
    ''' Typed As Object to match the base Engine member; the value is PowerPoint's active window,
    ''' fetched through Engine.PowerPoint like CommandBars.
    ''' </summary>
    Public Overrides ReadOnly Property ActiveWindow As Object
        Get
            Return Engine.PowerPoint.Application.ActiveWindow
        End Get
    End Property
    ''' <summary>The window displayer and the source finder, made at their first use (they show windows).</summary>
    Private ReadOnly Property ModalWindowDisplayer As IModalWindowDisplayer
        Get
            ' Resolved from the Ninject kernel on every read, so whatever binding the kernel holds
            ' at call time is used; the modal windows here and the lazily built SourceFinder both
            ' go through it.
            Return NinjectKernel.Get(Of IModalWindowDisplayer)()
        End Get
    End Property
    ''' <summary>
    ''' Lazy(Of T) builds the SourceFinder on the first read of Value, resolving the displayer at
    ''' that moment, and returns that same instance afterwards; in its default mode only one thread
    ''' runs the factory.
    ''' </summary>
    Private ReadOnly _sourceFinder As New Lazy(Of SourceFinder)(Function() New SourceFinder(ModalWindowDisplayer))
    Private ReadOnly Property SourceFinder As SourceFinder
        Get
            Return _sourceFinder.Value
        End Get
    End Property

    ''' <summary>
    ''' Built once in the constructor and reused by every UnlockSlide call.
    ''' </summary>
    Private ReadOnly _slideLocker As SlideLocker

    ''' <summary>
    ''' Set once in the constructor and put in front of the lifetime handlers' log lines; some
    ''' warnings spell out the class name instead.
    ''' </summary>
    Private ReadOnly Property LogPrefix As String

    ''' <summary>
    ''' The engine of the PowerPoint add-in: it becomes Engine.PowerPoint and Engine.Instance, and
    ''' follows the presentations' lifetime to know when PowerPoint is leaving.
    ''' </summary>
    Public Sub New(application As Application, customTaskPanes As CustomTaskPaneCollection)
        ' The base Engine receives the task pane collection and a new PowerPointEngineStateManager
        ' before any of this engine's own fields are set.
        MyBase.New(customTaskPanes, New PowerPointEngineStateManager())
        Me.Application = application
        _FriendlyName = "PowerPoint"
        _LogPrefix = "[PowerpointEngine]"
        _slideLocker = New SlideLocker()
        ' Publishing this instance as Engine.PowerPoint comes before the handlers are attached and
        ' before any command runs, because CommandBars, ActiveWindow, GetMainWindowHandle and
        ' several commands read the application back through this shared reference.
        Engine.PowerPoint = Me

        ' Only PresentationOpen and PresentationCloseFinal change IsExiting; AfterNewPresentation
        ' only logs. Nothing in this class removes these handlers again.
        AddHandler application.AfterNewPresentation, AddressOf OnNewPresentation
        AddHandler application.PresentationOpen, AddressOf OnPresentationOpen
        AddHandler application.PresentationCloseFinal, AddressOf OnPresentationCloseFinal
    End Sub

    ''' <summary>
    ''' Logs a newly created presentation only when it has no window, reporting the current
    ''' IsExiting value; any exception is logged as a warning and not passed back to PowerPoint, and
    ''' IsExiting is left untouched.
    ''' </summary>
    Private Sub OnNewPresentation(pres As Presentation)
        Try
            If pres.IsWindowless() Then
                Log.Info($"{LogPrefix} New hidden presentation {pres.Name}. Exiting? {IsExiting}")
            End If
        Catch ex As Exception
            Log.Warning(LogPrefix, ex)
        End Try
    End Sub

    Private Sub OnPresentationOpen(pres As Presentation)
        Try
            ' IsExiting stays True only when it already was and the opened presentation is
            ' windowless. Example: after the exit event fired, opening a file in a window gives
            ' True AndAlso False = False, so closing that file later can raise the exit event
            ' again; a hidden presentation opened during shutdown keeps the flag True.
            IsExiting = IsExiting AndAlso pres.IsWindowless()
            If pres.IsWindowless() Then
                Log.Info($"{LogPrefix} Opening a hidden presentation {pres.Name}. Exiting? {IsExiting}")
            End If
        Catch ex As Exception
            Log.Warning($"Exception thrown in PowerpointEngine.OnPresentationOpen", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether PowerPoint is shutting down as far as the add-in is concerned: the exit
    ''' event fires when the closing presentation was the last one with a window, after which
    ''' leftover windowless presentations are closed.
    ''' </summary>
    Private Sub OnPresentationCloseFinal(closingPres As Presentation)
        Try
            ' Once exiting, every further close returns here at once, so the event is raised a
            ' single time per shutdown.
            If IsExiting Then Return

            ' Any other presentation with a window means the user is still working, so neither the
            ' flag nor the event changes.
            If AnotherPresentationIsVisible(closingPres) Then
                Log.Info($"{LogPrefix} Another visible presentation is still open, nothing to do")
                Return
            End If

            Log.Info($"{LogPrefix} Raising exit event")
            ' The flag is set before the event so that any close triggered by the event's handlers
            ' or by the forced closes below already sees IsExiting = True and returns at the first
            ' check.
            IsExiting = True
            RaiseEvent LorviLinExitRequired()

            ' Count includes the closing presentation. Example: the closing deck plus two hidden
            ' ones gives 3, so the state is logged and the two hidden ones are closed; a Count of
            ' 1 means only the closing deck remains and nothing more is done.
            If Application.Presentations.Count > 1 Then
                TryLogWindowsVisibilities(closingPres)
                ForceCloseWindowlessPresentationsExcept(closingPres)
            End If
        Catch ex As Exception
            Log.Warning($"Exception thrown in PowerpointEngine.OnPresentationCloseFinal", ex)
        End Try
    End Sub

    ''' <summary>
    ''' ToList copies the COM collection into a list; the given presentation is skipped by
    ''' reference, and Any stops at the first remaining presentation that has a window. An empty or
    ''' single-item collection gives False.
    ''' </summary>
    Private Function AnotherPresentationIsVisible(selectedPresentation As Presentation) As Boolean
        Return Application.Presentations.ToList() _
            .Where(Function(presentation) Not ReferenceEquals(presentation, selectedPresentation)) _
            .Any(Function(presentation) Not presentation.IsWindowless())
    End Function

    ''' <summary>
    ''' Reached only when no other presentation has a window, so the open question is whether the
    ''' closing one had one: windowless is logged as a warning, otherwise as info. Logging failures
    ''' are swallowed so they cannot stop the forced closing that follows.
    ''' </summary>
    Private Sub TryLogWindowsVisibilities(closingPres As Presentation)
        Try
            If closingPres.IsWindowless() Then
                Log.Warning($"{LogPrefix} All remaining presentations (including the currently closing one) are windowless")
            Else
                Log.Info($"{LogPrefix} All remaining presentations other than {closingPres.Name} are windowless")
            End If
        Catch ex As Exception
            Log.Warning(LogPrefix, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Works on a ToList snapshot so closing items does not disturb the enumeration. The selected
    ''' presentation is left for PowerPoint to finish closing, and each close has its own Try, so
    ''' one failing presentation does not keep the others open.
    ''' </summary>
    Private Sub ForceCloseWindowlessPresentationsExcept(selectedPresentation As Presentation)
        Dim presentations As IList(Of Presentation) = Application.Presentations.ToList()
        For Each presentation In presentations
            If presentation.IsWindowless AndAlso Not ReferenceEquals(presentation, selectedPresentation) Then
                Try
                    Log.Info($"{LogPrefix} Closing hidden presentation {presentation.Name}")
                    presentation.CloseAndRelease()
                Catch ex As Exception
                    Log.Warning($"Exception thrown in PowerpointEngine while closing hidden presentation {presentation.Name}", ex)
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hands the base Engine the PowerPoint main window handle (Application.HWND), read through
    ''' Engine.PowerPoint.
    ''' </summary>
    Protected Overrides Function GetMainWindowHandle() As Integer
        Return Engine.PowerPoint.Application.HWND
    End Function

    ''' <summary>
    ''' Shows the arrange task pane without any checklist; the returned wrapper is what the caller
    ''' keeps, and Nothing comes back when the engine refuses to start or showing the pane throws.
    ''' </summary>
    Public Function TryToShowArrangePane(customPanes As CustomTaskPaneCollection) _
               As CustomTaskPaneCollectionWrapper Implements IPowerpointEngine.TryToShowArrangePane
        If Not PowerPointEngineStateManager.StartEngine() Then
            Return Nothing
        End If

        Try
            StatsTracker.TrackSingleAction(LorviLinActions.PPTArrange)
            Return ArrangeHostForm.ShowPane(customPanes)
        Catch ex As Exception
            HandleException(ex, "Arrange")
            Return Nothing
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Function

    ''' <summary>
    ''' Sorts the selected table ascending; CheckForShape makes the checks demand a shape selection
    ''' before TableSorter reads App.ActiveWindow.Selection.
    ''' </summary>
    Public Sub TryToSortTable() Implements IPowerpointEngine.TryToSortTable
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim App = Application

            Dim checklist = New PowerpointEngineCheckList(True, True) With {
                .CheckForShape = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(App, checklist)

            If Not result.CheckResult Then
                Return
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTTableSorter)
            TableSorter.SortAscending(App.ActiveWindow.Selection)

        Catch ex As Exception
            HandleException(ex, "Table Sorter")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub OpenSendWindow() Implements IPowerpointEngine.OpenSendWindow

        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            ' The send window is allowed from normal, outline and slide sorter views; any other
            ' active view fails the checks and ends the command before the window is built.
            Dim checklist = New PowerpointEngineCheckList(True, False) With {
                .CheckForActiveWindowView = New List(Of PpViewType) From {PpViewType.ppViewNormal, PpViewType.ppViewOutline, PpViewType.ppViewSlideSorter}
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ' The view model receives a new PdfMerger and the Application; StopEngine in Finally
            ' runs only after DisplayModal returns.
            Dim window = New SendAndFinalizeWindow(New Finalization.ViewModels.SendWindowViewModel(New PdfMerger, Application))
            ModalWindowDisplayer.DisplayModal(window)

        Catch ex As Exception
            HandleException(ex, "Send selected slides")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the global table-of-contents slide, but only in presentations whose TOC algorithm is
    ''' attached; others end with the not-supported message raised by ThrowIfNotAnLorviLinTemplate.
    ''' </summary>
    Public Sub TryInsertGlobalTocSlide() Implements IPowerpointEngine.TryInsertGlobalTocSlide

        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            ' Alerts are turned off before the checks, so every exit, including the early Return,
            ' passes through Finally where they are set back to ppAlertsAll, not to whatever level
            ' was active before.
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checklist = New PowerpointEngineCheckList(True, True) With {
                .CheckForNonEmptyPresentation = True,
                .CheckForActiveWindowView = New List(Of PpViewType) From {PpViewType.ppViewNormal, PpViewType.ppViewOutline, PpViewType.ppViewSlideSorter}
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ' Throws ImpossibleActionMessageException carrying this command's message when the TOC
            ' algorithm is missing; the Catch hands it to HandleException, so neither the stat nor
            ' the insertion happens.
            ThrowIfNotAnLorviLinTemplate(Messages.PowerPoint.InsertTableOfContentsNotSupported)
            StatsTracker.TrackSingleAction(LorviLinActions.PPTInsertTableOfContent)

            TocInterface.InsertGlobalTocSlide()

        Catch ex As Exception
            HandleException(ex, "Insert Global Toc Slide")
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            ' Collecting, waiting for finalizers, then collecting again is the usual way to let go
            ' of Office COM wrappers: objects whose finalizers ran in the first pass only become
            ' collectable in the second.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Can run standalone or inside another command: a caller that already started the engine
    ''' passes needToStartEngine = False, and then this method neither starts nor stops it, keeping
    ''' StartEngine and StopEngine paired.
    ''' </summary>
    Public Sub TryInsertSection(Optional ByVal insertLocation As Integer = -1,
                                Optional needToStartEngine As Boolean = True) Implements IPowerpointEngine.TryInsertSection

        If needToStartEngine AndAlso Not PowerPointEngineStateManager.StartEngine() Then
            Return
        End If

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checklist = New PowerpointEngineCheckList(True, True) With {
                .CheckForNonEmptyPresentation = True,
                .CheckForActiveWindowView = New List(Of PpViewType) From {PpViewType.ppViewNormal, PpViewType.ppViewOutline, PpViewType.ppViewSlideSorter}
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ThrowIfNotAnLorviLinTemplate(Messages.PowerPoint.InsertSectionNotSupported)
            StatsTracker.TrackSingleAction(LorviLinActions.PPTInsertSection)

            ' insertLocation is passed through unchanged, including the default -1.
            TocInterface.InsertSection(insertLocation)

        Catch ex As Exception
            HandleException(ex, "Insert Section")
        Finally
            ' StopEngine is paired with the StartEngine call made above; when the caller owns the
            ' engine it is left running.
            If needToStartEngine Then
                PowerPointEngineStateManager.StopEngine()
            End If
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            ' Com.GarbageCollect stands where other commands spell out the GC.Collect and
            ' WaitForPendingFinalizers calls.
            Com.GarbageCollect()
        End Try
    End Sub

    Public Sub TryInsertSubSectionSlide(outlinePressed As Boolean,
                                        toggleOutline As Action,
                                        Optional ByVal insertLocation As Integer = -1,
                                        Optional needToStartEngine As Boolean = True) Implements IPowerpointEngine.TryInsertSubSectionSlide

        ' Declared before Try so Finally can read it; it only becomes True after the insertion
        ' returned, so a refused check or any failure leaves the outline toggle alone.
        Dim needToTurnOffOutline As Boolean = False

        If needToStartEngine AndAlso Not PowerPointEngineStateManager.StartEngine() Then
            Return
        End If

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checklist = New PowerpointEngineCheckList(True, True) With {
                .CheckForNonEmptyPresentation = True,
                .CheckForActiveWindowView = New List(Of PpViewType) From {PpViewType.ppViewNormal, PpViewType.ppViewOutline, PpViewType.ppViewSlideSorter}
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ThrowIfNotAnLorviLinTemplate(Messages.PowerPoint.InsertSubSectionNotSupported)
            ' No stat is tracked for this command, unlike the section and global TOC insertions.
            TocInterface.InsertSubSectionSlide(insertLocation)

            ' toggleOutline is requested only when the outline was reported not pressed and the
            ' active TOC controller says no subsection has its own slide. Example: outlinePressed
            ' = False with SubSectionsHaveSlide() = False sets the flag; outlinePressed = True
            ' never does.
            If Not outlinePressed AndAlso Not TocControllerProvider.GetActiveController().SubSectionsHaveSlide() Then
                needToTurnOffOutline = True
            End If

        Catch ex As Exception
            HandleException(ex, "Insert SubSection")
        Finally
            If needToStartEngine Then
                PowerPointEngineStateManager.StopEngine()
            End If
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            Com.GarbageCollect()
            ' The toggle runs last, after the engine is stopped and alerts are restored, so the
            ' outline callback works outside this command's engine run.
            If needToTurnOffOutline Then
                toggleOutline.Invoke()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks the active presentation for an attached TOC algorithm. The While body throws on its
    ''' first pass when the algorithm is missing and is skipped when it is attached, so the loop
    ''' behaves as a single If.
    ''' </summary>
    Private Sub ThrowIfNotAnLorviLinTemplate(message As String)
        Dim pres = Application.ActivePresentation
        Dim tocAlgoIsAttached As Boolean = TOCalgorithm.IsAlgoAttachedToPres(pres)

        While Not tocAlgoIsAttached
            Throw New ImpossibleActionMessageException(message)
        End While
    End Sub

    ''' <summary>
    ''' Inserts a subsection for an existing slide without a divider; unlike the other TOC
    ''' insertions it skips the alert toggle, the view check, the template check, stat tracking and
    ''' garbage collection, while sharing the needToStartEngine pairing of TryInsertSection.
    ''' </summary>
    Public Sub TryInsertSubSectionWithoutDivider(presentationTocItem As IPresentationAsTocItem,
                                                 slideItem As SlideAsTocItem,
                                                 Optional needToStartEngine As Boolean = True) _
        Implements IPowerpointEngine.TryInsertSubSectionWithoutDivider

        If needToStartEngine AndAlso Not PowerPointEngineStateManager.StartEngine() Then
            Return
        End If

        Try
            Dim checklist = New PowerpointEngineCheckList(True, True) With {
                .CheckForNonEmptyPresentation = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            TocInterface.InsertSubSectionWithoutDivider(presentationTocItem, slideItem)

        Catch ex As Exception
            HandleException(ex, "Insert SubSection without divider")
        Finally
            If needToStartEngine Then
                PowerPointEngineStateManager.StopEngine()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the TOC outline pane and returns its wrapper; the value of TocInterface.OpenOutline is
    ''' computed before Finally restores alerts and collects garbage, so the pane already exists
    ''' when those run.
    ''' </summary>
    Public Function TryOpenOutline(panes As CustomTaskPaneCollection) _
        As CustomTaskPaneCollectionWrapper Implements IPowerpointEngine.TryOpenOutline
        If Not PowerPointEngineStateManager.StartEngine() Then Return Nothing

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone
            Dim checklist = New PowerpointEngineCheckList(True, True) With {
                .CheckForNonEmptyPresentation = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return Nothing
            End If

            ThrowIfNotAnLorviLinTemplate(Messages.PowerPoint.OutlineNotSupported)
            StatsTracker.TrackSingleAction(LorviLinActions.PPTOutline)
            Return TocInterface.OpenOutline(panes)

        Catch ex As Exception
            HandleException(ex, "Toc Outline")
            Return Nothing
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            Com.GarbageCollect()
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the TOC slides first and then the cross-references, which are updated through a
    ''' new TocProvider once RefreshSlides has returned; a failure in the refresh goes to
    ''' HandleException and skips the cross-reference update.
    ''' </summary>
    Public Sub TryRefreshToc() Implements IPowerpointEngine.TryRefreshToc
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checklist = New PowerpointEngineCheckList(True, True) With {
                .CheckForNonEmptyPresentation = True,
                .CheckForActiveWindowView = New List(Of PpViewType) From {PpViewType.ppViewNormal, PpViewType.ppViewOutline, PpViewType.ppViewSlideSorter}
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ThrowIfNotAnLorviLinTemplate(Messages.PowerPoint.RefreshNotSupported)
            StatsTracker.TrackSingleAction(LorviLinActions.PPTUpdateTableOfContent)

            TocInterface.RefreshSlides()

            'Update TOC cross references
            UpdaterInterface.UpdateCrossReferences(New TocProvider())

        Catch ex As Exception
            HandleException(ex, "Update Toc")
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            Com.GarbageCollect()
        End Try
    End Sub

    Public Sub TryToUpdateData() Implements IPowerpointEngine.TryToUpdateData
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        ' Declared as a nullable structure outside Try so Finally can reach it; it stays Nothing
        ' if the checks themselves throw, and result?.Release() then does nothing.
        Dim result? As PowerpointEngineCheckResult = Nothing
        Try
            ' Only normal and outline views are accepted here; slide sorter, allowed for the TOC
            ' commands, is rejected.
            Dim checklist = New PowerpointEngineCheckList(True, True) With {
                .CheckForHyperlinksOrShapeOrTable = True,
                .CheckForActiveWindowView = New List(Of PpViewType) From {PpViewType.ppViewNormal, PpViewType.ppViewOutline}
            }
            result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.Value.CheckResult Then
                Return
            End If
            StatsTracker.TrackSingleAction(LorviLinActions.PPTUpdate)

            Dim window As DocumentWindow = Application.ActiveWindow
            ' The selection wrapper is built from the active window's selection and is given that
            ' same window to display the update result.
            Dim selectedShapes As New PptSelectionWrapper(window.Selection)
            selectedShapes.UpdateSelectionAndDisplayResult(window)

        Catch ex As Exception
            HandleException(ex, "Update Excel Import")
        Finally
            PowerPointEngineStateManager.StopEngine()

            ' This is the only command in the class that releases its check result, and it does so
            ' after StopEngine and before the collections.
            result?.Release()

            GC.Collect()

            GC.WaitForPendingFinalizers()
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' AlignObjects.SpreadHeight takes no arguments and reads the selection itself; the checklist
    ''' only ensures shapes are selected before it runs.
    ''' </summary>
    Public Sub TrySpreadHeight() Implements IPowerpointEngine.TrySpreadHeight
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForShape = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTSpreadHeight)
            AlignObjects.SpreadHeight()
        Catch ex As Exception
            HandleException(ex, "Spread Height")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as TrySpreadHeight, spreading along the width instead.
    ''' </summary>
    Public Sub TrySpreadWidth() Implements IPowerpointEngine.TrySpreadWidth
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForShape = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTSpreadWidth)
            AlignObjects.SpreadWidth()
        Catch ex As Exception
            HandleException(ex, "Spread Width")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Applies the next available layout to result.SelectedSlides, the slides the checks gathered;
    ''' no stat is tracked.
    ''' </summary>
    Public Sub TryChangeSlideLayout() Implements IPowerpointEngine.TryChangeSlideLayout
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            SlideFormat.ApplyNextAvailableLayout(result.SelectedSlides)

        Catch ex As Exception
            HandleException(ex, "Change Slide Layout")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the link information window for the first link found in the selection; a selection
    ''' that passes the checks but holds no link raises ErrorMessageException with the
    ''' DataIsNoImport message, handled by the Catch.
    ''' </summary>
    Public Sub TryOpenExcelLinkInformationWindow() Implements IPowerpointEngine.TryOpenExcelLinkInformationWindow
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForHyperlinksOrShapeOrTable = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            Dim window As DocumentWindow = Application.ActiveWindow
            Dim selection As Selection = window.Selection

            ' FirstOrDefault keeps only the first link when several are selected and gives Nothing
            ' when there are none.
            Dim selectedLink As LorviLinLinkBase = New PptSelectionWrapper(selection).GetSelectedLinks().FirstOrDefault()

            If selectedLink Is Nothing Then
                Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.DataIsNoImport)
            End If

            Dim windowViewModel = New ExcelLinkInfoViewModel(selectedLink)
            Dim window2 = New ExcelLinkInfoWindow(windowViewModel)
            ModalWindowDisplayer.DisplayModal(window2)

        Catch ex As Exception
            HandleException(ex, "Launch Find The Source Form")
        Finally
            PowerPointEngineStateManager.StopEngine()
            GC.Collect()
            GC.WaitForPendingFinalizers()

            GC.Collect()
        End Try
    End Sub

    Public Sub TryGoToSourceIfUnique() Implements IPowerpointEngine.TryGoToSourceIfUnique
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForHyperlinksOrShapeOrTable = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTGoToSourceIfUnique)

            ' The user setting picks the path: with ExcelLinkManagerReplacesUpdateAll on,
            ' TryDisplaySource reports its outcome to a callback that resolves a
            ' GoToSourceIssueDisplayer from the kernel on each call and passes it the link, the
            ' number of sources found and the open result; otherwise
            ' DisplaySourceIfUniqueOrLaunchSourceFinder handles the selection by itself.
            If UserSettings.Instance.ExcelLinkManagerReplacesUpdateAll Then
                SourceFinder.TryDisplaySource(Application.ActiveWindow.Selection, Sub(link, nbSourceFound, openResult) NinjectKernel.Get(Of GoToSourceIssueDisplayer)().Handle(link, nbSourceFound, openResult))
            Else
                SourceFinder.DisplaySourceIfUniqueOrLaunchSourceFinder(Application.ActiveWindow.Selection)
            End If
        Catch ex As Exception
            HandleException(ex, "Launch Find The Source Form from Go To Source")
        Finally
            PowerPointEngineStateManager.StopEngine()
            GC.Collect()
            GC.WaitForPendingFinalizers()

            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the update-all window for the current selection; the checklist sets no flag beyond its
    ''' two constructor arguments.
    ''' </summary>
    Public Sub TryLaunchContentUpdater() Implements IPowerpointEngine.TryLaunchContentUpdater
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.LaunchContentUpdater)

            Dim window As DocumentWindow = Application.ActiveWindow
            Dim selectedShapes As New PptSelectionWrapper(window.Selection)
            ' The command comes from the kernel and is wrapped in a
            ' PowerPointExcelLinkManagerService, which is handed to the window.
            Dim openExcelLinkManagerCommand = NinjectKernel.Get(Of OpenExcelLinkManagerCommand)

            ' The window starts with an empty map from link to UpdateResultDetail.
            UpdateAllManager.OpenWindow(selectedShapes, New Dictionary(Of LorviLinLinkBase, UpdateResultDetail)(), New PowerPointExcelLinkManagerService(openExcelLinkManagerCommand))

        Catch ex As Exception
            HandleException(ex, "Content Update Form")
        Finally
            PowerPointEngineStateManager.StopEngine()
            GC.Collect()
            GC.WaitForPendingFinalizers()

            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the shape library pane; CheckForShape is explicitly False, so no shape selection is
    ''' demanded.
    ''' </summary>
    Public Overrides Function DisplayLibraryV2(settingsViewModelFactory As PowerPoint.Templates.UI.SettingsViewModelFactory) As CustomTaskPaneCollectionWrapper
        If Not PowerPointEngineStateManager.StartEngine() Then Return Nothing
        Try
            Dim checklist = New PowerpointEngineCheckList(True, False) With {
                .CheckForShape = False
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)
            If Not result.CheckResult Then
                Return Nothing
            End If
            StatsTracker.TrackSingleAction(LorviLinActions.LibShowPptLibrary)

            ' The load-time stat depends on SharedResourceDictionary.WpfTaxWasPaid: True selects
            ' PPTLibLoadTime, False selects PPTLibLoadTimeIncludingWPF; the chosen action is
            ' passed to the pane.
            Dim loadAction As LorviLinActions = If(SharedResourceDictionary.WpfTaxWasPaid, LorviLinActions.PPTLibLoadTime, LorviLinActions.PPTLibLoadTimeIncludingWPF)
            Return LibraryV2PaneHostForm.ShowPane(New PptApplication(Application), TaskPanes, settingsViewModelFactory, loadAction)
        Catch ex As Exception
            HandleException(ex, "Shape Library")
            Return Nothing
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Function

    ''' <summary>
    ''' Adds facing pages in one of two ways depending on the selection type: one per selected slide
    ''' when slides are selected, otherwise a single one at the insertion point after the first
    ''' selected slide.
    ''' </summary>
    Public Sub TryAddFacingPage() Implements IPowerpointEngine.TryAddFacingPage
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForNonEmptyPresentation = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTFacingAddFacingPage)

            Dim presentation As Presentation = Application.ActivePresentation
            Dim slides As Slides = presentation.Slides
            Dim window As DocumentWindow = Application.ActiveWindow

            ' With slides selected, each slide in the range gets a facing page at its own
            ' SlideIndex; the index is read on each pass, after earlier calls have run.
            If window.Selection.Type = PpSelectionType.ppSelectionSlides Then
                Dim slideRange As SlideRange = ToolsPpt.GetActiveSlidesOrNothing(Application)
                ' An empty range shows the no-slide message and returns; the Return still passes
                ' through Finally, so the engine is stopped.
                If slideRange Is Nothing Then
                    UserDialog.ShowMsgBox(Messages.PowerPoint.NoSlideSelected,
                                          MsgBoxStyle.Exclamation Or MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground,
                                          Messages.Instance.Common.TitleActionImpossible)
                    Return
                End If
                For Each slide As Slide In slideRange
                    PrintInterface.AddFacingPage(presentation, slide.SlideIndex)
                Next
            Else
                ' -1 from GetInsertionLocationAfterFirstSelectedSlide marks a view without a
                ' usable insertion point and is answered with the wrong-view message.
                Dim locationInsertion As Integer = ToolsPpt.GetInsertionLocationAfterFirstSelectedSlide(window)
                If locationInsertion = -1 Then
                    UserDialog.ShowMsgBox(Messages.PowerPoint.WrongPptView,
                                          MsgBoxStyle.Exclamation Or MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground,
                                          Messages.Instance.Common.TitleActionImpossible)
                    Return
                End If

                ' On success the slide at the insertion index is selected; for example a location
                ' of 4 selects slides(4). When AddFacingPage returns False the selection is left
                ' as it was.
                If PrintInterface.AddFacingPage(presentation, locationInsertion) Then
                    Dim slide As Slide = slides(locationInsertion)
                    slide.Select()
                End If
            End If

        Catch ex As Exception
            HandleException(ex, "Add Facing")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a shape style from the single selected shape or text; TryCreateFrom returning
    ''' Nothing ends the command quietly with nothing added or tracked.
    ''' </summary>
    Public Sub TryAddShapeStyle(shapeStyleRepository As IShapeStyleRepository) Implements IPowerpointEngine.TryAddShapeStyle
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False) With {
                .CheckForSlideSelected = True,
                .CheckForSingleShapeOrText = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            Dim styleCreator = ShapeStyleCreator.TryCreateFrom(result.SelectionRanges, shapeStyleRepository)
            If styleCreator Is Nothing Then
                Return
            End If

            ' After the style is stored, table styles are flagged out of date before
            ' DispatchEventIfNeeded is called, so the dispatch sees the new flag.
            shapeStyleRepository.AddFrom(styleCreator)
            Dim styleStatTracker = New StyleStatTracker
            styleStatTracker.TrackCreateStyleStat()

            TemplatesAndStylesChangeHandler.Instance.SignalPowerPointTableStylesOutOfDate()
            TemplatesAndStylesChangeHandler.Instance.DispatchEventIfNeeded()
        Catch ex As Exception
            HandleException(ex, "Add Shape Style")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as TryAddShapeStyle with CustomShapeCreator, but without the style stat tracking.
    ''' </summary>
    Public Sub TryAddCustomShapeStyle(shapeStyleRepository As IShapeStyleRepository) Implements IPowerpointEngine.TryAddCustomShapeStyle
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False) With {
                .CheckForSlideSelected = True,
                .CheckForSingleShapeOrText = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            Dim styleCreator = CustomShapeCreator.TryCreateFrom(result.SelectionRanges, shapeStyleRepository)
            If styleCreator Is Nothing Then
                Return
            End If

            shapeStyleRepository.AddFrom(styleCreator)

            TemplatesAndStylesChangeHandler.Instance.SignalPowerPointTableStylesOutOfDate()
            TemplatesAndStylesChangeHandler.Instance.DispatchEventIfNeeded()
        Catch ex As Exception
            HandleException(ex, "Add Custom Shape")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the table styles manager on the passed view model with no checklist; StopEngine runs
    ''' once SaferShowDialogWithOwner returns.
    ''' </summary>
    Public Sub TryDisplayTableStylesManagerWindow(tableStylesManagerWindowViewModel As TableStylesManagerWindowViewModel) Implements IPowerpointEngine.TryDisplayTableStylesManagerWindow
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            StatsTracker.TrackSingleAction(LorviLinActions.PPTOpenTableStylesManager)

            Dim window = New TableStylesManagerWindow(tableStylesManagerWindowViewModel)
            window.SaferShowDialogWithOwner()
        Catch ex As Exception
            HandleException(ex, "Table Styles Manager Window")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Same as the table styles manager, for custom shapes and without stat tracking.
    ''' </summary>
    Public Sub TryDisplayCustomShapesManagerWindow(customShapesManagerWindowViewModel As CustomShapesManagerWindowViewModel) Implements IPowerpointEngine.TryDisplayCustomShapesManagerWindow
        If Not PowerPointEngineStateManager.StartEngine() Then Return
        Try
            Dim window = New CustomShapesManagerWindow(customShapesManagerWindowViewModel)
            window.SaferShowDialogWithOwner()
        Catch ex As Exception
            HandleException(ex, "Custom Shapes Manager Window")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the delete window on the repository after tracking the stat, with no checklist.
    ''' </summary>
    Public Sub TryDisplayDeleteShapeStyleWindow(shapeStyleRepository As IShapeStyleRepository) Implements IPowerpointEngine.TryDisplayDeleteShapeStyleWindow
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            StatsTracker.TrackSingleAction(LorviLinActions.PPTDeleteShapeStyleWindow)

            Dim window = New DeleteShapeStyleWindow(shapeStyleRepository)
            window.SaferShowDialogWithOwner()
        Catch ex As Exception
            HandleException(ex, "Delete Shape Style Window")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Applies a shape style to the selection, for real or as a preview; startUndoEntry goes
    ''' straight to StartEngine. False comes back when the engine refuses, the checks fail or a
    ''' preview cannot be shown.
    ''' </summary>
    Public Function TryApplyShapeStyle(shapeStyle As IShapeStyle,
                                       startUndoEntry As Boolean,
                                       isPreview As Boolean) As Boolean _
        Implements IPowerpointEngine.TryApplyShapeStyle

        If Not PowerPointEngineStateManager.StartEngine(startUndoEntry) Then
            Return False
        End If

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True,
                .CheckForShapeOrText = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return False
            End If

            Dim styleApplier = ShapeStyleOperatorCreator.CreateFrom(shapeStyle, result.SelectionRanges)

            ' CreateFrom gives Nothing when no applier fits the style and selection ranges; a
            ' preview answers False silently, a real apply raises CouldNotApplyStyle formatted
            ' with the style name.
            If styleApplier Is Nothing Then
                If isPreview Then
                    Return False
                End If

                Throw New ErrorMessageException(String.Format(Messages.PowerPoint.ShapeManipulation.Formatting.CouldNotApplyStyle, shapeStyle.Name))
            End If

            If isPreview Then
                ' A preview is not shown when the selection holds non-empty text; the caller gets
                ' False and nothing is changed.
                If result.SelectionRanges.IsSelectionNonEmptyText Then
                    Return False
                End If

                styleApplier.ApplyPreviewTo(result.Selection)
            Else
                styleApplier.ApplyTo(result.Selection)
            End If

            ' The stat tracker receives the applier together with the isPreview flag.
            Dim styleStatTracker = New StyleStatTracker
            styleStatTracker.TrackApplyStyleStat(styleApplier, isPreview)

        Catch ex As Exception
            HandleException(ex, "Apply Shape Style")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Applies a table style to the selected tables, or inserts a sample table when no shape is
    ''' selected; startUndoEntry goes straight to StartEngine.
    ''' </summary>
    Public Function TryApplyTableStyle(tableStyle As TableStyle, startUndoEntry As Boolean) As Boolean Implements IPowerpointEngine.TryApplyTableStyle
        If Not PowerPointEngineStateManager.StartEngine(startUndoEntry) Then
            Return False
        End If

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return False
            End If

            ' A selection whose type is Unknown is logged and answered with CouldNotApplyStyle
            ' naming the table style.
            If result.SelectionRanges.Type = SelectionRangesType.Unknown Then
                Log.Info($"Tried to apply shape styles on a selection of type {result.SelectionRanges.Type}")
                Throw New ErrorMessageException(String.Format(Messages.PowerPoint.ShapeManipulation.Formatting.CouldNotApplyStyle, tableStyle.Name))
            End If

            ' With no shapes selected a sample table is inserted and styled, and a Nothing
            ' insertion returns False. Example: three selected shapes with one table style only
            ' that table; the other two are skipped by IsTable.
            If result.Selection.SaferShapes.Count = 0 Then
                Dim insertedSampleElement = New TableInserter().TryInsertSampleElement()
                If insertedSampleElement Is Nothing Then
                    Return False
                End If
                tableStyle.ApplyTo(insertedSampleElement)
            Else
                Dim selectedShapes = result.Selection.SaferShapes
                selectedShapes.Where(Function(s) s.IsTable).ForEach(Sub(t) tableStyle.ApplyTo(t))
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTApplyTableStylesDropdown)

        Catch ex As Exception
            HandleException(ex, "Apply Shape Style")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reverts the last shape style application with StartEngine(False) as the undo-entry flag;
    ''' there is no Catch, so an exception from Undo reaches the caller after StopEngine has run.
    ''' </summary>
    Public Sub UndoApplyShapeStyle() Implements IPowerpointEngine.UndoApplyShapeStyle
        If Not PowerPointEngineStateManager.StartEngine(False) Then Return

        Try
            ShapeStyleApplier.Undo()
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the current styles of the selected shapes before a preview. Problems are reported by
    ''' throwing: a refused engine raises a plain Exception and failed checks raise
    ''' SelectionIsUnfitForPreviewException with the check's ErrorMessage; the checks get False as
    ''' their third argument.
    ''' </summary>
    Public Sub SaveOriginalShapeStylesBeforePreview() Implements IPowerpointEngine.SaveOriginalShapeStylesBeforePreview
        If Not PowerPointEngineStateManager.StartEngine(False) Then
            Throw New Exception()
        End If

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False) With {
                .CheckForSlideSelected = True,
                .CheckForShapeOrText = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList, False)

            If Not result.CheckResult Then
                Throw New SelectionIsUnfitForPreviewException(result.ErrorMessage)
            End If

            ' The cache maps each selected Shape to its serialized ShapeStyle.
            StorageShapeCache.OriginalShapeStyles = ShapeStyleSerializer.CreateFromShapeRange(result.SelectedShapes)
        Catch ex As Exception
            ' On any failure the cache is reset to an empty map before rethrowing, so originals
            ' from an earlier preview are not kept.
            StorageShapeCache.OriginalShapeStyles = New Dictionary(Of Shape, ShapeStyle)
            ' The exception from ex.Capture() is thrown to the caller; StopEngine still runs in
            ' Finally.
            Throw ex.Capture()
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Clears the preview storage shapes without starting the engine; a failure goes to
    ''' HandleException with False as its third argument.
    ''' </summary>
    Public Sub DeleteShapeStylesStorageShapes() Implements IPowerpointEngine.DeleteShapeStylesStorageShapes
        Try
            StorageShapeCache.DeleteAndClear()
        Catch ex As Exception
            HandleException(ex, "DeleteShapeStylesStorageShapes", False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the print version of a non-empty presentation through PrintInterface.
    ''' </summary>
    Public Sub TryGetPrintVersion() Implements IPowerpointEngine.TryGetPrintVersion
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False) With {
                .CheckForNonEmptyPresentation = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTFacingCreatePrintVersion)
            PrintInterface.GetPrintVersion(Application)

        Catch ex As Exception
            HandleException(ex, "Create print version")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the proofing language on the selected shapes and slides; True means it was applied,
    ''' False covers a refused engine, failed checks and any exception.
    ''' </summary>
    Public Function TryChangeLanguage(lang As MsoLanguageID) As Boolean Implements IPowerpointEngine.TryChangeLanguage
        If Not PowerPointEngineStateManager.StartEngine() Then Return False

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With
            {
                .CheckForSlideOrShapeSelected = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return False
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTChangeSpellChecking)
            Dim pres = Engine.PowerPoint.Application.ActivePresentation
            ToolsPpt.PresentationLanguage.ChangeLanguage(pres, result.SelectedShapes, result.SelectedSlides, lang)

            ' A second stat carries the chosen language as metadata, apart from the change action
            ' tracked above.
            Dim LangMetadata = New LanguagesMetadata(lang)
            StatsTracker.TrackSingleAction(LorviLinActions.PPTLanguageSet, LangMetadata)

        Catch ex As Exception
            HandleException(ex, "Change Language")
            Return False
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Creates a presentation from the default template without any checklist; the template list
    ''' decides whether that is possible.
    ''' </summary>
    Public Sub AddPresentationFromDefaultTemplate() Implements IPowerpointEngine.AddPresentationFromDefaultTemplate
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            StatsTracker.TrackSingleAction(LorviLinActions.PPTInsertTemplate)
            Dim templateListDefault As TemplateListDefault = TemplateList.GetInstance.GetTemplateListDefault()
            templateListDefault.CreatePresentationFromDefaultTemplateIfPossible(Application.Presentations)
        Catch ex As Exception
            HandleException(ex, "AddPresentationFromDefaultTemplate")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub TryCreatePresentationFromTemplate(template As PowerpointToolbox.Templates.Template) _
        Implements IPowerpointEngine.TryCreatePresentationFromTemplate
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(False, False)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            ' Dynamic templates open the template wizard and track no stat here; other templates
            ' track PPTInsertTemplate and create the presentation directly.
            If template.IsDynamic Then
                Dim dynamicTemplateFromLibrary = DynamicTemplateForInsertion.From(template)
                Dim wizardController = DynamicTemplateInserter.GetWizardController(dynamicTemplateFromLibrary)
                wizardController.DisplayTemplateWizard()
            Else
                StatsTracker.TrackSingleAction(LorviLinActions.PPTInsertTemplate)
                template.CreateNewPresentation()
            End If

        Catch ex As Exception
            HandleException(ex, "Create Pres from Template")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub TryOpenTemplateManager(templateManagerViewModel As PowerpointToolbox.Templates.UI.TemplateManagerViewModel) _
        Implements IPowerpointEngine.TryOpenTemplateManager
        ' The role check comes before StartEngine, so a user who is neither admin nor integrator
        ' leaves without the engine being started or stopped.
        If Not FeatureManager.GetInstance().IsAdminOrIntegrator() Then
            Return
        End If

        If Not PowerPointEngineStateManager.StartEngine() Then
            Return
        End If

        Try

            Dim checklist = New PowerpointEngineCheckList(False, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            Dim window = New PowerPoint.Templates.UI.TemplateManagerWindow(templateManagerViewModel)
            window.SaferShowDialogWithOwner()

        Catch ex As Exception
            HandleException(ex, "Manage Templates")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the smart painter pane and returns its wrapper, or Nothing on a refused start or an
    ''' error.
    ''' </summary>
    Public Function TryLaunchSmartPainter() As CustomTaskPaneCollectionWrapper Implements IPowerpointEngine.TryLaunchSmartPainter
        If Not PowerPointEngineStateManager.StartEngine() Then Return Nothing

        Try
            StatsTracker.TrackSingleAction(LorviLinActions.PPTSmartPainter)
            Return SmartPainterHostForm.ShowPane(Application, TaskPanes)
        Catch ex As Exception
            HandleException(ex, "Smart painter")
            Return Nothing
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Function

    ''' <summary>
    ''' Applies the painter to the passed selection without any checklist, passing False as the
    ''' undo-entry flag.
    ''' </summary>
    Public Sub TryApplySmartPainter(sel As Selection) Implements IPowerpointEngine.TryApplySmartPainter
        If Not PowerPointEngineStateManager.StartEngine(False) Then Return

        Try
            SmartPainterHostForm.ApplyToSelection(sel)
        Catch ex As Exception
            HandleException(ex, "Smart painter, Apply")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub ApplyParagraphStyle(style As ParagraphStyle) _
        Implements IPowerpointEngine.ApplyParagraphStyle
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checklist = New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True,
                .CheckForShapeOrText = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)
            If Not result.CheckResult Then
                Return
            End If
            ' The copier is wrapped innermost-first: LinkPreserver around ParagraphStyleCopier,
            ' then FontStylePreserver, then FontBaselineOffsetPreserver outermost, with
            ' AlwaysParagraphCompatible as the compatibility rule; reordering the nesting changes
            ' which preserver acts first.
            Dim inserter = New SpecificParagraphInserter(New FontBaselineOffsetPreserver(
                                                         New FontStylePreserver(
                                                         New LinkPreserver(
                                                         New ParagraphStyleCopier()))),
                                                         New AlwaysParagraphCompatible(), style)
            ' ApplyWithBackup works on the selection ranges from the checks; the stat is tracked
            ' only after it returns normally.
            inserter.ApplyWithBackup(result.SelectionRanges)
            StatsTracker.TrackSingleAction(LorviLinActions.PPTApplyParagraphStyle)

        Catch ex As Exception
            HandleException(ex, "Add Custom Bullet Points")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try

    End Sub

    ''' <summary>
    ''' Opens the presentation options pane, passing tabToSelect through when given; the template
    ''' check limits it to presentations with the TOC algorithm attached.
    ''' </summary>
    Public Sub OpenPresentationOptionsPane(Optional ByVal tabToSelect As String = Nothing) _
        Implements IPowerpointEngine.OpenPresentationOptionsPane
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checklist = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ThrowIfNotAnLorviLinTemplate(Messages.PowerPoint.PresentationOptionsPaneNotSupported)
            PresentationOptionsPaneHostForm.ShowPane(tabToSelect)
        Catch ex As Exception
            HandleException(ex, "Open Toc options window")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub SlideCheck() Implements IPowerpointEngine.SlideCheck
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            ' Both this command and DisplayNotificationIfOutdatedSlidesFound read
            ' SlideCheckProcessor.Checklist, so they share the same requirements.
            Dim checklist = SlideCheckProcessor.Checklist

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            SlideCheckPaneHostForm.ShowPane()
        Catch ex As Exception
            HandleException(ex, "Slide Check")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub DisplayNotificationIfOutdatedSlidesFound(presentation As Presentation, userNotifyingCheck As IUserNotifyingCheck) Implements IPowerpointEngine.DisplayNotificationIfOutdatedSlidesFound
        ' OrElse short-circuits: StartEngine is called only after the branding feature is on, the
        ' presentation still exists and is not temporary. When the first part already returns, the
        ' engine was never started and there is nothing to stop.
        If Not (FeatureManager.GetInstance().IsFeatureActive(Features.Branding) AndAlso presentation.StillExists() AndAlso Not presentation.IsTemporaryPresentation()) OrElse Not PowerPointEngineStateManager.StartEngine() Then
            Return
        End If

        Try
            Dim checklist = SlideCheckProcessor.Checklist

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist, False)

            If Not result.CheckResult Then
                Return
            End If

            ' Presentations without a non-minimized window get no notification.
            If Not presentation.HasNonMinimizedWindow() Then
                Return
            End If

            ' The check runs on a thread-pool task, so it continues after Finally has stopped the
            ' engine, and exceptions inside it never reach this Catch.
            Task.Run(Sub() userNotifyingCheck.CheckAndNotifyUser())
        Catch ex As Exception
            HandleException(ex, "DisplayNotificationIfOutdatedSlidesFound", False)
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Freezes through Freezer with the Application; a single GC.Collect follows StopEngine.
    ''' </summary>
    Public Sub TryToFreeze() Implements IPowerpointEngine.TryToFreeze
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If

            Freezer.Freeze(Application)

        Catch ex As Exception
            HandleException(ex, "Freezer")
        Finally
            PowerPointEngineStateManager.StopEngine()
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of TryToFreeze with the same slide check and no collection afterwards.
    ''' </summary>
    Public Sub TryToUnFreezeSelectedSlide() Implements IPowerpointEngine.TryToUnFreezeSelectedSlide
        If Not PowerPointEngineStateManager.StartEngine() Then Return
        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If

            Freezer.UnFreeze(Application)

        Catch ex As Exception
            HandleException(ex, "TryToUnFreezeSelectedSlide")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the selected shapes as a tombstone. Canceled comes back for a refused engine or failed
    ''' checks, Failure after any exception, otherwise whatever SaveAsTombstone reports.
    ''' </summary>
    Public Function TryInsertTombstoneIntoDatabase() As OperationResult Implements IPowerpointEngine.TryInsertTombstoneIntoDatabase
        If Not PowerPointEngineStateManager.StartEngine() Then Return OperationResult.Canceled

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForShapeOrText = True
            }

            Dim result As PowerpointEngineCheckResult = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return OperationResult.Canceled
            End If

            Dim selectedShapes As ShapeRange = result.SelectedShapes
            Return InsertEditTombstone.SaveAsTombstone(selectedShapes)
        Catch ex As Exception
            HandleException(ex, "TryInsertTombstoneIntoDatabase")
            Return OperationResult.Failure
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Function

    Public Function TryUpdateTombstone(tombstone As PreviewTombstone) As OperationResult Implements IPowerpointEngine.TryUpdateTombstone
        If Not PowerPointEngineStateManager.StartEngine() Then Return OperationResult.Canceled

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True)
            Dim result As PowerpointEngineCheckResult = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return OperationResult.Canceled
            End If

            Dim window As DocumentWindow = Application.ActiveWindow
            Dim selection As Selection = window.Selection

            Dim selectedShapes As ShapeRange = Nothing
            ' Only shape and text selections supply shapes; with slides or nothing selected,
            ' EditTombstone receives Nothing.
            If selection.Type = PpSelectionType.ppSelectionShapes OrElse selection.Type = PpSelectionType.ppSelectionText Then
                selectedShapes = selection.SaferShapeRange()
            End If

            Return InsertEditTombstone.EditTombstone(tombstone, selectedShapes)
        Catch ex As Exception
            HandleException(ex, "TryUpdateTombstone")
            Return OperationResult.Failure
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Function

    Public Sub TryEditTombstoneDatabaseSettings() Implements IPowerpointEngine.TryEditTombstoneDatabaseSettings
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(False, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If

            ' Opens the tombstone database settings once the basic checks pass.
            PowerpointToolbox.Tombstone.Settings.Settings.EditDatabaseSettings()
        Catch ex As Exception
            HandleException(ex, "TryEditTombstoneDatabaseSettings")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub OpenImportWindow(isRibbonActivated As Boolean) _
        Implements IPowerpointEngine.OpenImportWindow
        ' The Power BI link feature flag is checked before InvokeWithEngine is reached.
        If Not FeatureManager.GetInstance().IsFeatureActive(Features.PowerBiLink) Then
            Return
        End If

        Engine.PowerPoint.InvokeWithEngine(Sub()
                                               ' isRibbonActivated is tested inside the action
                                               ' handed to InvokeWithEngine, so when it is False
                                               ' the action returns without opening anything.
                                               If Not isRibbonActivated Then
                                                   Return
                                               End If
                                               PowerBiRibbonManager.GetInstance().OpenImportWindow()
                                           End Sub, New PowerpointEngineCheckList(False, True))
    End Sub

    Public Sub OpenPbiUpdatePane(isRibbonActivated As Boolean) _
        Implements IPowerpointEngine.OpenPbiUpdatePane
        If Not FeatureManager.GetInstance().IsFeatureActive(Features.PowerBiLink) Then
            Return
        End If

        ' Same gate and action shape as OpenImportWindow, opening the update pane instead.
        Engine.PowerPoint.InvokeWithEngine(Sub()
                                               If Not isRibbonActivated Then
                                                   Return
                                               End If
                                               PowerBiRibbonManager.GetInstance().OpenUpdatePane()
                                           End Sub, New PowerpointEngineCheckList(False, True))
    End Sub

    ''' <summary>
    ''' Shows the cross-referencing pane for presentations with the TOC algorithm attached; others
    ''' get the CrossReferencesNotSupported message.
    ''' </summary>
    Public Function ShowCrossReferencing() As CustomTaskPaneCollectionWrapper Implements IPowerpointEngine.ShowCrossReferencing
        If Not PowerPointEngineStateManager.StartEngine() Then
            Return Nothing
        End If

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False) With {
                .CheckForShape = False
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return Nothing
            End If

            ThrowIfNotAnLorviLinTemplate(Messages.PowerPoint.CrossReferencesNotSupported)

            StatsTracker.TrackSingleAction(LorviLinActions.PPTShowCrossReferencingPane)
            Return (CrossReferencingPaneHostForm.ShowPane(New PptApplication(Application), TaskPanes))

        Catch ex As Exception
            HandleException(ex, "ShowCrossReferencing")
            Return Nothing
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Function

    ''' <summary>
    ''' Shows the new outline pane; it shares the OutlineNotSupported message and the PPTOutline
    ''' stat with TryOpenOutline.
    ''' </summary>
    Public Function ShowNewOutlinePane() As CustomTaskPaneCollectionWrapper Implements IPowerpointEngine.ShowNewOutlinePane
        If Not PowerPointEngineStateManager.StartEngine() Then
            Return Nothing
        End If

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False) With {
                .CheckForShape = False
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return Nothing
            End If

            ThrowIfNotAnLorviLinTemplate(Messages.PowerPoint.OutlineNotSupported)

            StatsTracker.TrackSingleAction(LorviLinActions.PPTOutline)
            Return NewOutlinePaneHostForm.ShowPane(New PptApplication(Application), TaskPanes)

        Catch ex As Exception
            HandleException(ex, "ShowNewOutlinePane")
            Return Nothing
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Function

    ''' <summary>
    ''' Opens the finalize window, whose view model gets a PdfMerger, a LocalPathBrowser and the
    ''' Application; StopEngine runs after DisplayModal returns.
    ''' </summary>
    Public Sub OpenFinalizeWindow() Implements IPowerpointEngine.OpenFinalizeWindow
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checklist = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            Dim localPathBrowser = New LocalPathBrowser()
            Dim window = New SendAndFinalizeWindow(New Finalization.ViewModels.FinalizeWindowViewModel(New PdfMerger, localPathBrowser, Application))
            ModalWindowDisplayer.DisplayModal(window)
        Catch ex As Exception
            HandleException(ex, "OpenFinalizeWindow")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub TryInsertGifEverywhere() Implements IPowerpointEngine.TryInsertGifEverywhere
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False) With {
                .CheckForSlideSelected = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If

            ' Calls GifInserter once a slide is selected.
            GifInserter.InsertGifsInSlideAndShow()
        Catch ex As Exception
            HandleException(ex, "TryInsertGifEverywhere")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the insert guides dialog directly: no engine start, no checks and no Catch, so any
    ''' exception reaches the caller.
    ''' </summary>
    Public Sub DisplayInsertGuidesWindow() Implements IPowerpointEngine.DisplayInsertGuidesWindow
        Dim window As New InsertGuidesWindow With {
                .DataContext = New InsertGuides.InsertGuidesViewModel()
            }
        window.SaferShowDialogWithOwner()
    End Sub

    Public Sub TrySendShapesToSlideMask() Implements IPowerpointEngine.TrySendShapesToSlideMask
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False) With {
                .CheckForSlideSelected = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If

            ' Calls FreezeShapes.FreezeSelectedShapes once a slide is selected;
            ' TryRestoreShapesIntoSlide calls UnfreezeShapes behind the same check.
            FreezeShapes.FreezeSelectedShapes()
        Catch ex As Exception
            HandleException(ex, "TrySendShapesToSlideMask")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub TryRestoreShapesIntoSlide() Implements IPowerpointEngine.TryRestoreShapesIntoSlide
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False) With {
                .CheckForSlideSelected = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If

            ' Counterpart of TrySendShapesToSlideMask.
            FreezeShapes.UnfreezeShapes()
        Catch ex As Exception
            HandleException(ex, "TryRestoreShapesIntoSlide")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub ImportExcelStyles(excelTableStyleImporter As ExcelTableStyleImporter) _
        Implements IPowerpointEngine.ImportExcelStyles
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checklist = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ' The importer reports through a toaster displayer resolved from the kernel at call
            ' time.
            excelTableStyleImporter.ImportWithNotifications(NinjectKernel.Get(Of IToasterDisplayer))
        Catch ex As Exception
            HandleException(ex, "ImportExcelStyles")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub AnonymizePresentation() Implements IPowerpointEngine.AnonymizePresentation
        ' True is passed explicitly as the undo-entry flag.
        If Not PowerPointEngineStateManager.StartEngine(True) Then
            Return
        End If

        Try
            Dim checklist = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)
            If Not result.CheckResult Then
                Return
            End If

            Dim reporter As IReporter = NinjectKernel.Get(Of IReporter)
            ' Using disposes the anonymizer even when Anonymize throws, before the Catch runs.
            Using anonymizer = New Anonymizer(reporter)
                anonymizer.Anonymize(Application.ActivePresentation)
            End Using

        Catch ex As Exception
            HandleException(ex, "AnonymizePresentation")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try

    End Sub

    ''' <summary>
    ''' Resumes TOC customization with alerts off and a double collection afterwards, as in
    ''' TryInsertGlobalTocSlide, but without the template check.
    ''' </summary>
    Public Sub TryResumeTocEdition() Implements IPowerpointEngine.TryResumeTocEdition
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checklist = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            TocInterface.ResumeTocCustomization()

        Catch ex As Exception
            HandleException(ex, "Resume toc edition")
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try

    End Sub

    Public Sub TryConvertFactSetLinks() Implements IPowerpointEngine.TryConvertFactSetLinks
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            ' The migrator works on the active presentation with the picture appearance from the
            ' effective export settings.
            Dim migrator = New FactSetMigrator(Application.ActivePresentation, EffectiveSettings.Instance.GetExportPictureAppearance())
            migrator.Migrate()

        Catch ex As Exception
            HandleException(ex, "Convert fact set links")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub TryDeleteFactSetConversionResults() Implements IPowerpointEngine.TryDeleteFactSetConversionResults
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, False)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            ' Deletes all migration result shapes from the active presentation.
            MigrationResult.DeleteAllResultShapes(Application.ActivePresentation)

        Catch ex As Exception
            HandleException(ex, "Delete fact set migration results")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Function TryDisplayTombstonePane(panes As CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper _
        Implements IPowerpointEngine.TryDisplayTombstonePane
        If Not PowerPointEngineStateManager.StartEngine() Then
            Return Nothing
        End If

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return Nothing
            End If

            StatsTracker.TrackSingleAction(LorviLinActions.PPTShowTombstoneLibrary)
            ' The tombstone pane is built on the passed pane collection, not on TaskPanes.
            Return (PowerpointToolbox.Tombstone.Pane.TombstonePaneHostForm.ShowTombstonePane(panes))

        Catch ex As Exception
            HandleException(ex, "Display Tombstone Pane")
            Return Nothing
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Function

    Public Sub TryApplyMasterFormat() Implements IPowerpointEngine.TryApplyMasterFormat
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True,
                .CheckForShapeOrText = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If


            ' The applier is built from the selection ranges and applied to those same ranges; the
            ' stat is tracked only after it returns.
            Dim styleApplier = ShapeStyleOperatorCreator.CreateMasterFormatApplierFrom(result.SelectionRanges)
            styleApplier.ApplyMasterFormatTo(result.SelectionRanges)
            StatsTracker.TrackSingleAction(LorviLinActions.PPTApplyMasterFormat)

        Catch ex As Exception
            HandleException(ex, "Apply Master Format")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the TOC settings with alerts off, restoring them and collecting twice in Finally.
    ''' </summary>
    Public Sub TryOpenTocSettings() Implements IPowerpointEngine.TryOpenTocSettings
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checkList = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            TocInterface.TryOpenTocSettings()
        Catch ex As Exception
            HandleException(ex, "Edit Toc")
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    Public Sub TryShowSlideConverterPane(slideConverterPaneViewModel As SlideConverterPaneViewModel) Implements IPowerpointEngine.TryShowSlideConverterPane
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForSlideSelected = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If


            ' The pane is shown with the passed view model once a slide is selected.
            SlideConverterPaneHostForm.ShowPane(slideConverterPaneViewModel)

        Catch ex As Exception
            HandleException(ex, "Migrate Slide")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub ZalderenConvertSlide() Implements IPowerpointEngine.ZalderenConvertSlide
        If Not PowerPointEngineStateManager.StartEngine() Then Return
        Try
            Dim checkList = New PowerpointEngineCheckList(True, True) With {
                .CheckForNonEmptyPresentation = True
            }

            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            ' Runs the automatic slide converter on the application once the presentation is known
            ' to be non-empty.
            ZalderenAutoSlideConverter.Apply(Application)
        Catch ex As Exception
            HandleException(ex, "ZALDEREN Convert Slide")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub CopyTocOptions() Implements IPowerpointEngine.CopyTocOptions
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            ' Copying sets only the first checklist flag; PasteTocOptions below sets both.
            Dim checklist = New PowerpointEngineCheckList(True, False)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            TocInterface.CopyOptions()
        Catch ex As Exception
            HandleException(ex, "Copy TOC options")
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            Com.GarbageCollect()
        End Try
    End Sub

    Public Sub PasteTocOptions() Implements IPowerpointEngine.PasteTocOptions
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checklist = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ' Counterpart of CopyTocOptions, with alerts off and restored in Finally.
            TocInterface.PasteOptions()

        Catch ex As Exception
            HandleException(ex, "Paste TOC Options")
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            Com.GarbageCollect()
        End Try
    End Sub

    Public Sub GenerateStandardLayouts() Implements IPowerpointEngine.GenerateStandardLayouts
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checklist = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ' Creates the standard layouts through SlideMasterTools with alerts off; the handler
            ' label is shared with PasteTocOptions.
            SlideMasterTools.CreateStandardlayouts()

        Catch ex As Exception
            HandleException(ex, "Paste TOC Options")
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            Com.GarbageCollect()
        End Try
    End Sub

    Public Sub CreateSampleDocument(tableStyleService As ITableStyleService, shapeStyleRepository As IShapeStyleRepository) _
        Implements IPowerpointEngine.CreateSampleDocument
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checklist = New PowerpointEngineCheckList(True, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            Dim localPathBrowser = New LocalPathBrowser()
            ' The sample document dialog receives the table style service and shape style
            ' repository through its view model.
            Dim sampleDocument = New SampleDocument(New SampleDocumentViewModel(localPathBrowser, tableStyleService, shapeStyleRepository))
            sampleDocument.SaferShowDialogWithOwner()
        Catch ex As Exception
            HandleException(ex, "CreateSampleDocument")
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            Com.GarbageCollect()
        End Try
    End Sub

    Public Sub DisplayChangeColor() Implements IPowerpointEngine.DisplayChangeColor
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checklist = New PowerpointEngineCheckList(False, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ' Launches the PowerPoint color replacement once the checks pass.
            Dim replacer = New PowerPointColorReplacer()
            replacer.LaunchReplace()

        Catch ex As Exception
            HandleException(ex, "DisplayChangeColorInWorkbook")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub


    Public Sub AddCustomColors() Implements IPowerpointEngine.AddCustomColors
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checklist = New PowerpointEngineCheckList(False, True)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ' Adds custom colors through CustomColorEditor once the checks pass.
            Dim customColorEditor = New CustomColorEditor()
            customColorEditor.AddCustomColors()

        Catch ex As Exception
            HandleException(ex, "AddCustomColors")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub CopyThemeAcrossPresentations() Implements IPowerpointEngine.CopyThemeAcrossPresentations
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Application.DisplayAlerts = PpAlertLevel.ppAlertsNone

            Dim checklist = New PowerpointEngineCheckList(True, False)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            ' The selector is created after the checks and shown with alerts off; alerts return to
            ' ppAlertsAll in Finally.
            Dim themeFileSelector = New ThemeFileSelector()
            themeFileSelector.ShowDialogForLorviLin()
            ' Dispose is called only when ShowDialogForLorviLin returns normally.
            themeFileSelector.Dispose()

        Catch ex As Exception
            HandleException(ex, "PChange xml theme")
        Finally
            PowerPointEngineStateManager.StopEngine()
            Application.DisplayAlerts = PpAlertLevel.ppAlertsAll
            Com.GarbageCollect()
        End Try
    End Sub

    Public Sub ShowTags() Implements IPowerpointEngine.ShowTags
        If Not PowerPointEngineStateManager.StartEngine() Then Return
        Try
            Dim checklist = New PowerpointEngineCheckList(False, False)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            Dim viewModel = New ShowTagsWindowViewModel(Application)
            Dim window = New ShowTagsWindow(viewModel)

            ' Show is non-modal and returns at once, so StopEngine in Finally runs while the tags
            ' window is still open.
            window.Show()
        Catch ex As Exception
            HandleException(ex, "ShowTags")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub InsertImagesFromFiles() Implements IPowerpointEngine.InsertImagesFromFiles
        If Not PowerPointEngineStateManager.StartEngine() Then Return

        Try
            Dim checklist = New PowerpointEngineCheckList(False, False)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)

            If Not result.CheckResult Then
                Return
            End If

            Dim window = New ImportWindow()
            ' Also non-modal: the import window stays open after the engine is stopped.
            window.Show()
        Catch ex As Exception
            HandleException(ex, "InsertImagesFromFiles")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub ToggleFont() _
        Implements IPowerpointEngine.ToggleFont
        If Not PowerPointEngineStateManager.StartEngine() Then Return
        Try
            Dim checkList = New PowerpointEngineCheckList(False, False) With {
                .CheckForSingleShapeOrText = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If

            FontSwitcher.ThrowIfFontsAreNotInstalled()

            ' A selected text range takes priority; otherwise the first selected shape is
            ' switched, Office collections starting at 1. The font check before it throws when the
            ' needed fonts are missing.
            If result.SelectedTextRange IsNot Nothing Then
                FontSwitcher.Switch(result.SelectedTextRange)
            Else
                FontSwitcher.Switch(result.SelectedShapes(1))
            End If
        Catch ex As Exception
            HandleException(ex, "ToggleFont")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub InsertSerializedShape() Implements IPowerpointEngine.InsertSerializedShape
        If Not PowerPointEngineStateManager.StartEngine() Then Return
        Try
            Dim checkList = New PowerpointEngineCheckList(False, False) With {
                .CheckForSlideSelected = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If

            ' The stored shape is pasted onto the first selected slide.
            ShapeToBinaryFile.LoadAndPasteShape(result.SelectedSlides(1))
        Catch ex As Exception
            HandleException(ex, "InsertSerializedShape")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub SerializeSelectedShape() Implements IPowerpointEngine.SerializeSelectedShape
        If Not PowerPointEngineStateManager.StartEngine() Then Return
        Try
            Dim checkList = New PowerpointEngineCheckList(False, False) With {
                .CheckForShape = True
            }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If

            ' Only the first selected shape is saved.
            ShapeToBinaryFile.SaveShape(result.SelectedShapes(1))
        Catch ex As Exception
            HandleException(ex, "SerializeSelectedShape")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub Translate() Implements IPowerpointEngine.Translate
        ' The translator feature check comes before StartEngine, so users without it never start
        ' the engine.
        If Not FeatureManager.UserIsFromPyramidAndHasEnabledTranslator Then Return
        If Not PowerPointEngineStateManager.StartEngine() Then Return
        Try
            Dim checkList = New PowerpointEngineCheckList(False, False)
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)
            If Not result.CheckResult Then
                Return
            End If
            Dim settings = UserSettings.Instance()
            ' The translator takes its key, source language and target language from user
            ' settings.
            Dim translator = New TextTranslatorWebAdapterFree(settings.TranslatorKey, settings.TranslatorSourceLanguage, settings.TranslatorTargetLanguage, True)
            Dim replacer = New Global.LorviLin.Engine.PowerPoint.Translator.TextReplacer(translator)
            Dim waitWindow = New WithWaitWindow(replacer, settings)

            ' The selection comes from the active window through ?.; SaferShapesOrShapesInSlides
            ' picks the shapes to translate from it.
            Dim sel As Selection = Engine.PowerPoint.Application.TryGetActiveWindow()?.Selection
            waitWindow.ReplaceIn(sel.SaferShapesOrShapesInSlides())
        Catch ex As Exception
            HandleException(ex, "ShowTags")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub

    Public Sub ShowAiPane(aiPaneViewModel As AiPaneViewModel) Implements IPowerpointEngine.ShowAiPane
        ' Shows the AI pane directly, without starting the engine or running checks.
        AiPaneHostForm.ShowPane(aiPaneViewModel)
    End Sub

    Public Sub SummarizeAiSlide(azureAIAuthentication As IAzureAIAuthentication) Implements IPowerpointEngine.SummarizeAiSlide
        ' The checks run before the Try, and this command never calls StartEngine or StopEngine.
        Dim checklist = New PowerpointEngineCheckList(True, True) With {.CheckForSlideSelected = True}
        Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checklist)
        If Not result.CheckResult Then
            Return
        End If
        Try
            Dim bodyFactory As New AzureAiCompletionRequestBodyFactory
            ' The response converter keeps the trimmed text of the first choice.
            Dim responseConverter As Func(Of AzureOpenAiResponse, String) = Function(response) response.Choices(0).Text.Trim()
            Dim controller = New AzureAiController(bodyFactory, responseConverter, azureAIAuthentication)
            Dim user = NinjectKernel.Get(Of Tools.UI.UserPrompts.IUserPromptService)()
            Dim aiSummary As New AiSummarizeSlide(controller, user)
            aiSummary.SummarizeSlide()
        Catch ex As AuthenticationException
            UserDialog.ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
        Catch ex As Exception
            HandleException(ex, "Summarize slide")
        End Try

    End Sub

    Public Sub UnlockSlide() Implements IPowerpointEngine.UnlockSlide
        ' True is passed explicitly as the undo-entry flag.
        If Not PowerPointEngineStateManager.StartEngine(True) Then
            Return
        End If

        Try
            Dim checkList = New PowerpointEngineCheckList(False, True) With {
               .CheckForSlideSelected = True
           }
            Dim result = PowerpointEngineCheckList.PerformChecksAndDisplayUserMessages(Application, checkList)

            If Not result.CheckResult Then
                Return
            End If

            Dim selection As Selection = Application.TryGetSelection()
            ' The shared slide locker unlocks the slides of the current selection in the active
            ' presentation.
            _slideLocker.UnlockSlides(Application.ActivePresentation, selection.SaferSlideRange())
        Catch ex As Exception
            HandleException(ex, "Unlock slide")
        Finally
            PowerPointEngineStateManager.StopEngine()
        End Try
    End Sub
End Class
