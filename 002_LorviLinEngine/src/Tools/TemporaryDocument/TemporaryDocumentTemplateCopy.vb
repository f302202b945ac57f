Imports System.IO
Imports Microsoft.Office.Interop.Word

Namespace Tools.TemporaryDocument

    ''' <summary>
    ''' The file of a Word document as it stands now, copied into a temporary file (the document is
    ''' saved first), with the extension of the document's own file; deleted when disposed.
    ''' </summary>
    Public Class TemporaryDocumentTemplateCopy
        Inherits TemporaryDocumentFile

        Public ReadOnly Property FileExtension As String

        Public Sub New(sourceDocument As Document)
            MyBase.New(Path.GetExtension(sourceDocument.FullName))
            FileExtension = Path.GetExtension(sourceDocument.FullName)
            sourceDocument.Save()
            System.IO.File.Copy(sourceDocument.FullName, File.FullName, True)
        End Sub

        Protected Overrides Sub CloseDocument()
        End Sub

    End Class

End Namespace
