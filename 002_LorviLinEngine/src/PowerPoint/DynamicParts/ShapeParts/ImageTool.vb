' Measures an image file's width and height, reading SVG dimensions from the XML attributes and
' other formats through System.Drawing. GetSize checks the first character of the file, and if it
' is "<" it loads the file as XML and asks GetSvgSize for the size. If that parsing or lookup
' throws, it logs a warning and loads the file with Image.FromFile instead.
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports LorviLin.Common.Logging

Namespace PowerPoint.DynamicParts.ShapeParts
    Public Class ImageTool : Implements IImageTool
        ''' <summary>
        ''' Captures the first run of digits with optional decimal parts, so a trailing unit such as
        ''' px or mm is ignored.
        ''' </summary>
        Friend ReadOnly DecimalWithoutUnitRegex As New Regex("(\d+(\.\d+)*)", RegexOptions.Compiled)
        Public Function GetSize(ByVal imagePath As String) As Size Implements IImageTool.GetSize
            If File.OpenText(imagePath).ReadLine.First() = "<" Then
                Dim xml As New XmlDocument()
                Try
                    xml.Load(imagePath)
                    Return GetSvgSize(xml)
                Catch ex As Exception
                    Log.Warning($"Failed to retrieve width and height from svg file: {ex.Message}. Will try to load as an image file.")
                End Try
            End If
            Return Image.FromFile(imagePath).Size
        End Function

        Friend Function GetSvgSize(ByVal svg As XmlDocument) As Size
            ' Only the document's direct children are searched, and the root svg element is
            ' matched case-insensitively. If it is missing, First throws and GetSize falls back to
            ' loading the file as an image.
            Dim svgElement = svg.ChildNodes.OfType(Of XmlNode).First(Function(node) node.NodeType = XmlNodeType.Element AndAlso node.Name.ToLower() = "svg")
            Dim svgAttributes = svgElement.Attributes.OfType(Of XmlAttribute).ToList()

            Dim width = GetIntegerAttributeWithoutUnit(svgAttributes, "width")
            Dim height = GetIntegerAttributeWithoutUnit(svgAttributes, "height")
            Return New Size(width, height)
        End Function

        Private Function GetIntegerAttributeWithoutUnit(ByVal svgAttributes As List(Of XmlAttribute), ByVal attributeName As String) As Integer
            Dim valueWithUnit = svgAttributes.First(Function(attr) String.Equals(attr.Name, attributeName, StringComparison.OrdinalIgnoreCase)).Value
            Dim valueWithoutUnit = DecimalWithoutUnitRegex.Match(valueWithUnit).Value
            Dim valueDecimal = Convert.ToDecimal(valueWithoutUnit, Globalization.CultureInfo.InvariantCulture)
            ' Scales by 100 before flooring so two decimal places survive as an integer: "12.5px"
            ' gives 12.5 and then 1250. The height/width ratio used by callers is unaffected by
            ' this scale.
            Return Convert.ToInt32(Math.Floor(valueDecimal * 100))
        End Function
    End Class

End Namespace
