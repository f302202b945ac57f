' Holds the fixed name and location of a template that the publish view shows as changed.
Namespace PowerPoint.Templates.UI.Publish
    Public Class ModifiedPowerPointTemplateViewModel
        Implements IModifiedItemViewModel

        Public ReadOnly Property Name As String
        Public ReadOnly Property Location As String

        Public Sub New(name As String, location As String)
            Me.Name = name
            Me.Location = location
        End Sub

    End Class
End Namespace
