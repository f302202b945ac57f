' Writes a percentage progress message to the Excel status bar from inside a loop. Display is
' called once per iteration, and on the last iteration control of the status bar goes back to
' Excel.
Imports Microsoft.Office.Interop.Excel


Namespace Tools.Excel
Class StatusBarCompletionWriter
    Private Property Message As String
    Private Property NumberOfIterations As Integer
    Private Property Application As Application
    Private Property LoopIndex As Integer
    Private Property Percentage As Integer

    Public Sub New(message As String, numberOfIterations As Integer, application As Application)
        Me.Message = message
        Me.NumberOfIterations = numberOfIterations
        Me.Application = application
    End Sub

    ''' <summary>
    '''     Structured loops progress feedback
    ''' </summary>
    Friend Sub Display()
        If Application Is Nothing Then Return

        LoopIndex += 1
        ' Percentage holds the next threshold, and the bar is only rewritten when progress passes
        ' it. With 200 iterations, call 1 shows 0% and sets the threshold to 5. The next update is
        ' at call 11, because 1100 > 1000; it shows 5% and sets the threshold to 10.
        If LoopIndex * 100 > NumberOfIterations * Percentage Then
            Percentage = CInt(Math.Floor((LoopIndex * 100) / NumberOfIterations))
            Application.StatusBar = String.Format("{0}: {1}%", Message, Math.Floor(Percentage))
            Percentage += 5
        End If

        If LoopIndex = NumberOfIterations Then
            ' Setting StatusBar to False returns the bar to Excel's own text. This happens only
            ' when the count is reached exactly.
            Application.StatusBar = False
        End If
    End Sub

End Class

End Namespace
