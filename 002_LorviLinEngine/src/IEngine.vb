Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports System.Threading
Imports System.Threading.Tasks
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports System.Windows.Threading
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Public Interface IEngine

    Event EngineStarted()
    ''' <summary>
    ''' Event raised when the engine has been stopped
    ''' </summary>
    Event EngineStopped()

    ReadOnly Property FriendlyName As String

    ReadOnly Property MainThreadDispatcher As Dispatcher

    ''' <summary>
    ''' Gets the custom task panes
    ''' </summary>
    ReadOnly Property TaskPanes As CustomTaskPaneCollection

    ''' <summary>
    ''' Gets the active host window
    ''' </summary>
    ''' <value>The active window.</value>
    ReadOnly Property ActiveWindow As Object

    ''' <summary>
    ''' True between RaiseEngineStarted and RaiseEngineStopped, while an action runs.
    ''' </summary>
    ReadOnly Property IsRunning As Boolean

    ''' <summary>
    ''' The handle of the host application's main window, the owner of the add-in's windows.
    ''' </summary>
    Function GetMainWindowHandle() As Integer

    ''' <summary>
    ''' Gets the presentation's command bars
    ''' </summary>
    ''' <value>The presentation's command bars instance.</value>
    ReadOnly Property CommandBars As CommandBars

    ''' <summary>
    ''' True when an update of the curren Pbix Schape's image table is ongoing
    ''' </summary>
    Property ExportUpdateOngoing As Boolean

    ''' <summary>
    ''' Set the application state to exiting
    ''' </summary>
    Sub SetExiting()

    ''' <summary>
    ''' Do events to allow display updates
    ''' </summary>
    ''' <param name="logAtInfoLevel">indicates whether the log entry should be at Info level or Debug leve</param>
    ''' <seealso cref="Application.DoEvents()" />
    Sub DoEvents(Optional logAtInfoLevel As Boolean = True)

    ''' <summary>
    ''' An event can be raised only inside its declaring type, so these methods let other code fire
    ''' EngineStarted and EngineStopped.
    ''' </summary>
    Sub RaiseEngineStarted()

    Sub RaiseEngineStopped()

    ''' <summary>
    ''' Being a Sub, this gives the caller no Task to await; failedCallback is where an exception
    ''' can be received.
    ''' </summary>
    Sub InvokeWithEngine(action As Action, Optional checklist As IEngineCheckList = Nothing, Optional cancellationToken As CancellationToken = Nothing, Optional featureName As [String] = "InvokeWithEngine", Optional failedCallback As Action(Of Exception) = Nothing)

    ''' <summary>
    ''' The parameter name sets the rule: COM calls may occur only in the synchronous part before
    ''' the first await.
    ''' </summary>
    Function InvokeSynchronousPartWithEngine(asyncFunctionWithNoComInTheAsynchronousPart As Func(Of Task), Optional checklist As IEngineCheckList = Nothing, Optional cancellationToken As CancellationToken = Nothing, Optional featureName As [String] = "InvokeSynchronousPartWithEngine") As Task

    ''' <summary>
    ''' Handles an exception
    ''' </summary>
    ''' <param name="ex">The exception</param>
    ''' <param name="featLogName"></param>
    ''' <param name="displayErrors">indicates whether the errors should be presented to the user</param>
    ''' <param name="cancellationToken">enables cancellation</param>
    Sub HandleException(ex As Exception, featLogName As [String], Optional displayErrors As Boolean = True, Optional cancellationToken As CancellationToken = Nothing)

    ''' <summary>
    ''' initialTab is nullable; Nothing asks for no particular tab.
    ''' </summary>
    Sub DisplaySettings(settingsViewModel As SettingsViewModel, Optional initialTab As SettingsTab? = Nothing)

    Function DisplayDesignSystem() As CustomTaskPane

    ''' <summary>
    ''' Returns a wrapper over a collection of panes, whereas DisplayDesignSystem returns a single
    ''' pane.
    ''' </summary>
    Function DisplayLibraryV2(settingsViewModelFactory As SettingsViewModelFactory) As CustomTaskPaneCollectionWrapper

    ''' <summary>
    ''' Unlike InvokeWithEngine, this returns a Task and takes no failedCallback.
    ''' </summary>
    Function InvokeWithEngineAsync(asyncAction As Func(Of Task), Optional checklist As IEngineCheckList = Nothing, Optional cancellationToken As CancellationToken = Nothing, Optional featureName As String = "InvokeWithEngineAsync") As Task

    ''' <summary>
    ''' asyncAction is handed an IStatusDisplay and an IThreadDispatcher; like InvokeWithEngine,
    ''' this Sub takes failedCallback for failures.
    ''' </summary>
    Sub InvokeWithWaitWindow(title As String, asyncAction As Func(Of IStatusDisplay, IThreadDispatcher, Task), Optional checklist As IEngineCheckList = Nothing, Optional cancellationToken As CancellationToken = Nothing, Optional featureName As [String] = "InvokeWithEngine", Optional failedCallback As Action(Of Exception) = Nothing)

End Interface
