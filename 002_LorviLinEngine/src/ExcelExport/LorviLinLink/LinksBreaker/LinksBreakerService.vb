Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Language
Imports LorviLin.Stats.Tracking

Namespace ExcelExport.LorviLinLink.LinksBreaker
    Public Class LinksBreakerService
        Implements ILinksBreakerService

        Private ReadOnly _application As MsPowerPoint.Application
        Private ReadOnly _toasterDisplayer As IToasterDisplayer

        Public Sub New(application As MsPowerPoint.Application, toasterDisplayer As IToasterDisplayer)
            _application = application
            _toasterDisplayer = toasterDisplayer
        End Sub

        ''' <summary>
        ''' Raised with the same list that was broken, after the toast is shown.
        ''' </summary>
        Public Event LinksBroken As ILinksBreakerService.LinksBrokenEventHandler Implements ILinksBreakerService.LinksBroken

        ''' <summary>
        ''' No empty-list guard here; callers with user selections go through BreakSelectedLinks. If
        ''' DestroyLink throws, the links after it stay intact and no tracking, toast or event
        ''' follows.
        ''' </summary>
        Public Sub BreakLinks(links As List(Of LorviLinLinkBase)) Implements ILinksBreakerService.BreakLinks
            links.ForEach(Sub(link) link.DestroyLink())
            StatsTracker.TrackSingleAction(LorviLinActions.PPTBreakXLLinks, New PPTBreakXLLinksMetadata(links.Count))
            ShowConfirmationToaster(links.Count)
            RaiseEvent LinksBroken(links)
        End Sub

        Public Sub BreakSelectedLinks() Implements ILinksBreakerService.BreakSelectedLinks
            Dim links As List(Of LorviLinLinkBase) = GetSelectedLinks()
            ' An empty selection shows a modal message instead of breaking, tracking or toasting.
            If Not links.Any Then
                ShowEmptySelectionErrorMessage()
                Return
            End If
            BreakLinks(links)
        End Sub

        Public Function GetSelectedLinks() As List(Of LorviLinLinkBase) Implements ILinksBreakerService.GetSelectedLinks
            Dim selection As PptSelectionWrapper = New PptSelectionWrapper(_application.ActiveWindow.Selection)
            Dim uslLinks As IEnumerable(Of LorviLinLinkBase) = selection.GetSelectedLinks()
            ' A selection without a shape range yields an empty list even if links were found
            ' above.
            If Tools.Extensions.PptSelectionExtension.SaferShapeRange(selection.Selection) Is Nothing Then Return New List(Of LorviLinLinkBase)
            Return uslLinks.ToList
        End Function

        Public Sub ShowEmptySelectionErrorMessage() Implements ILinksBreakerService.ShowEmptySelectionErrorMessage
            Dim viewModel As New InformationViewModel(Messages.Instance.ExcelWordPptLink.SelectionDoesNotContainLinksToBreakBody, Nothing, Messages.Common2.Ok, False, True, Messages.Instance.ExcelWordPptLink.SelectionDoesNotContainLinksToBreakTitle)
            Dim window As New InformationWindow(viewModel)
            window.SaferShowDialogWithOwner(Nothing)
        End Sub

        Private Sub ShowConfirmationToaster(numberOfBrokenLinks As Integer)
            ' Picks the singular or plural text by count, and the count is also passed in for the
            ' message; for example, 3 broken links uses the plural text with 3.
            Dim message As String = Messages.Pluralize(numberOfBrokenLinks, Messages.Instance.ExcelWordPptLink.XLinksSuccessfullyBrokenSingular, Messages.Instance.ExcelWordPptLink.XLinksSuccessfullyBrokenPlural, numberOfBrokenLinks)
            Dim viewModel = New ToasterViewModel(message, "")
            _toasterDisplayer.Display(viewModel, Nothing)
        End Sub
    End Class
End Namespace
