Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop

Namespace Tools.Extensions

    ''' <summary>
    ''' Extensions for PowerPoint <see cref="PowerPoint.Panes"/> object
    ''' </summary>
    <HideModuleName> Public Module PptPanesExtensions

        ' ReSharper disable once InconsistentNaming
        ''' <summary>
        ''' Activates a pane by its view type. For some reason, it does not trigger an event on the EventManger :( 
        ''' https://social.msdn.microsoft.com/Forums/office/en-US/2d63db75-8634-43dd-88f1-0f397b40cae7/powerpoint-2010-slidepanethumbnail-panel-activate-trigger-event-?forum=isvvba
        ''' </summary>
        ''' <param name="panes">The panes.</param>
        ''' <param name="viewType">Type of the view.</param>
        <Extension>
        Public Sub Activate(panes As MsPowerPoint.Panes, viewType As MsPowerPoint.PpViewType)
            ' Panes are 1-based. Every pane with the matching view type is activated, and with no
            ' match the active pane stays unchanged.
            For i As Integer = 1 To panes.Count
                Dim pane As MsPowerPoint.Pane = panes(i)
                If pane.ViewType = viewType Then pane.Activate()
            Next
        End Sub

    End Module
End Namespace
