' Opens a theme's template workbook in Excel for editing and keeps the style library in step with
' it. Edit records the theme name, resolves the template path and opens the file. It attaches
' handlers unless that file is already open. On save, a name already used by another theme is
' rejected, and a successful save extracts the table style and pushes it to the library. Library
' rename and delete notifications either follow the new name or close the workbook. Closing asks
' about unsaved changes before the handlers are detached.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking

Namespace Excel.MiseEnPage.ThemeManager
Partial Friend Class ThemeEditor
    Private ReadOnly _application As Application
    Private ReadOnly _styleLibrary As StyleLibrary

    ''' <summary>
    ''' Library key of the theme being edited. It is reassigned when the library reports a rename,
    ''' so later path lookups still resolve.
    ''' </summary>
    Private _themeName As String
    Private _workbook As Workbook

    Public Sub New(application As Application, styleLibrary As StyleLibrary)
        _application = application
        _styleLibrary = styleLibrary
    End Sub

    Public Sub Edit(styleName As String)
        _themeName = styleName

        Dim themePath = GetThemePath()

        ' Handlers are attached only if the template is not yet open, so a repeated Edit of an
        ' open template does not subscribe twice.
        If Not _application.Workbooks.IsOpen(themePath, Nothing, False) Then
            AddHandlers()
        End If

        _workbook = _application.Workbooks.Open(themePath)
    End Sub

    Private Sub OnWorkbookBeforeSave(workbook As Workbook, saveasui As Boolean, ByRef cancel As Boolean)
        Try
            If Not IsCurrentWorkbook(workbook) Then
                Return
            End If

            Dim worksheet = DirectCast(workbook.Worksheets("Summary"), Worksheet)

            Dim name As String = worksheet.Range("StyleName").Value

            ' Only a changed StyleName is checked against the library. Names are compared after
            ' trimming, so " Blue " clashes with "Blue". Setting cancel before throwing stops the
            ' save, and the exception then reaches HandleException.
            If name <> _themeName Then
                Dim index_names = From existing_name In _styleLibrary.OrderedNames Select existing_name.Trim()

                If index_names.Contains(name.Trim()) Then
                    cancel = True
                    Throw New ErrorMessageException(
                        String.Format(Messages.ExcelThemeManager.ErrorSavingNameAlreadyUsed, name.Trim()))
                End If
            End If
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Excel theme updating", True, Nothing)
        End Try
    End Sub

    Private Sub OnWorkbookAfterSave(workbook As Workbook, success As Boolean)
        Try
            If Not IsCurrentWorkbook(workbook) OrElse Not success Then
                Return
            End If

            Dim templateFileInfo As New FileInfo(GetThemePath())

            ' The style is extracted from the open workbook under the template's file name. It
            ' then replaces the library entry still keyed by the old _themeName.
            Dim theme = TableStyleExtractionService.ExtractTableStyleFromWorkbook(templateFileInfo.Name, workbook)

            _styleLibrary.UpdateTheme(_themeName, theme)

            StatsTracker.TrackSingleAction(LorviLinActions.XLSThemeEdited)

            ' Clearing the dirty flag after extraction keeps the close handler from prompting for
            ' a workbook that was just saved.
            workbook.Saved = True
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Excel theme updating", True, Nothing)
        End Try
    End Sub

    Private Sub OnThemeIndexUpdated(oldName As String, newName As String)
        Try
            If _themeName = oldName Then
                _themeName = newName
            End If
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Excel theme updating", True, Nothing)
        End Try
    End Sub

    Private Sub OnThemeBeforeDeleted(themeName As String)
        Try
            If themeName <> _themeName Then
                Return
            End If

            ' Closing the workbook raises OnWorkbookClosed, which may prompt the user and detach
            ' the handlers.
            _workbook.Close()
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Excel theme updating", True, Nothing)
        End Try
    End Sub

    Private Sub OnWorkbookClosed(workbook As Workbook, ByRef cancel As Boolean)
        Try
            If Not IsCurrentWorkbook(workbook) Then
                Return
            End If

            ' On Yes, the workbook stays open if the save did not leave it marked saved, for
            ' example when the name check cancelled it. On No, the changes are discarded by
            ' marking the workbook saved. On Cancel, the workbook simply stays open.
            If Not workbook.Saved Then
                Select Case _
                    UserDialog.ShowMsgBox(String.Format(Messages.ExcelThemeManager.WarningWindowMessage, _themeName),
                                          vbYesNoCancel, Messages.ExcelThemeManager.WarningWindowTitle)
                    Case vbCancel
                        cancel = True
                        Return
                    Case vbYes
                        workbook.Save()
                        If Not workbook.Saved Then
                            cancel = True
                            Return
                        End If
                    Case vbNo
                        workbook.Saved = True
                End Select
            End If

            ' This point is reached only when the close goes ahead, because every cancelled path
            ' has already returned.
            _styleLibrary.TemplatesAndStylesChangeHandler.DispatchEventIfNeeded()

            RemoveHandlers()
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Excel theme end of edition", True, Nothing)
        End Try
    End Sub

    Private Function IsCurrentWorkbook(workbook As Workbook) As Boolean
        ' Reference equality, so another workbook with the same name is ignored.
        Return workbook Is _workbook
    End Function

    ''' <summary>
    ''' Depends on _themeName being set and present in the library. Otherwise the lookup fails
    ''' before any file is opened.
    ''' </summary>
    Private Function GetThemePath() As String
        Return Helpers.PathHelper.Combine(FileSystem.ExcelTableStylesFolder(True), _styleLibrary.GetThemeByName(_themeName).templateFile)
    End Function
End Class
End Namespace
