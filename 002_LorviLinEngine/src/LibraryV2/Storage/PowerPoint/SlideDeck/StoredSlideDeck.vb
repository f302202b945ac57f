' Groups stored slides into a library deck tied to a PowerPoint section through its section ID.
' The shorter constructor derives the deck's last editor and modification date from its slides.
' Query methods report whether any slide is linked or locked, whether there is exactly one slide,
' and which section index matches SectionID. Whether other decks reference this one is computed
' lazily, once, from the linked-slides cache.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Storage.PowerPoint.SlideDeck
<Serializable()>
<SerializedInAttribute("StoredContentDeserializer", Method.Factory, "Library cache")>
Public Class StoredSlideDeck
    Inherits StoredItem
    Implements IStoredSlideDeck

    Public Sub New()
    End Sub

    Public Sub New(slides As List(Of IStoredSlide), sectionID As String, id As String, name As String, lastEditor As String, lastModificationDate As Date,
                   tags As Tags, notifyWhenOutdated As Boolean)
        MyBase.New(id, name, Nothing, lastEditor, lastModificationDate, String.Empty, Nothing, tags)
        Me.NotifyWhenOutdated = notifyWhenOutdated
        Me.SubItems = slides.ToArray
        Me.SectionID = sectionID
    End Sub

    Public Sub New(slides As List(Of IStoredSlide), sectionID As String, id As String, name As String, tags As Tags, notifyWhenOutdated As Boolean)
        ' An empty slides list throws here, because Max over no dates has no result.
        Me.New(slides, sectionID, id, name, GetLastEditor(slides), GetLastModificationDate(slides), tags, notifyWhenOutdated)
    End Sub

    Private Shared Function GetLastEditor(slides As List(Of IStoredSlide)) As String
        ' Takes the editor of the first slide in list order that has the newest date, e.g. slides
        ' (t1, A), (t2, B), (t2, C) with t1 < t2 give date t2 and editor B.
        Return slides.First(Function(slide) slide.LastModificationDate = GetLastModificationDate(slides)).LastEditor
    End Function

    Private Shared Function GetLastModificationDate(slides As List(Of IStoredSlide)) As Date
        Return slides.Max(Function(slide) slide.LastModificationDate)
    End Function

    Public Function GetSectionIndex(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Integer Implements IStoredSlideDeck.GetSectionIndex
        With presentation.SectionProperties
            ' Section indices are 1-based; with three sections where the second has this ID the
            ' result is 2, and Single throws when no section, or more than one, matches.
            Return Enumerable.Range(1, .Count).Single(Function(sectionIndex) .SectionID(sectionIndex) = SectionID)
        End With
    End Function

    Public Function IsLinkedDeck() As Boolean Implements IStoredSlideDeck.IsLinkedDeck
        ' This and the next two methods throw if SubItems was never assigned, as after the
        ' parameterless constructor.
        Return SubItems.Any(Function(i) i.LinkedSlideInformation IsNot Nothing)
    End Function

    Public Function IsLockedDeck() As Boolean Implements IStoredSlideDeck.IsLockedDeck
        Return SubItems.Any(Function(s) s.IsLocked)
    End Function

    Public Function IsSingleSlide() As Boolean Implements IStoredSlideDeck.IsSingleSlide
        Return SubItems.Count = 1
    End Function

    Public Property SubItems As IStoredSlide() Implements IStoredSlideDeck.SubItems
    Public Property SectionID As String Implements IStoredSlideDeck.SectionID
    ''' <summary>
    ''' Defaults to True for instances built without the main constructor; the main constructor
    ''' always overwrites it.
    ''' </summary>
    Public Property NotifyWhenOutdated As Boolean = True Implements IStoredSlideDeck.NotifyWhenOutdated

    ''' <summary>
    ''' Evaluated on the first read of IsSource using the Id at that moment; the result is cached
    ''' and not recomputed if Id changes later.
    ''' </summary>
    Private _isSource As New Lazy(Of Boolean)(Function() LocalCache.LinkedSlidesCacheHelper.Build.AreSlidesReferencedInOtherDecks(Id))
    <Newtonsoft.Json.JsonIgnore()>
    Public ReadOnly Property IsSource As Boolean Implements IStoredSlideDeck.IsSource
        Get
            Return _isSource.Value
        End Get
    End Property

    <Newtonsoft.Json.JsonIgnore>
    Public Overrides Property Text As String
        Get
            ' Decks pass Nothing as text to the base; the getter always throws and the setter
            ' discards values, and JsonIgnore keeps the serializer from touching either.
            Throw New NotSupportedException()
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
        Get
            Return LorviLinActions.LibSlideInserted
        End Get
    End Property
End Class
End Namespace
