' Two wrappers let callers read, through one interface, the solid fill of the outline of either a
' connector or an ordinary slide shape. Each stores the shape it is given and looks the fill up
' again on every property read.
Imports DocumentFormat.OpenXml.Drawing

Namespace PowerPoint.Helpers.OpenXml.OpenXmlOutlineWrappers

	Public Class OpenXmlOutlineConnectionShapeWrapper
		Implements ISolidFillFromOutlineOpenXmlElementWrapper

		''' <summary>
		''' Potential Shape in the associated OpenXML file
		''' </summary>
		Private ReadOnly _shape As DocumentFormat.OpenXml.Presentation.ConnectionShape

		''' <summary>
		''' Get Outline SolidFill.
		''' </summary>
		Public ReadOnly Property Outline As SolidFill Implements ISolidFillFromOutlineOpenXmlElementWrapper.Outline
			Get
				' Each ?. step yields Nothing when a level is absent, so missing shape properties,
				' no outline, or an outline without a solid fill all return Nothing.
				Dim outlineNode = _shape.ShapeProperties?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Outline)()
				Return outlineNode?.GetFirstChild(Of SolidFill)()
			End Get
		End Property

		Public Sub New(shape As DocumentFormat.OpenXml.Presentation.ConnectionShape)
			_shape = shape
		End Sub

	End Class

	Public Class OpenXmlOutlineShapeWrapper
		Implements ISolidFillFromOutlineOpenXmlElementWrapper

		''' <summary>
		''' Potential Shape in the associated OpenXML file
		''' </summary>
		Private ReadOnly _shape As DocumentFormat.OpenXml.Presentation.Shape

		''' <summary>
		''' Get Outline SolidFill.
		''' </summary>
		Public ReadOnly Property Outline As SolidFill Implements ISolidFillFromOutlineOpenXmlElementWrapper.Outline
			Get
				' Same lookup as the connector wrapper.
				Dim outlineNode = _shape.ShapeProperties?.GetFirstChild(Of DocumentFormat.OpenXml.Drawing.Outline)()
				Return outlineNode?.GetFirstChild(Of SolidFill)()
			End Get
		End Property

		Public Sub New(shape As DocumentFormat.OpenXml.Presentation.Shape)
			_shape = shape
		End Sub

	End Class
End Namespace
