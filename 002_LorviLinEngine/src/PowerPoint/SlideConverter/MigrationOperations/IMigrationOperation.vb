' Describes a named migration step whose async result is a SlideRange, the same type as its input,
' so steps can pass ranges along.
Namespace PowerPoint.SlideConverter.MigrationOperations
Public Interface IMigrationOperation
    ReadOnly Property OperationName As String

    Function ExecuteAsync(slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As Threading.Tasks.Task(Of Microsoft.Office.Interop.PowerPoint.SlideRange)
End Interface
End Namespace
