Imports System.IO
Imports Microsoft.Office.Interop.Word

Namespace Tools.TemporaryDocument

    ''' <summary>
    ''' A copy of a Word file in a temporary file, opened hidden on demand; closed and deleted when
    ''' disposed.
    ''' </summary>
    Public Class TemporaryDocumentCopy
        Inherits TemporaryDocumentFile

        Public ReadOnly Property Document As Document

        Public Sub New(source As FileInfo)
            MyBase.New(source)
        End Sub

        Public Function OpenFile(isReadOnly As Boolean) As Document
            _Document = Engine.Word.Application.Documents.Open(File.FullName, ReadOnly:=isReadOnly, AddToRecentFiles:=False, Visible:=False)
            Return Document
        End Function

        Protected Overrides Sub CloseDocument()
            If Document IsNot Nothing Then Document.Close(WdSaveOptions.wdDoNotSaveChanges)
        End Sub

    End Class

End Namespace
