' Carries the outcome of a footnote insertion: either an Integer index on success or a
' FootnoteInsertionFailureReason.
Imports LorviLin.Common

Namespace PowerPoint.Footnotes
    Public Class FootnoteInsertionResult
        Inherits Result(Of Integer, FootnoteInsertionFailureReason)

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Public Sub New([error] As FootnoteInsertionFailureReason)
            MyBase.New([error])
        End Sub
    End Class
End Namespace
