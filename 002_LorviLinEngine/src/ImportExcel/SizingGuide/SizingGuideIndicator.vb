' Plugs the sizing guide into the generic Excel indicator handler by specialising it with a
' factory. The factory builds one guide per active sheet and supplies the Yes/No confirmation
' dialogs for closing and saving. Each guide pairs an exporter, used to read the current
' PowerPoint selection, with a SizingGuideShape that draws or removes the guide on the worksheet.
' AssertCanShow has to run before Show, since it captures the PowerPoint shape whose size the
' guide copies.
Imports System.Windows.Forms
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.ImportExcel.DirtyIndicator
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports Excel = Microsoft.Office.Interop.Excel
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Namespace ImportExcel.SizingGuide
    Public Class SizingGuideIndicator
        Inherits ExcelIndicatorHandler(Of SizingGuideFactory)

    End Class

    Public Class SizingGuideFactory
        Implements IExcelIndicatorFactory

        Private Class InternalSizingGuide
            Implements IExcelIndicator

            Private ReadOnly _powerPointExporter As PowerPointExporter

            Private ReadOnly _sizingGuideShape As SizingGuideShape

            Private _destinationShape As MsPowerPoint.Shape

            ''' <summary>
            ''' The active sheet is cast to a worksheet; the exporter is built from that worksheet's
            ''' Application together with the save helper and modal window displayer taken from the
            ''' Ninject kernel.
            ''' </summary>
            Public Sub New(activeSheet As Object)
                Dim worksheet As MsExcel.Worksheet = TryCast(activeSheet, MsExcel.Worksheet)
                _powerPointExporter = New PowerPointExporter(worksheet.Application, Tools.NinjectHelpers.NinjectKernel.[Get](Of ExcelToolbox.Helpers.WorkbookSaveHelper)(), Tools.NinjectHelpers.NinjectKernel.[Get](Of IModalWindowDisplayer)())
                _sizingGuideShape = New SizingGuideShape(worksheet)
            End Sub

            Public Function Hide() As Boolean Implements IExcelIndicator.Hide
                Return _sizingGuideShape.Hide()
            End Function

            ''' <summary>
            ''' Throws an impossible-action message when nothing is selected in PowerPoint or the
            ''' selection has no shape. Otherwise the shape is kept for Show.
            ''' </summary>
            Public Sub AssertCanShow() Implements IExcelIndicator.AssertCanShow
                Dim selection As PptSelectionWrapper = _powerPointExporter.GetDestinationSelection()
                Dim destinationShape As MsPowerPoint.Shape = selection?.Shape
                If destinationShape Is Nothing Then Throw New ImpossibleActionMessageException(Language.Messages.Instance.ExcelWordPptLink.SizingGuide.SelectAnObjectInPowerPoint)
                _destinationShape = destinationShape
            End Sub

            Public Sub Show() Implements IExcelIndicator.Show
                ' Without a prior successful AssertCanShow there is no shape to measure, so
                ' nothing is drawn.
                If _destinationShape Is Nothing Then Return
                _sizingGuideShape.Show(_destinationShape)
            End Sub
        End Class

        Public Function Build(activeSheet As Object) As IExcelIndicator Implements IExcelIndicatorFactory.Build
            Return New InternalSizingGuide(activeSheet)
        End Function

        ''' <summary>
        ''' Asks the user to confirm closing while the guide is shown, and returns the Yes or No
        ''' answer to the handler.
        ''' </summary>
        Public Function ShowClosingErrorMessage() As DialogResult Implements IExcelIndicatorFactory.ShowClosingErrorMessage
            Return UserDialog.ShowMessageBox(Language.Messages.Instance.ExcelWordPptLink.SizingGuide.ConfirmClosingMessage, Language.Messages.Instance.ExcelWordPptLink.SizingGuide.ConfirmClosing, MessageBoxButtons.YesNo)
        End Function

        Public Function ShowSavingErrorMessage() As DialogResult Implements IExcelIndicatorFactory.ShowSavingErrorMessage
            Return UserDialog.ShowMessageBox(Language.Messages.Instance.ExcelWordPptLink.SizingGuide.ConfirmSavingMessage, Language.Messages.Instance.ExcelWordPptLink.SizingGuide.ConfirmSaving, MessageBoxButtons.YesNo)
        End Function
    End Class
End Namespace
