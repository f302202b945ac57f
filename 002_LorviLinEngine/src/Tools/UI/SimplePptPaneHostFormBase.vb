' Hosts this form inside PowerPoint custom task panes, one pane per document window, tracked in a
' dictionary the derived form passes in. AddPane creates a right-docked pane for a window and
' records it. Hiding that pane cancels the form's token source and unregisters the pane.
' ClearPanes drops entries whose window or pane the wrapper marks for deletion.
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace Tools.UI

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
    Public MustInherit Class SimplePptPaneHostFormBase
        Inherits WPFHostForm

        Protected ReadOnly CancellationTokenSource As New System.Threading.CancellationTokenSource
        Private Shared ReadOnly CustomTaskPaneCollection As Microsoft.Office.Tools.CustomTaskPaneCollection = Engine.PowerPoint.TaskPanes

        Protected Shared Sub ClearPanesAndGarbageCollect(panes As Dictionary(Of DocumentWindow, CustomTaskPane))
            ClearPanes(panes)
            ' Runs a full collection right after the panes are removed from the dictionary and the
            ' collection.
            GC.Collect()
        End Sub

        Private Shared Sub ClearPanes(panes As Dictionary(Of DocumentWindow, CustomTaskPane))
            ' Iterates over a copy because RemovePane deletes entries from panes, and changing a
            ' dictionary while enumerating it throws.
            For Each kvp In New Dictionary(Of DocumentWindow, CustomTaskPane)(panes)
                If LorviLin.Engine.Tools.TaskPaneWrapper.CustomTaskPaneCollection.NeedToDeleteWindow(kvp.Key) OrElse LorviLin.Engine.Tools.TaskPaneWrapper.CustomTaskPaneCollection.NeedToDeletePane(kvp.Value) Then
                    RemovePane(panes, kvp.Value)
                End If
            Next
        End Sub

        Protected Function AddPane(panes As Dictionary(Of DocumentWindow, CustomTaskPane), activeWindow As DocumentWindow, customTaskPaneWidth As Integer, title As String) As CustomTaskPane
            Dim taskPane = CustomTaskPaneCollection.Add(Me, title, activeWindow)
            taskPane.SetDpiIndependentWidth(customTaskPaneWidth)
            taskPane.DockPosition = Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionRight
            taskPane.DockPositionRestrict = Microsoft.Office.Core.MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNoChange
            ' Dictionary.Add throws if activeWindow already has a pane, so each window can hold at
            ' most one.
            panes.Add(activeWindow, taskPane)
            ' The token source is shared by every pane this form adds, so hiding any one of them
            ' cancels work for all of them.
            AddHandler taskPane.VisibleChanged, Sub(sender, args)
                                                    Dim cpt = DirectCast(sender, CustomTaskPane)
                                                    If cpt.Visible = False Then
                                                        Me.CancellationTokenSource.Cancel()
                                                        RemovePane(panes, taskPane)
                                                    End If
                                                End Sub
            Return taskPane
        End Function

        Protected Shared Function TryGetPane(panes As Dictionary(Of DocumentWindow, CustomTaskPane), window As DocumentWindow) As CustomTaskPane
            Dim taskPane As CustomTaskPane = Nothing
            ' Leaves taskPane as Nothing when the window has no entry.
            panes.TryGetValue(window, taskPane)
            Return taskPane
        End Function

        Protected Shared Sub RemovePane(panes As Dictionary(Of DocumentWindow, CustomTaskPane), pane As CustomTaskPane)
            ' Single requires exactly one entry holding this pane, and throws
            ' InvalidOperationException otherwise.
            Dim document As DocumentWindow = panes.Single(Function(kvp) kvp.Value Is pane).Key
            panes.Remove(document)
            CustomTaskPaneCollection.Remove(pane)
        End Sub
    End Class
End Namespace
