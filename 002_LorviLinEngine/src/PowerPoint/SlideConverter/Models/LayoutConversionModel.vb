' Pairs a fixed source layout with a target layout that can be replaced later, as
' LayoutConversionViewModel does when a new target is chosen.
Namespace PowerPoint.SlideConverter.Models
    Public Class LayoutConversionModel
        Public ReadOnly Property Source As LayoutModel
        Public Property Target As LayoutModel

        Public Sub New(source As LayoutModel, destination As LayoutModel)
            Me.Source = source
            Me.Target = destination
        End Sub

    End Class
End Namespace
