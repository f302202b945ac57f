' Marks a publish entry as a deleted template by its type alone, with no extra data.
Namespace PowerPoint.Templates.UI.Publish
    Public Class DeletedPowerPointTemplateViewModel
        Inherits ModifiedPowerPointTemplateViewModel

        Public Sub New(name As String, location As String)
            MyBase.New(name, location)
        End Sub

    End Class
End Namespace
