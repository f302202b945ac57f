Imports DocumentFormat.OpenXml
Imports LorviLin.Engine.PowerPoint.Helpers.OpenXml.OpenXmlWrappers

Namespace PowerPoint.Helpers.OpenXml
    ''' <summary>
    ''' Wraps a shape, a group shape or a text run so that its solid fill can be read alike.
    ''' </summary>
    Public NotInheritable Class SolidFillOpenXmlElementWrapperFactory
        Private Sub New()
        End Sub

        Public Shared Function Build(element As OpenXmlElement) As ISolidFillOpenXmlElementWrapper
            Select Case True
                Case TypeOf element Is DocumentFormat.OpenXml.Presentation.Shape
                    Return New OpenXmlShapeWrapper(DirectCast(element, DocumentFormat.OpenXml.Presentation.Shape))
                Case TypeOf element Is DocumentFormat.OpenXml.Presentation.GroupShape
                    Return New OpenXmlGroupShapeWrapper(DirectCast(element, DocumentFormat.OpenXml.Presentation.GroupShape))
                Case TypeOf element Is DocumentFormat.OpenXml.Drawing.Run
                    Return New OpenXmlRunWrapper(DirectCast(element, DocumentFormat.OpenXml.Drawing.Run))
            End Select
            Throw New ArgumentException($"No solid fill wrapper for {element.GetType().Name}", NameOf(element))
        End Function
    End Class
End Namespace
