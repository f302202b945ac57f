Imports Microsoft.Office.Interop

Namespace ImportExcel.Source
    ' Type, Wb, Width, SheetName are properties, so they are not Const as the others, but ReadOnly
    ' Their value is set at each call (call basis and not constructor basis)
    <System.Runtime.InteropServices.ComVisibleAttribute(True)>
    Public Interface IImportSource

        ''' <summary>
        ''' The interface is ComVisible, so changing member order or signatures changes the layout
        ''' COM clients see.
        ''' </summary>
        ReadOnly Property SourceType As ExportTypes

        ReadOnly Property Wb As MsExcel.Workbook

        ''' <summary>
        ''' A Double, while the paste members take Single widths, so passing it on narrows the
        ''' value.
        ''' </summary>
        ReadOnly Property Width As Double

        ReadOnly Property SheetName As String

        ''' <summary>The source's own name: the range's or chart's name in its workbook.</summary>
        ReadOnly Property Name As String

        ReadOnly Property SheetId As String

        ReadOnly Property Application As MsExcel.Application

        ReadOnly Property LastExportTime As Date

        ReadOnly Property LastExportLocalTime As String

        ReadOnly Property SourceInfo As ExportID

        ''' <summary>
        ''' Sheet visibility and range visibility are reported separately; both bear on whether the
        ''' source can be seen.
        ''' </summary>
        ReadOnly Property IsInHiddenWorksheet As Boolean

        ReadOnly Property IsRangeTotallyHidden As Boolean

        ReadOnly Property DeletedByUser As Boolean

        ''' <summary>
        ''' Reference to the realvbasources copy to access to source methods using a stored fake source
        ''' </summary>
        ReadOnly Property SourceDetails As String

        ''' <summary>
        ''' Paste option. Paste option will be picture/erasable link if link, else
        ''' will be a pure picture/erasable image
        ''' </summary>
        Property CopiedAsBitmap As Boolean

        ''' <summary> Sheet visibility in Excel </summary>
        Property SheetVisibility As MsExcel.XlSheetVisibility

        ''' <summary>
        ''' Initial state of the source. For picture (vbaSources) there is a parent range
        ''' </summary>
        ReadOnly Property InitialRangeState As InitialRangeState

        ''' <summary>
        ''' XlPictureAppearance is Excel's screen or printer appearance for the copied picture.
        ''' </summary>
        Sub CopyData(ByVal pictureAppearance As MsExcel.XlPictureAppearance)

        ' Add a line in the export repository (history) and color the bar
        ' Maybe done by commandexecuter and for Web the event is specific
        ' Update: Records the export in the history, because ribbon specific
        ' So only call in ribbon command executer or web ribbon
        Sub RecordExport(Optional newUid2 As String = "")

        ''' <summary>
        ''' Counterpart of RecordExport.
        ''' </summary>
        Sub UnrecordExport()

        ' Paste with a resize action after copy for simple picture content
        Sub PasteInPptAndResizeFromExcel(slide As Microsoft.Office.Interop.PowerPoint.Slide, desiredWidth As Single, destShapeSnapshot As PowerPoint.ContextualMenu.ExcelLinkContextualMenu.IShapeSnapshot, pictureAppearance As MsExcel.XlPictureAppearance)

        ' Paste with a resize action after copy for simple picture content
        Sub PasteInPptAndResizeFromExcelNoDestShape(ByRef slide As Microsoft.Office.Interop.PowerPoint.Slide, desiredWidth As Single, pictureAppearance As MsExcel.XlPictureAppearance)

        ''' <summary> Paste in PowerPoint </summary>
        Function PasteInPptAndResize(slide As Microsoft.Office.Interop.PowerPoint.Slide, desiredWidth As Single, destShapeSnapshot As PowerPoint.ContextualMenu.ExcelLinkContextualMenu.IShapeSnapshot, pictureAppearance As MsExcel.XlPictureAppearance) As Microsoft.Office.Interop.PowerPoint.Shape

        ''' <summary> Paste text in PowerPoint replacement of destination shape </summary>
        Function PasteTextInPpt(destShape As Microsoft.Office.Interop.PowerPoint.Shape, text As String, pictureAppearance As MsExcel.XlPictureAppearance) As Microsoft.Office.Interop.PowerPoint.Shape

        ''' <summary>
        ''' Used only on a vbas export a Text
        ''' </summary>
        ''' <param name="destTextRange">Text range where the hyperlink is to be created</param>
        ''' <param name="destActiveSlide">Active slide where the shape is to be inserted on</param>
        ''' <param name="text">Text content for the link</param>
        ''' <param name="pictureAppearance">Not used</param>
        ''' <returns>The hyperlink created</returns>
        Function InsertHyperlinkInPpt(destTextRange As Microsoft.Office.Interop.PowerPoint.TextRange, destActiveSlide As Microsoft.Office.Interop.PowerPoint.Slide, text As String, pictureAppearance As MsExcel.XlPictureAppearance) As Microsoft.Office.Interop.PowerPoint.Hyperlink

        ''' <summary>
        ''' linkWrapper is an existing PowerPoint hyperlink whose text is replaced in place.
        ''' </summary>
        Sub ReplaceHyperlinkText(linkWrapper As ExportedData.ExportedPowerPointHyperlink, text As String, pictureAppearance As MsExcel.XlPictureAppearance)


        ''' <summary> Paste in Word </summary>
        Sub PasteInWordAndResizeFromExcelNoDestShape(ByRef wordSelection As MsWord.Selection, desiredWidth As Single, pictureAppearance As MsExcel.XlPictureAppearance)

        ''' <summary> Paste in Word </summary>
        Sub PasteInWordAndResizeFromExcel(ByRef wordSelection As MsWord.Selection, desiredWidth As Single, ByRef destShape As Object, pictureAppearance As MsExcel.XlPictureAppearance)

        ''' <summary>
        ''' Paste + resize (only one call, optimized interop call, to avoid multi member call and useless excel instanciation
        ''' </summary>
        Function PasteInWordAndResize(ByRef wordSelection As MsWord.Selection, desiredWidth As Single, pictureAppearance As MsExcel.XlPictureAppearance, ByRef destShape As Object) As ExportedData.IExportedWordShape

        ''' <summary> Paste text in Word replacement of destination shape </summary>
        Function PasteTextInWord(selection As MsWord.Selection, text As String, pictureAppearance As MsExcel.XlPictureAppearance) As MsWord.Field

        ''' <summary>
        ''' Resize the vbas PowerPoint shape source to the newSize provided in param
        ''' </summary>
        Function ResizeBeforeExport(newWidth As Single, newHeight As Single) As Boolean

        Function UpdateWordText(fieldWrapper As ExportedData.ExportedWordField, text As String, pictureAppearance As MsExcel.XlPictureAppearance) As MsWord.Field

        Sub SetSourceInfo(exportID As ExportID)

        ''' <summary>
        ''' Update and export have separate protection checks; use the one matching the operation.
        ''' </summary>
        Function ProtectionAllowsUpdate() As Boolean

        Function ProtectionAllowsExport() As Boolean

        ''' <summary>
        ''' Declared directly because the interface does not inherit IDisposable, so a Using block
        ''' cannot take an IImportSource.
        ''' </summary>
        Sub Dispose()

        Sub Activate()

        ''' <summary>
        ''' ByRef nullable: it can come in as Nothing and leave with a value, so one variable passed
        ''' through several calls carries the answer along.
        ''' </summary>
        Function GetAvailability(ByRef makeSheetsVisible As Boolean?) As SourceAvailability

        ''' <summary>Determines whether or not sheets have to be unhidden and make them visible to perform actions (paste, resize...)</summary>
        ''' <param name="makeSheetsVisible"></param>
        Sub MakeWorkSheetVisibleIfNeeded(ByRef makeSheetsVisible As Boolean?)

        Sub AskToMakeRangeVisibleIfNeeded()

        Sub EnableDrawingObjectsDisplayIfNeeded()

    End Interface

End Namespace
