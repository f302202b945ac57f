' Hosts a WebView2 browser in a WinForms user control and connects a list of IEdgeHandler objects
' to its core once that core exists. The constructor seeds the list with two handlers. Initialize
' must be called next: it builds the designer components under the application's UI culture, sets
' the source, appends a RequestHandler carrying the caller's action callback, and subscribes to
' the WebView events. When CoreWebView2 initialization completes, each handler then in the list is
' attached, while the navigation events toggle the Navigating flag.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Web.WebView2.Core
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Language
Imports LorviLin.Engine.JstoV2.Handlers
Imports LorviLin.Engine.JstoV2.Handlers.Interface
Imports LorviLin.Engine.JstoV2.Model

Namespace JstoV2.WinForm
<Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>  ' Disable obfuscation for this class
Public Class WebControl
    Inherits UserControl
    Private ReadOnly _resourceProvider As IResourceProvider
    Private ReadOnly _handlers As List(Of IEdgeHandler)

    ''' <summary>
    ''' False until the first NavigationStarting, then True until the matching NavigationCompleted.
    ''' </summary>
    Private _navigating As Boolean

    ReadOnly Property Navigating As Boolean
        Get
            Return _navigating
        End Get
    End Property

    ''' <summary>
    ''' Only the resource provider is stored here; the RequestHandler that needs it is created in
    ''' Initialize.
    ''' </summary>
    Public Sub New(resourceProvider As IResourceProvider)
        Me._resourceProvider = resourceProvider
        _handlers = New List(Of IEdgeHandler) From {
            New ConsoleHandler(),  ' For debug purposes
            New EdgeUIControlsHandler()   ' temporary context menu handler
        }
    End Sub
    

    Public Sub Initialize(source As Uri, actionHandler As Func(Of JavaScriptActionDto, Task(Of Object)))
        ' Saved so the thread's own UI culture can be put back once the WebView has been created
        ' and given its source.
        Dim previousUiCultureInfo As CultureInfo = Thread.CurrentThread.CurrentUICulture
        ' Force the application's UI culture while the WebView is created and its source is set
        Thread.CurrentThread.CurrentUICulture = LangManager.LorviLinUICulture
        InitializeComponent()
        Me.WebView.Source = source
        ' Restore previous language context
        Thread.CurrentThread.CurrentUICulture = previousUiCultureInfo

        ' Appended to the same list the initialization handler walks, so it is attached along with
        ' the two constructor handlers.
        _handlers.Add(New RequestHandler(_resourceProvider, Engine.Instance.MainThreadDispatcher, actionHandler))
        AddHandler WebView.NavigationStarting, AddressOf OnNavigationStarting
        AddHandler WebView.NavigationCompleted, AddressOf OnNavigationCompleted
        AddHandler WebView.CoreWebView2InitializationCompleted, AddressOf OnCoreWebView2InitializationCompleted
    End Sub
    ''' <summary>
    ''' Attach needs a live CoreWebView2, which only exists once this event fires.
    ''' </summary>
    Private Sub OnCoreWebView2InitializationCompleted(sender As Object, e As CoreWebView2InitializationCompletedEventArgs)
        _handlers.ForEach(Sub(handler) handler.Attach(WebView.CoreWebView2))   ' Attach handlers when CoreWebView2 is created
    End Sub

    Private Sub OnNavigationStarting(sender As Object, e As CoreWebView2NavigationStartingEventArgs)
        _navigating = True
    End Sub

    Private Sub OnNavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        _navigating = False
    End Sub

End Class
End Namespace
