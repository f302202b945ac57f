' Converts between PowerPoint shapes, ShapeStyle objects and style files. A style file is a zip
' archive with three entries: shapeData holds the serialized shape bytes, thumbnail holds the 160
' by 100 preview, and shapeInfo.json holds the saved Top and Left. Saving writes all three
' entries. Loading requires the first two and falls back to InvalidCustomShapeInfo when the
' position entry is absent or unreadable, which the inserter reads as an unknown position.
' CreateFromShapeRange builds per-shape restore points keyed by the shape itself.
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.ThumbnailCreation
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language

Namespace PowerPoint.ShapeManipulation.CustomShapes
    Class CustomShapeSerializer

        Private Const ThumbnailZipItem = "thumbnail"
        Private Const ShapeDataZipItem = "shapeData"
        Private Const ShapeInfoZipItem = "shapeInfo.json"

        ''' <summary>
        ''' One serializer instance is shared by every method here.
        ''' </summary>
        Private Shared ReadOnly PPTShapeSerializer As New PptShapeSerializer

        ''' <summary>
        ''' Single.MinValue for both coordinates marks an unknown position; CustomShapeInserter
        ''' compares against it before moving a pasted shape.
        ''' </summary>
        Public Shared ReadOnly InvalidCustomShapeInfo As New CustomShapeInfo(Single.MinValue, Single.MinValue)

        Public Shared Function CreateFromShape(selectedShape As Shape, name As String) _
            As ShapeStyle

            Dim thumbnail = ThumbnailAndScreenShotCreator.CreateThumbnail(selectedShape, SizingMode.Fixed, 160, 100)

            ' The fourth argument takes OptionSystem.IsAdminOrIntegrator here, whereas
            ' CreateShapeStyleFromFile passes its isTeamStyle parameter in the same place.
            Return New ShapeStyle(
                name,
                PPTShapeSerializer.Serialize(selectedShape),
                thumbnail,
                OptionSystem.IsAdminOrIntegrator,
                selectedShape.Top,
                selectedShape.Left)
        End Function

        Private Shared Function CreateRestorePointFromShape(selectedShape As Shape) _
            As ShapeStyle

            Return New ShapeStyle(
                PPTShapeSerializer.Serialize(selectedShape),
                selectedShape)
        End Function

        Public Shared Function CreateFromShapeRange(shapes As ShapeRange) As Dictionary(Of Shape, ShapeStyle)
            Return shapes.ToList.ToDictionary(
                Function(shape) shape,
                Function(shape) CreateRestorePointFromShape(shape))
        End Function

        Public Shared Sub TryToSaveShapeStyleAsFile(shapeStyle As ShapeStyle, fullPath As String)
            ' Update mode opens an existing archive at fullPath or creates a new one. The archive
            ' is written when the Using block disposes it, so the success log runs only after
            ' that.
            Dim zipArchive = ZipFile.Open(fullPath, ZipArchiveMode.Update, System.Text.Encoding.UTF8)

            Using zipArchive

                ' Shape data and thumbnail are stored uncompressed, while the JSON entry uses the
                ' default compression level.
                Dim shapeDataEntry As ZipArchiveEntry = zipArchive.CreateEntryOrThrow(ShapeDataZipItem,
                    CompressionLevel.NoCompression)
                Using shapeDataStream As Stream = shapeDataEntry.Open()
                    shapeDataStream.Write(shapeStyle.ShapeData, 0, shapeStyle.ShapeData.Length)
                End Using

                Dim thumbNailEntry As ZipArchiveEntry = zipArchive.CreateEntryOrThrow(ThumbnailZipItem,
                    CompressionLevel.NoCompression)
                Using thumnNailStream As Stream = thumbNailEntry.Open()
                    thumnNailStream.Write(shapeStyle.Thumbnail, 0, shapeStyle.Thumbnail.Length)
                End Using

                ' Only the position goes into the JSON; the name is not stored and comes from the
                ' file name on load.
                Dim shapeInfoContent As String = JsonConvert.SerializeObject(
                    New CustomShapeInfo(shapeStyle.Top, shapeStyle.Left))

                Dim infoEntry As ZipArchiveEntry = zipArchive.CreateEntryOrThrow(ShapeInfoZipItem)

                Using writer = New StreamWriter(infoEntry.Open())
                    writer.Write(shapeInfoContent)
                End Using

            End Using

            Log.Info("Shape Style save success")
        End Sub

        Public Shared Function CreateShapeStyleFromFile(file As FileInfo,
                                                        Optional isTeamStyle As Boolean = True) _
            As ShapeStyle

            Dim retour As ShapeStyle
            ' The style name comes from the file name minus its extension, since the archive does
            ' not store one.
            Dim name As String = Path.GetFileNameWithoutExtension(file.FullName)

            Dim thumbnail As Byte()
            Dim shapeData As Byte()
            Dim shapeInfo As CustomShapeInfo

            Dim openReadonly = ZipFile.OpenRead(file.FullName)
            Using openReadonly
                ' Thumbnail and shape data have no fallback: if either entry is missing, GetEntry
                ' returns Nothing and the read fails. Only the position entry may be absent.
                thumbnail = GetThumbnail(openReadonly)
                shapeData = GetShapeData(openReadonly)

                shapeInfo = TryGetShapeInfo(openReadonly)
            End Using

            retour = New ShapeStyle(name, shapeData, thumbnail, isTeamStyle, shapeInfo.Top,
                shapeInfo.Left)

            Return retour
        End Function

        Private Shared Function GetThumbnail(shapeStyleArchive As ZipArchive) As Byte()
            Dim thumbnailEntry As ZipArchiveEntry = shapeStyleArchive.GetEntry(ThumbnailZipItem)

            ' The entry stream is copied into memory to get a byte array. Returning inside the
            ' Using blocks still disposes both streams.
            Using memoryStream As MemoryStream = New MemoryStream()
                Using thumbnailDataStream As Stream = thumbnailEntry.Open()
                    thumbnailDataStream.CopyTo(memoryStream)
                    Return memoryStream.ToArray()
                End Using
            End Using
        End Function

        Private Shared Function GetShapeData(shapeStyleArchive As ZipArchive) As Byte()
            Dim infoEntry As ZipArchiveEntry = shapeStyleArchive.GetEntry(ShapeDataZipItem)

            Using memoryStream As MemoryStream = New MemoryStream()
                Using shapeDataStream As Stream = infoEntry.Open()
                    shapeDataStream.CopyTo(memoryStream)
                    Return memoryStream.ToArray()
                End Using
            End Using
        End Function

        Private Shared Function TryGetShapeInfo(shapeStyleArchive As ZipArchive) As CustomShapeInfo
            Try
                Dim shapeInfoEntry As ZipArchiveEntry = shapeStyleArchive.GetEntry(ShapeInfoZipItem)

                ' An archive without shapeInfo.json loads with the sentinel position, so the
                ' inserted shape stays wherever it was pasted.
                If shapeInfoEntry Is Nothing Then
                    Return InvalidCustomShapeInfo
                End If

                Using reader As StreamReader = New StreamReader(shapeInfoEntry.Open())
                    Return JsonConvert.DeserializeObject(Of CustomShapeInfo)(reader.ReadToEnd())
                End Using

            Catch ex As Exception
                ' Malformed JSON or any other read error also yields the sentinel rather than
                ' failing the whole load.
                Return InvalidCustomShapeInfo
            End Try
        End Function
    End Class
End Namespace
