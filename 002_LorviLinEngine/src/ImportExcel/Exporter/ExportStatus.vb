' Holds the outcome of an export as a success flag and an optional message, built through the
' shared Success and Failure functions.
Option Strict On
Option Explicit On

Namespace ImportExcel.Exporter
    Public Class ExportStatus
        Public Property Messsage As String
        Public Property IsSucceeded As Boolean
        Public Shared Function Success(message As String) As ExportStatus
            Dim status As New ExportStatus
            status.IsSucceeded = True
            status.Messsage = message
            Return status
        End Function
        ''' <summary>
        ''' Failure leaves Messsage unset, so its message is Nothing.
        ''' </summary>
        Public Shared Function Failure() As ExportStatus
            Dim status As New ExportStatus
            status.IsSucceeded = False
            Return status
        End Function
        Public Sub New()

        End Sub
    End Class
End Namespace
