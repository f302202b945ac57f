' Opens a serialized slide held in a byte array and answers questions about its shapes and
' embedded files. The bytes are wrapped in a MemoryStream that an OpenXmlClipboardSlide reads. A
' lazily built OpenXmlRelationsUpdater pairs the slide's current relations with a caller-supplied
' earlier list, and that updater rewrites relationship ids in shape XML. Disposing releases both
' the stream and the slide reader.
Imports System.IO

Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
    Public Class SerializedSlideNavigator
        Implements IDisposable

        Private ReadOnly _slideStream As MemoryStream
        Private ReadOnly _previousRelationships As List(Of OpenXmlRelation)
        ''' <summary>
        ''' Lazy defers reading the slide's relations until RelationsUpdater is first used, and
        ''' later calls reuse the same updater.
        ''' </summary>
        Private ReadOnly _relationshipUpdater As Lazy(Of OpenXmlRelationsUpdater)
        Private ReadOnly _openXmlSlide As OpenXmlClipboardSlide

        Public ReadOnly Property RelationsUpdater As OpenXmlRelationsUpdater
            Get
                Return _relationshipUpdater.Value
            End Get
        End Property

        Public Sub New(serializedSlide() As Byte, previousRelationships As List(Of OpenXmlRelation))
            _slideStream = New MemoryStream(serializedSlide)
            ' The caller's list is stored by reference, so changes it makes before the updater is
            ' first built are picked up.
            _previousRelationships = previousRelationships
            _relationshipUpdater = New Lazy(Of OpenXmlRelationsUpdater)(Function() OpenXmlRelationsUpdater.FromLists(GetAllRelationships(), _previousRelationships))
            _openXmlSlide = New OpenXmlClipboardSlide(_slideStream)
        End Sub

        Friend Function GetAllRelationships() As List(Of OpenXmlRelation)
            Return _openXmlSlide.GetAllRelations()
        End Function

        ''' <summary>
        ''' Returns the shape's text-body XML after the updater has remapped its relationship ids
        ''' against the previous relations.
        ''' </summary>
        Public Function GetShapeByIdInSerializedSlide(shapeId As Integer) As String
            Dim xml As String = _openXmlSlide.GetShapeTextBodyById(shapeId)
            Return RelationsUpdater.GetElementWithUpdatedIds(xml)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _slideStream.Dispose()
            _openXmlSlide.Dispose()
        End Sub

        Public Function GetFileFromSlide(fileName As String) As MemoryStream
            Return _openXmlSlide.GetFileContent(fileName)
        End Function

        ''' <summary>
        ''' Relation ids from all requested shapes are merged into a single list, and Distinct keeps
        ''' only one copy of an id that several shapes share.
        ''' </summary>
        Public Function GetRelationIdsFromShapes(shapeToUpdateIds As List(Of Integer)) As List(Of String)
            Return shapeToUpdateIds.SelectMany(Of String)(AddressOf GetShapeRelationshipIds).Distinct().ToList()
        End Function

        ''' <summary>
        ''' Reads the raw text-body XML without remapping ids, so the returned ids are the slide's
        ''' own.
        ''' </summary>
        Private Function GetShapeRelationshipIds(shapeId As Integer) As IEnumerable(Of String)
            Dim xml As String = _openXmlSlide.GetShapeTextBodyById(shapeId)
            Return OpenXmlRelationsUpdater.FindAllRelationshipIdsIn(xml)
        End Function
    End Class
End Namespace
