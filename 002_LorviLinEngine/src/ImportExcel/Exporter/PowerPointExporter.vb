Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.PowerPoint
Imports PowerPointLib = Microsoft.Office.Interop.PowerPoint
Imports System.Windows.Forms
Imports LorviLin.Engine.CrossAppMarshaling
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ImportExcel.AdvancedExport
Imports LorviLin.Engine.ImportExcel.AdvancedExport.ViewModels
Imports LorviLin.Engine.ImportExcel.DirtyIndicator
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.ImportExcel.SizingGuide
Imports LorviLin.Engine.ImportExcel.LorviLinLink
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.ToolsPpt
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.Excel
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.ExcelToolbox.Helpers.SheetHelpers

Namespace ImportExcel.Exporter
''' <summary>
''' Sends an Excel source to the active PowerPoint slide. Each destination check throws
''' ImpossibleActionMessageException carrying the message to show the user.
''' </summary>
Public Class PowerPointExporter
  Inherits ExporterBase

  ''' <summary>
  ''' Set on first use by SetPptAddin and kept for the life of this exporter.
  ''' </summary>
  Private _pptAddin As IPptMethods
  Private ReadOnly _modalWindowDisplayer As IModalWindowDisplayer

  Sub New(excelApplication As Microsoft.Office.Interop.Excel.Application, workbookSaveHelper As IWorkbookSaveHelper,
      modalWindowDisplayer As IModalWindowDisplayer)
    MyBase.New(excelApplication, workbookSaveHelper)
    _modalWindowDisplayer = modalWindowDisplayer
  End Sub

  Public Overrides Function IsDestAppReady() As IDestAppSelection
    Return GetDestinationSelection()
  End Function

  ''' <summary>
  ''' Checks run in this order: application found, presentation not protected, a slide selected,
  ''' presentation not final, normal or slide view. The first failing check throws. The returned
  ''' shape and snapshot are Nothing when no shape is selected.
  ''' </summary>
  Public Function GetDestinationSelection() As PptSelectionWrapper

    Log.Info("Exporting to ppt")
    Dim applicationResult = GetApplicationResult.Ok
    Dim pptApplication = PowerPointAppFinder.GetApplication(applicationResult)
    ' ThrowAppNotFoundMessage always throws, so pptApplication is never Nothing past this point.
    If pptApplication Is Nothing Then
      ThrowAppNotFoundMessage(applicationResult)
    End If

    If pptApplication.IsActivePresentationProtected() Then ThrowImpossibleActionMessage(Messages.PowerPoint.PresReadOnly)
    Log.Info("Exporting to ppt: get selected slide in ppt ")
    Dim slideSelection As SlideRange = ToolsPpt.GetActiveSlidesOrNothing(pptApplication)

    If slideSelection Is Nothing Then
      Log.Info("Exporting to ppt  canceled: no slide selected in ppt")
      ThrowImpossibleActionMessage(Messages.PowerPoint.NoSlideSelected)
    End If

    Dim activeWindow As DocumentWindow = pptApplication.ActiveWindow
    Dim activePresentation As Presentation = activeWindow.Presentation

    If activePresentation.Final Then
      Log.Info("Exporting to ppt  canceled: destination presentation is marked as final")
      ThrowImpossibleActionMessage(Messages.PowerPoint.TargetPresentationIsFinal)
    End If

    AssertWindowViewTypeIsNormalOrSlideView(activeWindow.IsNormalOrSlideViewType())

    ' Only the first slide of a multi-slide selection is used. PowerPoint collections start at 1.
    Dim activeSlide As Slide = slideSelection(1)
    Log.Info("Exporting to ppt: retrieve addin")

    SetPptAddin(pptApplication)

    Dim activeShape As PowerPointLib.Shape = _pptAddin.ExposedGetSelectedShape(activeSlide)

    ' Taken before anything is pasted, so the later resize, text-target and placeholder cleanup
    ' steps see the shape as it was when selected.
    Dim activeShapeSnapshot As IShapeSnapshot = BuildSnapshotOf(activeShape)

    Return New PptSelectionWrapper(activeSlide, activeShape, activeShapeSnapshot, pptApplication.ActiveWindow.Selection)

  End Function

  Private Shared Function BuildSnapshotOf(destShape As PowerPointLib.Shape) As IShapeSnapshot
    If destShape Is Nothing Then Return Nothing
    Return SelectionContextBeforePasteBuilder.BuildSnapshotOf(destShape)

  End Function

  Private Shared Sub AssertWindowViewTypeIsNormalOrSlideView(isNormalOrSlideView As Boolean)
    If Not isNormalOrSlideView Then

      Log.Info("Exporting to ppt canceled: view is not normal or slide")
      ThrowImpossibleActionMessage(Messages.PowerPoint.WrongPptView)
    End If
  End Sub

  ''' <summary>
  ''' Non-throwing form of the view check: shows the message box and returns False instead of
  ''' throwing.
  ''' </summary>
  Public Shared Function WarnUnless(isNormalOrSlideView As Boolean) As Boolean
    If Not isNormalOrSlideView Then

      Log.Info("Exporting to ppt canceled: view is not normal or slide")
      UserDialog.ShowMessageBox(Messages.PowerPoint.WrongPptView, Messages.Instance.Common.TitleActionImpossible,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
      Return False
    End If
    Return True
  End Function

  Private Shared Sub ThrowAppNotFoundMessage(applicationResult As GetApplicationResult)
    ' Results missing from this map, including Ok, fall back to the generic PowerPoint-missing
    ' message.
    Dim messageByResult = New Dictionary(Of GetApplicationResult, String) From {
                                                 {GetApplicationResult.ErrorModalWindows, Messages.PowerPoint.ModalFormMustBeClosed},
                                                 {GetApplicationResult.ErrorMoreThanOneInstance, Messages.PowerPoint.PptSeveralInstanceDetected},
                                                 {GetApplicationResult.VBEBlocks, Messages.Instance.ExcelWordPptLink.VBEMustBeClosed},
                                                 {GetApplicationResult.ProcessFoundButApplicationNotFound, Messages.PowerPoint.PptProcessFoundButAppNotFound}
                                               }
    Dim message As String

    If messageByResult.ContainsKey(applicationResult) Then
      message = messageByResult(applicationResult)
    Else
      message = Messages.PowerPoint.PptMissing
    End If

    ThrowImpossibleActionMessage(message)
  End Sub

  Private Shared Sub ThrowImpossibleActionMessage(message As String)
    Throw New ImpossibleActionMessageException(message)
  End Sub

  ''' <summary>
  ''' Any early return here happens before RecordExport and CopyData, so a cancelled export records
  ''' nothing and copies nothing.
  ''' </summary>
  Public Overrides Sub PerformExport(source As IImportSource, destAppSelection As IDestAppSelection, pictureAppearance As XlPictureAppearance, isAdvancedExport As Boolean, options As ExportOptions)
    Log.Info("PPT PerformExport: start")

    Dim activeSelection = CType(destAppSelection, PptSelectionWrapper)

    Dim destActiveShapeSnapshot = activeSelection.ShapeSnapshot
    Dim destActiveSlide = activeSelection.ActiveSlide
    Dim destSelection = activeSelection.Selection

    ' Resizing applies only to image exports and takes its target size from the selected shape, so
    ' it needs one.
    If options.ResizeBeforeExport AndAlso IsImageExport(source) Then
      Log.Info("PPT PerformExport: resizing before export")

      If destActiveShapeSnapshot Is Nothing Then
        Log.Info("PPT PerformExport: resizing, destShape is nothing")
        UserDialog.ShowMessageBox(Messages.Instance.ExcelWordPptLink.NoShapeSelectedInPowerPoint,
                                  Messages.Instance.Common.TitleActionImpossible,
                                  MessageBoxButtons.OK,
                                  MessageBoxIcon.Exclamation)
        ' Reopens the advanced dialog so the user can retry after selecting a shape.
        If isAdvancedExport Then
          AdvancedExporter.OpenWindow(_modalWindowDisplayer)
        End If
        Return
      End If

      ' A False result means the source cannot be resized to the shape's size. The sizing guide is
      ' shown on the active sheet and the export stops.
      If Not source.ResizeBeforeExport(destActiveShapeSnapshot.Width, destActiveShapeSnapshot.Height) Then
        InformationWindow.DisplayWarningWindow(Messages.Instance.ExcelWordPptLink.TableIsToobigPpt,
                                               Messages.Instance.ExcelWordPptLink.UnableToExportTable)
        ExcelIndicatorHandler(Of SizingGuideFactory).ShowIndicator(Excel.Application.ActiveSheet)
        Log.Info("PPT PerformExport: resizing, cancel export because of ResizeBeforeExport")
        Return
      End If
    End If

    ' Existing AdditionalData is kept. The destination is stored by presentation path and SlideID,
    ' which stays the same when slides are reordered.
    If source.SourceInfo.AdditionalData Is Nothing Then
      Dim activePresentation As Presentation = destActiveSlide.Parent
      Dim destinationInfo As New PowerPointExportLastDestination(activePresentation.FullName(), destActiveSlide.SlideID)
      source.SourceInfo.AdditionalData = New AdditionalLinkData(destinationInfo)
    End If

    ' This size limit is checked before anything is recorded or copied, so a range that is too big
    ' leaves the clipboard untouched.
    If IsTableExport(source) AndAlso Not (CType(source, ExcelExport.Source.RangeContentSource)).IsSourceRangeSmallEnoughToBeExportedAsPowerPointTable Then
      InformationWindow.DisplayWarningWindow(Messages.Instance.ExcelWordPptLink.SelectRangeSmallerThan75RowsAndColumns)
      Return
    End If

    Log.Info("PPT PerformExport: RecordExport")
    source.RecordExport()

    Log.Info("PPT PerformExport: CopyData")
    source.CopyData(pictureAppearance)

    ' This is the shape from selection time, not from after the paste, so the cleanup below
    ' targets the original destination.
    Dim currentPptShape = activeSelection.Shape
    Dim finalExportStatus = PasteExportAsTextOrImageOrTable(source, destActiveSlide, destSelection,
                                                            destActiveShapeSnapshot, pictureAppearance)
    Log.Info("PPT PerformExport: done")

    If Not EnvironmentDetector.IsRunningFromTests Then ToolsPpt.SetFocus(destActiveSlide.Application) 'Already done in addin code for AFF links in Ppt Shape.

    ' A failed paste has already shown its own message. No cleanup or toaster follows.
    If Not finalExportStatus.IsSucceeded Then
      Return
    End If

    DeleteEmptyPlaceholderCreatedAfterPasteUndo(destActiveShapeSnapshot, destActiveSlide)

    ' When the replace-destination setting is on, an original shape still left as an empty
    ' placeholder after the paste is removed.
    If currentPptShape.IsValid AndAlso AccountSettings.EffectiveSettings.EffectiveSettings.Instance.ExportReplaceDestination AndAlso currentPptShape.IsEmptyPlaceHolder() Then
      currentPptShape.Delete()
    End If

    _pptAddin.DisplayToaster(finalExportStatus.Messsage)
  End Sub

  Private Shared Function IsTableExport(source As IImportSource) As Boolean
    Return source.SourceInfo.ExportType = ExportTypes.RangeContent
  End Function


  Private Function PasteExportAsTextOrImageOrTable(source As IImportSource,
                                                   destActiveSlide As Slide,
                                                   destSelection As Selection,
                                                   destShapeSnapshot As IShapeSnapshot,
                                                   pictureAppearance As XlPictureAppearance) As ExportStatus

    ' Ensures _pptAddin is set even if GetDestinationSelection was not called on this instance.
    ' The toaster at the end of PerformExport depends on it.
    SetPptAddin(destActiveSlide.Application)
    ' CellContent becomes text, RangeContent becomes a table, and every other export type becomes
    ' an image.
    Select Case source.SourceInfo.ExportType

      Case ExportTypes.CellContent
        Return ExportAsText(source, destActiveSlide, destSelection, destShapeSnapshot, pictureAppearance)

      Case ExportTypes.RangeContent
        Return ExportAsTable(source, destSelection)

      Case Else
        Return ExportAsImage(source, destActiveSlide, destShapeSnapshot, pictureAppearance)

    End Select
  End Function

  Private Function ExportAsText(source As IImportSource,
                                destActiveSlide As Slide,
                                destSelection As Selection,
                                destShapeSnapshot As IShapeSnapshot,
                                pictureAppearance As XlPictureAppearance) As ExportStatus

    Log.Info("PPT PerformExport: Paste CellContent")

    Dim destinationRange As TextRange = GetDestinationTextRange(destSelection, destShapeSnapshot)
    If destinationRange Is Nothing Then
      Log.Info("PPT PerformExport: destination is not ppSelectionText")
      UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.NoTextSelectedInPowerPoint,
                            vbInformation + vbMsgBoxSetForeground,
                            Messages.Instance.Common.TitleWarning)
      Return ExportStatus.Failure()
    End If

    ' This cast holds because only CellContent exports reach this method.
    Dim cellContentSource = CType(source, CellSource)
    _pptAddin.ExposedInsertHyperlinkInPpt(destinationRange, destActiveSlide, cellContentSource.Text, source, pictureAppearance)
    Return ExportStatus.Success(Messages.Instance.ExcelWordPptLink.ExcelLinkSuccessToasterMessageForTextExport)
  End Function

  ''' <summary>
  ''' A text selection pastes into the selected text. A shape selection uses the snapshot's text
  ''' range. Any other selection type returns Nothing, which makes the caller show a message and
  ''' fail.
  ''' </summary>
  Private Shared Function GetDestinationTextRange(destSelection As Selection, destShapeSnapshot As IShapeSnapshot) As TextRange
    Select Case destSelection.Type
      Case PpSelectionType.ppSelectionText
        Return destSelection.TextRange
      Case PpSelectionType.ppSelectionShapes
        Return destShapeSnapshot.TextRange
      Case Else
        Return Nothing
    End Select
  End Function

  Private Function ExportAsTable(source As IImportSource, destinationSelection As Selection) As ExportStatus

    Log.Info("PPT PerformExport: Paste Table")
    _pptAddin.ExposedPasteTableInPpt(source, destinationSelection)
    Return ExportStatus.Success(Messages.Instance.ExcelWordPptLink.ExcelLinkSuccessToasterMessageForTableExport)
  End Function

  Private Function ExportAsImage(source As IImportSource,
                                 destActiveSlide As Slide,
                                 destShapeSnapshot As IShapeSnapshot,
                                 pictureAppearance As XlPictureAppearance) As ExportStatus

    Log.Info("PPT PerformExport: Paste Not CellContent")

    ' Height comes from the source width, not its height. Example: a ratio of 0.5 and a width of
    ' 400 give 200.
    Dim newHeight = CSng(AccountSettings.EffectiveSettings.EffectiveSettings.Instance.ExportResizeRatio * source.Width)

    _pptAddin.ExposedPasteImageInPptAndResize(source, destActiveSlide, destShapeSnapshot, newHeight, pictureAppearance)
    Return ExportStatus.Success(Messages.Instance.ExcelWordPptLink.ExcelLinkSuccessToasterMessageForImageExport)
  End Function

  ''' <summary>
  ''' Only the first call looks up the add-in. Later calls keep that wrapper whatever application
  ''' they pass.
  ''' </summary>
  Private Sub SetPptAddin(pptApplication As PowerPointLib.Application)
    If _pptAddin IsNot Nothing Then Return
    Dim finder = New LorviLinAddinFinder.AddinFinder
    _pptAddin = finder.GetPowerPointAddinWrapper(pptApplication)
  End Sub

  ''' <summary>
  ''' Applies only when the destination was an empty placeholder. It deletes an empty placeholder
  ''' whose Id was not on the slide when the snapshot was taken. Two or more such shapes make
  ''' SingleOrDefault throw.
  ''' </summary>
  Private Shared Sub DeleteEmptyPlaceholderCreatedAfterPasteUndo(destShapeSnapshot As IShapeSnapshot, activeSlide As Slide)
    If destShapeSnapshot Is Nothing OrElse Not destShapeSnapshot.IsEmptyPlaceholder Then Return

    Dim emptyPlh = activeSlide.ShapeList.SingleOrDefault(Function(s) Not destShapeSnapshot.ParentSlideShapesId.Contains(s.Id) AndAlso s.IsEmptyPlaceHolder)
    If emptyPlh.IsValid Then
      emptyPlh.Delete()
    End If
  End Sub

  ''' <summary>
  ''' The general PowerPoint export action is always tracked. Resize and table exports are also
  ''' tracked separately.
  ''' </summary>
  Protected Overrides Sub TrackStats(options As ExportOptions, importSource As IImportSource)
    Dim metadata As Source.ExportMetadata = New Source.ExportMetadata(options)
    If options.ResizeBeforeExport Then
      StatsTracker.TrackSingleAction(LorviLinActions.XLSExportAndResizePPT, metadata)
    End If
    If importSource.SourceInfo.ExportType = ExportTypes.RangeContent Then
      StatsTracker.TrackSingleAction(LorviLinActions.XLSExportAsPPTTable, metadata)
    End If

    StatsTracker.TrackSingleAction(LorviLinActions.XLSExportPPT, metadata)
  End Sub
End Class
End Namespace
