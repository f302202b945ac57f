Imports System.Globalization
Imports System.IO
Imports System.Text
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Tombstone.ExportToDynamicLibrary
''' <summary>
''' Writes the tombstones of a database as a dynamic library folder: Schema.csv (the fields, and
''' one image field for each picture a tombstone holds), Data.csv (a row a tombstone), the
''' pictures in Images, named after the chosen field, and a template base in Templates.
''' </summary>
Friend Class Converter
    Private Const ImagesFolderName As String = "Images"
    Private Const ImageFieldName As String = "Image"

    Private ReadOnly _tombstones As List(Of PreviewTombstone)
    Private ReadOnly _fields As List(Of IField)
    Private ReadOnly _destinationFolder As String
    Private ReadOnly _imageNameField As IField
    Private ReadOnly _topOffset As Single
    Private ReadOnly _bottomOffset As Single
    Private ReadOnly _sqliteProvider As SQLiteContentProviderService
    Private ReadOnly _presentation As Presentation

    ''' <summary>
    ''' The ids of the tombstones whose pictures could not be written.
    ''' </summary>
    Public ReadOnly Property FailedImageExtractions As New List(Of String)

    ''' <summary>
    ''' The offsets, in points, are cut from the top and the bottom of each picture; empty means 0.
    ''' </summary>
    Public Sub New(tombstones As List(Of PreviewTombstone), fields As List(Of IField), destinationFolder As String,
                   imageNameField As IField, topOffset As String, bottomOffset As String,
                   sqliteProvider As SQLiteContentProviderService, presentation As Presentation)
        _tombstones = tombstones
        _fields = fields
        _destinationFolder = destinationFolder
        _imageNameField = imageNameField
        _topOffset = ParseOffset(topOffset)
        _bottomOffset = ParseOffset(bottomOffset)
        _sqliteProvider = sqliteProvider
        _presentation = presentation
    End Sub

    Private Shared Function ParseOffset(offset As String) As Single
        Return If(String.IsNullOrWhiteSpace(offset), 0, Single.Parse(offset, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' True when a template base was prepared: the first tombstone's shape, left on a new slide of
    ''' the presentation and saved as Templates\Template.bin.
    ''' </summary>
    Public Async Function RunAsync() As Task(Of Boolean)
        Directory.CreateDirectory(Path.Combine(_destinationFolder, ImagesFolderName))
        Dim shapes = Await _sqliteProvider.GetOrderedTombstoneShapesAsync(_tombstones.Select(Function(t) t.Id).ToList())
        Dim shapeData = shapes.ToDictionary(Function(s) s.TombstoneId.Id, Function(s) s.Shape)

        Dim slide = _presentation.Slides.Add(_presentation.Slides.Count + 1, PpSlideLayout.ppLayoutBlank)
        Dim imagesByTombstone As New Dictionary(Of PreviewTombstone, List(Of String))
        Dim templateShape As Shape = Nothing
        For Each preview In _tombstones
            Dim data As Byte() = Nothing
            If Not shapeData.TryGetValue(preview.Id.Id, data) OrElse data Is Nothing Then
                FailedImageExtractions.Add(preview.Id.Id)
                Continue For
            End If
            Dim shape = PptShapeSerializer.DeserializeAndPaste(slide, data)
            Try
                imagesByTombstone(preview) = ExportPictures(shape, GetImageName(preview))
            Catch ex As Exception
                Common.Logging.Log.Warning($"Pictures of tombstone {preview.Id.Id} could not be extracted", ex)
                FailedImageExtractions.Add(preview.Id.Id)
            End Try
            If templateShape Is Nothing Then templateShape = shape Else shape.Delete()
        Next

        Dim imageFieldCount = If(imagesByTombstone.Any(), imagesByTombstone.Values.Max(Function(images) images.Count), 0)
        WriteSchema(imageFieldCount)
        WriteData(imagesByTombstone, imageFieldCount)

        If templateShape Is Nothing Then
            slide.Delete()
            Return False
        End If
        Dim templatesFolder = Directory.CreateDirectory(Path.Combine(_destinationFolder, "Templates"))
        File.WriteAllBytes(Path.Combine(templatesFolder.FullName, "Template.bin"), New PptShapeSerializer().Serialize(templateShape))
        Return True
    End Function

    ''' <summary>
    ''' The value of the chosen field, without the characters a file name cannot hold; the id
    ''' when the value is empty.
    ''' </summary>
    Private Function GetImageName(preview As PreviewTombstone) As String
        Dim value As Object = Nothing
        If _imageNameField Is Nothing OrElse Not preview.Metadata.TryGetValue(_imageNameField.Name, value) OrElse String.IsNullOrWhiteSpace(value?.ToString()) Then
            value = preview.Id.Id
        End If
        Return String.Concat(value.ToString().Split(Path.GetInvalidFileNameChars()))
    End Function

    ''' <summary>
    ''' Writes each picture of the shape as a PNG, cut by the offsets, and gives the file names
    ''' relative to the Images folder.
    ''' </summary>
    Private Function ExportPictures(shape As Shape, imageName As String) As List(Of String)
        Dim pictures = If(shape.Type = MsoShapeType.msoGroup, shape.GroupItems.Cast(Of Shape)(), {shape}).
            Where(Function(s) s.Type = MsoShapeType.msoPicture OrElse s.Type = MsoShapeType.msoLinkedPicture).ToList()
        Dim names As New List(Of String)
        For index = 0 To pictures.Count - 1
            Dim picture = pictures(index)
            picture.PictureFormat.CropTop += _topOffset
            picture.PictureFormat.CropBottom += _bottomOffset
            Dim fileName = If(index = 0, imageName, $"{imageName} {index + 1}") & ".png"
            picture.Export(Path.Combine(_destinationFolder, ImagesFolderName, fileName), PpShapeFormat.ppShapeFormatPNG)
            names.Add(fileName)
        Next
        Return names
    End Function

    Private Function GetImageFieldNames(count As Integer) As IEnumerable(Of String)
        Return Enumerable.Range(1, count).Select(Function(i) If(i = 1, ImageFieldName, $"{ImageFieldName} {i}"))
    End Function

    Private Sub WriteSchema(imageFieldCount As Integer)
        Dim schema = _fields.Select(Function(f, i) New SerializedField(f, i)).ToList()
        schema.AddRange(GetImageFieldNames(imageFieldCount).Select(Function(name, i) New SerializedField(name, False, False, False, FieldType.ImagePath, _fields.Count + i)))
        Dim lines As New List(Of String) From {JoinCsv({NameOf(SerializedField.Name), NameOf(SerializedField.FriendlyName), NameOf(SerializedField.IsFilterable),
                                                        NameOf(SerializedField.IsRequired), NameOf(SerializedField.IsEditable), NameOf(SerializedField.Type), NameOf(SerializedField.OrderIndex)})}
        lines.AddRange(schema.Select(Function(f) JoinCsv({f.Name, f.FriendlyName, f.IsFilterable, f.IsRequired, f.IsEditable, f.Type, f.OrderIndex})))
        File.WriteAllLines(Path.Combine(_destinationFolder, "Schema.csv"), lines, Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' The columns are the schema's names, the friendly names of the fields.
    ''' </summary>
    Private Sub WriteData(imagesByTombstone As Dictionary(Of PreviewTombstone, List(Of String)), imageFieldCount As Integer)
        Dim lines As New List(Of String) From {JoinCsv(_fields.Select(Function(f) f.FriendlyName).Concat(GetImageFieldNames(imageFieldCount)))}
        For Each preview In _tombstones
            Dim images As List(Of String) = Nothing
            imagesByTombstone.TryGetValue(preview, images)
            Dim values = _fields.Select(Function(f) GetValue(preview, f)).
                Concat(Enumerable.Range(0, imageFieldCount).Select(Function(i) If(images IsNot Nothing AndAlso i < images.Count, images(i), Nothing)))
            lines.Add(JoinCsv(values))
        Next
        File.WriteAllLines(Path.Combine(_destinationFolder, "Data.csv"), lines, Encoding.UTF8)
    End Sub

    Private Shared Function GetValue(preview As PreviewTombstone, field As IField) As Object
        Dim value As Object = Nothing
        If field.Name = "ID" Then Return preview.Id.Id
        preview.Metadata.TryGetValue(field.Name, value)
        Return value
    End Function

    ''' <summary>
    ''' A CSV line, invariant culture; a value holding a comma, a quote or a line break is quoted.
    ''' </summary>
    Private Shared Function JoinCsv(values As IEnumerable(Of Object)) As String
        Return String.Join(",", values.Select(Function(value)
                                                  Dim text = If(TypeOf value Is IFormattable, DirectCast(value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture), value?.ToString())
                                                  If text Is Nothing Then Return String.Empty
                                                  If text.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return text
                                                  Return """" & text.Replace("""", """""") & """"
                                              End Function))
    End Function
End Class
End Namespace
