Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports LorviLin.Engine.Tools.UI

Namespace Tools.TaskPaneWrapper
    ''' <summary>
    ''' One pane shown in every document window: where the application gives each window its own
    ''' panes (PowerPoint, Word), a pane is added to each window the pane is shown in, and its size
    ''' and position follow from the pane of the window before. The host form is the content of
    ''' every pane.
    ''' </summary>
    Public Class CustomTaskPaneCollectionWrapper

        Protected ReadOnly _application As IOfficeApplication
        Private ReadOnly _customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection
        Private ReadOnly _hostForm As WPFHostForm
        Private ReadOnly _title As String
        Private ReadOnly _panes As New Dictionary(Of Object, CustomTaskPane)
        Private _dpiIndependentWidth As Integer?
        Private _visible As Boolean
        Private _lastActivePane As CustomTaskPane

        Public Event VisibilityChanged(visible As Boolean)

        Public Sub New(application As IOfficeApplication, customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection, hostForm As WPFHostForm, title As String)
            _application = application
            _customPanes = customPanes
            _hostForm = hostForm
            _title = title
            _application.AddWindowActivateHandler(AddressOf WindowActivateHandler)
            _application.AddDocCloseHandler(AddressOf DocCloseHandler)
        End Sub

        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application, customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection, hostForm As WPFHostForm, title As String)
            Me.New(New PptApplication(application), customPanes, hostForm, title)
        End Sub

        ''' <summary>The WPF content of the host form.</summary>
        Public ReadOnly Property HostedWpfControl As System.Windows.UIElement
            Get
                Return _hostForm.WPFHost.Child
            End Get
        End Property

        Protected Overridable ReadOnly Property DockPositionRestrict As MsoCTPDockPositionRestrict
            Get
                Return MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNone
            End Get
        End Property

        ''' <summary>The pane of the active window, Nothing when it has none.</summary>
        Public ReadOnly Property ActiveWindowPane As CustomTaskPane
            Get
                Dim pane As CustomTaskPane = Nothing
                _panes.TryGetValue(ActiveWindowKey(), pane)
                Return pane
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If value Then
                    Dim pane = ActiveWindowPane
                    If pane Is Nothing Then
                        pane = AddPane(_application.GetActiveWindow())
                        TransferContent(_lastActivePane, pane)
                    End If
                    _lastActivePane = pane
                    pane.Visible = True
                Else
                    For Each pane In _panes.Values.ToList()
                        If Not pane.IsClosed() Then pane.Visible = False
                    Next
                End If
                SetVisibility(value)
            End Set
        End Property

        ''' <summary>Width in 96-dpi units, for the panes there are and those to come.</summary>
        Public Sub SetDpiIndependentWidth(width As Integer)
            _dpiIndependentWidth = width
            For Each pane In _panes.Values.Where(Function(p) Not p.IsClosed())
                TaskPaneSizeAndPositionSetter.SetDpiIndependentWidth(pane, width)
            Next
        End Sub

        ''' <summary>Keeps the active pane's width for the panes added later.</summary>
        Public Sub StoreCurrentPaneWidth()
            Dim pane = ActiveWindowPane
            If pane IsNot Nothing AndAlso Not pane.IsClosed() Then
                _dpiIndependentWidth = TaskPaneSizeAndPositionSetter.GetDpiIndependentWidth(pane)
            End If
        End Sub

        ''' <summary>Adds a pane holding the host form to a window (to the application when it has one pane for all).</summary>
        Public Function AddPane(window As Object) As CustomTaskPane
            Dim paneWindow As Object = If(_application.NeedToHandleWindowsSeparately(), window, Nothing)
            Dim pane As CustomTaskPane = _customPanes.Add(_hostForm, _title, paneWindow)
            pane.DockPositionRestrict = DockPositionRestrict
            _panes(KeyOf(paneWindow)) = pane
            AddHandler pane.VisibleChanged, AddressOf PaneVisibleChanged
            Return pane
        End Function

        ''' <summary>
        ''' Moves the display from one pane to another: the old pane is hidden and the new one takes
        ''' its size and position.
        ''' </summary>
        Public Sub TransferContent(oldPane As CustomTaskPane, newPane As CustomTaskPane)
            If oldPane IsNot Nothing AndAlso oldPane IsNot newPane AndAlso Not oldPane.IsClosed() Then
                oldPane.Visible = False
            End If
            TransferSizeAndPosition(If(oldPane IsNot Nothing AndAlso oldPane.IsClosed(), Nothing, oldPane), newPane)
        End Sub

        Protected Overridable Sub TransferSizeAndPosition(oldPane As CustomTaskPane, newPane As CustomTaskPane)
            If oldPane Is Nothing Then
                If _dpiIndependentWidth.HasValue Then TaskPaneSizeAndPositionSetter.SetDpiIndependentWidth(newPane, _dpiIndependentWidth.Value)
            Else
                SetSizeAndPosition(newPane, oldPane.Width, oldPane.Height, oldPane.DockPosition)
            End If
        End Sub

        Protected Overridable Sub SetSizeAndPosition(pane As CustomTaskPane, width As Integer, height As Integer, dockPosition As MsoCTPDockPosition)
            pane.DockPosition = dockPosition
            Dim isVertical = dockPosition = MsoCTPDockPosition.msoCTPDockPositionLeft OrElse dockPosition = MsoCTPDockPosition.msoCTPDockPositionRight
            Dim isHorizontal = dockPosition = MsoCTPDockPosition.msoCTPDockPositionTop OrElse dockPosition = MsoCTPDockPosition.msoCTPDockPositionBottom
            ' A docked pane takes only the size along its free side.
            If Not isHorizontal AndAlso width > 0 Then pane.Width = width
            If Not isVertical AndAlso height > 0 Then pane.Height = height
        End Sub

        ''' <summary>Removes the panes of the closed document's windows.</summary>
        Protected Overridable Sub DocCloseHandler(doc As Object)
            If Not _application.OnDocCloseRemovePanes() Then Return
            Dim windowKeys As New List(Of Object)
            For Each window As Object In doc.Windows
                windowKeys.Add(KeyOf(window))
            Next
            For Each key In windowKeys.Where(Function(k) _panes.ContainsKey(k))
                RemovePane(key)
            Next
        End Sub

        Private Sub WindowActivateHandler(doc As Object, window As Object)
            If Not _visible OrElse Not _application.NeedToHandleWindowsSeparately() Then Return
            Dim pane As CustomTaskPane = Nothing
            If Not _panes.TryGetValue(KeyOf(window), pane) OrElse pane.IsClosed() Then
                pane = AddPane(window)
                TransferContent(_lastActivePane, pane)
            End If
            _lastActivePane = pane
            pane.Visible = True
        End Sub

        Private Sub PaneVisibleChanged(sender As Object, e As EventArgs)
            Dim pane = DirectCast(sender, CustomTaskPane)
            ' Closing the active pane (its X or the ribbon) hides the pane everywhere.
            If Not pane.Visible AndAlso pane Is ActiveWindowPane Then SetVisibility(False)
        End Sub

        Private Sub RemovePane(key As Object)
            Dim pane = _panes(key)
            _panes.Remove(key)
            RemoveHandler pane.VisibleChanged, AddressOf PaneVisibleChanged
            If pane Is _lastActivePane Then _lastActivePane = Nothing
            If Not pane.IsClosed() Then _customPanes.Remove(pane)
        End Sub

        Private Sub SetVisibility(value As Boolean)
            If _visible = value Then Return
            _visible = value
            RaiseEvent VisibilityChanged(value)
        End Sub

        Private Function ActiveWindowKey() As Object
            Return KeyOf(If(_application.NeedToHandleWindowsSeparately(), _application.GetActiveWindow(), Nothing))
        End Function

        Private Function KeyOf(window As Object) As Object
            If window Is Nothing Then Return String.Empty
            Return _application.GetWindowToKeyDelegate()(window)
        End Function
    End Class
End Namespace
