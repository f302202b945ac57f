' Stores a dynamic template as a library item whose sub-items are stored slides. It has no text or
' thumbnail of its own, passing Nothing and an empty file name to the base, and it reports a
' dynamic-template insertion for tracking.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Storage.PowerPoint.DynamicTemplate
<SerializedInAttribute("StoredContentDeserializer", Method.Factory, "Library cache")>
Friend Class StoredDynamicTemplate
    Inherits StoredItem
    Implements IStoredDynamicTemplate

    Public Sub New()
    End Sub

    Public Sub New(templates As List(Of IStoredSlide), id As String, name As String, lastEditor As String, lastModificationDate As Date,
                   tags As Tags)
        MyBase.New(id, name, Nothing, lastEditor, lastModificationDate, String.Empty, Nothing, tags)
        ' Copies the list into a new array, so later changes to the caller's list do not change
        ' SubItems; a Nothing list throws here.
        Me.SubItems = templates.ToArray
    End Sub

    Public Property SubItems As IStoredSlide() Implements IStoredDynamicTemplate.SubItems

    Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
        Get
            Return LorviLinActions.LibDynamicTemplateInserted
        End Get
    End Property
End Class
End Namespace
