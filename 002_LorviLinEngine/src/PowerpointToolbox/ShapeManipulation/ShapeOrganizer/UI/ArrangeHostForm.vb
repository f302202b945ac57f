Imports System.Reflection
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Tools.UI

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    ''' <summary>
    ''' Hosts the arrange pane in PowerPoint's task panes: one pane shared by the windows, which
    ''' listens to the selection only while visible and shows proposals for the current selection
    ''' each time it is opened.
    ''' </summary>
    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class ArrangeHostForm
        Inherits WPFHostForm

        Private Shared WithEvents _customTaskPaneCollectionWrapper As CustomTaskPaneCollectionWrapper
        Private Shared _pane As ArrangePane

        Public Shared Function ShowPane(customPanes As Microsoft.Office.Tools.CustomTaskPaneCollection) As CustomTaskPaneCollectionWrapper
            If _customTaskPaneCollectionWrapper Is Nothing Then
                Dim hostForm As New ArrangeHostForm()
                _pane = New ArrangePane()
                hostForm.WPFHost.Child = _pane
                _customTaskPaneCollectionWrapper = New CustomTaskPaneCollectionWrapper(Engine.PowerPoint.Application, customPanes, hostForm,
                                                                                       Messages.PowerPoint.ShapeManipulation.Organizer.SelectArrangement)
            End If
            _customTaskPaneCollectionWrapper.Visible = True
            _pane.UpdateMonitoringStatesOfHandlers(True)
            _pane.RefreshPane()
            Return _customTaskPaneCollectionWrapper
        End Function

        Private Shared Sub OnVisibilityChanged(visible As Boolean) Handles _customTaskPaneCollectionWrapper.VisibilityChanged
            _pane?.UpdateMonitoringStatesOfHandlers(visible)
        End Sub
    End Class
End Namespace
