Imports Microsoft.Office.Tools

Namespace Tools.UI
    ''' <summary>
    ''' One task pane of a kind per Word window: TogglePane creates the pane of a window the first
    ''' time (T.CreateTaskPane, handed the caller's parameter) and shows or hides it afterwards.
    ''' </summary>
    Public Class WordPanePerWindowWrapper(Of T As {ILorviLinWPFHostForm, New})
        Private ReadOnly _collection As CustomTaskPaneCollection
        Private ReadOnly _panes As New Dictionary(Of MsWord.Window, T)

        Public Sub New(collection As CustomTaskPaneCollection)
            _collection = collection
        End Sub

        Public Function IsPaneVisible(window As MsWord.Window) As Boolean
            Dim form As T = Nothing
            Return _panes.TryGetValue(window, form) AndAlso Not form.CustomTaskPane.IsDisposed AndAlso form.CustomTaskPane.Visible
        End Function

        ''' <summary>
        ''' Shows the window's pane, made with additionalParameter if it has none yet, or hides it
        ''' if it is visible.
        ''' </summary>
        Public Sub TogglePane(window As MsWord.Window, additionalParameter As Object)
            Dim form As T = Nothing
            If _panes.TryGetValue(window, form) AndAlso Not form.CustomTaskPane.IsDisposed Then
                form.CustomTaskPane.Visible = Not form.CustomTaskPane.Visible
                Return
            End If
            form = New T()
            form.CreateTaskPane(_collection, window, additionalParameter)
            _panes(window) = form
            form.CustomTaskPane.Visible = True
        End Sub
    End Class
End Namespace
