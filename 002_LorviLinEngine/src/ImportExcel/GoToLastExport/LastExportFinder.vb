' Opens the Office document that last received an export from a selected Excel chart or range, and
' moves to the exported item there. The shared entry points get an export identifier from the
' selection. Only a non-null identifier gets a finder instance. The instance checks the stored
' destination step by step and stops at the first failure with a message. It then asks the
' PowerPoint or Word add-in wrapper to navigate by the export's Uid, and if that fails the user
' sees the file path and the local export date.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Utils.RegistryUtils
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.CrossAppMarshaling.LorviLinAddinFinder
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.ImportExcel.Helpers
Imports Excel = Microsoft.Office.Interop.Excel
Imports Word = Microsoft.Office.Interop.Word
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ImportExcel.ExportLinkRenaming
Imports LorviLin.Common
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Excel

Namespace ImportExcel.GoToLastExport
    Public Class LastExportFinder
        ''' <summary>
        ''' Set once in the private constructor, so instances come only from the shared entry
        ''' points.
        ''' </summary>
        Private ReadOnly _exportId As ExportID

        ''' <summary>
        ''' The standard .NET "G" format is the culture's short date followed by its long time.
        ''' </summary>
        Const DateGeneralFormat As String = "G"

        Private Sub New(exportId As ExportID)
            _exportId = exportId
        End Sub

        Public Shared Sub GoToLastExport(selectedChart As MsExcel.Chart)
            Dim exportId = ImportExcel.ExportID.GetChartID(selectedChart)
            GoToLastExport(exportId)
        End Sub
        Public Shared Sub GoToLastExport(selectedRange As MsExcel.Range)
            Dim exportId = ImportExcel.ExportID.GetRangeID(selectedRange)
            GoToLastExport(exportId)
        End Sub
        Private Shared Sub GoToLastExport(exportId As ExportID)
            ' When the lookup yields Nothing for the selection, the action ends silently with no
            ' message.
            If exportId Is Nothing Then Return
            Dim calculus As New LastExportFinder(exportId)
            calculus.GoToLastExport()
        End Sub

        Private Sub GoToLastExport()
            Dim destination = _exportId.GetExportLastDestination()
            If Not IsDestinationValid(destination) Then Return
            Dim destinationType = _exportId.GetExportLastDestination().GetDestinationType()
            ' Any destination type other than PowerPoint takes the Word path. A False result from
            ' the add-in leads to the not-opened message below.
            Dim isOpened = If(destinationType = ExportDestination.PowerPoint, GetPowerPointAndGoToLastExport(), GetWordAndGoToLastExport())
            If Not isOpened Then
                Dim msg = String.Format(Messages.Instance.Excel.LastExportDestinationNotOpened, destination.FilePath, GetExportDateForMessage())
                UserDialog.ImpossibleActionMessage(msg)
            End If
        End Sub

        Private Function IsDestinationValid(destination As IExportLastDestination) As Boolean
            If destination Is Nothing Then
                UserDialog.ImpossibleActionMessage(Messages.Instance.Excel.LinkMissingDestinationInfo)
                Return False
            End If
            ' A destination with no saved path cannot be checked on disk, so the file test comes
            ' only after this one.
            If Not destination.HasSavedFilePath() Then
                UserDialog.ImpossibleActionMessage(Messages.Instance.Excel.LastExportDestinationNotSaved)
                Return False
            End If
            If Not LinkFileHelper.FileExists(destination.FilePath) Then
                Dim msg = String.Format(Messages.Instance.Excel.LastExportDestinationFileNotFound, destination.FilePath, GetExportDateForMessage())
                UserDialog.ImpossibleActionMessage(msg)
                Return False
            End If
            Return True
        End Function
        Private Function GetExportDateForMessage() As String
            Dim dateUtc = _exportId.GetLastExportDate()
            ' The stored date is treated as UTC and shown in local time, formatted with the
            ' add-in's UI culture rather than the thread culture.
            Dim dateLocal = dateUtc.ToLocalTime()
            Return dateLocal.ToString(DateGeneralFormat, LangManager.LorviLinUICulture)
        End Function
        Private Function GetPowerPointAndGoToLastExport() As Boolean
            ' The Using block disposes the wrapper on exit, including on the Return inside it.
            ' Focus moves to the application before that.
            Using applicationWrapper = New PowerPointApplicationLifetimeWrapper()
                Dim pptApp = applicationWrapper.Application
                Dim lastDestination = _exportId.GetExportLastDestination()
                Dim addinFinder = New AddinFinder()
                Dim pptMethods = addinFinder.GetPowerPointAddinWrapper(pptApp)
                Dim importResult = pptMethods.GoToLastExport(lastDestination, _exportId.Uid, pptApp)
                ToolsPpt.SetFocus(pptApp)
                Return importResult
            End Using

        End Function
        Private Function GetWordAndGoToLastExport() As Boolean
            ' Same flow as the PowerPoint path, using the Word wrapper, the Word add-in lookup and
            ' the Word focus helper.
            Using applicationWrapper = New WordApplicationLifetimeWrapper()
                Dim wordApp = applicationWrapper.Application
                Dim lastDestination = _exportId.GetExportLastDestination()
                Dim addinFinder = New AddinFinder()
                Dim wordMethods = addinFinder.GetWordAddinWrapper(wordApp)
                Dim importResult = wordMethods.GoToLastExport(lastDestination, _exportId.Uid, wordApp)
                ToolsWord.SetFocus(wordApp)
                Return importResult
            End Using
        End Function
    End Class
End Namespace
