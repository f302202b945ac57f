' Aggregate exception that bundles several inner exceptions under one message, passing both
' unchanged to AggregateException.
Namespace PowerBiV2.Exceptions
    Public Class VisualInsertionException
        Inherits AggregateException

        Public Sub New(message As String, exceptions As IEnumerable(Of Exception))
            MyBase.New(message, exceptions)
        End Sub

    End Class
End Namespace
