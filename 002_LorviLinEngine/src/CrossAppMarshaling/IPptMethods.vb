' Declares the PowerPoint-side operations: pasting an exported source as a picture or as a table,
' inserting a hyperlink, getting the selected shape, going to the last export, showing a toaster
' and updating links. Parameters mix PowerPoint objects with Excel's XlPictureAppearance, and
' sources and shape snapshots arrive as Object.
Imports Microsoft.Office.Interop

Namespace CrossAppMarshaling
Public Interface IPptMethods
    Inherits IExposedMethods


    '' Shape Resize
    Sub ExposedPasteImageInPptAndResize(source As Object, destSlide As MsPowerPoint.Slide, destShapeSnapshot As Object, desiredWidth As Single, pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance)
    Sub ExposedPasteTableInPpt(source As Object, destinationSelection As MsPowerPoint.Selection)

    '' Hyperlink
    Function ExposedInsertHyperlinkInPpt(destTextRange As MsPowerPoint.TextRange, destActiveSlide As MsPowerPoint.Slide, text As String, source As Object, pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance) As MsPowerPoint.Hyperlink


    ''----------------------------------------------
    '' UPDATE ALL
    ''----------------------------------------------

    ''Test
    Function ExposedGetSelectedShape(sli As MsPowerPoint.Slide) As MsPowerPoint.Shape

    ''' <summary>
    ''' Returns a Boolean for an Object destination and an identifier. IWordMethods declares the
    ''' same name, with a Word Application in place of this one.
    ''' </summary>
    Function GoToLastExport(destination As Object, uid As String, application As MsPowerPoint.Application) As Boolean

    '' Reply
    Sub DisplayToaster(text As String)


    '' PowerPoint Ribbon
    Sub UpdateLinksInSelection()

End Interface
End Namespace
