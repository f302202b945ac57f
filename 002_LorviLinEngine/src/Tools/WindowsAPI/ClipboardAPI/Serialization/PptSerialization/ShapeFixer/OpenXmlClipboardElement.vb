' Wraps an in-memory Open XML package as a zip archive and gives subclasses helpers to find its
' parts and read them as XML. The constructor opens the archive over the caller's stream, and
' GetFilesPathForContentType reads the content-types part and returns the PartName of every
' Override entry whose ContentType matches exactly. Tag lookups compare only local names, so
' namespace prefixes are ignored. File reads and writes go through OpenXmlHelper, and Dispose
' closes the archive that all these helpers share.
Imports System.IO
Imports System.IO.Compression
Imports System.Linq
Imports System.Xml
Imports System.Xml.Linq
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer

Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
Public MustInherit Class OpenXmlClipboardElement
        Implements IDisposable

    Protected Const ContentTypePath As String = "[Content_Types].xml"
    Private Const OverrideTag As String = "Override"
    Private Const PartNameAttribute As String = "PartName"
    Protected ReadOnly Archive As ZipArchive

    ''' <summary>
    ''' Read mode is the default; pass openForUpdate when entries will be written, since a
    ''' ZipArchive in Read mode cannot create them. The third argument True leaves dataStream open
    ''' after the archive is disposed.
    ''' </summary>
    Protected Sub New(ByVal dataStream As MemoryStream, Optional ByVal openForUpdate As Boolean = False)
        Dim archiveMode As ZipArchiveMode = If(openForUpdate, ZipArchiveMode.Update, ZipArchiveMode.Read)
        Archive = New ZipArchive(dataStream, archiveMode, True)
    End Sub

    Protected Function GetFilesPathForContentType(ByVal contentType As String) As IEnumerable(Of String)
        Dim contentTypeContent As XDocument = GetXmlDocument(ContentTypePath)
        ' Override elements with a missing or empty PartName are dropped rather than returned as
        ' Nothing.
        Return GetDescendantsByTag(contentTypeContent, OverrideTag).Where(FilterByAttribute("ContentType", contentType)) _
            .Select(Function(element) element.Attribute(PartNameAttribute)?.Value) _
            .Where(Function(s) Not String.IsNullOrEmpty(s))
    End Function


    Public Shared Function GetDescendantByTag(ByVal container As XContainer, ByVal tagName As String) As XElement
        If container Is Nothing Then Return Nothing
        ' Returns Nothing when nothing matches, but SingleOrDefault throws if more than one
        ' descendant has the tag.
        Return GetDescendantsByTag(container, tagName).SingleOrDefault()
    End Function

    Protected Shared Function GetDescendantsByTag(ByVal container As XContainer, ByVal tagName As String) As IEnumerable(Of XElement)
        ' Matching on LocalName alone means an element such as p:sp matches "sp" whatever its
        ' namespace.
        Return container.Descendants.Where(LocalNameMatches(tagName))
    End Function

    Private Shared Function LocalNameMatches(ByVal searchedName As String) As Func(Of XElement, Boolean)
        Return Function(element) element.Name.LocalName = searchedName
    End Function

    Public Sub AddFile(ByVal fileName As String, ByVal file As MemoryStream)
        OpenXmlHelper.AddFileToArchive(Archive, fileName, file)
    End Sub

    Public Function GetFileContent(ByVal fileName As String) As MemoryStream
        Return OpenXmlHelper.GetFileContent(Archive, fileName)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Archive.Dispose()
    End Sub

    Protected Shared Function FilterByAttribute(ByVal attribute As XName, ByVal value As String) As Func(Of XElement, Boolean)
        ' A missing attribute gives Nothing, which VB string equality treats like an empty string,
        ' so it matches only when value is empty or Nothing.
        Return Function(shapeElement) shapeElement.Attribute(attribute)?.Value = value
    End Function

    Protected Shared Function FilterByAttributeCaseInsensitive(ByVal attribute As XName, ByVal value As String) As Func(Of XElement, Boolean)
        ' Unlike the case-sensitive filter, String.Equals does not treat Nothing as empty, so a
        ' missing attribute matches only when value is Nothing.
        Return Function(shapeElement) String.Equals(shapeElement.Attribute(attribute)?.Value, value, StringComparison.InvariantCultureIgnoreCase)
    End Function

    Protected Shared Function GetRelationFilePathFor(ByVal filePath As String) As String
        Dim parentPath As String = OpenXmlPathHelper.GetParentPath(filePath)
        Dim filename = OpenXmlPathHelper.GetFilename(filePath)
        Dim resultRelationFilename = String.Format("{0}.rels", filename)
        ' Appends .rels to the name from GetFilename and places it in a _rels folder under the
        ' path from GetParentPath.
        Return OpenXmlPathHelper.CombinePath(parentPath, "_rels", resultRelationFilename)
    End Function

    Public Function GetXmlDocument(ByVal filePath As String) As XDocument
        ' Whitespace is preserved so text nodes between elements survive the load.
        Return XDocument.Load(GetFileContent(filePath), LoadOptions.PreserveWhitespace)
    End Function

    Protected Shared Function GetSubElements(ByVal newShapeXml As String) As IEnumerable(Of XNode)
        ' The string must hold a single root element; only that root's child nodes are returned,
        ' not the root itself.
        Return XElement.Parse(newShapeXml, LoadOptions.PreserveWhitespace).Nodes()
    End Function
End Class
End Namespace
