' Exposes the solid fill set directly on a presentation group shape through the shared solid-fill
' wrapper interface. Callers can then read a group's fill the same way as the fill of other
' wrapped elements.
Imports DocumentFormat.OpenXml.Drawing

Namespace PowerPoint.Helpers.OpenXml.OpenXmlWrappers

    Public Class OpenXmlGroupShapeWrapper
        Implements ISolidFillOpenXmlElementWrapper

#Region "Variables"

        Private ReadOnly _groupShape As DocumentFormat.OpenXml.Presentation.GroupShape

#End Region

#Region "Constructor"

        Public Sub New(groupShape As DocumentFormat.OpenXml.Presentation.GroupShape)
            _groupShape = groupShape
        End Sub

#End Region

#Region "Public properties"

        Public ReadOnly Property SolidFill As SolidFill Implements ISolidFillOpenXmlElementWrapper.SolidFill
            Get
                ' Only the first SolidFill that is a direct child of the group shape properties is
                ' returned. If there is none, GetFirstChild gives Nothing.
                Return _groupShape.GroupShapeProperties.GetFirstChild(Of SolidFill)()
            End Get
        End Property

#End Region

    End Class

End Namespace
