' Converts every FactSet-tagged shape in a presentation into a LorviLin link by finding each
' shape's source in a running Excel instance. Migrate gathers the shapes and runs the conversion
' while an ExcelDeactivator is active. It then marks the presentation with each result and shows a
' summary. Each shape's workbook is either already open, matched by full path, or opened from disk
' in the first Excel instance and added to the shared list so later shapes reuse it. Any failure
' on one shape is logged and recorded as an Exception result, so the remaining shapes are still
' processed.
Imports System.IO
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.Tools
Imports LorviLin.Common

Namespace ImportExcel.FactSetMigration
    Public Class FactSetMigrator

        Public Sub New(ByVal pres As MsPowerPoint.Presentation, ByVal pictureAppearance As MsExcel.XlPictureAppearance)
            _presentation = pres
            _pictureAppearance = pictureAppearance
        End Sub

#Region "Private readonly fields"
        Private ReadOnly _presentation As MsPowerPoint.Presentation
        Private ReadOnly _pictureAppearance As MsExcel.XlPictureAppearance
#End Region

        Public Sub Migrate()
            Dim shList As List(Of FactSetExportedShape) = FactSetExportedShape.GetAllFactSetShapes(_presentation)
            Dim resultList As List(Of MigrationResult) = Migrate(shList)

            ' The presentation is marked only after every shape has been processed, so marking
            ' cannot affect the migrations themselves.
            For Each result In resultList
                result.MarkPresentation()
            Next

            UserDialog.ShowMsgBox(MigrationResult.ConvertResultListToString(resultList), MsgBoxStyle.OkOnly, "FactSet/LorviLin")

            ' Two rounds of collect-and-wait let finalizers run on COM wrappers left from the
            ' Excel and PowerPoint calls, which releases their references.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub

        Private Function Migrate(shList As List(Of FactSetExportedShape)) As List(Of MigrationResult)
            Log.Info("Update list of factSet Shapes: start")

            Dim excelInstance = ExcelAppFinder.GetExcelObjects()
            ' Migration needs at least one running Excel instance; without one, the user gets the
            ' missing-Excel message instead of a result list.
            If excelInstance.Count = 0 Then
                Throw New ErrorMessageException(Messages.Instance.Excel.ExcelMissing)
            End If

            ' The Using block disposes the deactivator even when Migrate throws or returns from
            ' inside it.
            Using excelDeactivartor As Helpers.ExcelDeactivator = New Helpers.ExcelDeactivator(excelInstance)
                excelDeactivartor.Execute()
                Return Migrate(shList, excelInstance)
            End Using
        End Function

        Private Function Migrate(shList As List(Of FactSetExportedShape), listExcelInstances As List(Of MsExcel.Application)) As List(Of MigrationResult)
            Dim listProcessed As New List(Of MigrationResult)
            ' This list is shared by all shapes and grows as TryMigrateLink opens new workbooks,
            ' so a workbook is opened at most once per run.
            Dim openedWbs As List(Of MsExcel.Workbook) = WorkbookParser.GetListOfOpennedWbs(listExcelInstances)

            For Each sh As FactSetExportedShape In shList
                listProcessed.Add(TryMigrateLink(sh, listExcelInstances, openedWbs))
            Next
            Return listProcessed
        End Function

        Private Function TryMigrateLink(sh As FactSetExportedShape, listExcelInstances As List(Of MsExcel.Application), openedWbs As List(Of MsExcel.Workbook)) As MigrationResult
            Try
                ' Single throws if two open workbooks have the same full path, for example in two
                ' Excel instances; the Catch turns that into an Exception result.
                If openedWbs.Any(Function(wb) wb.FullName = sh.LastWbPath) Then
                    Return MigrateLink(sh, openedWbs.Single(Function(wb) wb.FullName = sh.LastWbPath))
                ElseIf IO.File.Exists(sh.LastWbPath) Then
                    ' Workbooks that are not already open are always opened in the first Excel
                    ' instance found.
                    Dim app As MsExcel.Application = listExcelInstances(0)
                    openedWbs.Add(app.Workbooks.Open(sh.LastWbPath))
                    Return MigrateLink(sh, openedWbs.Single(Function(wb) wb.FullName = sh.LastWbPath))
                Else
                    Return New MigrationResult(MigrationResult.MigrationResultType.WbNotFound, sh)
                End If
            Catch ex As Exception
                Log.Fatal("Exception when converting a FactSet link (slide " & sh.Slide.SlideIndex & ", shape: " & sh.PptShape.Name, ex)
                Return New MigrationResult(MigrationResult.MigrationResultType.Exception, sh)
            End Try
        End Function

        Private Function MigrateLink(sh As FactSetExportedShape, sourceWb As MsExcel.Workbook) As MigrationResult
            Dim soImport As IImportSource = sh.GetSourceIfAny(sourceWb)
            If soImport Is Nothing Then
                Return New MigrationResult(MigrationResult.MigrationResultType.SourceNotFound, sh)
            Else
                ' The result holds ShapeBeforeMigrationCopy, the copy that is deleted below if the
                ' update fails.
                Dim res = New MigrationResult(sh)
                Try
                    LorviLinLinkPowerPointShape.UpdateShapeFromSource(soImport, sh.PptShape, soImport.SourceInfo, _pictureAppearance, True)
                    Return res
                Catch
                    ' The copy is deleted before the error is rethrown, and TryMigrateLink records
                    ' the rethrown error as an Exception result.
                    res.ShapeBeforeMigrationCopy.Delete()
                    Throw
                End Try
            End If
        End Function
    End Class
End Namespace
