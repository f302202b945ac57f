' A string dictionary whose keys compare ordinally and case-insensitively, whether it is created
' empty or copied from another dictionary.
Namespace PowerPoint.TemplateWizard.Inputs
    Public Class InputValues
        Inherits Dictionary(Of String, String)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Public Sub New(toCopy As Dictionary(Of String, String))
            MyBase.New(toCopy, StringComparer.OrdinalIgnoreCase)
        End Sub

    End Class
End Namespace
