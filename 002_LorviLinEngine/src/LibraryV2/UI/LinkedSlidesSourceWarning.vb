' Asks the user to confirm replacing or deleting slides that are the source of linked slides, and
' records a stats action only when the user confirms. Each public check leads into one warning
' prompt resolved from the Ninject kernel. That prompt carries a custom confirm-button label and
' makes Cancel the default button.
Imports LorviLin.Common.Language.Messages.LibraryV2.LinkedSlideSourceOperation
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Message
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI
    Public Class LinkedSlidesSourceWarning

        Public Shared Function UserConfirmsSlideReplacement() As Boolean
            Return UserConfirmsActionWithStats(ReplaceSourceSlideWithDeckConfirmation, ReplaceAnyway)
        End Function

        Public Shared Function UserConfirmsSlideDeletion() As Boolean
            Return UserConfirmsActionWithStats(DeleteSourceSlideConfirmation, DeleteAnyway)
        End Function

        Public Shared Function UserConfirmsMassDeletion(numberOfElements As Integer) As Boolean
            ' A count of exactly one reuses the single-slide deletion wording. Any other count is
            ' formatted into the multi-item message, so 5 produces the five-item text.
            If numberOfElements = 1 Then Return UserConfirmsSlideDeletion()
            Dim actionDescription As String = String.Format(DeleteXxItemsIncludingSourceSlideConfirmation, numberOfElements)
            Return UserConfirmsActionWithStats(actionDescription, DeleteAnyway)
        End Function

        Private Shared Function UserConfirmsActionWithStats(actionDescription As String, confirmationLabel As String) As Boolean
            If UserConfirmsAction(actionDescription, confirmationLabel) Then
                ' The action is tracked only after a confirmation, so a refusal leaves no stats
                ' entry.
                StatsTracker.TrackSingleAction(LorviLinActions.DeleteOrReplaceSourceSlide)
                Return True
            End If

            Return False
        End Function

        Private Shared Function UserConfirmsAction(actionDescription As String, confirmationLabel As String) As Boolean
            ' We didn't track stats before, and we are wary of skewing data by adding these stats now
            Dim userPromptService As IUserPromptService = NinjectKernel.Get(Of IUserPromptService)()
            Dim result As UserChoices = userPromptService.Warn(New UserWarningParameters(ConfirmationTitle, actionDescription).WithCustomConfirmButtonText(confirmationLabel).WithCancelAsDefaultButton(True))

            ' Any returned choice other than Confirmation counts as a refusal.
            Return result = UserChoices.Confirmation
        End Function
    End Class
End Namespace
