' Hosts the WPF link-manager view in a PowerPoint custom task pane and keeps at most one pane per
' document window in a shared dictionary keyed by window. ShowPane reuses the active window's pane
' or builds a new one. A new pane gets its own view model, is registered with the pane watcher for
' the active presentation, and disposes that view model once the pane is closed. HidePaneInWindows
' and PaneAlreadyOpened only look up existing panes and never create them.
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.PaneWatcher
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Stats.Tracking

Namespace ExcelExport.ExcelLinkManager

    <Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class ExcelLinkManagerPaneHostForm
        Inherits SimplePptPaneHostFormBase
        Implements IPaneHost

        ''' <summary>
        ''' Width passed to AddPane for each newly created pane.
        ''' </summary>
        Private Const PaneWidth = 435
        ''' <summary>
        ''' Shared by all instances, so every static entry point and CurrentPane see the same
        ''' window-to-pane map.
        ''' </summary>
        Private Shared ReadOnly Panes As New Dictionary(Of Microsoft.Office.Interop.PowerPoint.DocumentWindow, CustomTaskPane)

        Public ReadOnly Property CurrentPane As UserControl Implements IPaneHost.CurrentPane
            Get
                Dim activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow = Engine.PowerPoint.Application.ActiveWindow
                ' Yields Nothing when the active window has no pane yet.
                Return TryGetPane(Panes, activeWindow)?.Control
            End Get
        End Property

        Public Shared Sub ShowPane(excelLinkManagerPaneWatcher As IExcelLinkManagerPaneWatcher, excelLinkManagerBuilder As ExcelLinkManagerBuilder)

            ' With the feature off, no pane is created, reused or shown.
            If Not FeatureManager.UseExcelLinkManager Then Return

            ClearPanesAndGarbageCollect(Panes)

            Dim activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow = Engine.PowerPoint.Application.ActiveWindow

            Dim pane As CustomTaskPane = TryGetPane(Panes, activeWindow)
            ' The opening is tracked only when a pane is created, not when an existing pane is
            ' shown again.
            If pane Is Nothing Then
                pane = InitializePane(activeWindow, excelLinkManagerPaneWatcher, excelLinkManagerBuilder)
                StatsTracker.TrackSingleAction(LorviLinActions.PPTXLLinkManagerOpened)
            End If

            ' Runs for both new and reused panes, so calling ShowPane on a hidden pane makes it
            ' visible again.
            pane.Visible = True


        End Sub

        Public Shared Sub HidePaneInWindows(windows As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.DocumentWindow))
            windows.ForEach(Sub(window)
                                Dim pane As CustomTaskPane = TryGetPane(Panes, window)
                                ' Windows without a pane are skipped; this Return leaves only the
                                ' lambda for this window.
                                If pane Is Nothing Then Return
                                pane.Visible = False
                            End Sub)
        End Sub

        ''' <summary>
        ''' Returns False both when the window has no pane and when its pane exists but is hidden.
        ''' </summary>
        Public Shared Function PaneAlreadyOpened(window As Microsoft.Office.Interop.PowerPoint.DocumentWindow) As Boolean
            Dim pane As CustomTaskPane = TryGetPane(Panes, window)
            If pane IsNot Nothing Then
                Return pane.Visible
            End If
            Return False
        End Function

        Private Shared Function InitializePane(activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow, excelLinkManagerPaneWatcher As IExcelLinkManagerPaneWatcher, excelLinkManagerBuilder As ExcelLinkManagerBuilder) As CustomTaskPane
            Dim simpleHost = New ExcelLinkManagerPaneHostForm
            ' Built once per pane, so each window's pane has a separate view model.
            Dim excelLinkManagerViewModel = excelLinkManagerBuilder.UnhidePowerPointTextExport().Build()
            simpleHost.WPFHost.Child = New ExcelLinkManagerPane(excelLinkManagerViewModel)

            Dim pane = simpleHost.AddPane(Panes, activeWindow, PaneWidth, ExcelCommonMessages.ExcelLinkManager.ExcelLinkManagerPaneTitle)

            ' The pane is paired with the presentation that is active at creation time.
            excelLinkManagerPaneWatcher.AddPaneToWatch(pane, Engine.PowerPoint.Application.ActivePresentation)

            ' The lambda captures this pane's view model, so each pane disposes only its own;
            ' hiding a pane does not dispose it, only closing does.
            AddHandler pane.VisibleChanged, Sub(sender, args) DisposePaneViewModelIfIsClosed(sender, excelLinkManagerViewModel)

            Return pane

        End Function

        Private Shared Sub DisposePaneViewModelIfIsClosed(sender As Object, excelLinkManagerViewModel As ExcelLinkManagerViewModel)
            Dim customTaskPane = CType(sender, CustomTaskPane)
            ' A Nothing sender is handled as if the pane were closed.
            If customTaskPane Is Nothing OrElse customTaskPane.IsClosed Then
                excelLinkManagerViewModel.Dispose()
            End If
        End Sub

    End Class

End Namespace
