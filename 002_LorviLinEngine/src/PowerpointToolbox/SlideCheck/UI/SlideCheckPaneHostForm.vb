' Opens the slide-check task pane for the active PowerPoint window. It keeps one CustomTaskPane
' per DocumentWindow in a shared dictionary, building a pane with a WPF View.Pane only when that
' window has none. Each call then makes the pane visible and starts a new presentation check.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI

Namespace PowerpointToolbox.SlideCheck.UI
<Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Public Class SlideCheckPaneHostForm
    Inherits SimplePptPaneHostFormBase

    Private Const CustomTaskPaneWidth As Integer = 375

    ''' <summary>
    ''' Shared across all instances; ShowPane passes it to ClearPanesAndGarbageCollect before each
    ''' lookup.
    ''' </summary>
    Private Shared ReadOnly Panes As New Dictionary(Of DocumentWindow, CustomTaskPane)

    Public Shared Sub ShowPane()

        ClearPanesAndGarbageCollect(Panes)

        Dim window = Engine.PowerPoint.Application.ActiveWindow
        Dim pane = TryGetPane(Panes, window)

        If pane Is Nothing Then

            Dim paneForm = New SlideCheckPaneHostForm()
            paneForm.WPFHost.Child = New View.Pane(paneForm.CancellationTokenSource.Token)
            pane = paneForm.AddPane(Panes, window, CustomTaskPaneWidth, Messages.PowerPoint.SlideCheck.PaneTitle)
        End If

        pane.Visible = True
        ' Runs on every call, whether the pane is new or reused.
        pane.NestedWPFChild(Of View.Pane).CheckPresentation()
    End Sub

    Public Overloads Shared Function TryGetPane(window As DocumentWindow) As CustomTaskPane
        Return TryGetPane(Panes, window)
    End Function
End Class
End Namespace
