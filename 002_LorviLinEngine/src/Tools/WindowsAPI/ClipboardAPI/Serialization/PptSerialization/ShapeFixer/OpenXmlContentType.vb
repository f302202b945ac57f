' Builds a Default element for the package content-types part, pairing a lowercased file extension
' with the MIME type that MimeTypesHelper returns for it. Instances come only from FromFilename,
' and AsXml is ready to add to the content-types document.
Imports System.Xml.Linq
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Network.WebRequest


Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
Public Class OpenXmlContentType
    Private Const ContentTypeNamespace As String = "http://schemas.openxmlformats.org/package/2006/content-types"
    Public Const TypeTag As String = "Default"
    Public Const ExtensionAttribute As String = "Extension"
    Public Const ContentTypeAttribute As String = "ContentType"

    Public ReadOnly AsXml As XElement
    Public ReadOnly Property [Extension] As String
    Public Shared Function FromFilename(filename As String) As OpenXmlContentType
        ' Takes the text after the last dot, so "Image.PNG" gives "png"; a name without a dot
        ' yields the whole name lowercased.
        Dim ext As String = filename.Split(New [Char]() {"."c}).Last().ToLowerInvariant()
        Dim contentType As String = MimeTypesHelper.GetMimeType(ext)
        Return New OpenXmlContentType(ext, contentType)
    End Function

    Private Sub New(ByVal fileExtension As String, ByVal contentType As String)
        Me.[Extension] = fileExtension
        Dim extensionAttr = New XAttribute(ExtensionAttribute, fileExtension)
        Dim contentTypeAttr = New XAttribute(ContentTypeAttribute, contentType)
        Dim attributes = New List(Of XAttribute)() From {
            extensionAttr,
            contentTypeAttr
        }
        ' The element is placed in the content-types namespace so it matches its siblings there;
        ' an element without a namespace would serialize with an empty xmlns.
        AsXml = New XElement(XName.[Get](TypeTag, ContentTypeNamespace), attributes)
    End Sub
End Class
End Namespace
