' Base class for the Office host engines. It keeps shared references to whichever PowerPoint, Word
' or Excel engine has been assigned, and to the most recently constructed engine. Feature entry
' points go through InvokeWithEngine and its variants. Each asks the state manager to start the
' engine, runs an optional checklist and then the work, sends any exception to HandleException,
' and stops the engine again. HandleException picks between rethrowing under tests, logging a
' cancellation quietly, and showing an error window, based on the token and the exception's type
' and message.
Imports System.Windows.Threading
Imports Microsoft.Office.Tools
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Modeling.Autocolor
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.DesignSystem
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.Error
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Public MustInherit Class Engine
    Implements IEngine

    '-----------------------------------------------------------------------------------------------------------------
#Region "Properties"

    ''' <summary>
    ''' Each of these is assigned from outside this class. The IsPowerPoint, IsExcel and IsWord
    ''' checks below only test for Nothing, and nothing here stops more than one of them from being
    ''' set.
    ''' </summary>
    Public Shared Property PowerPoint As IPowerpointEngine
    Public Shared Property Word As IWordEngine
    Public Shared Property Excel As IExcelEngine
    ''' <summary>
    ''' Overwritten by every engine constructor, so it holds the last engine created.
    ''' DisplayDesignSystem reads its TaskPanes rather than those of Me.
    ''' </summary>
    Public Shared Property Instance As IEngine

    Public Shared ReadOnly Property IsPowerPoint As Boolean
        Get
            Return PowerPoint IsNot Nothing
        End Get
    End Property

    Public Shared ReadOnly Property IsExcel As Boolean
        Get
            Return Excel IsNot Nothing
        End Get
    End Property

    Public Shared ReadOnly Property IsWord As Boolean
        Get
            Return Word IsNot Nothing
        End Get
    End Property

    Public MustOverride ReadOnly Property FriendlyName As String Implements IEngine.FriendlyName
    Public MustOverride ReadOnly Property CommandBars As Microsoft.Office.Core.CommandBars Implements IEngine.CommandBars
    Public MustOverride ReadOnly Property ActiveWindow As Object Implements IEngine.ActiveWindow
    Public Property IsRunning As Boolean Implements IEngine.IsRunning

    ''' <summary>
    ''' Private explicit implementation, reachable only through IEngine. It forwards to the
    ''' overridable method so subclasses can supply their own handle.
    ''' </summary>
    Private Function MainWindowHandle() As Integer Implements IEngine.GetMainWindowHandle
        Return GetMainWindowHandle()
    End Function

    ''' <summary>
    ''' The host's main window; by default the main window of this process, which is the Office
    ''' application hosting the add-in. An engine that knows its application's window overrides it.
    ''' </summary>
    Protected Overridable Function GetMainWindowHandle() As Integer
        Return System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle.ToInt32()
    End Function

    Public Property ExportUpdateOngoing As Boolean Implements IEngine.ExportUpdateOngoing
        Get
            Return _exportUpdateOngoing
        End Get
        Set(value As Boolean)
            ' Assigning the same value again returns early, so the autocolor permission is cleared
            ' only when an update actually starts or ends. For example, setting True twice during
            ' one update keeps the user's earlier answer.
            If _exportUpdateOngoing = value Then
                Return
            End If
            _exportUpdateOngoing = value
            ' Clear large range autocolor permission
            Autocolor.GetInstance().UserAgreesToUncolorLargeRangesDuringThisSingleOrMultipleUpdate = Nothing
        End Set
    End Property

    Private _exportUpdateOngoing As Boolean

    Public ReadOnly Property TaskPanes As CustomTaskPaneCollection Implements IEngine.TaskPanes

    ''' <summary>
    ''' CurrentDispatcher is evaluated when the instance is created, so this is the dispatcher of
    ''' the thread that constructs the engine. InvokeWithWaitWindow hands it to the wait window as
    ''' the thread to marshal back to.
    ''' </summary>
    Public ReadOnly Property MainThreadDispatcher As Dispatcher = Dispatcher.CurrentDispatcher Implements IEngine.MainThreadDispatcher

#End Region
    '-----------------------------------------------------------------------------------------------------------------

    '-----------------------------------------------------------------------------------------------------------------
