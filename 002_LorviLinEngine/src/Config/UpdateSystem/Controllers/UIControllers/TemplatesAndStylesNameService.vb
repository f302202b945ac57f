' Asks the user for a description when publishing templates and styles, through a validated input
' box. The title and message differ depending on whether there are pending template and style
' changes. Cancelling returns an empty string.
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange

Namespace Config.UpdateSystem.Controllers.UIControllers
    Public Class TemplatesAndStylesNameService
        Implements Interfaces.ITemplatesAndStylesNameService

        Public Function GetTemplatesAndStylesName() As String Implements Interfaces.ITemplatesAndStylesNameService.GetTemplatesAndStylesName
            ' Input must be non-empty and a legal file name according to the repository path's own
            ' name validator.
            Dim validationRuleSet = New TextValidationRuleSet(New IValidationRule() {
                                                                New TextIsNotEmpty(Messages.Instance.CustomizationExchange.DescriptionCannotBeEmpty),
                                                                New FileNameIsLegal(EffectiveSettings.EffectiveSettings.Instance.RepositoryPath.GetNameValidator())
                                                            })

            Dim hasPendingChanges As Boolean = TemplatesAndStylesChangeHandler.Instance.HasPendingTemplatesAndStylesChanges

            Dim inputWindowTitle As String = If(hasPendingChanges, Messages.Instance.CustomizationExchange.PublishMyChanges, Messages.Instance.CustomizationExchange.Publish)
            Dim inputWindowMessage As String = If(hasPendingChanges, Messages.Instance.CustomizationExchange.EnterDescription, Messages.Instance.CustomizationExchange.PleaseAddDescription)

            ' The box opens with an empty default value.
            Dim inputWindow = InputBox.CreateFrom(inputWindowTitle, inputWindowMessage, validationRuleSet, "", 100, Nothing)
            inputWindow.SaferShowDialogWithOwner(Nothing)

            ' On cancel, an empty string is returned regardless of anything typed.
            If (inputWindow.Canceled) Then
                Return ""
            End If
            Return inputWindow.Input
        End Function
    End Class
End Namespace
