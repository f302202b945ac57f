Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Storage.Shape
    ''' <summary>
    ''' A shape stored as the clipboard data it was copied as, so that any application can paste it
    ''' back. The data travels in its own archive entry, not in the item's JSON, and is read back
    ''' from the cache folder on demand.
    ''' </summary>
    <Serializable()>
    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Class StoredShape
        Inherits StoredItem
        Implements IStoredShape

        Public Sub New()
        End Sub

        Public Sub New(id As String, name As String, text As String, lastEditor As String, lastModificationDate As Date,
                       thumbnailFileNameWithoutExtension As String, thumbnail As Byte(), shapeData As Byte(), type As ShapeSerializer.SupportedTypes,
                       positionRelativeToSlide As (Single, Single)?, excelImportInfo As String, powerBiMetadata As String, tags As Tags)
            MyBase.New(id, name, text, lastEditor, lastModificationDate, thumbnailFileNameWithoutExtension, thumbnail, tags)
            Me.ShapeData = shapeData
            Me.Type = type
            Me.PositionRelativeToSlide = positionRelativeToSlide
            Me.ExcelImportInfo = excelImportInfo
            Me.PowerBiMetadata = powerBiMetadata
        End Sub

        <Newtonsoft.Json.JsonIgnore>
        Public Property ShapeData As Byte() Implements IStoredShape.ShapeData

        Public Property Type As ShapeSerializer.SupportedTypes Implements IStoredShape.Type

        ''' <summary>
        ''' Named after the item's id, so two shapes of one storage unit never share an entry.
        ''' </summary>
        <Newtonsoft.Json.JsonIgnore>
        Public ReadOnly Property DataFileName As String Implements IStoredShape.DataFileName
            Get
                Return Id & ".shape"
            End Get
        End Property

        Public Property PositionRelativeToSlide As (Single, Single)? Implements IStoredShape.PositionRelativeToSlide
        Public Property ExcelImportInfo As String Implements IStoredShape.ExcelImportInfo
        Public Property PowerBiMetadata As String Implements IStoredShape.PowerBiMetadata

        ''' <summary>
        ''' Reads the data back from the storage unit's cache folder.
        ''' </summary>
        Public Function FillShapeData(cachedStorageUnit As ICachedStorageUnit) As Byte() Implements IStoredShape.FillShapeData
            ShapeData = IO.File.ReadAllBytes(IO.Path.Combine(cachedStorageUnit.LocalFolder.FullName, DataFileName))
            Return ShapeData
        End Function

        Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
            Get
                Return LorviLinActions.LibInsertShape
            End Get
        End Property
    End Class
End Namespace
