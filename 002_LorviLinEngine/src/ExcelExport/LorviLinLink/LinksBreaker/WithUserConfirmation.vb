' Wraps another links-breaker service and puts a warning prompt in front of every break.
' BreakLinks and BreakSelectedLinks both go through GetUserConfirmation, which builds a singular
' or plural title and body from the link count and asks the prompt service. Only the confirmation
' choice lets the call reach the wrapped service. BreakSelectedLinks first reads the selection
' from the wrapped service and stops with that service's empty-selection message when nothing is
' selected. GetSelectedLinks and ShowEmptySelectionErrorMessage pass straight through.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace ExcelExport.LorviLinLink.LinksBreaker
    ''' <summary> A decorator for ILinksBreakerService. Asks for user confirmation before breaking links </summary>
    Public Class WithUserConfirmation
        Implements ILinksBreakerService

        ' The service this class decorates
        Private ReadOnly _decoratedLinksBreakerService As ILinksBreakerService
        Private ReadOnly _userPromptService As IUserPromptService

        Public Sub New(decoratedLinksBreakerService As ILinksBreakerService, userPromptService As IUserPromptService)
            _decoratedLinksBreakerService = decoratedLinksBreakerService
            _userPromptService = userPromptService
        End Sub

        ''' <inheritdoc />
        Public Sub BreakLinks(links As List(Of LorviLinLinkBase)) Implements ILinksBreakerService.BreakLinks
            Dim confirmation = GetUserConfirmation(links.Count)
            ' Any answer other than the confirmation leaves the links untouched.
            If confirmation <> Message.UserChoices.Confirmation Then Return
            _decoratedLinksBreakerService.BreakLinks(links)
        End Sub

        ''' <inheritdoc />
        Public Sub BreakSelectedLinks() Implements ILinksBreakerService.BreakSelectedLinks
            ' The selection is read once here and later handed to the wrapped BreakLinks, not
            ' BreakSelectedLinks, so the links confirmed are the same list that gets broken.
            Dim selectedLinks As List(Of LorviLinLinkBase) = _decoratedLinksBreakerService.GetSelectedLinks()

            ' Checked before prompting so the user is never asked to confirm breaking zero links;
            ' the wrapped service shows its own error instead.
            If Not selectedLinks.Any() Then
                _decoratedLinksBreakerService.ShowEmptySelectionErrorMessage()
                Return
            End If

            Dim confirmation = GetUserConfirmation(selectedLinks.Count)
            If confirmation <> Message.UserChoices.Confirmation Then Return

            _decoratedLinksBreakerService.BreakLinks(selectedLinks)
        End Sub

        ''' <inheritdoc />
        Public Function GetSelectedLinks() As List(Of LorviLinLinkBase) Implements ILinksBreakerService.GetSelectedLinks
            Return _decoratedLinksBreakerService.GetSelectedLinks()
        End Function

        ''' <inheritdoc />
        Public Sub ShowEmptySelectionErrorMessage() Implements ILinksBreakerService.ShowEmptySelectionErrorMessage
            _decoratedLinksBreakerService.ShowEmptySelectionErrorMessage()
        End Sub

        Private Function GetUserConfirmation(numberOfLinksToBreak As Integer) As Message.UserChoices
            Dim singleLinkTitle As String = Messages.Instance.ExcelWordPptLink.BreakSelectedLinksConfirmationTitleSingular
            Dim pluralLinkTitle As String = Messages.Instance.ExcelWordPptLink.BreakSelectedLinksConfirmationTitlePlural
            ' Pluralize chooses between the two titles from the count, so one link gets the
            ' singular wording and three links get the plural.
            Dim title = Messages.Pluralize(numberOfLinksToBreak, singleLinkTitle, pluralLinkTitle)

            Dim breakSelectionConfirmationBodySingular As String = Messages.Instance.ExcelWordPptLink.BreakSelectedLinksConfirmationBodySingular
            Dim breakSelectionConfirmationBodyPlural As String = Messages.Instance.ExcelWordPptLink.BreakSelectedLinksConfirmationBodyPlural
            ' Unlike the title call, the body call also receives numberOfLinksToBreak as an extra
            ' argument.
            Dim body As String = Messages.Pluralize(numberOfLinksToBreak, breakSelectionConfirmationBodySingular, breakSelectionConfirmationBodyPlural, numberOfLinksToBreak)

            Dim customBreakButtonText = Messages.Instance.ExcelWordPptLink.Break

            Dim userWarning = New UserWarningParameters(title, body) _
                .WithCustomConfirmButtonText(customBreakButtonText)

            ' The returned choice is compared against Message.UserChoices.Confirmation by both
            ' break methods.
            Return _userPromptService.Warn(userWarning)
        End Function

        Public Event LinksBroken As ILinksBreakerService.LinksBrokenEventHandler Implements ILinksBreakerService.LinksBroken
    End Class
End Namespace
