' Shows the AI task pane for the active PowerPoint document window, keeping at most one pane per
' window in the shared Panes map. ShowPane first prunes that map through
' ClearPanesAndGarbageCollect, then looks up the active window's pane and, only if none exists,
' builds a host form whose WPF host holds an AiPane bound to the given view model.
Imports System.Reflection
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.UI

Namespace PowerPoint.AzureOpenAI.UI
<Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Public Class AiPaneHostForm
    Inherits SimplePptPaneHostFormBase

    Private Const CustomTaskPaneWidth As Integer = 400

    Private Shared ReadOnly Panes As Dictionary(Of Microsoft.Office.Interop.PowerPoint.DocumentWindow, CustomTaskPane) =
            New Dictionary(Of Microsoft.Office.Interop.PowerPoint.DocumentWindow, CustomTaskPane)()

    Public Shared Sub ShowPane(aiPaneViewModel As AiPaneViewModel)
        ClearPanesAndGarbageCollect(Panes)
        Dim activeWindow = Engine.PowerPoint.Application.ActiveWindow
        Dim customPane As CustomTaskPane = TryGetPane(Panes, activeWindow)

        ' When a pane already exists for this window it is reused as is, so the view model passed
        ' in on later calls is not used.
        If customPane Is Nothing Then
            Dim host = New AiPaneHostForm()
            host.WPFHost.Child = New AiPane(aiPaneViewModel)
            customPane = host.AddPane(Panes, activeWindow, CustomTaskPaneWidth, Messages.PowerPoint.AiPane.AiPaneTitle)
        End If
        customPane.Visible = True
    End Sub
End Class
End Namespace
