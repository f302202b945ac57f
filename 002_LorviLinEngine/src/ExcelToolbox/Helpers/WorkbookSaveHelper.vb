' Makes sure a workbook has been saved before work continues, and prompts the user only when it
' has never been saved.
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Helpers
    Public Class WorkbookSaveHelper
        Implements IWorkbookSaveHelper

        Private ReadOnly _userPromptService As Tools.UI.UserPrompts.IUserPromptService

        Public Sub New(userPromptService As Tools.UI.UserPrompts.IUserPromptService)
            _userPromptService = userPromptService
        End Sub

        Public Function AskUserToSaveIfNeeded(workbook As Microsoft.Office.Interop.Excel.Workbook, title As String, body As String, confirm As String) As Boolean Implements IWorkbookSaveHelper.AskUserToSaveIfNeeded
            If workbook.HasEverBeenSaved Then
                Return True
            End If

            ' Declining the prompt returns False without saving. Otherwise the result of
            ' UserFriendlySaveAs decides the outcome.
            If Not _userPromptService.AskUserToAgreeToSave(title, body, confirm) Then
                Return False
            End If

            Return workbook.UserFriendlySaveAs(Nothing)
        End Function
    End Class
End Namespace
