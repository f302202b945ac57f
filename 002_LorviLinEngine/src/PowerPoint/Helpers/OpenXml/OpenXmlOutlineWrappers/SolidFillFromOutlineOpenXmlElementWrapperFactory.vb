Imports DocumentFormat.OpenXml

Namespace PowerPoint.Helpers.OpenXml.OpenXmlOutlineWrappers
    ''' <summary>
    ''' Wraps a shape or a connector so that the solid fill of its outline can be read alike.
    ''' </summary>
    Public NotInheritable Class SolidFillFromOutlineOpenXmlElementWrapperFactory
        Private Sub New()
        End Sub

        Public Shared Function Build(element As OpenXmlElement) As ISolidFillFromOutlineOpenXmlElementWrapper
            Select Case True
                Case TypeOf element Is DocumentFormat.OpenXml.Presentation.Shape
                    Return New OpenXmlOutlineShapeWrapper(DirectCast(element, DocumentFormat.OpenXml.Presentation.Shape))
                Case TypeOf element Is DocumentFormat.OpenXml.Presentation.ConnectionShape
                    Return New OpenXmlOutlineConnectionShapeWrapper(DirectCast(element, DocumentFormat.OpenXml.Presentation.ConnectionShape))
            End Select
            Throw New ArgumentException($"No outline wrapper for {element.GetType().Name}", NameOf(element))
        End Function
    End Class
End Namespace
