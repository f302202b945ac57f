Imports Microsoft.Office.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelExport.ExcelLinkManager.PaneWatcher

    ''' <summary>
    ''' Keeps each watched task pane paired with its presentation, and reports whether any visible
    ''' pane belongs to the active presentation.
    ''' </summary>
    Public Class ExcelLinkManagerPaneWatcher
        Implements IExcelLinkManagerPaneWatcher

        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42505 ' The function 'PanesVisibilityOnActivePresentationUpdated.Invoke' is exposed to COM, but is declared as a Event. Events are not exposed to COM. Use the 'ComSourceInterfacesAttribute' to declare the source interfaces of this type which are exposed as methods to COM.
        Public Event PanesVisibilityOnActivePresentationUpdated(visibility As PaneVisibility) Implements IExcelLinkManagerPaneWatcher.PanesVisibilityOnActivePresentationUpdated
#Enable Warning BC42505 ' The function 'PanesVisibilityOnActivePresentationUpdated.Invoke' is exposed to COM, but is declared as a Event. Events are not exposed to COM. Use the 'ComSourceInterfacesAttribute' to declare the source interfaces of this type which are exposed as methods to COM.
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        Private ReadOnly _panePresentationPairs As List(Of PanePresentationPair)

        ''' <summary>
        ''' A Nothing pane or presentation is not recorded, but the visibility event is still raised
        ''' for the active presentation.
        ''' </summary>
        Public Sub AddPaneToWatch(pane As CustomTaskPane, presentation As Microsoft.Office.Interop.PowerPoint.Presentation) Implements IExcelLinkManagerPaneWatcher.AddPaneToWatch

            If pane IsNot Nothing AndAlso presentation IsNot Nothing Then
                Dim pair As New PanePresentationPair(pane, presentation)
                _panePresentationPairs.Add(pair)

                ' Each pane must be added only once: a second pair for the same pane makes the
                ' Single lookup on close throw.
                AddHandler pane.VisibleChanged, AddressOf OnPaneVisibleChanged
            End If

            RaiseNoPaneOpenedOnActivePresentation(_application.TryGetActivePresentation)
        End Sub

        Private Sub OnWindowActivate(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, wn As Microsoft.Office.Interop.PowerPoint.DocumentWindow)
            RaiseNoPaneOpenedOnActivePresentation(presentation)
        End Sub

        Private Sub OnPaneVisibleChanged(sender As Object, e As EventArgs)
            Dim pane As CustomTaskPane = CType(sender, CustomTaskPane)
            If pane.IsClosed Then
                ' The pair is removed only once the pane is closed, not merely hidden. A hidden
                ' pane stays paired and can report Opened again.
                Dim pair = _panePresentationPairs.Single(Function(candidate) candidate.Pane Is pane)
                _panePresentationPairs.Remove(pair)
            End If
            RaiseNoPaneOpenedOnActivePresentation(_application.TryGetActivePresentation)
        End Sub

        Private Sub RaiseNoPaneOpenedOnActivePresentation(presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            ' Presentations are matched by reference. A Nothing presentation matches no pair,
            ' since Nothing is never stored, so it reports NoPaneVisible.
            Dim visibility As PaneVisibility = If(_panePresentationPairs.Any(Function(pair) pair.Presentation Is presentation AndAlso pair.Pane.Visible), PaneVisibility.AtLeastOneVisiblePane, PaneVisibility.NoPaneVisible)
            RaiseEvent PanesVisibilityOnActivePresentationUpdated(visibility)
        End Sub

        Private Class PanePresentationPair

            Public Sub New(taskPane As CustomTaskPane, pptPresentation As Microsoft.Office.Interop.PowerPoint.Presentation)
                Pane = taskPane
                Presentation = pptPresentation
            End Sub

            Public Property Pane As CustomTaskPane
            Public Property Presentation As Microsoft.Office.Interop.PowerPoint.Presentation

        End Class

    End Class

End Namespace
