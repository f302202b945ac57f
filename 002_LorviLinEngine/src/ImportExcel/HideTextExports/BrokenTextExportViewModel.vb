' Holds one broken text export's error message and its original content, both set once in the
' constructor.
Namespace ImportExcel.HideTextExports
    Public Class BrokenTextExportViewModel

        ReadOnly Property ErrorMessage As String
        ReadOnly Property OriginalContent As String

        Public Sub New(errorMessage As String, originalContent As String)
            _ErrorMessage = errorMessage
            _OriginalContent = originalContent
        End Sub

    End Class
End Namespace
