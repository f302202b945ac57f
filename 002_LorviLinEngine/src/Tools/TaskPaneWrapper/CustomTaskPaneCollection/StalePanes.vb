Imports Microsoft.Office.Tools

Namespace Tools.TaskPaneWrapper.CustomTaskPaneCollection
    ''' <summary>
    ''' Tells which task panes kept per PowerPoint window are stale and must be removed: the window
    ''' was closed, or Office already disposed the pane.
    ''' </summary>
    Public Module StalePanes
        ''' <summary>
        ''' A closed window is no longer among its application's windows; Office's object of a
        ''' closed window throws when read.
        ''' </summary>
        Public Function NeedToDeleteWindow(window As MsPowerPoint.DocumentWindow) As Boolean
            Try
                Return Not window.Application.Windows.Cast(Of MsPowerPoint.DocumentWindow)().Contains(window)
            Catch
                Return True
            End Try
        End Function

        ''' <summary>
        ''' A disposed pane has lost its control; Office's pane throws once disposed.
        ''' </summary>
        Public Function NeedToDeletePane(pane As CustomTaskPane) As Boolean
            Try
                Return pane.Control Is Nothing OrElse pane.Control.IsDisposed
            Catch
                Return True
            End Try
        End Function
    End Module
End Namespace
