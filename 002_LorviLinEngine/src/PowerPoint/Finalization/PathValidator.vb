Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language

Namespace PowerPoint.Finalization
    ''' <summary>
    ''' Checks a destination before a document is written there.
    ''' </summary>
    Public Class PathValidator
        ' Windows' MAX_PATH is 260 characters, the terminating null included.
        Private Const MaxFullPathLength As Integer = 259

        ''' <summary>
        ''' pathError is Nothing when the destination is valid. An online folder is not looked for
        ''' on disk.
        ''' </summary>
        Public Shared Function IsPathValid(fileNameWithExtension As String, folderPath As String, ByRef pathError As String) As Boolean
            pathError = Nothing
            If Not PathHelper.IsOnlinePath(folderPath) AndAlso Not Directory.Exists(folderPath) Then
                pathError = Messages.FinalizeWindow.FilePathInvalid
            ElseIf folderPath.TrimEnd("\"c).Length + 1 + fileNameWithExtension.Length > MaxFullPathLength Then
                pathError = Messages.FinalizeWindow.FullPathTooLong
            End If
            Return pathError Is Nothing
        End Function

        Public Shared Function FileAlreadyExistsAndUserHasDeclinedToReplace(filePath As String) As Boolean
            If Not File.Exists(filePath) Then Return False
            Dim answer = UserDialog.ShowMsgBox(String.Format(Messages.FinalizeWindow.ReplacementConfirmation, Path.GetFileName(filePath)),
                                               MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleWarning)
            Return answer <> MsgBoxResult.Yes
        End Function
    End Class
End Namespace
