' Thrown by ExcelHelper when a given range is not continuous.
Namespace ExcelToolbox.Helpers
    Public Class NonContinuousRangeException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
