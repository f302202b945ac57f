' Shows the conversion tools task pane for PowerPoint's active document window, keeping a separate
' pane per window in a shared dictionary. `ShowPane` first passes that dictionary to
' `ClearPanesAndGarbageCollect`, then looks up the active window's pane. It builds a new host form
' around a WPF `ConversionToolsPane` only when the lookup returns nothing.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.UI
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Tools

Namespace PowerPoint.ConversionTools
    
<System.Reflection.Obfuscation(exclude:=True, Feature:="default", ApplyToMembers:=False)> _
Public Class ConversionToolsPaneHostForm
    Inherits SimplePptPaneHostFormBase
    Private Const PaneWidth As Integer = 430

    ''' <summary>
    ''' Shared across every call and keyed by window, so reopening the tools in the same window
    ''' reuses its pane.
    ''' </summary>
    Private Shared ReadOnly Panes As New Dictionary(Of DocumentWindow, CustomTaskPane)

    ''' <summary>
    ''' Private so host forms are created only through `InitializePane`.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Sub ShowPane(tabsViewModel As ConversionToolsViewModel)
        ClearPanesAndGarbageCollect(Panes)
        Dim activeWindow = Engine.PowerPoint.Application.ActiveWindow
        Dim pane = TryGetPane(Panes, activeWindow)
        If pane Is Nothing Then
            pane = InitializePane(activeWindow, tabsViewModel)
        End If
        ' Reached for both reused and newly built panes, so a hidden pane is shown again.
        pane.Visible = True
    End Sub

    Private Shared Function InitializePane(activeWindow As DocumentWindow, tabsViewModel As ConversionToolsViewModel) As CustomTaskPane
        Dim filterPane = New ConversionToolsPane(tabsViewModel)
        Dim paneHostForm = New ConversionToolsPaneHostForm()
        paneHostForm.WPFHost.Child = filterPane
        Dim pane = paneHostForm.AddPane(Panes, activeWindow, PaneWidth, Messages.PowerPoint.ConversionTools.Title)
        Return pane
    End Function
End Class
End Namespace
