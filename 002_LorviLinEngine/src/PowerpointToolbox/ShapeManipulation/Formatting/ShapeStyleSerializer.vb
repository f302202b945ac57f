' Builds shape styles from live PowerPoint shapes and stores them in, or loads them from, zip
' archives. A style archive holds three entries: the serialized shape bytes, a thumbnail image,
' and a JSON record of the shape's Top and Left position. Saving writes all three entries. Loading
' reads all three while the archive is still open and builds a ShapeStyle named after the file.
' The serialized bytes always come from the single shared PptShapeSerializer.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.ThumbnailCreation
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization

Namespace PowerpointToolbox.ShapeManipulation.Formatting
    ''' <summary>
    ''' Class that is responsible for creating/serializing and exporting shape styles
    ''' </summary>
    Friend Class ShapeStyleSerializer

        ''' <summary>
        ''' These entry names must match between saving and loading, or an archive written by this
        ''' class cannot be read back.
        ''' </summary>
        Private Const ThumbnailZipItem As String = "thumbnail"
        Private Const ShapeDataZipItem As String = "shapeData"
        Private Const ShapeInfoZipItem As String = "shapeInfo.json"

        Private Shared ReadOnly PPTShapeSerializer As PptShapeSerializer = New PptShapeSerializer()

        Public Shared Function CreateFromShape(ByVal selectedShape As Microsoft.Office.Interop.PowerPoint.Shape, ByVal name As String) As ShapeStyle
            ' Renders a fixed-size 160 by 100 preview that is stored along with the style.
            Dim shapeThumbnail = ThumbnailAndScreenShotCreator.CreateThumbnail(selectedShape, SizingMode.Fixed, 160, 100)
            ' A style made here counts as a team style only when the current user is an admin or
            ' integrator. It also keeps the shape's current position.
            Return New ShapeStyle(name, PPTShapeSerializer.Serialize(selectedShape), shapeThumbnail, OptionSystem.IsAdminOrIntegrator, selectedShape.Top, selectedShape.Left)
        End Function

        ''' <summary>
        ''' Serializes the shape together with the shape itself, so the resulting style can act as a
        ''' restore point for that exact shape.
        ''' </summary>
        Private Shared Function CreateRestorePointFromShape(ByVal selectedShape As Microsoft.Office.Interop.PowerPoint.Shape) As ShapeStyle
            Return New ShapeStyle(PPTShapeSerializer.Serialize(selectedShape), selectedShape)
        End Function

        Public Shared Function CreateFromShapeRange(ByVal shapes As Microsoft.Office.Interop.PowerPoint.ShapeRange) As Dictionary(Of Microsoft.Office.Interop.PowerPoint.Shape, ShapeStyle)
            ' Maps each shape in the range to its own restore point. ToDictionary throws if the
            ' same key turns up twice.
            Return shapes.ToList().ToDictionary(Function(shape As Microsoft.Office.Interop.PowerPoint.Shape) shape, Function(shape As Microsoft.Office.Interop.PowerPoint.Shape) CreateRestorePointFromShape(shape))
        End Function

        Public Shared Sub TryToSaveShapeStyleAsFile(ByVal shapeStyle As ShapeStyle, ByVal fullPath As String)
            ' Update mode creates the file if it is missing and adds the entries below to it.
            Using archive = ZipFile.Open(fullPath, ZipArchiveMode.Update, Encoding.UTF8)
                ' Shape data and thumbnail are stored without compression. Only the JSON entry
                ' uses the default compression level.
                Dim shapeDataEntry = archive.CreateEntryOrThrow(ShapeDataZipItem, CompressionLevel.NoCompression)
                Using writer = shapeDataEntry.Open()
                    writer.Write(shapeStyle.ShapeData, 0, shapeStyle.ShapeData.Length)
                End Using


                Dim shapeThumbnailEntry = archive.CreateEntryOrThrow(ThumbnailZipItem, CompressionLevel.NoCompression)
                Using writer = shapeThumbnailEntry.Open()
                    writer.Write(shapeStyle.Thumbnail, 0, shapeStyle.Thumbnail.Length)
                End Using

                ' Only Top and Left go into the JSON. The name is not stored and comes back from
                ' the file name on load.
                Dim shapeInfoJson = Newtonsoft.Json.JsonConvert.SerializeObject(New PowerPoint.ShapeManipulation.CustomShapes.CustomShapeInfo(shapeStyle.Top, shapeStyle.Left))
                Dim shapeInfoEntry = archive.CreateEntryOrThrow(ShapeInfoZipItem)
                ' The StreamWriter is disposed before the archive, so the JSON is flushed into its
                ' entry before the zip is written out.
                Using writer = New StreamWriter(shapeInfoEntry.Open())
                    writer.Write(shapeInfoJson)
                End Using
            End Using
            ' No exception is caught in this method, so this line runs only after the archive has
            ' been written and closed without error.
            Log.Info("Shape Style save success")
        End Sub

        Public Shared Function CreateShapeStyleFromFile(ByVal file As FileInfo, Optional ByVal isTeamStyle As Boolean = True) As ShapeStyle
            ' The style's name is the file name without its extension. For example, a file called
            ' "Accent.zip" loads as "Accent".
            Dim fileNameWithoutExtension = Path.GetFileNameWithoutExtension(file.FullName)
            Dim thumbnailData As Byte()
            Dim shapeData As Byte()
            Dim CustomShapeInfo As PowerPoint.ShapeManipulation.CustomShapes.CustomShapeInfo
            ' Every entry must be read inside this Using, because zip entry streams cannot be
            ' opened once the archive is disposed.
            Using archive = ZipFile.OpenRead(file.FullName)
                thumbnailData = GetThumbnail(archive)
                shapeData = GetShapeData(archive)
                CustomShapeInfo = TryGetShapeInfo(archive)
            End Using

            ' If the shape info was missing or unreadable, the position comes from
            ' InvalidCustomShapeInfo.
            Return New ShapeStyle(fileNameWithoutExtension, shapeData, thumbnailData, isTeamStyle, CustomShapeInfo.Top, CustomShapeInfo.Left)

        End Function

        Private Shared Function GetThumbnail(ByVal shapeStyleArchive As ZipArchive) As Byte()
            ' The archive must contain this entry. GetEntry returns Nothing for a missing name,
            ' and Open is then called on Nothing.
            Dim thumbnailZipEntry = shapeStyleArchive.GetEntry(ThumbnailZipItem)
            Dim thumbnailData As Byte()
            Using memoryStream = New MemoryStream()
                Using reader As Stream = thumbnailZipEntry.Open()
                    ' Copies the whole entry into memory, so the returned array is independent of
                    ' the archive.
                    reader.CopyTo(memoryStream)
                    thumbnailData = memoryStream.ToArray()
                End Using
            End Using
            Return thumbnailData
        End Function

        Private Shared Function GetShapeData(ByVal shapeStyleArchive As ZipArchive) As Byte()
            ' This entry is required in the same way as the thumbnail.
            Dim shapeDataZipEntry = shapeStyleArchive.GetEntry(ShapeDataZipItem)
            Dim shapeData As Byte()
            Using memoryStream = New MemoryStream()
                Using reader As Stream = shapeDataZipEntry.Open()
                    reader.CopyTo(memoryStream)
                    shapeData = memoryStream.ToArray()
                End Using
            End Using
            Return shapeData
        End Function

        Private Shared Function TryGetShapeInfo(ByVal shapeStyleArchive As ZipArchive) As PowerPoint.ShapeManipulation.CustomShapes.CustomShapeInfo
            ' Any failure, whether a missing entry, a read error or bad JSON, gives the
            ' InvalidCustomShapeInfo value. A broken info entry therefore never stops a style from
            ' loading.
            Try
                Dim ShapeInfoZipEntry = shapeStyleArchive.GetEntry(ShapeInfoZipItem)
                If ShapeInfoZipEntry Is Nothing Then
                    Return PowerPoint.ShapeManipulation.CustomShapes.CustomShapeSerializer.InvalidCustomShapeInfo
                End If
                Using reader As StreamReader = New StreamReader(ShapeInfoZipEntry.Open())
                    Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of PowerPoint.ShapeManipulation.CustomShapes.CustomShapeInfo)(reader.ReadToEnd())
                End Using

            Catch ex As Exception
                Return PowerPoint.ShapeManipulation.CustomShapes.CustomShapeSerializer.InvalidCustomShapeInfo
            End Try
        End Function
    End Class

End Namespace
