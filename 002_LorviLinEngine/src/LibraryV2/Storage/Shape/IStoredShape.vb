Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization

Namespace LibraryV2.Storage.Shape

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredShape
        Inherits IStoredItem

        ''' <summary>
        ''' Returns the shape's bytes and needs the cached unit that holds the shape.
        ''' </summary>
        Function FillShapeData(cachedstorageUnit As ICachedStorageUnit) As Byte()

        ReadOnly Property DataFileName As String

        ''' <summary>
        ''' The clipboard data of the shape; filled from the cache by FillShapeData.
        ''' </summary>
        Property ShapeData As Byte()

        ''' <summary>
        ''' This is a nullable pair of Singles. Nothing means no position is stored.
        ''' </summary>
        Property PositionRelativeToSlide As Nullable(Of (Single, Single))

        ''' <summary>
        ''' Keep Excel range information in string format, use Newtonsoft-JSON internally to store them
        ''' </summary>
        Property ExcelImportInfo As String

        ''' <summary>
        ''' Like ExcelImportInfo, this is kept as a plain string in the stored JSON.
        ''' </summary>
        Property PowerBiMetadata As String

        ''' <summary>
        ''' The clipboard format kind of ShapeData.
        ''' </summary>
        Property Type As ShapeSerializer.SupportedTypes

    End Interface

End Namespace