#Region "Constructors"

    ''' <summary>
    ''' The state manager stored here gates every Invoke variant and DisplayDesignSystem. Its
    ''' StartEngine result decides whether the work runs at all.
    ''' </summary>
    Protected Sub New(customTaskPanes As CustomTaskPaneCollection, engineStateManager As IEngineStateManager)
        _TaskPanes = customTaskPanes
        _StateManager = engineStateManager
        Instance = Me
    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------

#Region "IEngine Props"

    Private ReadOnly Property StateManager As IEngineStateManager

    Public Property IsExiting As Boolean

    Public MustOverride Function DisplayLibraryV2(settingsViewModelFactory As Global.LorviLin.Engine.PowerPoint.Templates.UI.SettingsViewModelFactory) As Tools.TaskPaneWrapper.CustomTaskPaneCollectionWrapper Implements IEngine.DisplayLibraryV2

#End Region

#Region "IEngine Methods"

    ''' <summary>
    ''' IsRunning is updated before the event is raised, so handlers already see the new state.
    ''' </summary>
    Public Sub RaiseEngineStarted() Implements IEngine.RaiseEngineStarted
        IsRunning = True
        RaiseEvent EngineStarted()
    End Sub

    Public Sub RaiseEngineStopped() Implements IEngine.RaiseEngineStopped
        IsRunning = False
        RaiseEvent EngineStopped()
    End Sub

    ''' <summary>
    ''' Pumps the Windows Forms message queue of the calling thread. The flag only chooses whether
    ''' the call is logged at Info or Debug level.
    ''' </summary>
    Public Sub DoEvents(Optional logAtInfoLevel As Boolean = True) Implements IEngine.DoEvents
        If logAtInfoLevel Then
            Log.Info("Calling DoEvents")
        Else
            Log.Debug("Calling DoEvents")
        End If
        Windows.Forms.Application.DoEvents()
    End Sub

    Public Event EngineStarted As IEngine.EngineStartedEventHandler Implements IEngine.EngineStarted
    Public Event EngineStopped As IEngine.EngineStoppedEventHandler Implements IEngine.EngineStopped

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Checks run in a fixed order: rethrow under tests, then a requested cancellation, then
    ''' CancelActionException, and each of these returns without any window. TemplateWizardException
    ''' is only logged. MessageException and serialized-message exceptions show an ErrorWindow even
    ''' when displayErrors is False. Only the remaining exceptions honour displayErrors.
    ''' </summary>
    Public Sub HandleException(ex As Exception, featLogName As String, Optional displayErrors As Boolean = True, Optional cancellationToken As Threading.CancellationToken = Nothing) Implements IEngine.HandleException
        If EnvironmentDetector.IsRunningFromTests Then
            ' Under tests nothing is logged or shown. The captured exception propagates, so
            ' callers' failedCallback never runs and their Finally blocks still stop the engine.
            Throw ex.Capture()
        End If
        If cancellationToken.IsCancellationRequested Then
            Log.Info($"Task {featLogName} canceled by user (cancellation Token received)", ex)
            Return
        End If

        If TypeOf ex Is CancelActionException Then
            Log.Info($"Action {featLogName} canceled")
            Return
        End If

        Dim msg As String = ex.Message
        If TypeOf ex Is Global.LorviLin.Engine.PowerPoint.TemplateWizard.TemplateWizardException Then
            Log.Error(msg)
        Else
            Dim messageException As MessageException = TryCast(ex, MessageException)
            If messageException IsNot Nothing Then
                Log.Warning($"{featLogName} encountered the following error: {messageException.MessageProperties.Message}", ex)
                Dim window As ErrorWindow = New ErrorWindow(messageException.MessageProperties.Message, Nothing)
                window.SaferShowDialogWithOwner()
            Else
                ' The message text itself may carry serialized MessageProperties. Only the
                ' deserialized Message is shown to the user, while the raw exception is still
                ' logged at Fatal.
                If MessagePropertiesSerializer.IsMessage(msg) Then
                    Dim messageProperties As MessageProperties = MessagePropertiesSerializer.Deserialize(msg)
                    Log.Fatal($"{featLogName} encountered the following error: {messageProperties.Message}", ex)
                    Dim window As ErrorWindow = New ErrorWindow(messageProperties.Message, Nothing)
                    window.SaferShowDialogWithOwner()
                Else
                    Log.Fatal($"{featLogName} encountered the following error: {msg}", ex)
                    If displayErrors Then
                        ' A read-only PowerPoint presentation is reported with its own message
                        ' instead of the generic unmanaged-error window, and the method returns
                        ' there.
                        If PowerPoint2016ReadOnlyMode() Then
                            Log.Warning("It seems that the presentation is read-only.", ex)
                            Dim readOnlyWindow As ErrorWindow = New ErrorWindow(Messages.PowerPoint.CheckPresReadOnly, Nothing)
                            readOnlyWindow.SaferShowDialogWithOwner()
                            Return
                        End If

                        Dim uvm As New UnmanagedErrorViewModel(msg)
                        Dim window As New UnmanagedErrorWindow(uvm)
                        window.SaferShowDialogWithOwner(Nothing)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

    Private Shared Function PowerPoint2016ReadOnlyMode() As Boolean
        If (Not IsPowerPoint) Then
            Return False
        End If
        ' No active presentation, or a host that is not PowerPoint, counts as not read-only.
        Dim pres As Microsoft.Office.Interop.PowerPoint.Presentation = PowerPoint.Application.TryGetActivePresentation()
        Return If(pres IsNot Nothing, pres.CannotBeEditedIn2016, False)
    End Function

    Public Sub SetExiting() Implements IEngine.SetExiting
        IsExiting = True
    End Sub

#Region "InvokeWithEngine"

    Public Sub InvokeWithEngine(action As Action, Optional checklist As IEngineCheckList = Nothing, Optional cancellationToken As Threading.CancellationToken = Nothing, Optional featureName As String = NameOf(InvokeWithEngine), Optional failedCallback As Action(Of Exception) = Nothing) Implements IEngine.InvokeWithEngine
        ' When the state manager refuses to start, the action is skipped silently: no StopEngine
        ' call, no error handling and no failedCallback. StartEngine and StopEngine are therefore
        ' only ever called in pairs.
        If Not StateManager.StartEngine() Then
            Return
        End If
        Try
            ' A failed checklist skips the action without raising anything, and the Finally block
            ' still stops the engine.
            If checklist Is Nothing OrElse checklist.PerformChecks() Then
                action.Invoke()
            End If
        Catch ex As Exception
            ' failedCallback runs after the error has been logged or shown, with the same
            ' exception. It is not reached if HandleException rethrows.
            HandleException(ex, featureName, cancellationToken:=cancellationToken)
            failedCallback?.Invoke(ex)
        Finally
            StateManager.StopEngine()
        End Try
    End Sub

    ''' <summary>
    ''' The wait window is shown inside InvokeWithEngine, so the engine stays started for as long as
    ''' ShowTransitoryDialog blocks. Errors reach HandleException with featureName, which defaults
    ''' to "InvokeWithEngine".
    ''' </summary>
    Public Sub InvokeWithWaitWindow(title As String, asyncAction As Func(Of IStatusDisplay, IThreadDispatcher, Threading.Tasks.Task), Optional checklist As IEngineCheckList = Nothing, Optional cancellationToken As Threading.CancellationToken = Nothing, Optional featureName As String = NameOf(InvokeWithEngine), Optional failedCallback As Action(Of Exception) = Nothing) Implements IEngine.InvokeWithWaitWindow
        InvokeWithEngine(Sub()
                             Dim waitWindowVM As New AsyncWaitWindowViewModel(title, String.Empty)
                             ' The async work receives the status display and a dispatcher
                             ' wrapping MainThreadDispatcher, which it can use to get back to the
                             ' engine's creating thread.
                             Dim waitWindowAction As New AsyncWaitWindowAction(AddressOf asyncAction.Invoke, waitWindowVM, New ThreadDispatcher(MainThreadDispatcher))
                             Dim asyncWaitWindow As New AsyncWaitWindow(waitWindowVM, waitWindowAction, Me)
                             asyncWaitWindow.ShowTransitoryDialog()
                         End Sub,
                         checklist,
                         cancellationToken,
                         featureName, failedCallback)
    End Sub

    ''' <summary>
    ''' The engine stays started across every await. StopEngine runs only after the returned task
    ''' completes or fails. This variant has no failedCallback.
    ''' </summary>
    Public Async Function InvokeWithEngineAsync(asyncAction As Func(Of Threading.Tasks.Task), Optional checklist As IEngineCheckList = Nothing, Optional cancellationToken As Threading.CancellationToken = Nothing, Optional featureName As String = NameOf(InvokeWithEngineAsync)) As Threading.Tasks.Task Implements IEngine.InvokeWithEngineAsync
        If Not StateManager.StartEngine() Then
            Return
        End If
        Try
            If checklist Is Nothing OrElse checklist.PerformChecks() Then
                Await asyncAction.Invoke()
            End If
        Catch ex As Exception
            HandleException(ex, featureName, cancellationToken:=cancellationToken)
        Finally
            StateManager.StopEngine()
        End Try
    End Function

    ''' <summary>
    ''' Unlike InvokeWithEngineAsync, the engine is stopped as soon as the function returns its
    ''' task, that is, at its first await that does not complete immediately. For example, in "COM
    ''' work; Await Task.Delay(100); more work", only the COM work runs while the engine is started.
    ''' The outer Try catches both exceptions thrown before the task is returned and exceptions from
    ''' awaiting it.
    ''' </summary>
    Public Async Function InvokeSynchronousPartWithEngine(asyncFunctionWithNoComInTheAsynchronousPart As Func(Of Threading.Tasks.Task), Optional checklist As IEngineCheckList = Nothing, Optional cancellationToken As Threading.CancellationToken = Nothing, Optional featureName As String = NameOf(InvokeSynchronousPartWithEngine)) As Threading.Tasks.Task Implements IEngine.InvokeSynchronousPartWithEngine
        Try
            If Not StateManager.StartEngine() Then
                Return
            End If
            Dim asyncAction As Threading.Tasks.Task
            Try
                ' A failed checklist returns before the function is invoked, and the inner Finally
                ' still stops the engine.
                If checklist IsNot Nothing AndAlso Not checklist.PerformChecks() Then
                    Return
                End If
                asyncAction = asyncFunctionWithNoComInTheAsynchronousPart.Invoke()
            Finally
                StateManager.StopEngine()
            End Try
            ' This runs outside the inner Try, so StopEngine has already been called by the time
            ' the task is awaited.
            Await asyncAction
        Catch ex As Exception
            HandleException(ex, featureName, cancellationToken:=cancellationToken)
        End Try
    End Function

#End Region

#Region "IEngine Methods"

    ''' <summary>
    ''' This method does not start or stop the engine. The modal displayer is resolved from the
    ''' Ninject kernel on every call, and any failure is shown through HandleException under the
    ''' name "DisplaySettings".
    ''' </summary>
    Public Sub DisplaySettings(settingsViewModel As SettingsViewModel, Optional initialTab As SettingsTab? = Nothing) Implements IEngine.DisplaySettings
        Try
            Dim sw As New Settings.SettingsWindow(settingsViewModel)
            If initialTab.HasValue Then
                sw.SelectInitialTab(initialTab.Value)
            End If
            Dim windowDisplayer As IModalWindowDisplayer = Tools.NinjectHelpers.NinjectKernel.Get(Of IModalWindowDisplayer)()
            windowDisplayer.DisplayModal(sw)
        Catch ex As Exception
            HandleException(ex, "DisplaySettings")
        End Try
    End Sub

    Public Function DisplayDesignSystem() As CustomTaskPane Implements IEngine.DisplayDesignSystem
        If Not StateManager.StartEngine() Then
            Return Nothing
        End If
        Try
            ' The Finally block stops the engine before the pane is returned to the caller.
            Return DesignSystemHostForm.ShowPane(Instance.TaskPanes)
        Catch ex As Exception
            HandleException(ex, NameOf(DisplayDesignSystem))
        Finally
            StateManager.StopEngine()
        End Try
        ' Reached only after an exception has been handled, so callers get Nothing both here and
        ' when the engine could not start.
        Return Nothing
    End Function

#End Region

End Class
