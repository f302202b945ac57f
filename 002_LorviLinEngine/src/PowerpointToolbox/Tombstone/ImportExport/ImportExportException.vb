' Exception for tombstone import and export failures, built with an empty message, a message, or a
' message and an inner exception.
Namespace PowerpointToolbox.Tombstone.ImportExport
Public Class ImportExportException
    Inherits Exception

    Sub New()
        MyBase.New("")
    End Sub


    Sub New(message As String)
        MyBase.New(message)
    End Sub

    Sub New(message As String, exception As Exception)
        MyBase.New(message, exception)
    End Sub
End Class
End Namespace
