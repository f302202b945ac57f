Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    ''' <summary>
    ''' Notes that the PowerPoint selection changed while the arrange pane is monitoring, so the
    ''' pane rebuilds its proposals only when needed. A change the pane makes itself (selecting an
    ''' area's shape) can be ignored once.
    ''' </summary>
    Public Class SelectionChangeListener
        Private _ignoreNext As Boolean
        Private _application As MsPowerPoint.Application

        Public Property SelectionDidChange As Boolean

        Public Sub StartMonitoring()
            If _application IsNot Nothing Then Return
            _application = Engine.PowerPoint.Application
            AddHandler _application.WindowSelectionChange, AddressOf OnSelectionChange
        End Sub

        Public Sub StopMonitoring()
            If _application Is Nothing Then Return
            RemoveHandler _application.WindowSelectionChange, AddressOf OnSelectionChange
            _application = Nothing
        End Sub

        Public Sub IgnoreNextSelectionChange()
            _ignoreNext = True
        End Sub

        Private Sub OnSelectionChange(selection As MsPowerPoint.Selection)
            If _ignoreNext Then
                _ignoreNext = False
                Return
            End If
            SelectionDidChange = True
        End Sub
    End Class
End Namespace
