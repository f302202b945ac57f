' Makes the copy of a Word document that the anonymizer edits and returns it as an open document,
' or Nothing when the user declines to save or no target name is available. A never-saved document
' must be saved first. A document with an https path is saved under a suffixed name and returned
' as is, and a local document is saved to a separate file that is then reopened.
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.Anonymizing
Imports LorviLin.Engine.Tools

Namespace WordToolbox.Anonymizing
    Friend Class CopyCreatorWord
        Inherits CopyCreator
        Public Shared Function SaveAndOpenCopy(ByVal doc As MsWord.Document) As MsWord.Document
            ' A document that has never been saved has no path to build a copy name from, so the
            ' user is asked to save it first.
            If ToolsWord.PromptSaveAsIfNeverSaved(doc) = False Then Return Nothing
            Dim fullname As String = doc.FullName

            If PathHelper.IsHttps(fullname) Then
                ' For an https location the document is saved under its own name plus
                ' AnonymizedFileSuffix, and the same open document object is returned for editing.
                SavePresentationAs(doc, fullname)
                Return doc
            End If

            Dim tempFileName As String = GetAnonymizedPresentationFullname(fullname)
            ' A Nothing name from the base class aborts the whole anonymization.
            If tempFileName Is Nothing Then Return Nothing
            Return CreateAndOpenCopy(doc, tempFileName)
        End Function

        Private Shared Sub SavePresentationAs(ByVal doc As MsWord.Document, ByVal presentationPath As String)
            Dim presentationName As String = System.IO.Path.GetFileNameWithoutExtension(presentationPath)
            Dim presentationExt As String = System.IO.Path.GetExtension(presentationPath)
            Dim success As Boolean = ToolsWord.SaveAs(doc, presentationName & AnonymizedFileSuffix & presentationExt)
            ' A failed save throws instead of returning, so the anonymizer never goes on to edit
            ' the original file.
            If success = False Then Throw New ErrorMessageException(Messages.Instance.Common.IO.DocumentCouldNotBeSaved)
        End Sub


        Private Shared Function CreateAndOpenCopy(ByVal doc As MsWord.Document, ByVal tempFileName As Object) As MsWord.Document
            Try
                ' tempFileName is declared as Object because SaveAs2 and Open take Object
                ' parameters.
                DirectCast(doc, MsWord._Document).SaveAs2(tempFileName)
                Dim app As MsWord.Application = doc.Application
                Dim docs As MsWord.Documents = app.Documents

                Return docs.Open(tempFileName)
            Catch e As Exception
                ' Any COM or file error is wrapped with a generic user message, and the original
                ' exception is kept as the inner exception.
                Throw New ErrorMessageException(Messages.Instance.Common.UnidentifiedError, e)
            End Try
        End Function

    End Class
End Namespace
