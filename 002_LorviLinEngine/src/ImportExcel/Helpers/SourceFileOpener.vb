' Opens the source workbook stored on a link in Excel and reports the outcome as an
' OpenSourceFileResult. Open checks in order that the path has an extension and exists, or hands
' it to another location, then whether a workbook of that file name is already open, then user
' confirmation, then whether another source was opened. Only after all of these does it create an
' application wrapper, open the file and show Excel on success. The wrapper is kept in a field
' that Close disposes, so Close is meant to follow Open. CheckIfExcelAvailable is shared and can
' probe any application.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Excel
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace ImportExcel.Helpers
    Friend Class SourceFileOpener
        ''' <summary>
        ''' When False, the file is opened with an empty password, so a protected workbook raises a
        ''' COM error instead of showing a prompt.
        ''' </summary>
        Private ReadOnly _promptUserForPasswordOnOpen As Boolean
        Private ReadOnly _hasUserConfirmed As Func(Of Boolean)
        Private ReadOnly _createAppIfNeeded As Boolean
        ''' <summary>
        ''' When True, the open stops after user confirmation with AnotherSourceOpened.
        ''' </summary>
        Private ReadOnly _hasOpenedSource As Boolean
        ''' <summary>
        ''' Assigned only when the open step is reached, otherwise Nothing, which is why Close uses
        ''' "?.".
        ''' </summary>
        Private _applicationLifetimeWrapper As ApplicationLifetimeWrapper

        Public Sub New(promptUserForPasswordOnOpen As Boolean, hasUserConfirmed As Func(Of Boolean), createAppIfNeeded As Boolean, hasOpenedSource As Boolean)
            _promptUserForPasswordOnOpen = promptUserForPasswordOnOpen
            _hasUserConfirmed = hasUserConfirmed
            _createAppIfNeeded = createAppIfNeeded
            _hasOpenedSource = hasOpenedSource
        End Sub

        Public Function Open(itemToBeUpdated As ILorviLinLink) As OpenSourceFileResult
            Dim result As OpenSourceFileResult = OpenLastSourceWorkbook(itemToBeUpdated)
            MakeAppVisibleIfNeeded(result)
            Return result
        End Function

        Public Sub Close()
            _applicationLifetimeWrapper?.Dispose()
        End Sub


        Private Sub MakeAppVisibleIfNeeded(result As OpenSourceFileResult)
            ' Success can only come from OpenPath, so the wrapper is always set when visibility is
            ' changed.
            If result <> OpenSourceFileResult.Success Then Return
            If Not _applicationLifetimeWrapper.Application.Visible Then _applicationLifetimeWrapper.Application.Visible = True
        End Sub

        ''' <summary>
        ''' Confirmation is asked only for a file that exists and is not already open. AlreadyOpened
        ''' also focuses the existing workbook, while SameNameAlreadyOpened returns without
        ''' focusing.
        ''' </summary>
        Private Function OpenLastSourceWorkbook(itemToBeUpdated As ILorviLinLink) As OpenSourceFileResult
            Dim preliminaryResult As OpenSourceFileResult = CanSourceBeOpened(itemToBeUpdated)
            If preliminaryResult <> OpenSourceFileResult.Success Then Return preliminaryResult

            Dim sourceWbPath As String = itemToBeUpdated.StoredSourceInformation.SourceWbPath
            Dim alreadyOpenedResult As OpenSourceFileResult? = CheckIfAlreadyOpen(sourceWbPath)
            If alreadyOpenedResult.HasValue Then
                If alreadyOpenedResult = OpenSourceFileResult.AlreadyOpened Then Focus(sourceWbPath)
                Return alreadyOpenedResult.Value
            End If
            If Not _hasUserConfirmed.Invoke() Then Return OpenSourceFileResult.CancelledByUser
            If _hasOpenedSource Then Return OpenSourceFileResult.AnotherSourceOpened

            _applicationLifetimeWrapper = CreateApplication()
            Return OpenPath(_applicationLifetimeWrapper.Application, sourceWbPath)
        End Function

        ''' <summary>
        ''' Looks the workbook up by file name alone, in the application returned by
        ''' ExcelHelper.GetApplication.
        ''' </summary>
        Private Shared Sub Focus(ByVal worbookName As String)
            Dim wbName As String = Path.GetFileName(worbookName)
            Dim xlWbs As Microsoft.Office.Interop.Excel.Workbooks = ExcelHelper.GetApplication().Workbooks
            Dim wb As Microsoft.Office.Interop.Excel.Workbook = xlWbs(wbName)
            wb.Activate()
            wb.Application.FocusExcelWindow()
        End Sub

        Private Function CreateApplication() As ApplicationLifetimeWrapper
            Dim applicationLifetimeWrapper As New ApplicationLifetimeWrapper(_createAppIfNeeded)
            'If the process we just created doesn't run in the foreground automatically, the call to "CheckIfExcelAvailable(...)" makes this window visible
            CheckIfExcelAvailable(applicationLifetimeWrapper.Application)
            NativeAPI.TrySetForeGroundWindow(applicationLifetimeWrapper.Application.GetActiveWindowHandler())
            Return applicationLifetimeWrapper
        End Function


        ''' <summary>
        ''' A base name without "." counts as never saved, e.g. "Book1" versus "Report.xlsx". A
        ''' missing file is passed to FileSystemProxy. If that succeeds, the open is reported as
        ''' forwarded and not done here.
        ''' </summary>
        Private Shared Function CanSourceBeOpened(itemToBeUpdated As ILorviLinLink) As OpenSourceFileResult
            Dim sourceWbPath As String = itemToBeUpdated.StoredSourceInformation.SourceWbPath
            Dim baseName As String = sourceWbPath.ToStructuredPath.FileOrFolderName
            If Not baseName.Contains(".") Then
                Log.Info("Source was never saved")
                Return OpenSourceFileResult.SourceNeverSaved
            End If

            If Not LinkFileHelper.FileExists(sourceWbPath) Then
                Log.Info(String.Format("Opening last source used : file {0} doesn't exist on file system, try another location", sourceWbPath))
                If Not FileSystemProxy.TryToOpenFile(sourceWbPath, itemToBeUpdated.StoredSourceInformation.AdditionalSourceInformation) Then
                    Return OpenSourceFileResult.FileDoesntExist
                End If

                Log.Info("Opening last source used: file came from iManage")
                Return OpenSourceFileResult.OpenActionForwardedToIManage
            End If
            Return OpenSourceFileResult.Success
        End Function

        ''' <summary>
        ''' Any exception, including the lookup of a file name that is not in the collection, yields
        ''' an empty result, which means "not open". The attribute stops the debugger from treating
        ''' these expected exceptions as user-code breaks.
        ''' </summary>
        <DebuggerNonUserCode>
        Private Shared Function CheckIfAlreadyOpen(wbFullName As String) As OpenSourceFileResult?
            Try
                Dim wbName As String = Path.GetFileName(wbFullName)

                Dim app As ApplicationLifetimeWrapper = New ApplicationLifetimeWrapper(False)
                Dim xlWbs As Microsoft.Office.Interop.Excel.Workbooks = app.Application.Workbooks
                Dim wb As Microsoft.Office.Interop.Excel.Workbook = xlWbs(wbName)

                ' Same file name but a different full path means another file with that name is
                ' open.
                Return If(wb.FullName = wbFullName,
                    OpenSourceFileResult.AlreadyOpened,
                    OpenSourceFileResult.SameNameAlreadyOpened)
            Catch
                Return New OpenSourceFileResult?()
            End Try
        End Function

        ''' <summary>
        ''' A COM error with this specific code is reported as PwdProtected, and any other COM error
        ''' as Failed. Exceptions that are not COM errors propagate.
        ''' </summary>
        Private Function OpenPath(xlsApp As Microsoft.Office.Interop.Excel.Application, wbFullName As String) As OpenSourceFileResult
            Try
                Dim xlBooks As Microsoft.Office.Interop.Excel.Workbooks = xlsApp.Workbooks
                If _promptUserForPasswordOnOpen Then
                    xlBooks.Open(wbFullName)
                Else
                    xlBooks.Open(wbFullName, Password:="")
                End If
                Return OpenSourceFileResult.Success
            Catch ex As System.Runtime.InteropServices.COMException
                If ex.ErrorCode = -2146827284 Then
                    Return OpenSourceFileResult.PwdProtected
                End If
                Return OpenSourceFileResult.Failed
            End Try
        End Function


        ' Check if Excel is available
        Friend Shared Sub CheckIfExcelAvailable(appXls As Microsoft.Office.Interop.Excel.Application, Optional maximizeExcel As Boolean = False)
            ' Checks edit mode first, then writes ScreenUpdating to the opposite value and back, a
            ' round trip that fails if Excel cannot respond and leaves the value unchanged. Every
            ' exception here, the edit-mode one included, surfaces as the unavailable-app message
            ' with the original as inner exception.
            Try
                If ToolsExcel.ApplicationState.ExcelIsInEditMode(appXls) Then
                    Throw New ErrorMessageException(Messages.Instance.Excel.ExcelInEditMode)
                End If

                Dim screenUpdate As Boolean = appXls.ScreenUpdating
                appXls.ScreenUpdating = Not screenUpdate
                appXls.ScreenUpdating = screenUpdate

                ' Acts only when asked and only on a minimized window, and restores it to normal
                ' size.
                If maximizeExcel AndAlso appXls.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized Then
                    Log.Info("Maximize Excel window to display potential sources.")
                    appXls.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlNormal
                End If
            Catch ex As Exception
                Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.WrongExcelSelection.ExcelAppUnavailable, ex)
            End Try
        End Sub
    End Class
End Namespace
