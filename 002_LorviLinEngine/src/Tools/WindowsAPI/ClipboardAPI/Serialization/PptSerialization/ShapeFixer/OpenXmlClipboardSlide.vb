' Reads a slide copied as an Open XML package. The constructor finds the slide part by its content
' type and derives its relationships part path once; GetAllRelations and GetShapeTextBodyById then
' reparse those parts on every call.
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq

Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
Public Class OpenXmlClipboardSlide
    Inherits OpenXmlClipboardElement

    Private Const SlideContentType As String = "application/vnd.openxmlformats-officedocument.presentationml.slide+xml"
    Private ReadOnly _slidePath As String
    Private ReadOnly _relationFilePath As String

    Public Sub New(ByVal slideStream As MemoryStream)
        MyBase.New(slideStream)
        ' Single throws unless the package declares exactly one slide part.
        _slidePath = GetFilesPathForContentType(SlideContentType).Single()
        _relationFilePath = GetRelationFilePathFor(_slidePath)
    End Sub

    Public Function GetAllRelations() As List(Of OpenXmlRelation)
        Dim relationFile As XDocument = GetXmlDocument(_relationFilePath)
        Return GetDescendantsByTag(relationFile, "Relationship").Select(AddressOf OpenXmlRelation.From).ToList()
    End Function

    Public Function GetShapeTextBodyById(ByVal shapeId As Integer) As String
        Dim slideContent As XDocument = GetXmlDocument(_slidePath)
        Dim shape As XElement = OpenXmlClipboardShape.GetShapeTextBodyById(slideContent, shapeId.ToString())
        ' Formatting is disabled so the returned XML keeps the whitespace preserved at load.
        Return shape.ToString(SaveOptions.DisableFormatting)
    End Function
End Class
End Namespace
