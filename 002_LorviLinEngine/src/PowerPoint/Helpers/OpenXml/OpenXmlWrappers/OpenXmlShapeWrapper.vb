Imports DocumentFormat.OpenXml.Drawing

Namespace PowerPoint.Helpers.OpenXml.OpenXmlWrappers
    ''' <summary>
    ''' The fill of a slide shape, read from its shape properties.
    ''' </summary>
    Public Class OpenXmlShapeWrapper
        Implements ISolidFillOpenXmlElementWrapper

        Private ReadOnly _shape As DocumentFormat.OpenXml.Presentation.Shape

        Public Sub New(shape As DocumentFormat.OpenXml.Presentation.Shape)
            _shape = shape
        End Sub

        Public ReadOnly Property SolidFill As SolidFill Implements ISolidFillOpenXmlElementWrapper.SolidFill
            Get
                Return _shape.ShapeProperties?.GetFirstChild(Of SolidFill)()
            End Get
        End Property
    End Class
End Namespace
