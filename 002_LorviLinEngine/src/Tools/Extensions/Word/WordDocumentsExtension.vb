Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common
Imports LorviLin.Common.Logging

Namespace Tools.Extensions.Word
    Public Module WordDocumentsExtension
        ''' <summary>
        ''' Compares only the fullname. Should be OK.
        ''' </summary>
        <Extension()>
        Public Function IsOpen(documents As Microsoft.Office.Interop.Word.Documents, documentFullName As String) As Boolean
            ' Matches only on the full path with plain string equality. An empty collection gives
            ' False.
            For Each document As Microsoft.Office.Interop.Word.Document In documents
                If document.FullName = documentFullName Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Closes all documents. Does nothing if documents is Nothing
        ''' - Do not save any document. Modification should have been done during initialisation already
        ''' </summary>
        ''' <param name="documents"></param>
        <Extension()>
        Public Sub CloseAll(documents As Microsoft.Office.Interop.Word.Documents)
            ' A Nothing collection is a no-op, so callers do not need to check it first.
            If documents Is Nothing Then
                Return
            End If
            For Each document As Microsoft.Office.Interop.Word.Document In documents
                ' The placeholder stays in the log message when reading Name itself throws.
                Dim documentName = "unreadable name"
                ' Each document has its own Try, so one failure is logged and the rest are still
                ' closed.
                Try
                    documentName = document.Name
                    document.CloseAndRelease
                Catch ex As Exception
                    Log.Warning($"Could not close '{documentName}'", ex)
                End Try
            Next
        End Sub
    End Module
End Namespace
