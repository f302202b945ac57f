Imports System.Threading.Tasks

Namespace LibraryV2.Helpers
    ''' <summary> Runs an attempt again after a delay until it succeeds or the attempts run out. </summary>
    Public NotInheritable Class SuccessiveAttempts
        Private Sub New()
        End Sub

        ''' <returns>Whether an attempt returned True.</returns>
        Public Shared Async Function RunUntilTrueAsync(attempt As Func(Of Boolean), delay As TimeSpan, maxAttempts As Integer) As Task(Of Boolean)
            For i = 1 To maxAttempts
                If attempt() Then Return True
                Await Task.Delay(delay)
            Next
            Return False
        End Function
    End Class
End Namespace
