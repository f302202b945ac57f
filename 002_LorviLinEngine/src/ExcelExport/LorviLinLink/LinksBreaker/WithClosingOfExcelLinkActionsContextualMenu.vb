Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ImportExcel.LorviLinLink

Namespace ExcelExport.LorviLinLink.LinksBreaker
    ''' <summary> A decorator for ILinksBreakerService. Closes the right click contextual menu options after links are broken from it. </summary>
    Public Class WithClosingOfExcelLinkActionsContextualMenu
        Implements ILinksBreakerService

        ' The service this class decorates
        Private ReadOnly _decoratedLinksBreakerService As ILinksBreakerService
        Private ReadOnly _application As Application

        Public Sub New(decoratedLinksBreakerService As ILinksBreakerService, application As Application)
            _decoratedLinksBreakerService = decoratedLinksBreakerService
            _application = application
        End Sub

        ''' <inheritdoc />
        Public Sub BreakLinks(links As List(Of LorviLinLinkBase)) Implements ILinksBreakerService.BreakLinks
            _decoratedLinksBreakerService.BreakLinks(links)
            ' Runs only after the decorated service returns. If it throws, the selection and focus
            ' are left as they were.
            UnselectAllWhilePreservingFocusOnPptWindow()
        End Sub

        ''' <inheritdoc />
        Public Sub BreakSelectedLinks() Implements ILinksBreakerService.BreakSelectedLinks
            _decoratedLinksBreakerService.BreakSelectedLinks()
            UnselectAllWhilePreservingFocusOnPptWindow()
        End Sub

        ''' <inheritdoc />
        Public Function GetSelectedLinks() As List(Of LorviLinLinkBase) Implements ILinksBreakerService.GetSelectedLinks
            ' Passes straight through without unselecting, because reading the selection changes
            ' nothing.
            Return _decoratedLinksBreakerService.GetSelectedLinks()
        End Function

        ''' <inheritdoc />
        Public Sub ShowEmptySelectionErrorMessage() Implements ILinksBreakerService.ShowEmptySelectionErrorMessage
            ' Passes straight through, so focus stays wherever the message leaves it.
            _decoratedLinksBreakerService.ShowEmptySelectionErrorMessage()
        End Sub

        ''' <summary> Unselects the LorviLinLinks and gives the focus back to the PowerPoint Window. </summary>
        ''' <remarks>
        ''' This was being done to make pasting simpler, since focus would otherwise stay on our
        ''' contextual menu, and the user would use the Ctrl + V shortcut, which is now annoying
        ''' because if you ever want to "Paste as image", you have to add the Shift key."
        ''' </remarks>
        Private Sub UnselectAllWhilePreservingFocusOnPptWindow()
            ' The selection is cleared before the window is activated, so focus returns to the
            ' slide with nothing selected.
            _application.ActiveWindow.Selection.Unselect()
            ' Focus moves back to the presentation window so keyboard shortcuts act on the slide.
            _application.ActiveWindow.Activate()
        End Sub

        Public Event LinksBroken As ILinksBreakerService.LinksBrokenEventHandler Implements ILinksBreakerService.LinksBroken
    End Class
End Namespace
