' Shows a success task pane in the active PowerPoint document window, keeping at most one pane per
' window in a shared dictionary. ShowPane first calls ClearPanesAndGarbageCollect on that
' dictionary, then reuses the active window's pane or creates one hosting a new SuccessPane.
' HidePane looks up the active window's pane and hides it.
Imports System.Reflection
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Tools
Imports LorviLin.Engine.Tools.UI

Namespace PowerPoint.ConversionTools.Success
    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class SuccessPaneHostForm
        Inherits SimplePptPaneHostFormBase
        ' Size of the task pane in pixel
        Private Const PaneWidth As Integer = 430

        ''' <summary>
        ''' Shared by all calls, keyed by document window, so each window keeps its own pane between
        ''' ShowPane calls.
        ''' </summary>
        Private Shared ReadOnly Panes As New Dictionary(Of DocumentWindow, CustomTaskPane)

        ''' <summary>
        ''' The private constructor restricts instances to InitializePane.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Sub ShowPane(successViewModel As SuccessViewModel)
            ClearPanesAndGarbageCollect(Panes)

            Dim activeWindow = Engine.PowerPoint.Application.ActiveWindow

            ' When a pane already exists for this window it is only made visible again, and the
            ' new successViewModel passed in is not used, so the pane keeps showing the view model
            ' it was created with.
            Dim pane As CustomTaskPane = TryGetPane(Panes, activeWindow)
            If pane Is Nothing Then
                pane = InitializePane(activeWindow, successViewModel)
            End If
            pane.Visible = True
        End Sub

        Private Shared Function InitializePane(activeWindow As DocumentWindow, successViewModel As SuccessViewModel) As CustomTaskPane
            Dim uc As New SuccessPane(successViewModel)

            Dim successPaneHost = New SuccessPaneHostForm
            successPaneHost.WPFHost.Child = uc
            ' AddPane registers the new pane in Panes under this window, which is what lets the
            ' next ShowPane or HidePane find it.
            Dim cleanPane As CustomTaskPane = successPaneHost.AddPane(Panes, activeWindow, PaneWidth, Common.Language.Messages.PowerPoint.SlideConverter.Destination.PaneTitle)

            Return cleanPane
        End Function

        Public Shared Sub HidePane()
            Dim activeWindow = Engine.PowerPoint.Application.ActiveWindow
            Dim pane As CustomTaskPane = TryGetPane(Panes, activeWindow)
            pane.Visible = False
        End Sub
    End Class
End Namespace
