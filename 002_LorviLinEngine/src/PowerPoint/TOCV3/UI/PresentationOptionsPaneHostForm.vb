' Opens and tracks PowerPoint custom task panes for presentation options, keyed by document
' window. ShowPane reuses the active window's pane or builds a new one, switches tab if one is
' requested, and shows the pane. Building a pane puts a WPF view, bound to a view model made from
' tab view models for the active presentation, into the host form. It also hooks the pane's
' visibility so agenda storage layouts are hidden when the pane closes. A reload hides the current
' pane and reopens it through the engine.
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AdminLevelEdition

Namespace PowerPoint.TOCV3.UI
    <System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
    Public Class PresentationOptionsPaneHostForm
        Inherits SimplePptPaneHostFormBase
        Implements IPaneHost
        Private Const PaneWidth As Integer = 435

        ''' <summary>
        ''' This map is shared by every caller. TryGetPane reads it and AddPane registers new panes
        ''' in it.
        ''' </summary>
        Private Shared ReadOnly Panes As New Dictionary(Of Microsoft.Office.Interop.PowerPoint.DocumentWindow, Microsoft.Office.Tools.CustomTaskPane)

        Public ReadOnly Property CurrentPane As System.Windows.Forms.UserControl Implements IPaneHost.CurrentPane
            Get
                Dim pptWindow = Engine.PowerPoint.Application.ActiveWindow
                Dim pane = TryGetPane(Panes, pptWindow)
                Return If(pane Is Nothing, Nothing, pane.Control)
            End Get
        End Property

        Public Shared Sub ShowPane(Optional tabToSelect As String = Nothing)
            ClearPanesAndGarbageCollect(Panes)

            Dim pptWindow = Engine.PowerPoint.Application.ActiveWindow
            Dim pane = TryGetPane(Panes, pptWindow)
            If (pane Is Nothing) Then
                pane = InitializePane(pptWindow)

                ' Usage is tracked only when a new pane is created, not when an existing pane is
                ' shown again.
                LorviLin.Stats.Tracking.StatsTracker.TrackSingleAction(Stats.Tracking.LorviLinActions.PPTPresentationOptionsOpenPane)
            End If
            SelectRequestedTab(pane, tabToSelect)

            pane.Visible = True
        End Sub

        Public Shared Function IsPaneOpenForPresentation(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
            ' A presentation with no active window counts as having no open pane.
            Dim presentationWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow = presentation.TryGetActiveWindow
            If presentationWindow Is Nothing Then Return False

            Dim pane = TryGetPane(Panes, presentationWindow)
            Return pane IsNot Nothing AndAlso pane.Visible
        End Function

        Private Shared Sub SelectRequestedTab(customTaskPane As Microsoft.Office.Tools.CustomTaskPane, tabName As String)
            If String.IsNullOrEmpty(tabName) Then Return
            Dim vm = GetPaneViewModel(customTaskPane)
            vm.SelectTab(tabName)
        End Sub

        Private Shared Function GetPaneViewModel(customTaskPane As Microsoft.Office.Tools.CustomTaskPane) As PresentationOptionsViewModel
            Dim currentUi = customTaskPane.NestedWPFHost().Child
            ' This is an implicit conversion, so the hosted child must be a
            ' PresentationOptionsPane or it throws. TryCast returns Nothing if the DataContext is
            ' another type.
            Dim paneView As PresentationOptionsPane = currentUi
            Return TryCast(paneView.DataContext, PresentationOptionsViewModel)
        End Function

        Private Shared Function InitializePane(activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow) As Microsoft.Office.Tools.CustomTaskPane
            Dim form As New PresentationOptionsPaneHostForm()

            ' Init ViewModel
            Dim pres = Engine.PowerPoint.Application.TryGetActivePresentation
            Dim pw As New PresentationWrapper(pres)
            Dim agendaPreviewGenerator As New AgendaPreviewGenerator(pw)
            Dim agendaPreviewViewModel As New AgendaPreviewViewModel(agendaPreviewGenerator, form)

            Dim tabsBuilder As New AgendaTabsBuilder(pw, agendaPreviewViewModel, Engine.PowerPoint.Application)
            Dim presentationOptionsViewModel As New PresentationOptionsViewModel(tabsBuilder.GetPresentationOptionsTabViewModels)

            ' Our UserControl is hosted inside a WPFHost which is a Windows.Form.Integration.ElementHost
            ' which belongs to the System.Windows.Form.
            form.WPFHost.Child = New PresentationOptionsPane(presentationOptionsViewModel)

            Dim presentationName = pres.Name
            Dim paneTitle = String.Format(Common.Language.Messages.PowerPoint.Toc.EditAgenda.PresentationOptionsPaneTitle, presentationName)
            Dim pane = form.AddPane(Panes, activeWindow, PaneWidth, paneTitle)

            ' VisibleChanged fires on both show and hide, so IsPaneClosed filters for closing. The
            ' lambda captures pres, so it acts on the presentation the pane was built for, even if
            ' another one becomes active.
            AddHandler pane.VisibleChanged, Sub(sender, e) OnPaneClosedHideAgendaStorageLayouts(sender, pres)
            Return pane
        End Function

        Private Shared Sub OnPaneClosedHideAgendaStorageLayouts(sender As Object, presentation As Microsoft.Office.Interop.PowerPoint.Presentation)
            If IsPaneClosed(TryCast(sender, Microsoft.Office.Tools.CustomTaskPane)) Then
                PowerPoint.TOCV3.Helper.AgendaMasterVisibilityUpdater.HideAgendaStorageLayouts(presentation)
            End If
        End Sub

        Private Shared Function IsPaneClosed(pane As Microsoft.Office.Tools.CustomTaskPane) As Boolean
            ' A sender that is not a task pane counts as closed.
            Return pane Is Nothing OrElse pane.IsClosed()
        End Function

        Public Shared Sub OnPaneReloadNeeded()
            ' Hiding raises VisibleChanged on the old pane before the pane is reopened with no tab
            ' requested.
            HidePane()
            Engine.PowerPoint.OpenPresentationOptionsPane(Nothing)
        End Sub

        Private Shared Sub HidePane()
            Dim pptWindow = Engine.PowerPoint.Application.ActiveWindow
            Dim pane = TryGetPane(Panes, pptWindow)
            ' The active window must already have a pane, otherwise this line throws.
            pane.Visible = False
        End Sub
    End Class
End Namespace
