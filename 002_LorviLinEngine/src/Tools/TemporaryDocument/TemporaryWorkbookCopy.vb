Imports System.IO
Imports Microsoft.Office.Interop.Excel

Namespace Tools.TemporaryDocument

    ''' <summary>
    ''' A copy of a workbook file in a temporary file, opened read-only on demand; closed and
    ''' deleted when disposed.
    ''' </summary>
    Public Class TemporaryWorkbookCopy
        Inherits TemporaryDocumentFile

        Private _workbook As Workbook

        Public Sub New(source As FileInfo)
            MyBase.New(source)
        End Sub

        Public ReadOnly Property OpenInReadOnly As Workbook
            Get
                If _workbook Is Nothing Then _workbook = Engine.Excel.Application.Workbooks.Open(File.FullName, ReadOnly:=True, AddToMru:=False)
                Return _workbook
            End Get
        End Property

        Protected Overrides Sub CloseDocument()
            If _workbook IsNot Nothing Then _workbook.Close(SaveChanges:=False)
        End Sub

    End Class

End Namespace
