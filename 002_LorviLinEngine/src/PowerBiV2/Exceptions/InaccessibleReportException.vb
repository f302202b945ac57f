' Exception type whose optional message, Nothing by default, goes straight to the base Exception.
Namespace PowerBiV2.Exceptions
    Public Class InaccessibleReportException
        Inherits Exception

        Public Sub New(Optional message As String = Nothing)
            MyBase.New(message)
        End Sub

    End Class
End Namespace
