' Supports making a new library folder. One method asks the user for a name that must pass a
' file-name legality rule, returning Nothing on cancel. The other creates the directory at a given
' path and raises an exception if anything already exists there or creation fails.
Imports System.IO
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input

Namespace LibraryV2.UI.Tree.ViewModel.Folder
Friend Class DirectoryCreator

#Region " Methods "

    Public Shared Function RequestNewFolderName(nameValidator As INameValidator) As String
        Dim nameRuleSet As New TextValidationRuleSet(New IValidationRule() {New FileNameIsLegal(nameValidator)})

        Dim title As String = Messages.LibraryV2.UI.NewFolder
        Dim description As String = Messages.LibraryV2.UI.EnterNewFolderName
        Dim input As InputBox = InputBox.CreateFrom(title, description, nameRuleSet, "", 0, Nothing)
        input.SaferShowDialogWithOwner(Nothing)

        If input.Canceled Then Return Nothing
        ' Leading and trailing spaces and newlines are stripped before the name is returned.
        Return input.Input.TrimSpacesAndNewLines
    End Function

    Public Shared Sub CreateDirectoryIfNotExists(folderPath As String)
        Dim folderName As String = New DirectoryInfo(folderPath).Name

        ' A file at this path counts as existing too, so an existing item is never reused.
        If FileSystemInfoHelper.FileOrDirectoryExists(folderPath) Then
            PathHelper.ThrowExistingItemException(folderPath.ToStructuredPath)
        End If

        Try
            Directory.CreateDirectory(folderPath)
        Catch ex As Exception
            Dim message As String = String.Format(Messages.LibraryV2.UI.FolderCouldNotBeCreated, folderName)
            Throw New ErrorMessageException(message, ex)
        End Try

    End Sub

#End Region

End Class
End Namespace
