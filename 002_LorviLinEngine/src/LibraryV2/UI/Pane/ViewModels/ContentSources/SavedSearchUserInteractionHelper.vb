Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Engine.Tools.UI.Validation

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    ''' <summary>
    ''' Asks the user for the name of a saved search, which no other saved search may have.
    ''' </summary>
    Friend Module SavedSearchUserInteractionHelper
        ''' <summary>
        ''' Nothing when the user cancels; otherwise the name without surrounding spaces.
        ''' </summary>
        Public Function GetSavedSearchName(title As String, description As String, actionButtonLabel As String, existingNames As List(Of String)) As String
            Dim rules As New TextValidationRuleSet(New IValidationRule() {
                New ItemIsUnique(existingNames, Messages.LibraryV2.SavedSearches.SearchNameAlreadyExists, ItemIsUnique.Options.IgnoreCase)})
            Dim input = InputBox.CreateFrom(title, description, rules, "", 0, actionButtonLabel)
            input.SaferShowDialogWithOwner(Nothing)
            If input.Canceled Then Return Nothing
            Return input.Input.Trim()
        End Function
    End Module
End Namespace
