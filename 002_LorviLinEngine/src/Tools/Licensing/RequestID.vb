' Builds a request ID from the current tick count followed by a rounded random number from 0 to
' 10000.
Namespace Tools.Licensing
Public Class RequestID
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property GetID() As String
        Get
            Return System.DateTime.Now.Ticks.ToString() & CInt(Rnd() * 10000).ToString
        End Get
    End Property
End Class
End Namespace
