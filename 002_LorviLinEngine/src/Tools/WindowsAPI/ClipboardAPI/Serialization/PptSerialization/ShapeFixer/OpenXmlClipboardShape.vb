Imports System.IO
Imports System.Linq
Imports System.Xml.Linq

Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
    ''' <summary>
    ''' Finds a shape in the XML of a slide or drawing part: a shape is identified by the id of its
    ''' non-visual properties (cNvPr).
    ''' </summary>
    Public NotInheritable Class OpenXmlClipboardShape
        Inherits OpenXmlClipboardElement

        Private Const ShapePropertiesTag As String = "cNvPr"
        Private Const ShapeIdAttribute As String = "id"
        Private Const TextBodyTag As String = "txBody"

        Private Sub New(shapeStream As MemoryStream)
            MyBase.New(shapeStream)
        End Sub

        ''' <summary>
        ''' The text body of the shape with that id; Nothing when the shape holds no text. No shape of
        ''' that id stops it.
        ''' </summary>
        Public Shared Function GetShapeTextBodyById(content As XDocument, shapeId As String) As XElement
            ' cNvPr stands in the shape's non-visual properties (nvSpPr), whose parent is the shape.
            Dim shapeProperties As XElement = GetDescendantsByTag(content, ShapePropertiesTag).Where(FilterByAttribute(ShapeIdAttribute, shapeId)).Single()
            Return GetDescendantByTag(shapeProperties.Parent.Parent, TextBodyTag)
        End Function
    End Class
End Namespace
