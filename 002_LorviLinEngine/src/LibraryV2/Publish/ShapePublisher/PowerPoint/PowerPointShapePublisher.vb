' Publishes the chosen PowerPoint shapes to a distant library folder, then stamps each source
' shape with the edition details of what was stored. PublishAsync gets the filtered shapes from
' PowerPointSelectionParser. It clears any earlier edition info on each shape, wraps it and builds
' a stored item, and hands those items to the base publisher. Finally it saves a ShapeEditionInfo
' on every original shape, pointing at the returned folder.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.PowerpointToolbox.ShapeLibrary

Namespace LibraryV2.Publish.ShapePublisher.PowerPoint

    Friend Class PowerPointShapePublisher
        Inherits CrossApplicationPublisher
        Implements IPublisher

        ''' <summary>
        ''' One factory, with its thumbnail creator, is shared by every build this publisher
        ''' performs.
        ''' </summary>
        Private ReadOnly _storedShapeFactory As New StoredShapeFactory(New ThumbnailCreator)

        Public Sub New(fileNameWithoutExtension As String, publishDirectoryPath As StructuredPath)
            MyBase.New(fileNameWithoutExtension, publishDirectoryPath)
        End Sub

        Private Function GetSelectedShapesOrThrow() As List(Of (IStoredShape, MsPowerPoint.Shape))
            Dim selectedShapes = PowerPointSelectionParser.GetRelevantAndCompatibleShapesInSelectionOrThrow()
            Return BuildStoredShapes(selectedShapes)
        End Function

        ''' <summary>
        ''' Pairs each stored shape with its source slide shape, in input order, so the publish step
        ''' can write edition info back onto the right shape.
        ''' </summary>
        Public Function BuildStoredShapes(shapes As List(Of MsPowerPoint.Shape)) As List(Of (IStoredShape, MsPowerPoint.Shape))
            Dim allStoredShapes As New List(Of (IStoredShape, MsPowerPoint.Shape))
            For Each slideShape In shapes

                ' Cleared before the wrapper and the stored shape are built from this slide shape.
                ShapeEditionInfo.ClearEditionInformation(slideShape)
                Dim wrappedShape = New PowerPointShapeWrapper(slideShape)
                Dim storedShape = Me._storedShapeFactory.Build(wrappedShape)

                allStoredShapes.Add((storedShape, slideShape))
            Next

            Return allStoredShapes
        End Function

        Public Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisher.IsOverrideUnNecessaryOrAuthorizedByUser
            Return MyBase.IsOverrideUnNecessaryOrAuthorizedByUser()
        End Function

        Public Async Function PublishAsync() As Task(Of IDistantStorageUnit) Implements IPublisher.PublishAsync

            Dim allStoredShape = GetSelectedShapesOrThrow()
            ' Only the stored items go to the base publisher; the source shape in each pair is
            ' kept for the write-back below. That write-back runs only once this await completes.
            Dim distantFolder = Await MyBase.PublishAsync(allStoredShape.Select(Of IStoredItem)(Function(sh) sh.Item1).ToList)

            For Each sSh In allStoredShape
                Dim storedShape As IStoredShape = sSh.Item1
                Dim shapeEditionInfo = New ShapeEditionInfo(storedShape.Id, storedShape.LastModificationDate, storedShape.Name, storedShape.LastEditor, distantFolder.DistantPath.PathAsString)
                shapeEditionInfo.Save(sSh.Item2)
            Next

            Return distantFolder
        End Function
    End Class
End Namespace
