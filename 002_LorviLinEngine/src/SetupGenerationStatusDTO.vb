''' <summary>
''' The setup generation queue as the server reports it: builds running and builds waiting.
''' </summary>
Public Class SetupGenerationStatusDTO
    Public Property InProgress As Integer
    Public Property Queued As Integer
End Class
