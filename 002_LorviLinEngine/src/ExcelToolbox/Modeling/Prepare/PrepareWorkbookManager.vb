' Manages the files around a prepare run on the active Excel workbook. CheckPreconditions is the
' entry point. It makes sure the workbook has a path, can warn about a very large cell count and
' asks the user to save unsaved changes. Then it saves the open workbook as a temp copy, so later
' edits land in that copy and not in the original. SaveAsPrepareWorkbook writes the result next to
' the original with the suffix, in the original format. PrepareFailed closes the working workbook,
' reopens the original and deletes the prepared file. SetFileInfos recomputes every path and must
' rerun whenever the workbook's name may have changed.
Imports System.IO
Imports System.Runtime.ExceptionServices
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.Prepare
    Friend Class PrepareWorkbookManager
        Const FilenameSuffix = "_Prepared"
        Const MaxNumberOfCells = 100000

        Private ReadOnly _activeWorkbook As MsExcel.Workbook
        Private _originalWorkbookFileFormat As MsExcel.XlFileFormat
        Private _originalWorkbookPath As String
        Private _prepareWorkbookPath As String
        ''' <summary>
        ''' Starts from the caller's flag and becomes True once CheckSaved passes; PrepareFailed
        ''' touches files only when it is True.
        ''' </summary>
        Private _isOriginalWorkbookSaved As Boolean

        Public Property PrepareWorkbookTempFullName As String

        Public Sub New(activeWorkbook As MsExcel.Workbook,
                       saved As Boolean)

            _activeWorkbook = activeWorkbook

            _isOriginalWorkbookSaved = saved

            ' Paths are derived here so they exist even before CheckPreconditions runs.
            SetFileInfos()
        End Sub

        Private Function Save() As Boolean
            Dim result = UserDialog.ShowMsgBox(Messages.Instance.Excel.Modeling.Clean.SaveBeforeContinueText,
                                               MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                                               Messages.Instance.Excel.SaveBeforeContinue)

            ' Any answer other than Yes, including dismissing the box, cancels without saving.
            If result <> MsgBoxResult.Yes Then
                Return False
            End If

            _activeWorkbook.Save()

            Return True
        End Function

        Friend Function CheckPreconditions(
            checkRange As Boolean) As Boolean

            ' A never-saved workbook must first get a file path; if the user cancels the save
            ' dialog, the run stops.
            If Not _activeWorkbook.HasEverBeenSaved AndAlso
                Not _activeWorkbook.UserFriendlySaveAs(Nothing) Then

                Return False
            End If

            ' A save-as may have changed the name and format, so every derived path is rebuilt,
            ' including a new temp name.
            SetFileInfos()

            ' Cells are counted only when checkRange is set, and the warning appears only when the
            ' count is over the limit.
            If checkRange AndAlso _activeWorkbook.HasTooManyCells(MaxNumberOfCells) AndAlso
               Not ProceedWithLargeRange() Then

                Return False
            End If

            If Not CheckSaved() Then
                Return False
            End If

            ' Comes last because after SaveAs the open workbook refers to the temp copy, leaving
            ' the original file as last saved.
            If Not TrySaveAsPrepareWorkbookTemp() Then
                Return False
            End If

            Return True
        End Function

        Private Shared Function ProceedWithLargeRange() As Boolean
            Dim result = UserDialog.ShowMsgBox(Messages.Instance.Excel.Modeling.Clean.RangeTooLarge,
                                               MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                                               Messages.Instance.Common.TitleWarning)

            Return result = vbYes
        End Function

        Private Function CheckSaved() As Boolean
            ' Prompts only when neither the caller's flag nor Excel reports the workbook as saved;
            ' a refusal stops the run.
            If Not _isOriginalWorkbookSaved AndAlso
                Not _activeWorkbook.Saved AndAlso
                Not Save() Then

                Return False
            End If

            _isOriginalWorkbookSaved = True

            Return True
        End Function

        Friend Sub PrepareFailed()
            ' Cleanup runs only when the original is known to be saved, so reopening it from disk
            ' restores its saved state.
            If _isOriginalWorkbookSaved Then
                '' We need to close the _Prepare file to release the path of the original file
                TryClosePrepareFile()

                '' In case we've removed defined names, we lost a lot of information and ruined the
                '' original data. We won't have updated formulas and we won't have named ranges
                '' So we re-open the original file
                TryOpenOriginalFileAfterFailure()

                FileDeleter.TrySaferDelete(_prepareWorkbookPath)
            End If
        End Sub

        ''' <summary>
        ''' On .NET Framework, this attribute is what lets the catch below receive an
        ''' AccessViolationException.
        ''' </summary>
        <HandleProcessCorruptedStateExceptions>
        Friend Sub SaveAsPrepareWorkbook()
            Try
                ' Saves pending changes to the file the workbook currently points to before
                ' writing the prepared copy.
                _activeWorkbook.Save()

                ' Uses the original's file format, so the prepared file matches the original's
                ' type.
                _activeWorkbook.LorvilinSaveAs(_prepareWorkbookPath,
                                              "",
                                              _originalWorkbookFileFormat)
            Catch ex As AccessViolationException
                Log.Fatal("couldn't save, it's probably because an openxml operation corrupted the file.", ex)

                '' It's important to throw here, so as to notice the developer that he is doing a bad thing and make him put the file in the
                '' right place instead (it's better to throw here not to see "file not found exceptions" later that weren't understandable by the
                '' developer, for instance).
                Throw New Exception()
            End Try
        End Sub

        Private Sub SetFileInfos()
            _originalWorkbookPath = _activeWorkbook.FullName
            _originalWorkbookFileFormat = _activeWorkbook.FileFormat

            _prepareWorkbookPath = _originalWorkbookPath.GetSuffixedPathForNewFile(FilenameSuffix)

            PrepareWorkbookTempFullName = GetTempExcelFileName()
        End Sub

        Private Function TrySaveAsPrepareWorkbookTemp() As Boolean
            Try
                ' Other exception types are not caught here and reach the caller.
                _activeWorkbook.SaveAs(PrepareWorkbookTempFullName)

                Return True
            Catch ex As AccessViolationException
                Log.Fatal("couldn't save, it's probably because an openxml operation corrupted the file.", ex)

                Return False
            End Try
        End Function

        Private Sub TryClosePrepareFile()
            Try
                ' Closes the file the workbook object currently points to, which frees the
                ' original's path for reopening.
                _activeWorkbook.Close()
            Catch ex As Exception
                Log.Fatal("Prepare : Failed to close the _Prepare file", ex)
            End Try
        End Sub

        Private Sub TryOpenOriginalFileAfterFailure()
            Try
                ' Passing prepareFailed makes Open skip link updates (updateLinks 0 instead of 3).
                Open(_originalWorkbookPath, prepareFailed:=True)
            Catch ex As Exception
                Log.Fatal("Prepare : Failed to reopen the original file", ex)
            End Try
        End Sub

        Private Sub Open(
            workbookName As String,
            Optional corruptLoad As MsExcel.XlCorruptLoad = MsExcel.XlCorruptLoad.xlNormalLoad,
            Optional prepareFailed As Boolean = False)

            ' In Excel, updateLinks 3 updates external and remote references and 0 updates
            ' neither. Editable True opens an OpenXML template itself, not a new workbook based on
            ' it.
            Engine.Excel.Application.Workbooks.Open(filename:=workbookName,
                                                     updateLinks:=If(prepareFailed, 0, 3),
                                                     editable:=_originalWorkbookFileFormat = MsExcel.XlFileFormat.xlOpenXMLTemplate OrElse _originalWorkbookFileFormat = MsExcel.XlFileFormat.xlOpenXMLTemplateMacroEnabled,
                                                     corruptLoad:=corruptLoad)
        End Sub

        Private Function GetTempExcelFileName() As String
            ' The temp copy keeps the original's extension, so "Book.xlsm" becomes a GUID name
            ' ending in ".xlsm" in the user's temp folder.
            Dim fileExtension = Path.GetExtension(_originalWorkbookPath)

            Dim tempFileName = Guid.NewGuid().ToString() & fileExtension

            Return Path.Combine(Path.GetTempPath(), tempFileName)
        End Function
    End Class
End Namespace
