Imports System.Windows.Threading
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.ShapeSnapshot
Imports LorviLin.Engine.PowerpointToolbox.Tombstone
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Tombstone.DynamicTombstones
    ''' <summary>
    ''' Places content items on a slide, in the given order: a stored item as its stored shape, an
    ''' item with a generator as its database's template shape filled by the generator. Each shape
    ''' is tagged with where it came from and set in the target area, one offset from the other.
    ''' </summary>
    Public Class TombstoneInserter
        Private ReadOnly _slide As Slide
        Private ReadOnly _shapesToInsert As List(Of ShapeToInsert)
        Private ReadOnly _itemGenerators As Dictionary(Of ITombstoneID, ITombstoneGenerator)
        Private ReadOnly _templateOfDatabase As Func(Of String, IContentTemplate)
        Private ReadOnly _onePerSlide As Boolean
        Private ReadOnly _targetContainerSizeAndPosition As ShapeSizeAndPosition

        Public Sub New(slide As Slide, shapesToInsert As List(Of ShapeToInsert),
                       itemGenerators As Dictionary(Of ITombstoneID, ITombstoneGenerator),
                       templateOfDatabase As Func(Of String, IContentTemplate), onePerSlide As Boolean,
                       targetContainerSizeAndPosition As ShapeSizeAndPosition)
            _slide = slide
            _shapesToInsert = shapesToInsert
            _itemGenerators = itemGenerators
            _templateOfDatabase = templateOfDatabase
            _onePerSlide = onePerSlide
            _targetContainerSizeAndPosition = targetContainerSizeAndPosition
        End Sub

        ''' <summary>
        ''' Pictures are downloaded here; the slide is only touched through the dispatcher.
        ''' </summary>
        Public Async Function InsertShapesAsync(dispatcher As Dispatcher) As Task(Of List(Of Shape))
            Dim insertedShapes As New List(Of Shape)
            Dim targetArea = Await dispatcher.InvokeAsync(AddressOf GetTargetArea).Task
            For index = 0 To _shapesToInsert.Count - 1
                Dim item = _shapesToInsert(index)
                Dim generator As ITombstoneGenerator = Nothing
                If _itemGenerators IsNot Nothing AndAlso _itemGenerators.TryGetValue(item.TombstoneId, generator) Then
                    generator.SetTemplate(_templateOfDatabase(item.TombstoneId.Database))
                    Await generator.DownloadPicturesIfNeededAsync(DownloadPicturesType.ForShape)
                End If
                Dim position = index
                insertedShapes.Add(Await dispatcher.InvokeAsync(Function() InsertShape(item, generator, position, targetArea)).Task)
            Next
            Return insertedShapes
        End Function

        ''' <summary>
        ''' The given place, else the slide's largest placeholder, else the whole slide.
        ''' </summary>
        Private Function GetTargetArea() As Container
            If _targetContainerSizeAndPosition IsNot Nothing Then
                With _targetContainerSizeAndPosition
                    Return New Container(.Left, .Top, .Width, .Height)
                End With
            End If
            Return Container.GetLargestContainerAmongShapesOrWorkingArea(_slide, Nothing)
        End Function

        Private Function InsertShape(item As ShapeToInsert, generator As ITombstoneGenerator, index As Integer, targetArea As Container) As Shape
            Dim shape As Shape
            If generator Is Nothing Then
                shape = PptShapeSerializer.DeserializeAndPaste(_slide, item.ShapeData)
            Else
                shape = PptShapeSerializer.DeserializeAndPaste(_slide, _templateOfDatabase(item.TombstoneId.Database).GetShapeData())
                generator.TryGenerateShape(_slide, shape)
            End If
            item.PersistentData?.AddTags(shape.Tags)
            TombstoneToolBox.UpdateShapePositionAndName(shape, If(_onePerSlide, 0, index), targetArea, item.PersistentData?.ItemName)
            Return shape
        End Function
    End Class
End Namespace
