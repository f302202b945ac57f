' Extension methods for Excel interop Workbook, Workbooks and Sheets objects that read and set
' AutoSaveOn through late binding, list worksheets, find windows, open a book only when no book
' with the same file name is open, save by several strategies, map a file format to an extension,
' iterate Names robustly and test a cell-count limit. Saving is layered: LorvilinSaveAs falls back
' to UserFriendlySaveAs, which builds a desktop path and calls SaveWorkbookAsUsingFileDialog.
' GetSheetByName and HasProtectedSheet both build on WorksheetsList. SaferNamesForIteration probes
' with CanLoopOnNames before choosing ClassicForLoop. Unminimize and ActivateIfNeeded act on the
' shared Engine.Excel.Application.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.OfficeWrapper.Sheet
Imports LorviLin.Engine.Tools.WindowsAPI
Imports LorviLin.Engine.Tools.WindowsAPI.Accessibility

Namespace Tools.Extensions
    Module ExcelWorkbookExtensions

        '''<summary>AutoSaveOn property is not covered by the interop wrapper. 
        '''This function does the work of getting the value without exceptions occurring.</summary> 
        <Extension()>
        Public Function SafeGetAutoSave(workbook As Workbook) As Boolean
            Try
                ' CObj forces a late-bound call, so AutoSaveOn is looked up at run time; if the
                ' lookup fails or DirectCast finds a non-Boolean, the Catch returns False, so
                ' False also means "unknown".
                Dim autoSaveValue As Object = CObj(workbook).AutoSaveOn
                Return DirectCast(autoSaveValue, Boolean)
            Catch
                Return False
            End Try
        End Function

        '''<summary>AutoSaveOn property is not covered by the interop wrapper. 
        '''This function does the work of changing the value without exceptions occurring.</summary> 
        <Extension()>
        Public Sub SafeSetAutoSave(workbook As Workbook, value As Boolean)
            Try
                ' Late-bound set with every failure swallowed, so callers get no sign of whether
                ' the value changed; read it back with SafeGetAutoSave if that matters.
                CObj(workbook).AutoSaveOn = value
            Catch
            End Try
        End Sub

        <Extension()>
        Friend Function ActiveWorksheetOrChart(workbook As Workbook) As ISheet
            ' ActiveSheet may be a worksheet or a chart; Nothing is returned when no sheet is
            ' active, otherwise SheetWrapper.Wrap turns the raw object into an ISheet.
            Dim activeSheet As Object = workbook.ActiveSheet
            If activeSheet Is Nothing Then Return Nothing
            Return SheetWrapper.Wrap(activeSheet)
        End Function

        '''<summary>Null if active sheet is a chart.</summary>
        <Extension()>
        Friend Function TryGetActiveWorksheet(workbook As Workbook) As MsExcel.Worksheet
            Try
                ' TryCast gives Nothing for a chart sheet instead of throwing, and the Catch gives
                ' Nothing if reading ActiveSheet itself fails, so callers cannot tell these two
                ' cases apart.
                Dim ws = TryCast(workbook.ActiveSheet, MsExcel.Worksheet)
                Return ws
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        <Extension>
        Friend Function WorksheetsAndCharts(workbook As Workbook) As WorkSheetsAndCharts
            ' Delegates to the Sheets overload, so both paths build the same WorkSheetsAndCharts
            ' view over the workbook's Sheets collection.
            Return workbook.Sheets.WorksheetsAndCharts()
        End Function

        <Extension>
        Friend Function WorksheetsAndCharts(sheets As Sheets) As WorkSheetsAndCharts
            Return New WorkSheetsAndCharts(sheets)
        End Function

        <Extension>
        Friend Function ParentWorkbook(sheets As Sheets) As Workbook
            ' CType throws InvalidCastException when the collection's Parent is not a workbook.
            Return CType(sheets.Parent, Workbook)
        End Function

        <Extension>
        Public Function GetSheetByName(workbook As Workbook, name As String) As MsExcel.Worksheet
            ' The '=' comparison follows the project's Option Compare setting; Nothing is returned
            ' when no worksheet matches, and chart sheets are never candidates because
            ' WorksheetsList holds worksheets only.
            Return workbook.WorksheetsList().FirstOrDefault(Function(sheet) sheet.Name = name)
        End Function

        <Extension>
        Friend Function WorksheetsList(workbook As Workbook) As List(Of MsExcel.Worksheet)

            ' Copies the COM Worksheets collection into a managed list, in the collection's own
            ' order, so callers can run LINQ over it.
            Dim result As New List(Of MsExcel.Worksheet)
            Dim wbSheets = workbook.Worksheets
            For Each sheet In wbSheets
                result.Add(CType(sheet, MsExcel.Worksheet))
            Next
            Return result
        End Function

        <Extension>
        Public Sub Unminimize(workbook As Workbook)
            Dim mainWindow = FirstWindow(workbook)

            If mainWindow.WindowState = XlWindowState.xlMinimized Then
                Engine.Excel.Application.WindowState = Engine.Excel.Application.ActiveWindow.WindowState
            End If
        End Sub

        <Extension>
        Friend Function FirstWindow(workbook As Workbook) As Window

            ' A workbook's windows are numbered from 1 (Book1:1, Book1:2), and number 1 is taken
            ' as the main one; Nothing is returned when no window carries that number.
            Dim workbookWindows = workbook.Windows
            For Each win As Window In workbookWindows
                If win.WindowNumber = 1 Then
                    Return win
                End If
            Next
            Return Nothing
        End Function

        <Extension>
        Friend Sub OpenOrTellUserIfBookWithSameNameAlreadyOpen(workbooks As Workbooks, fullPath As String)

            ' Excel looks books up by file name only, so a book named Report.xlsx from another
            ' folder also counts as open; the file is then not opened and the user is warned
            ' instead.
            Dim existingWorkbook = TryGetWorkbook(workbooks, fullPath)

            If existingWorkbook Is Nothing Then
                workbooks.Open(Filename:=fullPath)
            Else
                UserDialog.ShowMsgBox(Messages.Instance.Excel.WbWithSameNameAlreadyOpen,
                                      MsgBoxStyle.Exclamation,
                                      Messages.Instance.Common.TitleError)
            End If
        End Sub

        <DebuggerNonUserCode>
        Private Function TryGetWorkbook(workbooks As Workbooks, fullPath As String) As Workbook
            Dim workbook As Workbook = Nothing
            Try
                ' For a path like C:\data\Report.xlsx this yields Report.xlsx. The indexer throws
                ' when no open book has that name, and a malformed path makes FileInfo throw; both
                ' end as Nothing. DebuggerNonUserCode keeps the debugger from stopping on these
                ' expected exceptions.
                Dim fileName = New FileInfo(fullPath).Name
                workbook = CType(workbooks(fileName), Workbook)
            Catch
                'OK book is not open
            End Try
            Return workbook
        End Function


        <Extension>
        Friend Function IsOpen(workbooks As Workbooks, expectedName As String, Optional ByRef expectedWorkbook As Workbook = Nothing, Optional checkFullName As Boolean = False) As Boolean
            Dim name As String

            ' Linear scan in collection order: with checkFullName False, Report.xlsx matches
            ' whatever the folder; with True the full path must match. The first hit is written
            ' back through the ByRef parameter, and expectedWorkbook keeps its old value when
            ' nothing matches.
            For Each openWorkbook As Workbook In workbooks
                If checkFullName Then
                    name = openWorkbook.FullName
                Else
                    name = openWorkbook.Name
                End If

                If name = expectedName Then
                    expectedWorkbook = openWorkbook
                    Return True
                End If
            Next

            Return False
        End Function

        <Extension>
        Friend Sub ActivateIfNeeded(workbook As Workbook)
            ' The test compares names, which works across separate interop references to the same
            ' book; a Nothing workbook is ignored.
            If workbook IsNot Nothing AndAlso workbook.Name <> Engine.Excel.Application.ActiveWorkbook.Name Then
                workbook.Activate()
            End If
        End Sub

        <Extension>
        Friend Sub CloseAndRelease(ByRef workbook As Workbook)
            ' Closes without saving, then releases the runtime callable wrapper; ByRef lets the
            ' caller's variable be set to Nothing so it isn't used after release. Other references
            ' sharing that wrapper can become unusable too.
            workbook.Close(False)
            Marshal.ReleaseComObject(workbook)
            workbook = Nothing
        End Sub

        <Extension>
        Friend Sub SaveAndCloseSafeMode(ByRef wb As Workbook)
            ' This check happens before any save or close, so on this error the workbook stays
            ' open.
            If wb.FullName Is Nothing Then Throw New ErrorMessageException(Messages.Instance.Common.SaveFailNoDestination)

            ' Overwrite current document
            If Not wb.ReadOnly Then
                wb.Save()
                wb.Close(XlSaveAction.xlDoNotSaveChanges)
            Else
                ' Overwrite current document (works using temp copy)
                Dim tempPath As String = Common.Config.FileSystem.CreateTempFileInfo("", False).FullName
                ' Captured before SaveAs, because SaveAs changes FullName to the temp path.
                Dim targetPath As String = wb.FullName
                wb.SaveAs(tempPath) ' unlock doc file
                wb.Close(XlSaveAction.xlDoNotSaveChanges)

                Try
                    ' If deletion fails, the workbook is already closed and the saved content
                    ' exists only at tempPath.
                    FileDeleter.SaferDelete(targetPath)
                Catch ex As Exception
                    Throw New ErrorMessageException(targetPath & Messages.Instance.Common.UnableToAccessFile, ex)
                End Try
                Try
                    ' Move fails if the target still exists or the temp file is gone; the error
                    ' message names tempPath so the saved content can be recovered from there.
                    File.Move(tempPath, targetPath)
                Catch ex As Exception
                    Throw New ErrorMessageException(tempPath & Messages.Instance.Common.UnableToAccessFile, ex)
                End Try
                Log.Info("ToolsExcel.vb:149:SaveAndCloseSafeMode: Temp file:""" & tempPath & """ was moved to """ & targetPath & """")
            End If
        End Sub

        ''' <returns>False if cancelled.</returns>
        <Extension>
        Friend Function SaveWorkbookAsUsingFileDialog(workbook As Workbook, initialFullName As String, dialogTitle As String) As Boolean
            ' Uses Excel's own Save As dialog through the Office FileDialog object, so the dialog
            ' runs inside the Excel process.
            Dim fileDialog = workbook.Application.FileDialog(MsoFileDialogType.msoFileDialogSaveAs)

            With fileDialog
                .AllowMultiSelect = False
                .Title = dialogTitle
                .InitialFileName = initialFullName

                'If user cancels exit function
                If (.Show = 0) Then
                    Return False
                End If

                Dim selectedItems = fileDialog.SelectedItems
                ' Any count other than one, including zero, throws; UserFriendlySaveAs turns that
                ' into a logged error and a message box.
                If selectedItems.Count <> 1 Then Throw New Exception("more than one item in fileDialog.SelectedItems")
                ' SelectedItems is a 1-based COM collection; Cast(Of Object) enumerates it, so
                ' ElementAtOrDefault(0) takes its first path.
                Dim selectedPath = CStr(selectedItems.Cast(Of Object).ElementAtOrDefault(0))

                Try
                    workbook.SaveAs(selectedPath)
                Catch ex As COMException
                    ' Read after the failed SaveAs, so it still holds the workbook's previous
                    ' location.
                    Dim webUrl As String = workbook.FullName

                    ' Workaround for webdav saveAs issue (creating a file with wrong extension in Office 365, see items 
                    ' PPTIMP-2225 & 165) 
                    ' There is a know issue with sharePoint webdav and .docx/.pptx or xlsx  filename (or any OpenXML 
                    ' file type format). SharePoint WebDav is known to not handle OpenXML File types properly. Their 
                    ' current answer to this issue is "Do not use any Microsoft product (Office 365, Azure, SharePoint…) 
                    ' that use this feature in .ASPX. It is beyond SharePoint product team."
                    ' Solved with: 
                    '  1) Conversion of URL to NetworkPath when it is possible (on workbookOpen() & doc.path's modification)
                    '  2) Adding ".xlsx" to SaveAs path if it is missing, while workbook is opened with https (the rare case 
                    ' where conversion is not possible)
                    ' We don't lost time with detecting if workbook is open from webdav (https) or not by trying to convert
                    ' the URL of the workbook with PathHelper.TryParseUrlToLocalPath() and trying if SaveAs fails

                    ' Get webUrl's and savedAs' file extension.
                    If PathHelper.IsHttps(webUrl) Then
                        Dim savedAsExtension As String = IO.Path.GetExtension(selectedPath)
                        Dim webUrlExtension As String = Path.GetExtension(webUrl)

                        ' Example: a book opened over https with extension .xlsx and a chosen path
                        ' ending in Budget gives '' versus .xlsx, so the retry saves Budget.xlsx;
                        ' Budget.xlsm would become Budget.xlsm.xlsx. A failure of this retry is
                        ' not caught here.
                        If Not savedAsExtension = webUrlExtension Then selectedPath &= webUrlExtension
                        workbook.SaveAs(selectedPath)
                    Else
                        ' A bare Throw rethrows the original COMException with its stack trace
                        ' intact.
                        Throw
                    End If
                End Try
            End With

            Return True
        End Function

        <Extension>
        Friend Function UserFriendlySaveAs(workbook As Workbook, Optional name As String = Nothing) As Boolean
            Try
                ' With no name given, the dialog proposes the workbook's current name, such as
                ' Book1 or Report.xlsx, placed on the desktop.
                name = If(name, workbook.Name)
                Dim initialFullName As String = Path.Combine(Common.Config.FileSystem.DesktopPath, name)
                If Not workbook.SaveWorkbookAsUsingFileDialog(initialFullName, Messages.Instance.Excel.SaveBeforeContinue) Then Return False

            Catch ex As Exception
                ' Every failure, including a failed retry or the selection-count exception, is
                ' logged and shown to the user; the method then returns False just as on cancel,
                ' so callers cannot tell the two apart.
                Log.Error($"{NameOf(UserFriendlySaveAs)} : couldn't 'save as' the workbook", ex)
                UserDialog.ShowMsgBox(Messages.Instance.Excel.CouldNotSave,
                                      MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                                      Messages.Instance.Common.TitleActionImpossible)
                Return False
            End Try
            Return True
        End Function

        <Extension>
        Friend Sub LorvilinSaveAs(workbook As Workbook, fullName As String, defaultName As String, fileFormat As XlFileFormat)
            Try
                ' On failure the user picks a location through UserFriendlySaveAs, starting from
                ' defaultName on the desktop; this Sub tells the caller nothing about whether that
                ' fallback saved the workbook.
                workbook.SaveAs(fullName, fileFormat)
            Catch ex As Exception
                Log.Error($"Workbook.SaveAs failed with name {fullName}, prompting File Dialog", ex)
                Dim wasSaved As Boolean = workbook.UserFriendlySaveAs(defaultName)
            End Try
        End Sub

        <Extension>
        Friend Function LorvilinSaveCopyAs(workbook As Workbook, fullname As String) As Boolean
            Try
                ' SaveCopyAs writes a copy to fullname while the workbook keeps its current path
                ' and stays open.
                workbook.SaveCopyAs(fullname)
                Return True
            Catch ex As Exception
                Log.Error($"{NameOf(LorvilinSaveCopyAs)} : couldn't 'save copy as' the workbook {fullname}", ex)
                UserDialog.ShowMsgBox(Messages.Instance.Excel.CouldNotSave,
                                      MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground,
                                      Messages.Instance.Common.TitleActionImpossible)
                Return False
            End Try
        End Function

        <Extension>
        Friend Function HasEverBeenSaved(workbook As Workbook) As Boolean
            ' Path is empty for a new book that was never saved, such as Book1; a saved book has
            ' its folder here.
            Return Not String.IsNullOrEmpty(workbook.Path)
        End Function

        <Extension>
        Public Function GetWindowRectangle(workbook As Workbook) As System.Drawing.RectangleF
            ' Application.Hwnd is the main Excel window, so the rectangle covers the whole
            ' application window, not just this workbook's window.
            Dim managedWindow = New ManagedWindow(CType(workbook.Application.Hwnd, IntPtr))
            Return WindowPosition.GetRectangle(managedWindow)
        End Function

        <Extension>
        Public Function GetSpreadsheetRectangle(workbook As Workbook) As System.Windows.Rect
            Return AccessibilityHelper.GetExcelDeskRect(workbook)
        End Function

        <Extension>
        Public Function HasProtectedSheet(workbook As Workbook) As Boolean
            Dim sheetsList = workbook.WorksheetsList()
            ' Any stops at the first protected worksheet; chart sheets are not checked because
            ' WorksheetsList holds worksheets only.
            Return sheetsList.Any(Function(sh) sh.IsProtected())
        End Function

        <Extension>
        Public Function GetExtension(workbook As Workbook) As String
            Try
                ' Each case gives the extension Excel conventionally uses for that format; for
                ' example xlExcel12 gives .xlsb and xlOpenXMLWorkbookMacroEnabled gives .xlsm.
                Select Case workbook.FileFormat
                    Case XlFileFormat.xlCurrentPlatformText, XlFileFormat.xlTextMac, XlFileFormat.xlTextWindows,
                         XlFileFormat.xlTextMSDOS, XlFileFormat.xlUnicodeText
                        Return ".txt"

                    Case XlFileFormat.xlDBF2, XlFileFormat.xlDBF3, XlFileFormat.xlDBF4
                        Return ".dbf"

                    Case XlFileFormat.xlDIF
                        Return ".dif"

                    Case XlFileFormat.xlExcel12
                        Return ".xlsb"

                    Case XlFileFormat.xlExcel9795, XlFileFormat.xlExcel8, XlFileFormat.xlExcel5, XlFileFormat.xlExcel4,
                         XlFileFormat.xlExcel3, XlFileFormat.xlExcel2FarEast, XlFileFormat.xlExcel2,
                         XlFileFormat.xlWorkbookNormal
                        Return ".xls"

                    Case XlFileFormat.xlExcel4Workbook
                        Return ".xlw"

                    Case XlFileFormat.xlHtml
                        Return ".html"

                    Case XlFileFormat.xlOpenDocumentSpreadsheet
                        Return ".ods"

                    Case XlFileFormat.xlOpenXMLAddIn
                        Return ".xlam"

                    Case XlFileFormat.xlOpenXMLWorkbook
                        Return ".xlsx"

                    Case XlFileFormat.xlSYLK
                        Return ".slk"

                    Case XlFileFormat.xlTemplate
                        Return ".xlt"

                    Case XlFileFormat.xlTextPrinter
                        Return ".prn"

                    Case XlFileFormat.xlWebArchive
                        Return ".mhtml"

                    Case XlFileFormat.xlWJ2WD1
                        Return ".wj2"

                    Case XlFileFormat.xlWJ3, XlFileFormat.xlWJ3FJ3
                        Return ".wj3"

                    Case XlFileFormat.xlWK1, XlFileFormat.xlWK1ALL, XlFileFormat.xlWK1FMT
                        Return ".wk1"

                    Case XlFileFormat.xlWK3, XlFileFormat.xlWK3FM3
                        Return ".wk3"

                    Case XlFileFormat.xlWK4
                        Return ".wk4"

                    Case XlFileFormat.xlWKS, XlFileFormat.xlWorks2FarEast
                        Return ".wks"

                    Case XlFileFormat.xlWQ1
                        Return ".wq1"

                    Case XlFileFormat.xlXMLSpreadsheet
                        Return ".xml"

                    Case XlFileFormat.xlOpenXMLTemplate
                        Return ".xltx"

                    Case XlFileFormat.xlOpenXMLTemplateMacroEnabled
                        Return ".xltm"

                    Case XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                        Return ".xlsm"

                    Case XlFileFormat.xlAddIn
                        Return ".xla"

                    Case XlFileFormat.xlCSV, XlFileFormat.xlCSVMac, XlFileFormat.xlCSVWindows, XlFileFormat.xlCSVMSDOS
                        Return ".csv"
                End Select

            Catch ex As Exception
                Log.Error($"{NameOf(GetExtension)}: Could not get workbook file format", ex)
            End Try
            ' Reached both for formats not listed above and after a logged failure to read
            ' FileFormat, so callers always get a non-empty extension with a leading dot.
            Return ".xlsx"
        End Function


        ''' <summary>Iterating on Names throws a very unuseful exception with some distributions of Excel.
        ''' A classic For loop helps doing the same without exceptions.</summary>
        <Extension>
        Public Function SaferNamesForIteration(workbook As Workbook) As IEnumerable
            Dim workbookNames As Names = workbook.Names

            ' Can the normal "For each" loop with Names work?
            Dim canLoopNormally = CanLoopOnNames(workbook)
            ' The result is either the live Names collection or a lazy sequence; both yield Name
            ' objects, but the fallback yields them in reverse index order.
            If canLoopNormally Then Return workbookNames

            LogIssue(workbook)

            ' If not, fall back to classicForLoop
            Return ClassicForLoop(workbookNames)
        End Function

        <DebuggerNonUserCode>
        Private Function CanLoopOnNames(workbook As Workbook) As Boolean
            Try
                ' Getting the enumerator is the step that throws on the affected installations;
                ' DebuggerNonUserCode keeps the debugger from breaking on that expected exception.
                Dim enumerator = workbook.Names.GetEnumerator
                'Exiting the Try works as a successful loop on Names
                Return True
            Catch
                Return False
            End Try
        End Function

        Private Iterator Function ClassicForLoop(workbookNames As Names) As IEnumerable(Of Name)
            ' Names is 1-based, and the loop counts down, so with 3 names the items yielded are 3,
            ' 2 and 1. As an iterator, nothing is read until the caller enumerates, and Count is
            ' read once at that start.
            For i = workbookNames.Count To 1 Step -1
                Yield workbookNames.Item(i)
            Next
        End Function

        Private Sub LogIssue(workbook As Workbook)
            ' The If() substitutes "unknown" when FullName is Nothing; Count is read directly,
            ' which does not go through enumeration.
            Dim name = If(workbook.FullName, "unknown")
            Dim namesCount = workbook.Names.Count
            Log.Warning($"Cannot iterate on Names (workbook: '{name}' contains {namesCount} names)")
        End Sub

        <Extension>
        Friend Function HasTooManyCells(workbook As Workbook, maxNumberOfCells As Integer) As Boolean
            ' Long keeps the running sum from overflowing across sheets. Example: with a limit of
            ' 1,000,000 and sheets using 600,000 then 500,000 cells, the second sheet brings the
            ' total to 1,100,000 and True is returned without visiting later sheets.
            Dim totalCells As Long = 0

            ' Worksheets contains no chart sheets, so only worksheets are counted.
            For Each sheet As MsExcel.Worksheet In workbook.Worksheets
                Try
                    Dim usedRange = sheet.UsedRange

                    totalCells += usedRange.Count

                    If totalCells > maxNumberOfCells Then Return True
                Catch ex As Exception
                    Log.Error("Could not count cells in Workbook", ex)
                    ' A sheet whose used range cannot be counted makes the whole workbook count as
                    ' too large.
                    Return True
                End Try
            Next

            ' Reached when no sheet pushed the total over the limit; a total equal to the limit
            ' counts as within it, and a workbook with no worksheets returns False.
            Return totalCells > maxNumberOfCells
        End Function

    End Module
End Namespace
