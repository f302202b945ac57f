' Declares the Word-side counterparts of the PowerPoint methods: pasting as a resized picture,
' inserting text that comes back as a Word Field, going to the last export, showing a toaster and
' updating links in the selection.
Imports Microsoft.Office.Interop

Namespace CrossAppMarshaling
Public Interface IWordMethods
    Inherits IExposedMethods

    Sub ExposedPasteInWordAndResize(selection As MsWord.Selection, source As Object, desiredWidth As Single, destShape As Object, pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance)
    Function ExposedPasteTextInWord(selection As MsWord.Selection, text As String, source As Object, pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance) As MsWord.Field

    '' UpdateAll
    Function GoToLastExport(destination As Object, uid As String, application As MsWord.Application) As Boolean

    '' Toaster
    Sub DisplayToaster(text As String)

    Sub UpdateLinksInSelection()
End Interface
End Namespace
