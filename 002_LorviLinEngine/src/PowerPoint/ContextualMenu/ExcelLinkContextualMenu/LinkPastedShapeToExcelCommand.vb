Imports LorviLin.Common.Language
Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
    ''' <summary>
    ''' An ICommand that links the pasted shape to Excel. When the workbook needs saving, the user
    ''' is first asked to agree to a save.
    ''' </summary>
    Public Class LinkPastedShapeToExcelCommand
        Implements System.Windows.Input.ICommand

        Private ReadOnly _excelClipboardReader As IExcelClipboardReader
        Private ReadOnly _userPromptService As IUserPromptService
        Private ReadOnly _linkPastedShapeToExcelAction As Action

        ''' <summary>
        ''' Builds a LinkPastedShapeToExcelCommand instance
        ''' </summary>
        ''' <param name="excelClipboardReader">The instance in charge of reading Excel workbook informations from the Windows Clipboard</param>
        ''' <param name="userPromptService">The service to display user prompts</param>
        ''' <param name="linkPastedShapeToExcelAction">The action that links the pasted shape with an excel element from the original presentation clipboard</param>
        Public Sub New(excelClipboardReader As IExcelClipboardReader,
                       userPromptService As IUserPromptService,
                       linkPastedShapeToExcelAction As Action)
            _excelClipboardReader = excelClipboardReader
            _userPromptService = userPromptService
            _linkPastedShapeToExcelAction = linkPastedShapeToExcelAction
        End Sub

        ''' <summary>
        ''' The command is always enabled, and CanExecuteChanged is never raised.
        ''' </summary>
        Public Function CanExecute(parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            Return True
        End Function

        ''' <summary>
        ''' Executes the Action only if everything is ready
        ''' </summary>
        ''' <param name="parameter"></param>
        Public Sub Execute(parameter As Object) Implements System.Windows.Input.ICommand.Execute

            Try
                If Not _excelClipboardReader.WorkbookNeedToBeSaved Then
                    _linkPastedShapeToExcelAction.Invoke()
                Else
                    If Not _userPromptService.AskUserToAgreeToSave(Messages.Instance.Excel.LinkContextualMenu.SaveMessageBoxTitle _
                                                                      , Messages.Instance.Excel.LinkContextualMenu.SaveMessageBoxBody _
                                                                      , Messages.Instance.Common.Save) Then Exit Sub

                    ' The clipboard is checked again after the prompt, since it may have changed
                    ' while the dialog was open. If the Excel data is gone, the error is thrown
                    ' and passed to the handler below.
                    Dim stillExcelElementInClipboard = _excelClipboardReader.ContainsImportableDataFromExcel()
                    If Not stillExcelElementInClipboard Then Throw New ErrorMessageException(Messages.Instance.ContextualMenu.ErrorClipboardChanged)

                    Dim savedOrIgnored = _excelClipboardReader.SaveWorkbook()

                    ' The link runs only when the workbook was saved (Ok). A declined
                    ' prompt or any other result ends silently.
                    If savedOrIgnored <> IExcelClipboardReader.SaveResult.Ok Then Exit Sub

                    _linkPastedShapeToExcelAction.Invoke()

                End If
            Catch ex As Exception
                ' Every failure, including a changed clipboard, goes to the engine's exception
                ' handler instead of propagating out of the command.
                Engine.Instance.HandleException(ex, "Excel Link Contextual Menu - Link to copied shape", True, Nothing)
            End Try

        End Sub

        Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

    End Class
End Namespace
