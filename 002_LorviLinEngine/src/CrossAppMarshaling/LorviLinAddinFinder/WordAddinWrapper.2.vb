Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Word
Namespace CrossAppMarshaling.LorviLinAddinFinder
''' <summary>
''' Excel-side proxy that forwards IWordMethods calls to the Word add-in's WordMethods through
''' ExposedMethods. The class, its base and its constructor are declared in WordAddinWrapper.vb;
''' this part adds the IWordMethods members.
''' </summary>
Partial Public Class WordAddinWrapper

    Public Sub ExposedPasteInWordAndResize(selection As Selection, source As Object, desiredWidth As Single, destShape As Object, pictureAppearance As XlPictureAppearance) Implements IWordMethods.ExposedPasteInWordAndResize
        ExposedMethods.ExposedPasteInWordAndResize(selection, source, desiredWidth, destShape, pictureAppearance)
    End Sub

    Public Function ExposedPasteTextInWord(selection As Selection, text As String, source As Object, pictureAppearance As XlPictureAppearance) As Field Implements IWordMethods.ExposedPasteTextInWord
        Return ExposedMethods.ExposedPasteTextInWord(selection, text, source, pictureAppearance)
    End Function

    Public Sub DisplayToaster(text As String) Implements IWordMethods.DisplayToaster
        ExposedMethods.DisplayToaster(text)
    End Sub

    Public Sub UpdateLinksInSelection() Implements IWordMethods.UpdateLinksInSelection
        ' This call is never forwarded and always throws NotSupportedException.
        Throw New NotSupportedException()
    End Sub

    Public Function GoToLastExport(destination As Object, uid As String, application As Microsoft.Office.Interop.Word.Application) As Boolean Implements IWordMethods.GoToLastExport
        Return ExposedMethods.GoToLastExport(destination, uid, application)
    End Function


End Class
End Namespace
