' Publishes a slide range by replacing it through a caller-supplied async function, once a
' sequence of requirements passes. The constructor stores the presentation, slides, cached slide
' deck and tagger. PublishAsync forwards these unchanged to that function, together with the
' NotifyWhenOutdated flag. No override confirmation takes place and the storage unit name is
' ignored, so the replace function alone decides what is published.
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
Public Class SlidesReplacer
    Implements IPublisherWithParameters

    Private ReadOnly _presentation As Presentation
    Private ReadOnly _slideRange As SlideRange
    Private ReadOnly _requirementsSequence As RequirementsSequence
    Private ReadOnly _replaceFunc As AsyncInsertFunction
    Private ReadOnly _cachedSlideDeck As ICache(Of IStoredSlideDeck)
    Private ReadOnly _slideTagger As ISlideTagger

    Public Sub New(presentation As Presentation, slideRange As SlideRange, requirementsSequence As RequirementsSequence, replaceFunc As AsyncInsertFunction, cachedSlideDeck As ICache(Of IStoredSlideDeck), slideTagger As ISlideTagger)
        _presentation = presentation
        _slideRange = slideRange
        _requirementsSequence = requirementsSequence
        _replaceFunc = replaceFunc
        _cachedSlideDeck = cachedSlideDeck
        _slideTagger = slideTagger
    End Sub

    Public Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisher.IsOverrideUnNecessaryOrAuthorizedByUser
        ' Returns True unconditionally; no confirmation step happens here.
        Return True
    End Function

    Public Sub SetStorageUnitName(name As String) Implements IPublisherWithParameters.SetStorageUnitName
    End Sub

    Public Async Function PublishAsync() As Task(Of IDistantStorageUnit) Implements IPublisher.PublishAsync
        Dim failingRequirement = _requirementsSequence.GetFirstFailingRequirement()

        ' Only the first failing requirement runs its callback. Publishing stops there and returns
        ' Nothing instead of a storage unit.
        If failingRequirement IsNot Nothing Then
            Call failingRequirement.FailedCallback()
            Return Nothing
        End If

        ' NotifyWhenOutdated is read at call time, so setting it at any point before PublishAsync
        ' affects this call.
        Return Await _replaceFunc(_presentation, _slideRange, _cachedSlideDeck, _slideTagger, NotifyWhenOutdated)
    End Function

    ''' <summary>
    ''' Signature the replace function must match: it receives every stored dependency plus the
    ''' outdated-notification flag.
    ''' </summary>
    Public Delegate Function AsyncInsertFunction(presentation As Presentation, slideRange As SlideRange, cachedSlideDeck As ICache(Of IStoredSlideDeck), slideTagger As ISlideTagger, notifyWhenOutdated As Boolean) As Task(Of IDistantStorageUnit)

    ''' <summary>
    ''' Stays False unless a caller sets it before publishing.
    ''' </summary>
    Public Property NotifyWhenOutdated As Boolean = False Implements IPublisherWithParameters.NotifyWhenOutdated
End Class
End Namespace
