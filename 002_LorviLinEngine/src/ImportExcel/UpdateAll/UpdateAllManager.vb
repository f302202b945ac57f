' Coordinates the "update all Excel imports" flow from the destination application. OpenWindow
' first unhides a hidden PowerPoint text export, then builds the view model from that flag, the
' selection, earlier results and the link service, and shows it modally through the injected
' displayer. The other shared helpers check for running Excel instances, open a link's Excel
' source with different opener settings, and route update failures either to a warning dialog or
' to the engine's general exception handling, logging each one.
Imports System.Runtime.InteropServices
Imports System.ServiceModel
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelExport.HideTextExports
Imports LorviLin.Engine.ExcelExport.HideTextExports.Manager
Imports LorviLin.Engine.ExcelExport.UpdateAll.ExcelLinkManagerService
Imports LorviLin.Engine.ImportExcel.HideTextExports
Imports LorviLin.Engine.ImportExcel.Helpers
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports Excel = Microsoft.Office.Interop.Excel

Namespace ImportExcel.UpdateAll
    Friend Class UpdateAllManager

        Friend Shared Sub OpenWindow(selection As IDestAppSelection, existingResults As Dictionary(Of LorviLinLink.LorviLinLinkBase, UpdateResultDetail),
                excelLinkManagerService As IExcelLinkManagerService)

            ' This must run before the view model is built, because the returned flag is passed
            ' into it. It is False outside PowerPoint and when the export was already visible.
            Dim wasHidden = UnhidePowerPointTextExport() '  unhide the text export before updated all if necessary
            Dim vm = New UpdateAllViewModel(selection, existingResults, wasHidden, excelLinkManagerService, NinjectKernel.Get(Of IModalWindowDisplayer))
            Dim w = New UpdateAllWindow(vm)
            Dim displayer = NinjectKernel.Get(Of IModalWindowDisplayer)()
            displayer.DisplayModal(w)
        End Sub

        ''' <summary>
        ''' Returns True only when the active PowerPoint presentation had its text exports hidden;
        ''' in that case it unhides them through the injected manager, passing False as the second
        ''' argument.
        ''' </summary>
        Private Shared Function UnhidePowerPointTextExport() As Boolean

            If Not Engine.IsPowerPoint Then Return False

            ' Unhide text export if it is hidden when it is being updated
            Dim ppPres = Engine.PowerPoint.Application.ActivePresentation
            Dim pres = New ImportExcel.HideTextExports.PresentationWrapper(ppPres)
            Dim wasHidden = pres.LinksVisibility() = TextExportsVisibility.Hidden

            If wasHidden Then
                Dim manager = NinjectKernel.Get(Of IHideTextExportsManager)()
                manager.Unhide(pres, False)
            End If
            Return wasHidden
        End Function

        Friend Shared Function IsExcelOpen() As Boolean

            ' Excel counts as open when at least one Excel object is found; the list that was
            ' found is cleared before returning True.
            Dim obj = ExcelAppFinder.GetExcelObjects()

            If obj.Count = 0 Then
                Return False
            Else
                obj.Clear()
                obj = Nothing
                Return True
            End If

        End Function

        Friend Shared Sub TryToOpenSourceFileWithExcelOpen(lorviLinLink As LorviLinLink.ILorviLinLink, hasOpenedSource As Boolean)

            Try
                ' Differs from TryToStartExcelAndOpenSource only in the third constructor argument
                ' (False here, True there) and in passing hasOpenedSource through; failures are
                ' logged, not rethrown.
                Dim sourceFileOpener = New SourceFileOpener(False, Function() True, False, hasOpenedSource)
                sourceFileOpener.Open(lorviLinLink)
            Catch ex As Exception
                Log.Error("Error while trying to open the Excel source of a shape.", ex)
            End Try
        End Sub

        Friend Shared Sub TryToStartExcelAndOpenSource(lorvilinlink As LorviLinLink.ILorviLinLink)

            Try
                ' Unlike the helper above, a failure here leaves no log entry.
                Dim sourceFileOpener = New SourceFileOpener(False, Function() True, True, False)
                sourceFileOpener.Open(lorvilinlink)
            Catch ex As Exception
                ' Not needed to throw error if any occured
            End Try
        End Sub

        Public Shared Sub HandleUpdateLinksException(ex As Exception)
            If TypeOf ex Is COMException Then
                Select Case CType(ex, COMException).ErrorCode
                    ' Only these two COM error codes get the bulk-update warning dialog; any other
                    ' COM code, and every non-COM exception, goes to
                    ' Engine.Instance.HandleException.
                    Case -2147418113, -214718860
                        ' Handle a [too many links] error.
                        UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.BulkUpdateFailureTooManyImport,
                                              MsgBoxStyle.Exclamation + MsgBoxStyle.MsgBoxSetForeground,
                                              Messages.Instance.Common.TitleWarning)
                    Case Else
                        Engine.Instance.HandleException(ex, "Update all Excel imports", True)
                End Select
            Else
                Engine.Instance.HandleException(ex, "Update all Excel imports", True)
            End If
            ' This runs after every branch, so the failure is logged as fatal even when the user
            ' only saw the warning dialog.
            Log.Fatal("Update of Excel import list has failed", ex)
        End Sub
    End Class
End Namespace
