' Builds a dialog with a validated template-name box and a description box, shows it, and returns
' the dialog's view model so the caller can read the entered values once the window has finished.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Templates.UI.MenuItemViewModels
Public Class TemplateDetailsFromUserRetriever
    Implements ITemplateDetailsFromUserRetriever
    Private ReadOnly _templateNameRuleSetFactory As TemplateNameRuleSetFactory
    Private Const TemplateNameMaxLength As Integer = 50
    Private Const TemplateDescriptionMaxLength As Integer = 1024

    Public Sub New(templateNameRuleSetFactory As TemplateNameRuleSetFactory)
        _templateNameRuleSetFactory = templateNameRuleSetFactory
    End Sub

    Public Function GetFromUser(title As String, actionButtonLabel As String, Optional templateOldName As String = "", Optional templateOldDescription As String = "") As DoubleInputBoxesViewModel Implements ITemplateDetailsFromUserRetriever.GetFromUser
        ' The rule set is built from the old name exactly as passed, even when it is empty for a
        ' new template.
        Dim translatedRuleSet = _templateNameRuleSetFactory.CreateRuleSet(templateOldName)
        ' An empty or Nothing old name means a new template, so the name box starts with the
        ' localised default name instead of a blank.
        Dim templateName = If(String.IsNullOrEmpty(templateOldName), Messages.PowerPoint.TemplateManager.NewTemplate, templateOldName)

        Dim templateNameControl = New TextBoxWithFocusViewModel(New Validation.SingleDataValidation(translatedRuleSet),
                                                        templateName, Messages.PowerPoint.TemplateManager.Name, TemplateNameMaxLength)

        ' The description goes through AlwaysValid, so validation never rejects it; the only bound
        ' it is given is TemplateDescriptionMaxLength, 1024.
        Dim descriptionControl = New TextBoxViewModel(New Validation.AlwaysValid(), templateOldDescription,
                                             Messages.PowerPoint.TemplateManager.TemplateDescription, TemplateDescriptionMaxLength, False)

        Dim data = New DoubleInputBoxesViewModel(title, Messages.PowerPoint.TemplateManager.TemplateDetails, String.Empty, templateNameControl, descriptionControl, actionButtonLabel)

        Dim wnd As New DoubleInputBoxes(data)
        ' The window is shown with Nothing as its owner. The same data instance the window was
        ' bound to is then returned, so the caller sees whatever the window left in it.
        wnd.SaferShowDialogWithOwner(Nothing)
        Return data
    End Function
End Class
End Namespace
