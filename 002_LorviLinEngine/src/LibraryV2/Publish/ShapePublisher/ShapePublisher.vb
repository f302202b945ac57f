' Turns a list of shape wrappers into stored items and publishes them through the inherited
' cross-application publisher, returning the resulting distant storage unit. Each shape goes
' through a factory that holds a thumbnail creator, and conversion always happens before
' publishing.
Imports System.Threading.Tasks
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Publish.ShapePublisher
    Friend Class ShapePublisher
        Inherits CrossApplicationPublisher
        ''' <summary>
        ''' Built once in the constructor and reused for every shape this publisher converts.
        ''' </summary>
        Private ReadOnly _storedShapeFactory As StoredShapeFactory

        Public Sub New(fileNameWithoutExtension As String, publishDirectoryPath As StructuredPath)
            MyBase.New(fileNameWithoutExtension, publishDirectoryPath)
            Dim creator = New ThumbnailCreator
            _storedShapeFactory = New StoredShapeFactory(creator)
        End Sub

        ''' <summary>
        ''' Produces one stored item per shape, in input order; an empty list gives an empty result.
        ''' </summary>
        Public Function BuildStoredShapes(shapes As List(Of IShapeWrapper)) As List(Of IStoredItem)
            Dim storedShapes As New List(Of IStoredItem)

            For Each sh In shapes
                Dim storedShape As IStoredShape = _storedShapeFactory.Build(sh)
                storedShapes.Add(storedShape)
            Next

            Return storedShapes
        End Function

        ''' <summary>
        ''' Overloads the base publish by parameter type, so the call below resolves to the overload
        ''' that takes stored items rather than recursing into this one.
        ''' </summary>
        Public Overloads Async Function PublishAsync(shapes As List(Of IShapeWrapper)) As Task(Of IDistantStorageUnit)
            Dim storedShapes As List(Of IStoredItem) = BuildStoredShapes(shapes)
            Dim shapeStorageUnit As IDistantStorageUnit = Await PublishAsync(storedShapes)
            Return shapeStorageUnit
        End Function

    End Class
End Namespace
